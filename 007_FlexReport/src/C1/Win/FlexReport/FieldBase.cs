using System;
using System.ComponentModel;
using System.Drawing;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Document.Util;
using C1.Win.FlexReport.Design;
using C1.Win.Interop;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Base of the report fields. A field has a designed position in a sub-section of a section, sizes itself to its
	/// content, and builds the layout item and render objects that show it on a page.
	/// </summary>
	/// <remarks>
	/// A run goes through these steps: CreateStyleObserver (start of the run), then for each instance of the
	/// section ProcessCaptions, ApplyAutoSize, CreateRenderInfo and IterInit, and ReleaseStyleObserver at the end.
	/// </remarks>
	public abstract class FieldBase : VisualReportObject
	{
		#region Fields

		private const bool DefaultVisible = true;

		private BraneLia report;
		internal SectionTypeEnum _section = SectionTypeEnum.Detail;
		internal int _subSectionIndex;
		internal int index;
		internal int flags;
		private double left, top, width, height;
		private int zOrder;
		private bool visible = DefaultVisible;
		private AnchorEnum anchor;
		private AutoSizeBehavior autoWidth, autoHeight;
		private SplitBehavior splitVertBehavior, splitHorzBehavior;
		private double marginLeft, marginTop, marginRight, marginBottom;
		private bool? rightToLeft;

		/// <summary>
		/// Position and size the field takes in the current instance of its section, after auto-sizing and the moves
		/// of the fields above and left of it.
		/// </summary>
		internal Rect rdr_ActualPos;

		/// <summary>
		/// The render style the field's render objects share while a report runs.
		/// </summary>
		internal StyleBinder StyleCache;

		#endregion

		#region Flags

		internal bool GetFlag(int flag)
		{
			return C1.Win.Document.Utils.GetFlag(flags, flag);
		}

		internal void SetFlag(int flag, bool value)
		{
			C1.Win.Document.Utils.SetFlag(ref flags, flag, value);
		}

		#endregion

		#region Object model

		/// <summary>
		/// Gets or sets the report that contains the field.
		/// </summary>
		public override BraneLia ParentReport
		{
			get { return report; }
			[EditorBrowsable(EditorBrowsableState.Never)]
			set { report = value; }
		}

		/// <summary>
		/// Gets or sets the section that contains the field.
		/// </summary>
		[C1Category("Layout")]
		[C1Description("FieldBase.Section", "The section that contains the field.")]
		public SectionTypeEnum Section
		{
			get { return _section; }
			set
			{
				if (_section == value)
					return;
				_section = value;
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Gets or sets the index of the sub-section that contains the field.
		/// </summary>
		[Browsable(false)]
		[DefaultValue(0)]
		public int SubSectionIndex
		{
			get { return _subSectionIndex; }
			set
			{
				if (_subSectionIndex == value)
					return;
				_subSectionIndex = value;
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Gets or sets the position of the field in the report's sorted field list.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public int SortIndex
		{
			get { return index; }
			set { index = value; }
		}

		[C1Category("Layout")]
		[C1Description("FieldBase.Left", "The position of the left edge of the field.")]
		[TypeConverter(typeof(PageUnitConverter))]
		public double Left
		{
			get { return left; }
			set { if (left != value) { left = value; OnPropertyChanged(); } }
		}

		[C1Category("Layout")]
		[C1Description("FieldBase.Top", "The position of the top edge of the field.")]
		[TypeConverter(typeof(PageUnitConverter))]
		public double Top
		{
			get { return top; }
			set { if (top != value) { top = value; OnPropertyChanged(); } }
		}

		[C1Category("Layout")]
		[C1Description("FieldBase.Width", "The width of the field.")]
		[TypeConverter(typeof(PageUnitConverter))]
		public double Width
		{
			get { return width; }
			set { if (width != value) { width = value; InvalidateLayout(); OnPropertyChanged(); } }
		}

		[C1Category("Layout")]
		[C1Description("FieldBase.Height", "The height of the field.")]
		[TypeConverter(typeof(PageUnitConverter))]
		public double Height
		{
			get { return height; }
			set { if (height != value) { height = value; InvalidateLayout(); OnPropertyChanged(); } }
		}

		[Browsable(false)]
		public double Right => left + width;

		[Browsable(false)]
		public double Bottom => top + height;

		/// <summary>
		/// Gets or sets the designed bounds of the field.
		/// </summary>
		[Browsable(false)]
		public Rect Bounds
		{
			get { return new Rect(left, top, width, height); }
			set
			{
				left = value.X;
				top = value.Y;
				width = value.Width;
				height = value.Height;
				InvalidateLayout();
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Gets or sets the z-order of the field; fields with a higher value are drawn over the others.
		/// </summary>
		[DefaultValue(0)]
		[C1Category("Layout")]
		[C1Description("FieldBase.ZOrder", "The z-order of the field.")]
		public int ZOrder
		{
			get { return zOrder; }
			set { if (zOrder != value) { zOrder = value; OnPropertyChanged(); } }
		}

		[DefaultValue(DefaultVisible)]
		[C1Category("Behavior")]
		[C1Description("FieldBase.Visible", "Specifies whether the field is rendered.")]
		public bool Visible
		{
			get { return visible; }
			set { if (visible != value) { visible = value; OnPropertyChanged(); } }
		}

		[DefaultValue(AnchorEnum.Top)]
		[C1Category("Layout")]
		[C1Description("FieldBase.Anchor", "How the field follows the bottom of its section when the section grows.")]
		public AnchorEnum Anchor
		{
			get { return anchor; }
			set { if (anchor != value) { anchor = value; OnPropertyChanged(); } }
		}

		[DefaultValue(AutoSizeBehavior.None)]
		[C1Category("Layout")]
		[C1Description("FieldBase.AutoWidth", "How the width of the field follows its content.")]
		public AutoSizeBehavior AutoWidth
		{
			get { return autoWidth; }
			set { if (autoWidth != value) { autoWidth = value; InvalidateCachedRenderObjects(); OnPropertyChanged(); } }
		}

		[DefaultValue(AutoSizeBehavior.None)]
		[C1Category("Layout")]
		[C1Description("FieldBase.AutoHeight", "How the height of the field follows its content.")]
		public AutoSizeBehavior AutoHeight
		{
			get { return autoHeight; }
			set { if (autoHeight != value) { autoHeight = value; InvalidateCachedRenderObjects(); OnPropertyChanged(); } }
		}

		/// <summary>
		/// Gets or sets a value indicating whether the height of the field can grow with its content.
		/// </summary>
		[Browsable(false)]
		public bool CanGrow
		{
			get { return (AutoHeight & AutoSizeBehavior.CanGrow) != 0; }
			set { AutoHeight = value ? AutoHeight | AutoSizeBehavior.CanGrow : AutoHeight & ~AutoSizeBehavior.CanGrow; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether the height of the field can shrink with its content.
		/// </summary>
		[Browsable(false)]
		public bool CanShrink
		{
			get { return (AutoHeight & AutoSizeBehavior.CanShrink) != 0; }
			set { AutoHeight = value ? AutoHeight | AutoSizeBehavior.CanShrink : AutoHeight & ~AutoSizeBehavior.CanShrink; }
		}

		/// <summary>
		/// True when the width follows the content.
		/// </summary>
		internal bool ActualAutoWidth => (autoWidth & AutoSizeBehavior.GrowAndShrink) != 0;

		/// <summary>
		/// True when the height follows the content.
		/// </summary>
		internal bool ActualAutoHeight => (autoHeight & AutoSizeBehavior.GrowAndShrink) != 0;

		/// <summary>
		/// Gets or sets how the field behaves when it is split down the page.
		/// </summary>
		[DefaultValue(SplitBehavior.Never)]
		[C1Category("Behavior")]
		[C1Description("FieldBase.SplitVertBehavior", "How the field behaves when it does not fit in the height left on a page.")]
		public SplitBehavior SplitVertBehavior
		{
			get { return splitVertBehavior; }
			set { if (splitVertBehavior != value) { splitVertBehavior = value; OnPropertyChanged(); } }
		}

		/// <summary>
		/// Gets or sets how the field behaves when it is split across pages.
		/// </summary>
		[DefaultValue(SplitBehavior.Never)]
		[C1Category("Behavior")]
		[C1Description("FieldBase.SplitHorzBehavior", "How the field behaves when it does not fit in the width of a page.")]
		public SplitBehavior SplitHorzBehavior
		{
			get { return splitHorzBehavior; }
			set { if (splitHorzBehavior != value) { splitHorzBehavior = value; OnPropertyChanged(); } }
		}

		[DefaultValue(0d)]
		[C1Category("Layout")]
		public double MarginLeft
		{
			get { return marginLeft; }
			set { if (marginLeft != value) { marginLeft = value; InvalidateCachedRenderObjects(); OnPropertyChanged(); } }
		}

		[DefaultValue(0d)]
		[C1Category("Layout")]
		public double MarginTop
		{
			get { return marginTop; }
			set { if (marginTop != value) { marginTop = value; InvalidateCachedRenderObjects(); OnPropertyChanged(); } }
		}

		[DefaultValue(0d)]
		[C1Category("Layout")]
		public double MarginRight
		{
			get { return marginRight; }
			set { if (marginRight != value) { marginRight = value; InvalidateCachedRenderObjects(); OnPropertyChanged(); } }
		}

		[DefaultValue(0d)]
		[C1Category("Layout")]
		public double MarginBottom
		{
			get { return marginBottom; }
			set { if (marginBottom != value) { marginBottom = value; InvalidateCachedRenderObjects(); OnPropertyChanged(); } }
		}

		/// <summary>
		/// Gets or sets whether the field draws right to left; null takes the report's setting.
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Appearance")]
		public bool? RightToLeft
		{
			get { return rightToLeft; }
			set { if (rightToLeft != value) { rightToLeft = value; InvalidateCachedRenderObjects(); OnPropertyChanged(); } }
		}

		internal bool ActualRightToLeft => rightToLeft ?? (ParentReport != null && ParentReport.ActualRightToLeft);

		/// <summary>
		/// The bounds the field takes in the current instance of its section.
		/// </summary>
		internal Rect RenderBounds => rdr_ActualPos;

		internal double LayoutWidth => rdr_ActualPos.Width;

		internal double LayoutHeight => rdr_ActualPos.Height;

		/// <summary>
		/// Half the border and the margin on each side.
		/// </summary>
		internal Thickness GetInsets()
		{
			Border b = Border;
			return new Thickness(b.Left.ActualWidth / 2 + marginLeft, b.Top.ActualWidth / 2 + marginTop,
				b.Right.ActualWidth / 2 + marginRight, b.Bottom.ActualWidth / 2 + marginBottom);
		}

		internal double GetContentWidth()
		{
			Thickness t = GetInsets();
			return Math.Max(0, LayoutWidth - t.Left - t.Right);
		}

		internal double GetContentHeight()
		{
			Thickness t = GetInsets();
			return Math.Max(0, LayoutHeight - t.Top - t.Bottom);
		}

		#endregion

		#region Virtual members of the field kinds

		/// <summary>
		/// Builds the layout item and render objects of the field in a sub-section.
		/// </summary>
		internal abstract FieldLayoutItem CreateRenderObject(SubSectionLayout section);

		/// <summary>
		/// Brings the render objects of a layout item up to date with the field.
		/// </summary>
		internal virtual void UpdateRenderObject(FieldLayoutItem item)
		{
		}

		/// <summary>
		/// Attaches the field's render style to the item, building it when the cache was cleared.
		/// </summary>
		internal virtual void ApplyRenderStyle(FieldLayoutItem item)
		{
			UpdateRenderObject(item);
		}

		/// <summary>
		/// The height the content needs at the given width.
		/// </summary>
		internal virtual double GetHeightForWidth(double width)
		{
			return height;
		}

		/// <summary>
		/// The width the content needs at the given height.
		/// </summary>
		internal virtual double GetWidthForHeight(double height)
		{
			return width;
		}

		/// <summary>
		/// The size of the content with no constraint.
		/// </summary>
		internal virtual void GetAutoSize(out double width, out double height)
		{
			width = this.width;
			height = this.height;
		}

		/// <summary>
		/// How the field splits down and across the page.
		/// </summary>
		internal virtual SplitBehavior GetSplitBefore()
		{
			return SplitVertBehavior;
		}

		internal virtual SplitBehavior GetSplitAfter()
		{
			return SplitHorzBehavior;
		}

		/// <summary>
		/// Called when the field has been added to a report.
		/// </summary>
		internal virtual void OnInitialize()
		{
		}

		/// <summary>
		/// Called at the start of a run.
		/// </summary>
		internal virtual void OnBeginRun()
		{
		}

		/// <summary>
		/// Called at the end of a run.
		/// </summary>
		internal virtual void OnEndRun()
		{
		}

		/// <summary>
		/// Called at the start of a run, after OnBeginRun, to refresh what the field keeps for layout.
		/// </summary>
		internal virtual void RefreshLayoutCache()
		{
		}

		/// <summary>
		/// Drops what the field keeps for layout, after a change of a property.
		/// </summary>
		internal virtual void ClearLayoutCache()
		{
		}

		/// <summary>
		/// Drops the cached render style, after a change of size or font.
		/// </summary>
		internal virtual void InvalidateLayout()
		{
			StyleCache?.NullRelevantStyle();
		}

		/// <summary>
		/// Called before each instance of the section, so script values are evaluated for the current record.
		/// </summary>
		internal virtual void ResetScriptValues()
		{
		}

		/// <summary>
		/// Evaluates the value of the field again (for the fields that keep one).
		/// </summary>
		internal virtual void ResetValue()
		{
		}

		/// <summary>
		/// Restarts a running sum at the start of a group.
		/// </summary>
		internal virtual void ResetRunningSum()
		{
		}

		internal virtual object GetRenderValue()
		{
			return null;
		}

		internal virtual void SetRenderValue(object value)
		{
		}

		/// <summary>
		/// Sets the common members of a render style: background, border, margins and direction.
		/// </summary>
		internal virtual void ApplyStyle(RenderStateBase state)
		{
			state.Background = Background;
			state.Border = Border;
			state.MarginLeft = marginLeft;
			state.MarginTop = marginTop;
			state.MarginRight = marginRight;
			state.MarginBottom = marginBottom;
			state.ActualRightToLeft = ActualRightToLeft;
		}

		/// <summary>
		/// Drops the cached style and layout after a change of a property.
		/// </summary>
		internal void InvalidateCachedRenderObjects()
		{
			StyleCache?.NullRelevantStyle();
			ClearLayoutCache();
		}

		internal override void NotifyStyleChanged()
		{
			base.NotifyStyleChanged();
			StyleCache?.NullRelevantStyle();
		}

		#endregion

		#region Run

		internal override void CreateStyleObserver()
		{
			base.CreateStyleObserver();
			StyleCache = new StyleBinder(ParentReport.InternalDocument.Style.Children);
			OnBeginRun();
			RefreshLayoutCache();
		}

		internal override void ReleaseStyleObserver()
		{
			base.ReleaseStyleObserver();
			StyleCache = null;
			OnEndRun();
		}

		/// <summary>
		/// Prepares the field for a new instance of its section.
		/// </summary>
		internal void ProcessCaptions()
		{
			OutlineLabel.MarkStale();
			Bookmark.MarkStale();
			ResetScriptValues();
		}

		/// <summary>
		/// Sizes the field in the current instance of its section: a side that can grow or shrink takes the size its
		/// content needs, within what the flags allow.
		/// </summary>
		internal void ApplyAutoSize()
		{
			double w = width, h = height;
			bool autoW = ActualAutoWidth, autoH = ActualAutoHeight;
			if (autoW || autoH)
			{
				Thickness t = GetInsets();
				double insetW = t.Left + t.Right, insetH = t.Top + t.Bottom;
				double cw, ch;
				if (autoW && autoH)
				{
					GetAutoSize(out cw, out ch);
				}
				else if (autoH)
				{
					cw = Math.Max(0, width - insetW);
					ch = GetHeightForWidth(cw);
				}
				else
				{
					ch = Math.Max(0, height - insetH);
					cw = GetWidthForHeight(ch);
				}
				if (autoW)
					w = Fit(width, cw + insetW, autoWidth);
				if (autoH)
					h = Fit(height, ch + insetH, autoHeight);
			}
			rdr_ActualPos.Width = w;
			rdr_ActualPos.Height = h;
		}

		private static double Fit(double designed, double needed, AutoSizeBehavior behavior)
		{
			switch (behavior)
			{
				case AutoSizeBehavior.CanGrow:
					return Math.Max(designed, needed);
				case AutoSizeBehavior.CanShrink:
					return Math.Min(designed, needed);
				case AutoSizeBehavior.GrowAndShrink:
					return needed;
				default:
					return designed;
			}
		}

		/// <summary>
		/// Builds the layout item of the field in a sub-section, placed at its rendered bounds.
		/// </summary>
		internal FieldLayoutItem CreateRenderInfo(SubSectionLayout section)
		{
			FieldLayoutItem item = CreateRenderObject(section);
			item.Bounds = rdr_ActualPos;
			item.SetBorderThickness(Border);
			item.Anchor = anchor;
			SubSection ss = section.Source;
			item.StartX = 0;
			item.StartY = ss != null ? ss.Height - Bottom : 0;
			item.Render.BordersSplitVertMode = BordersSplitVertMode;
			item.Render.BordersSplitHorzMode = BordersSplitHorzMode;
			string bookmark = Bookmark.Value;
			if (!string.IsNullOrEmpty(bookmark))
				item.Render.Bookmark = bookmark;
			item.Page = NestedElement.Create(OutlineLabel, Name, OutlineParent);
			return item;
		}

		/// <summary>
		/// Attaches the render style of the field to a placed layout item.
		/// </summary>
		internal void IterInit(FieldLayoutItem item)
		{
			ApplyRenderStyle(item);
		}

		#endregion

		#region Text measurement helpers

		/// <summary>
		/// The text format of a font holder: its font, or the report's font when the holder has none.
		/// </summary>
		internal static C1TextFormat GetTextFormat(BraneLia report, FontHolder font, Color? foreColor)
		{
			Font f = font?.Font ?? report?.Font?.Font ?? FontHolder.DefaultFont;
			return new C1TextFormat(f, foreColor ?? Color.Black);
		}

		internal C1TextFormat GetTextFormat(FontHolder font)
		{
			return GetTextFormat(ParentReport, font, null);
		}

		/// <summary>
		/// The size of a barcode: its symbol width, and a bar height that defaults to three quarters of an inch
		/// (and to the width for two-dimensional codes). A given width or height is kept.
		/// </summary>
		internal static void MeasureBarCodeSize(string text, BarCodeEnum barCode, IC1TextFormat format, BarcodeOptions options,
			double? width, double? height, out double resultWidth, out double resultHeight)
		{
			double module = options != null && options.SizeOptions.ModuleSize > 0 ? options.SizeOptions.ModuleSize : 15;
			int modules = BarCodeMeasure.GetModuleCount(barCode, text, out bool twoD);
			double w = modules * module;
			double h = twoD ? w : (options != null && options.SizeOptions.BarHeight > 0 ? options.SizeOptions.BarHeight : 1080);
			resultWidth = width ?? w;
			resultHeight = height ?? h;
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Property table of the members every field saves.
		/// </summary>
		internal class PropertyTableBase<T> : VisualObjectPropertyRegistry<T> where T : FieldBase
		{
			public PropertyTableBase()
			{
				RegisterProp("Section", (w, o) => w.WriteEnum("Section", o._section, SectionTypeEnum.Detail), (r, o) => o._section = r.ReadEnum<SectionTypeEnum>());
				RegisterProp("SubSectionIndex", (w, o) => w.WriteInt("SubSectionIndex", o._subSectionIndex, 0), (r, o) => o._subSectionIndex = r.ReadInt());
				RegisterProp("Left", (w, o) => w.WriteDouble("Left", o.left, 0), (r, o) => o.left = r.ReadDouble());
				RegisterProp("Top", (w, o) => w.WriteDouble("Top", o.top, 0), (r, o) => o.top = r.ReadDouble());
				RegisterProp("Width", (w, o) => w.WriteDouble("Width", o.width, 0), (r, o) => o.width = r.ReadDouble());
				RegisterProp("Height", (w, o) => w.WriteDouble("Height", o.height, 0), (r, o) => o.height = r.ReadDouble());
				RegisterProp("ZOrder", (w, o) => w.WriteInt("ZOrder", o.zOrder, 0), (r, o) => o.zOrder = r.ReadInt());
				RegisterProp("Visible", (w, o) => w.WriteBool("Visible", o.visible, DefaultVisible), (r, o) => o.visible = r.ReadBool());
				RegisterProp("Anchor", (w, o) => w.WriteEnum("Anchor", o.anchor, AnchorEnum.Top), (r, o) => o.anchor = r.ReadEnum<AnchorEnum>());
				RegisterProp("AutoWidth", (w, o) => w.WriteEnum("AutoWidth", o.autoWidth, AutoSizeBehavior.None), (r, o) => o.autoWidth = r.ReadEnum<AutoSizeBehavior>());
				RegisterProp("AutoHeight", (w, o) => w.WriteEnum("AutoHeight", o.autoHeight, AutoSizeBehavior.None), (r, o) => o.autoHeight = r.ReadEnum<AutoSizeBehavior>());
				RegisterProp("SplitVertBehavior", (w, o) => w.WriteEnum("SplitVertBehavior", o.splitVertBehavior, SplitBehavior.Never), (r, o) => o.splitVertBehavior = r.ReadEnum<SplitBehavior>());
				RegisterProp("SplitHorzBehavior", (w, o) => w.WriteEnum("SplitHorzBehavior", o.splitHorzBehavior, SplitBehavior.Never), (r, o) => o.splitHorzBehavior = r.ReadEnum<SplitBehavior>());
				RegisterProp("MarginLeft", (w, o) => w.WriteDouble("MarginLeft", o.marginLeft, 0), (r, o) => o.marginLeft = r.ReadDouble());
				RegisterProp("MarginTop", (w, o) => w.WriteDouble("MarginTop", o.marginTop, 0), (r, o) => o.marginTop = r.ReadDouble());
				RegisterProp("MarginRight", (w, o) => w.WriteDouble("MarginRight", o.marginRight, 0), (r, o) => o.marginRight = r.ReadDouble());
				RegisterProp("MarginBottom", (w, o) => w.WriteDouble("MarginBottom", o.marginBottom, 0), (r, o) => o.marginBottom = r.ReadDouble());
				RegisterProp("RightToLeft", (w, o) => w.WriteNullableBool("RightToLeft", o.rightToLeft), (r, o) => o.rightToLeft = r.ReadNullableBool());
			}
		}

		/// <summary>
		/// Copies the common members of another field.
		/// </summary>
		public override void AssignFrom(ReportObject source, bool assignName)
		{
			base.AssignFrom(source, assignName);
			FieldBase f = source as FieldBase;
			if (f == null)
				return;
			_section = f._section;
			_subSectionIndex = f._subSectionIndex;
			left = f.left;
			top = f.top;
			width = f.width;
			height = f.height;
			zOrder = f.zOrder;
			visible = f.visible;
			anchor = f.anchor;
			autoWidth = f.autoWidth;
			autoHeight = f.autoHeight;
			splitVertBehavior = f.splitVertBehavior;
			splitHorzBehavior = f.splitHorzBehavior;
			marginLeft = f.marginLeft;
			marginTop = f.marginTop;
			marginRight = f.marginRight;
			marginBottom = f.marginBottom;
			rightToLeft = f.rightToLeft;
		}

		/// <summary>
		/// Reads the common members from the older XML format.
		/// </summary>
		internal override void ReadLegacyXml(XmlNodeWrapperBase node)
		{
			base.ReadLegacyXml(node);
			_section = (SectionTypeEnum)Legacy.Utils.ReadInt(node, "Section", (int)_section);
			left = Legacy.Utils.ReadDouble(node, "Left", left);
			top = Legacy.Utils.ReadDouble(node, "Top", top);
			width = Legacy.Utils.ReadDouble(node, "Width", width);
			height = Legacy.Utils.ReadDouble(node, "Height", height);
			visible = Legacy.Utils.ReadBool(node, "Visible", visible);
			autoHeight = Legacy.Utils.ReadAutoHeight(node, autoHeight);
			BackColor = Legacy.Utils.ReadColor(node, "BackColor", BackColor);
			int borderStyle = Legacy.Utils.ReadInt(node, "BorderStyle", 0);
			if (borderStyle != 0)
			{
				double lineWidth = Legacy.Utils.ReadDouble(node, "LineWidth", 1);
				Color borderColor = Legacy.Utils.ReadColor(node, "BorderColor", C1Colors.Black);
				Border.Width = lineWidth * 15;
				Border.Color = borderColor;
				Border.Style = borderStyle == (int)BorderStyleEnum.Dash ? C1.Win.Document.DashStyle.Dash
					: borderStyle == (int)BorderStyleEnum.Dot ? C1.Win.Document.DashStyle.Dot : C1.Win.Document.DashStyle.Solid;
			}
		}

		#endregion

		#region Render state

		/// <summary>
		/// The members of a render style every field kind shares. Equal states share one document style.
		/// </summary>
		internal class RenderStateBase : StyleApplier
		{
			public C1Brush Background;
			public Border Border;
			public double MarginLeft;
			public double MarginTop;
			public double MarginRight;
			public double MarginBottom;
			public bool ActualRightToLeft;

			public override void SetAttributesInto(Style style)
			{
				if (Background is C1SolidBrush solid)
					style.BackColor = solid.Color;
				else if (Background != null)
					style.Brush = (C1Brush)Background.Clone();
				if (Border != null)
					style.Borders = (Border)Border.Clone();
				style.Padding = new Thickness(MarginLeft, MarginTop, MarginRight, MarginBottom);
				style.RightToLeft = ActualRightToLeft;
			}

			public override bool Equals(object obj)
			{
				RenderStateBase other = obj as RenderStateBase;
				return other != null
					&& VisualPrimitive.Compare(Background, other.Background)
					&& VisualPrimitive.Compare(Border, other.Border)
					&& MarginLeft == other.MarginLeft && MarginTop == other.MarginTop
					&& MarginRight == other.MarginRight && MarginBottom == other.MarginBottom
					&& ActualRightToLeft == other.ActualRightToLeft;
			}

			public override int GetHashCode()
			{
				return (Background?.GetHashCodeInt() ?? 0) ^ (Border?.GetHashCodeInt() ?? 0) ^ MarginLeft.GetHashCode() ^ MarginTop.GetHashCode() ^ (ActualRightToLeft ? 1 : 0);
			}
		}

		#endregion
	}
}
