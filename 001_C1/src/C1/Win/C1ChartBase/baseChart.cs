using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using C1.Util.Styles;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// The base of the chart control. It holds the chart's style sheet and its rectangles (header,
	/// footer, legend and chart area), lays them out and draws them on the control, into images,
	/// metafiles and printed pages, and saves and loads the chart as XML.
	/// </summary>
	[ToolboxItem(false)]
	public abstract class baseChart : UserControl, ISupportInitialize, iChartRect
	{
		#region fields

		// the style sheet of the chart, and the styles of the chart's own rectangles
		internal StyleSheet m_styles;
		internal StyleSheet m_theme;
		internal baseChartStyle m_ctrlStyle;
		internal baseChartStyle m_areaStyle;
		internal baseChartStyle m_legendStyle;
		internal baseChartStyle m_headerStyle;
		internal baseChartStyle m_footerStyle;

		// the rectangles; the derived chart creates the area and the legend
		internal baseChartArea m_chartarea;
		internal baseChartLegend m_legend;
		internal baseChartTitle m_header;
		internal baseChartTitle m_footer;

		internal SerializableChart chart2DPropBag;

		internal bool m_isWeb;
		internal string m_nagText;
		internal Point m_drawLocation = Point.Empty;
		private SizeF m_drawFactor = new SizeF(1f, 1f);

		// BeginInit/BeginUpdate nesting; while above zero the chart is not drawn
		internal int m_suspend;
		// repaint is false while the Repaint property holds drawing off; needRepaint counts the
		// paints skipped meanwhile
		internal bool repaint = true;
		internal int needRepaint;
		// set once the rectangles have been laid out by a draw
		internal bool m_layoutDone;
		// set when a rectangle changed since the last draw
		internal bool IsLayoutChanged = true;
		// set when the visual effects changed since the last draw
		internal bool effectsChanged;
		// labels are positioned by the canvas renderer
		internal bool isDream;
		// set by the designer while it repaints without a change notification
		internal bool SuppressChangeNotify;
		// nesting of the designer collection editors and dialogs open on the chart
		internal int DesignEditLevel;
		internal int EditDialogCount;
		// the chart is serialized to code by the designer
		internal bool InCodeSerialization;
		internal bool IsApplyingDataSource;
		// the data series need their sizes computed again
		internal bool autoSizeRequired;
		// a user handler may draw while the chart draws; it has borrowed the graphics this often
		internal int _renderBorrow;

		// draws the axis scroll bars in the visual style
		internal ScrollBarPainter ScrollBarPainter = new ScrollBarPainter();
		// clearing the data field of a series keeps its data
		internal bool AutoUnbind;
		// the legend raises DrawLegendEntry for each entry
		internal bool ShowLegendEntryStyles;

		private bool m_useAntiAliasedText;
		private bool m_useAntiAliasedGraphics;
		private bool m_useGrayscale;
		private PrintManager m_printManager;

		#endregion

		#region construction

		/// <summary>
		/// Initializes the chart with its style sheet, header, footer and the styles of its area
		/// and legend.
		/// </summary>
		protected baseChart()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint |
				ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
			InitBase();
		}

		/// <summary>
		/// Initializes the chart for a host that passes licensing information.
		/// </summary>
		protected baseChart(string info) : this()
		{
		}

		/// <summary>
		/// Whether the code runs without full trust, where no separate application domain can be
		/// made (for compiling user functions).
		/// </summary>
		internal static bool IsPartiallyTrusted()
		{
			return !AppDomain.CurrentDomain.IsFullyTrusted;
		}

		private void InitBase()
		{
			m_styles = new StyleSheet();
			m_ctrlStyle = new baseChartStyle(m_styles.CreateStyle("Control", null));
			m_ctrlStyle.BackColor = BackColor;
			m_ctrlStyle.ForeColor = ForeColor;
			m_ctrlStyle.Font = Font;
			m_ctrlStyle.setAsDefaultStyle();

			m_areaStyle = CreateElementStyle("Area");
			m_legendStyle = CreateElementStyle("Legend");
			m_legendStyle.AlignVert = AlignVertEnum.Center;
			m_legendStyle.setAsDefaultStyle();

			m_headerStyle = CreateElementStyle("Header");
			m_footerStyle = CreateElementStyle("Footer");
			foreach (baseChartStyle s in new baseChartStyle[] { m_headerStyle, m_footerStyle })
			{
				s.AlignHorz = AlignHorzEnum.Center;
				s.AlignVert = AlignVertEnum.Center;
				s.setAsDefaultStyle();
			}

			m_header = createTitle(m_headerStyle, CompassEnum.North);
			m_header.m_visible = false;
			m_footer = createTitle(m_footerStyle, CompassEnum.South);
			m_footer.m_visible = false;

			m_ctrlStyle.StyleChanged += new ChartStyleChangedHandler(this.Style_Changed);
		}

		private baseChartStyle CreateElementStyle(string name)
		{
			return new baseChartStyle(GetDefaultStyle(name, m_ctrlStyle));
		}

		/// <summary>
		/// The style of the sheet with the given name. It is created, inheriting from parent,
		/// when the sheet does not hold it.
		/// </summary>
		internal Style2 GetDefaultStyle(string name, baseChartStyle parent)
		{
			if (m_styles.HasStyle(name))
				return m_styles.GetStyle(name);
			return m_styles.CreateStyle(name, parent != null ? parent.GetChartStyle() : null);
		}

		/// <summary>
		/// Creates the rectangle of the header (north) or the footer (south).
		/// </summary>
		protected virtual baseChartTitle createTitle(baseChartStyle style, CompassEnum compass)
		{
			return new baseChartTitle(style, this, compass);
		}

		/// <summary>
		/// Resets the chart to its default state.
		/// </summary>
		public virtual void Reset()
		{
			if (m_ctrlStyle != null)
				m_ctrlStyle.StyleChanged -= new ChartStyleChangedHandler(this.Style_Changed);
			m_layoutDone = false;
			InitBase();
			Invalidate();
		}

		/// <summary>
		/// The style sheet of the chart. Assigning a sheet (a loaded chart's named styles) copies
		/// its styles into the chart's sheet, so the chart's rectangles keep their styles.
		/// </summary>
		internal StyleSheet ChartStyles
		{
			get { return m_styles; }
			set
			{
				if (value == null || value == m_styles)
					return;
				// Every style is made first, so that each can then find its parent by name.
				foreach (Style2 source in value.GetStyleValues())
				{
					Style2 target = m_styles.HasStyle(source.Name) ? m_styles.GetStyle(source.Name) : m_styles.AddStyle(source.Name);
					target.ClearAttributesQuietly();
					source.CopyAttributesTo(target);
				}
				foreach (Style2 source in value.GetStyleValues())
				{
					if (source.ParentStyle != null && m_styles.HasStyle(source.ParentStyle.Name))
						m_styles.GetStyle(source.Name).SetParent(m_styles.GetStyle(source.ParentStyle.Name), false);
				}
				m_styles.NotifyStyleChanged("styles loaded");
			}
		}

		#endregion

		#region iChartRect

		/// <summary>
		/// Gets the scale from the chart's own coordinates to the coordinates it is drawn in.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public SizeF DrawFactor
		{
			get { return m_drawFactor; }
		}

		#endregion

		#region rectangles

		/// <summary>
		/// Gets the rectangle of the chart header.
		/// </summary>
		[Browsable(false)]
		public baseChartTitle Header
		{
			get { return m_header; }
		}

		/// <summary>
		/// Gets the rectangle of the chart footer.
		/// </summary>
		[Browsable(false)]
		public baseChartTitle Footer
		{
			get { return m_footer; }
		}

		/// <summary>
		/// Gets the rectangle of the chart legend.
		/// </summary>
		[Browsable(false)]
		public baseChartLegend Legend
		{
			get { return m_legend; }
		}

		/// <summary>
		/// Gets the rectangle of the chart area.
		/// </summary>
		[Browsable(false)]
		public baseChartArea ChartArea
		{
			get { return m_chartarea; }
		}

		/// <summary>
		/// Gets the style of the whole chart.
		/// </summary>
		[Browsable(false)]
		public baseChartStyle Style
		{
			get { return m_ctrlStyle; }
		}

		#endregion

		#region control properties kept in the chart style

		/// <summary>
		/// Keeps the chart style's colours and font in step with the control's.
		/// </summary>
		protected override void OnBackColorChanged(EventArgs e)
		{
			base.OnBackColorChanged(e);
			if (m_ctrlStyle != null && m_ctrlStyle.BackColor != BackColor)
				m_ctrlStyle.BackColor = BackColor;
		}

		/// <summary>
		/// Keeps the chart style's text colour in step with the control's.
		/// </summary>
		protected override void OnForeColorChanged(EventArgs e)
		{
			base.OnForeColorChanged(e);
			if (m_ctrlStyle != null && m_ctrlStyle.ForeColor != ForeColor)
				m_ctrlStyle.ForeColor = ForeColor;
		}

		/// <summary>
		/// Keeps the chart style's font in step with the control's.
		/// </summary>
		protected override void OnFontChanged(EventArgs e)
		{
			base.OnFontChanged(e);
			if (m_ctrlStyle != null && !Font.Equals(m_ctrlStyle.Font))
				m_ctrlStyle.Font = Font;
		}

		internal void Style_Changed(object sender, StyleChangeEventArgs e)
		{
			IsLayoutChanged = true;
			Invalidate();
		}

		/// <summary>
		/// Gets or sets whether the chart is drawn with anti-aliasing.
		/// </summary>
		[DefaultValue(false), Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool UseAntiAlias
		{
			get { return m_useAntiAliasedText && m_useAntiAliasedGraphics; }
			set
			{
				m_useAntiAliasedText = m_useAntiAliasedGraphics = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets whether text is drawn with anti-aliasing.
		/// </summary>
		[DefaultValue(false)]
		public bool UseAntiAliasedText
		{
			get { return m_useAntiAliasedText; }
			set
			{
				m_useAntiAliasedText = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets whether lines and shapes are drawn with anti-aliasing.
		/// </summary>
		[DefaultValue(false)]
		public bool UseAntiAliasedGraphics
		{
			get { return m_useAntiAliasedGraphics; }
			set
			{
				m_useAntiAliasedGraphics = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets whether the chart is drawn in shades of grey.
		/// </summary>
		[DefaultValue(false)]
		public bool UseGrayscale
		{
			get { return m_useGrayscale; }
			set
			{
				m_useGrayscale = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The colour matrix that turns the drawing grey, or null in colour.
		/// </summary>
		internal ImageAttributes GrayscaleAttributes
		{
			get
			{
				if (!m_useGrayscale)
					return null;
				ColorMatrix m = new ColorMatrix(new float[][]
				{
					new float[] { 0.299f, 0.299f, 0.299f, 0, 0 },
					new float[] { 0.587f, 0.587f, 0.587f, 0, 0 },
					new float[] { 0.114f, 0.114f, 0.114f, 0, 0 },
					new float[] { 0, 0, 0, 1, 0 },
					new float[] { 0, 0, 0, 0, 1 },
				});
				ImageAttributes a = new ImageAttributes();
				a.SetColorMatrix(m);
				return a;
			}
		}

		#endregion

		#region ISupportInitialize and updates

		/// <summary>
		/// Holds the drawing off until <see cref="EndInit"/>.
		/// </summary>
		public virtual void BeginInit()
		{
			m_suspend++;
		}

		/// <summary>
		/// Ends the initialization started by <see cref="BeginInit"/> and draws the chart.
		/// </summary>
		public virtual void EndInit()
		{
			if (m_suspend > 0)
				m_suspend--;
			if (m_suspend == 0)
			{
				IsLayoutChanged = true;
				Invalidate();
			}
		}

		/// <summary>
		/// Holds the drawing off while several changes are made.
		/// </summary>
		internal void BeginUpdate()
		{
			m_suspend++;
		}

		/// <summary>
		/// Ends the changes started by <see cref="BeginUpdate"/> and draws the chart.
		/// </summary>
		internal void EndUpdate()
		{
			EndInit();
		}

		/// <summary>
		/// Holds the drawing off without repainting when the changes end.
		/// </summary>
		internal void BeginUpdateNoRepaint()
		{
			m_suspend++;
		}

		internal void EndUpdateNoRepaint()
		{
			if (m_suspend > 0)
				m_suspend--;
		}

		/// <summary>
		/// Holds the drawing off while the chart is rebuilt (loaded or reset).
		/// </summary>
		internal void InvalidateCanvas()
		{
			m_suspend++;
		}

		/// <summary>
		/// Ends the rebuild started by <see cref="InvalidateCanvas"/> and draws the chart anew.
		/// </summary>
		internal void RevalidateCanvas()
		{
			if (m_suspend > 0)
				m_suspend--;
			m_layoutDone = false;
			IsLayoutChanged = true;
			Invalidate();
		}

		/// <summary>
		/// Lays the chart out again and repaints it.
		/// </summary>
		internal void RedrawChart()
		{
			IsLayoutChanged = true;
			Invalidate();
		}

		/// <summary>
		/// The number of data series of the chart's groups.
		/// </summary>
		internal int CalculateSeriesAmount()
		{
			C1.Win.C1Chart.C1Chart chart = this as C1.Win.C1Chart.C1Chart;
			int n = 0;
			if (chart != null)
			{
				foreach (C1.Win.C1Chart.ChartGroup g in chart.ChartGroups.ChartGroupsCollection)
					n += g.ChartData.SeriesList.Count;
			}
			return n;
		}

		/// <summary>
		/// Makes the data binding read the column names of the data source again.
		/// </summary>
		internal void InvalidateColumnNames()
		{
			C1.Win.C1Chart.C1Chart chart = this as C1.Win.C1Chart.C1Chart;
			if (chart != null)
				chart.ReSetMemberPath();
			RedrawChart();
		}

		/// <summary>
		/// Takes the drawing surface for a user handler that draws while the chart draws.
		/// </summary>
		internal void CompleteRenderer()
		{
			_renderBorrow++;
		}

		#endregion

		#region drawing

		/// <summary>
		/// Paints the chart on the control.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle r = ClientRectangle;
			if (m_suspend > 0 || !repaint || r.Width <= 0 || r.Height <= 0)
			{
				needRepaint++;
				return;
			}
			needRepaint = 0;
			using (Bitmap buffer = new Bitmap(r.Width, r.Height))
			{
				using (Graphics g = Graphics.FromImage(buffer))
					Draw(g, r);
				ImageAttributes gray = GrayscaleAttributes;
				if (gray != null)
				{
					e.Graphics.DrawImage(buffer, r, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel, gray);
					gray.Dispose();
				}
				else
					e.Graphics.DrawImageUnscaled(buffer, 0, 0);
			}
			base.OnPaint(e);
		}

		/// <summary>
		/// The whole control is painted by <see cref="OnPaint"/>.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		/// <summary>
		/// Draws the chart into the given rectangle: the chart's background, then the header,
		/// footer and legend along the sides, and the chart area in the rest.
		/// </summary>
		public virtual void Draw(Graphics g, Rectangle r)
		{
			g.SmoothingMode = m_useAntiAliasedGraphics ? SmoothingMode.AntiAlias : SmoothingMode.Default;
			g.TextRenderingHint = m_useAntiAliasedText ? TextRenderingHint.AntiAlias : TextRenderingHint.SystemDefault;

			// the chart's own background and border, with the background image on it
			m_ctrlStyle.Draw(g, r, null, null);
			Image background = BackgroundImage;
			if (background != null)
			{
				if (BackgroundImageLayout == ImageLayout.Tile)
				{
					using (TextureBrush tb = new TextureBrush(background))
						g.FillRectangle(tb, r);
				}
				else
					g.DrawImage(background, r);
			}

			Rectangle rest = m_ctrlStyle.GetInnermostRect(r);
			LayoutRectangles(g, rest);

			if (m_chartarea != null && m_chartarea.Visible)
				m_chartarea.Draw(g, r);
			if (m_header != null && m_header.Visible)
				m_header.Draw(g, r);
			if (m_footer != null && m_footer.Visible)
				m_footer.Draw(g, r);
			if (m_legend != null && m_legend.Visible)
				m_legend.Draw(g, r);

			m_layoutDone = true;
			IsLayoutChanged = false;
			effectsChanged = false;
		}

		/// <summary>
		/// Places the titles and the legend along the sides of the rectangle and gives the chart
		/// area what is left.
		/// </summary>
		private void LayoutRectangles(Graphics g, Rectangle rest)
		{
			foreach (baseChartRect element in new baseChartRect[] { m_header, m_footer, m_legend })
			{
				if (element != null && element.Visible)
				{
					element.AutoPosition(g, rest);
					element.AdjustContainingRect(ref rest);
				}
			}
			if (m_chartarea != null)
				m_chartarea.AutoPosition(g, rest);
		}

		/// <summary>
		/// Occurs when the chart labels have been placed automatically and before they are laid
		/// out for drawing.
		/// </summary>
		public event EventHandler LayoutLabels;

		/// <summary>
		/// Raises the <see cref="LayoutLabels"/> event.
		/// </summary>
		protected virtual void OnLayoutLabels(EventArgs e)
		{
			if (LayoutLabels != null)
				LayoutLabels(this, e);
		}

		/// <summary>
		/// Draws a watermark text over the chart.
		/// </summary>
		internal void drawNagText(Graphics g, string text, Size size)
		{
			using (Font font = new Font(FontFamily.GenericSansSerif, 14f, FontStyle.Bold))
			using (SolidBrush brush = new SolidBrush(Color.FromArgb(96, Color.Gray)))
			using (StringFormat sf = new StringFormat())
			{
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				g.DrawString(text, font, brush, new RectangleF(0, 0, size.Width, size.Height), sf);
			}
		}

		/// <summary>
		/// The hit value of the topmost rectangle at the point (see <see cref="baseChartRect.HitTest"/>),
		/// 1 for the chart itself and 0 outside.
		/// </summary>
		internal virtual int getChartRegion(int x, int y)
		{
			foreach (baseChartRect element in new baseChartRect[] { m_legend, m_header, m_footer })
			{
				if (element != null)
				{
					int hit = element.HitTest(x, y);
					if (hit != 0)
						return hit;
				}
			}
			if (m_chartarea != null)
			{
				int hit = m_chartarea.HitTest(x, y);
				if (hit != 0)
					return hit;
			}
			return ClientRectangle.Contains(x, y) ? 1 : 0;
		}

		#endregion

		#region images

		private Size ImageSize(Size sz)
		{
			if (sz.Width <= 0 || sz.Height <= 0)
				sz = ClientSize;
			if (sz.Width <= 0 || sz.Height <= 0)
				sz = Size;
			return sz;
		}

		private void DrawImage(Graphics g, Rectangle bounds)
		{
			Draw(g, bounds);
		}

		private ControlImageExporter CreateExporter(Size sz)
		{
			ControlImageExporter exporter = new ControlImageExporter(this, ImageSize(sz));
			exporter.RenderAttributes = GrayscaleAttributes;
			return exporter;
		}

		/// <summary>
		/// Returns the chart as a metafile of the given size, or as a bitmap where metafiles
		/// cannot be recorded.
		/// </summary>
		internal Image GetImage(Size sz)
		{
			ControlImageExporter exporter = CreateExporter(sz);
			Image img = MetafilesReplay ? exporter.CreateImage(new ControlImageExporter.DrawDelegate(DrawImage)) : null;
			if (img == null)
				img = exporter.CreateImageWithFormat(new ControlImageExporter.DrawDelegate(DrawImage), ImageFormat.Png);
			return img;
		}

		static int s_metafilesReplay;

		/// <summary>
		/// Whether the graphics library draws recorded metafiles back (some do not record what is
		/// drawn into a metafile); found out once, by recording a filled square and drawing it.
		/// </summary>
		static bool MetafilesReplay
		{
			get
			{
				if (s_metafilesReplay == 0)
					s_metafilesReplay = ProbeMetafiles() ? 1 : -1;
				return s_metafilesReplay > 0;
			}
		}

		static bool ProbeMetafiles()
		{
			try
			{
				using (Bitmap reference = new Bitmap(8, 8))
				using (Graphics rg = Graphics.FromImage(reference))
				{
					IntPtr hdc = rg.GetHdc();
					Metafile meta;
					try
					{
						meta = new Metafile(hdc, new Rectangle(0, 0, 8, 8), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual);
					}
					finally
					{
						rg.ReleaseHdc(hdc);
					}
					using (meta)
					{
						using (Graphics mg = Graphics.FromImage(meta))
							mg.FillRectangle(Brushes.Black, 0, 0, 8, 8);
						using (Bitmap check = new Bitmap(8, 8))
						{
							using (Graphics cg = Graphics.FromImage(check))
							{
								cg.Clear(Color.White);
								cg.DrawImage(meta, 0, 0, 8, 8);
							}
							return check.GetPixel(4, 4).ToArgb() == Color.Black.ToArgb();
						}
					}
				}
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Returns the chart as a metafile of the control's size, or as a bitmap where metafiles
		/// cannot be recorded.
		/// </summary>
		internal Image GetImage()
		{
			return GetImage(Size.Empty);
		}

		/// <summary>
		/// Returns the chart as an image of the given format and size.
		/// </summary>
		internal Image GetImage(ImageFormat imgfmt, Size sz)
		{
			return CreateExporter(sz).CreateImageWithFormat(new ControlImageExporter.DrawDelegate(DrawImage), imgfmt);
		}

		/// <summary>
		/// Returns the chart as an image of the given format and the control's size.
		/// </summary>
		internal Image GetImage(ImageFormat imgfmt)
		{
			return GetImage(imgfmt, Size.Empty);
		}

		/// <summary>
		/// Returns the chart as a metafile of the given size and type.
		/// </summary>
		internal Metafile getMetafile(Size sz, EmfType emfType)
		{
			ControlImageExporter exporter = CreateExporter(sz);
			exporter.EmfFormat = emfType;
			return exporter.CreateImage(new ControlImageExporter.DrawDelegate(DrawImage)) as Metafile;
		}

		internal void saveImage(string fileName, ImageFormat imgfmt, Size sz)
		{
			CreateExporter(sz).SaveToFile(fileName, imgfmt, new ControlImageExporter.DrawDelegate(DrawImage));
		}

		internal void saveImage(string fileName, ImageFormat imgfmt)
		{
			saveImage(fileName, imgfmt, Size.Empty);
		}

		internal void saveImage(Stream stream, ImageFormat imgfmt, Size sz)
		{
			CreateExporter(sz).SaveToStream(stream, imgfmt, new ControlImageExporter.DrawDelegate(DrawImage));
		}

		internal void saveImage(Stream stream, ImageFormat imgfmt)
		{
			saveImage(stream, imgfmt, Size.Empty);
		}

		internal void saveImage(ref byte[] bytes, ImageFormat imgfmt, Size sz)
		{
			CreateExporter(sz).SaveToBytes(ref bytes, imgfmt, new ControlImageExporter.DrawDelegate(DrawImage));
		}

		internal void saveImage(ref byte[] bytes, ImageFormat imgfmt)
		{
			saveImage(ref bytes, imgfmt, Size.Empty);
		}

		/// <summary>
		/// Puts the chart on the clipboard as an image of the given format and size.
		/// </summary>
		internal void saveImage(ImageFormat imgfmt, Size sz)
		{
			Image img = GetImage(imgfmt, sz);
			if (img != null)
				Clipboard.SetImage(img);
		}

		internal void saveImage(ImageFormat imgfmt)
		{
			saveImage(imgfmt, Size.Empty);
		}

		#endregion

		#region printing

		private PrintManager Printer
		{
			get
			{
				if (m_printManager == null)
					m_printManager = new PrintManager(this, new PrintManager.PrintDrawDelegate(DrawPrintPage));
				m_printManager.Attributes = GrayscaleAttributes;
				return m_printManager;
			}
		}

		private void DrawPrintPage(Graphics g, Rectangle bounds, SizeF scale)
		{
			SizeF old = m_drawFactor;
			m_drawFactor = scale.IsEmpty ? new SizeF(1f, 1f) : scale;
			try
			{
				Draw(g, bounds);
			}
			finally
			{
				m_drawFactor = old;
			}
		}

		internal void PrintChart(PrintScaleMode scaling, Rectangle r, PageSettings ps, bool bitmap)
		{
			Printer.Print(scaling, r, ps, bitmap);
		}

		internal void PrintChart(PrintScaleMode scaling, Rectangle r, PageSettings ps)
		{
			Printer.Print(scaling, r, ps);
		}

		internal void PrintChart(PrintScaleMode scaling, Rectangle r)
		{
			Printer.Print(scaling, r);
		}

		internal void PrintChart(PrintScaleMode scaling)
		{
			Printer.Print(scaling);
		}

		/// <summary>
		/// Prints the chart.
		/// </summary>
		public virtual void PrintChart()
		{
			Printer.Print();
		}

		/// <summary>
		/// Gets or sets whether a print dialog is shown before printing.
		/// </summary>
		[DefaultValue(true)]
		public virtual bool PrintDialogUsage
		{
			get { return Printer.UsePrintDialog; }
			set { Printer.UsePrintDialog = value; }
		}

		/// <summary>
		/// Shows the page setup dialog.
		/// </summary>
		public virtual void PageSetup()
		{
			Printer.ShowPageSetup();
		}

		/// <summary>
		/// Shows the printer dialog.
		/// </summary>
		public virtual void PrintSetup()
		{
			Printer.ShowPrintDialog();
		}

		#endregion

		#region serialization

		/// <summary>
		/// Saves the chart as XML.
		/// </summary>
		public virtual string SaveChartToString()
		{
			return chart2DPropBag != null ? chart2DPropBag.ToXml() : string.Empty;
		}

		/// <summary>
		/// Loads the chart from XML written by <see cref="SaveChartToString"/>.
		/// </summary>
		public virtual void LoadChartFromString(string str)
		{
			if (chart2DPropBag != null)
				chart2DPropBag.LoadFromXml(str);
		}

		/// <summary>
		/// Gets or sets the whole chart as XML; the designer keeps the chart's settings in it.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public string PropBag
		{
			get { return SaveChartToString(); }
			set
			{
				if (value != null && value.Length > 0)
					LoadChartFromString(value);
			}
		}

		/// <summary>
		/// Gets the version of the chart that saves it.
		/// </summary>
		[Browsable(false)]
		public string Version
		{
			get { return GetAssemblyVersionString(); }
		}

		internal string GetAssemblyVersionString()
		{
			return typeof(baseChart).Assembly.GetName().Version.ToString();
		}

		internal string GetAssemblyFileVersionString()
		{
			object[] attrs = typeof(baseChart).Assembly.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false);
			if (attrs.Length > 0)
				return ((AssemblyFileVersionAttribute)attrs[0]).Version;
			return GetAssemblyVersionString();
		}

		#endregion

		#region accessibility

		/// <summary>
		/// Provides accessibility for the chart control.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public class baseChartAccessibleObject : Control.ControlAccessibleObject
		{
			/// <summary>
			/// Initializes a new instance for the given chart.
			/// </summary>
			public baseChartAccessibleObject(baseChart chart) : base(chart)
			{
			}
		}

		/// <summary>
		/// Provides accessibility for a rectangle of the chart.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public class baseChartRectAccessibleObject : AccessibleObject
		{
			private string m_name;
			private baseChartRect m_rect;
			private baseChart m_chart;
			private AccessibleObject m_parent;

			/// <summary>
			/// Initializes a new instance for a rectangle of the chart.
			/// </summary>
			public baseChartRectAccessibleObject(string name, baseChartRect rect, baseChart chart)
				: this(name, rect, chart, null)
			{
			}

			/// <summary>
			/// Initializes a new instance for a rectangle of the chart with the given parent.
			/// </summary>
			public baseChartRectAccessibleObject(string name, baseChartRect rect, baseChart chart, AccessibleObject parent)
			{
				m_name = name;
				m_rect = rect;
				m_chart = chart;
				m_parent = parent;
			}

			/// <summary>Gets the name of the rectangle.</summary>
			public override string Name
			{
				get { return m_name; }
				set { m_name = value; }
			}

			/// <summary>Gets the text of the rectangle.</summary>
			public override string Value
			{
				get { return m_rect != null ? m_rect.Text : string.Empty; }
				set { }
			}

			/// <summary>Gets the screen bounds of the rectangle.</summary>
			public override Rectangle Bounds
			{
				get
				{
					if (m_rect == null || m_chart == null || !m_chart.IsHandleCreated)
						return Rectangle.Empty;
					return m_chart.RectangleToScreen(m_rect.Bounds);
				}
			}

			/// <summary>Gets the role of the rectangle.</summary>
			public override AccessibleRole Role
			{
				get { return AccessibleRole.Grouping; }
			}

			/// <summary>Gets the parent accessible object.</summary>
			public override AccessibleObject Parent
			{
				get
				{
					if (m_parent != null)
						return m_parent;
					return m_chart != null ? m_chart.AccessibilityObject : null;
				}
			}
		}

		#endregion
	}
}
