/*
 * Measures and draws a chart legend with one entry per series, each entry an image slot followed
 * by a label. Entries are laid out in columns (vertical) or rows (horizontal), and in the flow
 * modes they wrap by each label's own size. The measuring methods write layout counts and sizes
 * into the shared m_ fields, and later measurements and the Draw methods read them, so width and
 * height should be measured together through GetContentSize before drawing. Draw only remeasures
 * while the row height or column width is still zero. Series labels come from GetSeriesInfo, which
 * each pass clears first and drawing stores back, and each drawn entry's rectangle is passed to
 * SetSeriesRect.
 */
using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;
using C1.Util;
using C1.Util.Styles;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// Legend for various charts.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class baseChartLegend : baseChartRect
	{
		/// <summary>
		/// Source of series labels; ClearSeriesInfo empties it at the start of every measure or
		/// draw pass, and the draw methods reassign it at their end.
		/// </summary>
		protected internal IChartSeriesInfo m_seriesInfo;
		/// <summary>
		/// Number of entry columns in vertical layout, computed by GetContentWidthVert.
		/// </summary>
		protected internal int m_col = 1;
		/// <summary>
		/// Width of one entry (widest label plus m_imageWidth); after horizontal-flow measuring it
		/// holds the widest wrapped row instead.
		/// </summary>
		protected internal int m_colw;
		/// <summary>
		/// Header height (base content plus the title line) from GetContentHeightVert; column math
		/// subtracts it from the available height.
		/// </summary>
		protected internal int m_hh;
		protected internal int m_row = 1;
		/// <summary>
		/// Entries per column in vertical layout; draw wraps to the next column after this many.
		/// </summary>
		protected internal int m_colser;
		protected internal int m_imageWidth;
		/// <summary>
		/// Height of one entry row; after vertical-flow measuring it holds the tallest column's
		/// total height instead, which GetContentHeightVert adds as is.
		/// </summary>
		protected internal int m_rowh;
		/// <summary>
		/// Entries per row in horizontal layout; zero means no limit when drawing.
		/// </summary>
		protected internal int m_rowser;
		/// <summary>
		/// Width taken by the style's frame (outer width minus innermost width), subtracted before
		/// dividing the width into entries.
		/// </summary>
		protected internal int m_dx;

		/// <summary>
		/// Applies only to horizontal drawing; vertical drawing always centres labels vertically.
		/// </summary>
		internal AlignVertEnum labelVertAlign = AlignVertEnum.Center;

		#region Constructor
		public baseChartLegend(baseChartStyle c1Style, iChartRect ctrl)
			: base(c1Style, ctrl)
		{
			// Turns off the Wrap attribute so each label is measured and drawn on one line.
			if (c1Style != null)
				m_ChartStyle.GetChartStyle().SetAttribute(StyleAttributesEnum.Wrap, false);

			// An east compass also makes a zero orientation resolve to Vertical in
			// GetEffectiveOrientation.
			m_compass = CompassEnum.East;
			HitValue = 4;
			if (m_ChartStyle != null)
				m_ChartStyle.setAsDefaultStyle(true);
		}
		#endregion

		internal void ResetLegend()
		{
			ClearSeriesInfo();
		}
		#region Private
		internal LegendOrientation orientationValue = LegendOrientation.Auto;

		#endregion

		#region Protected
		/// <summary>
		/// Called to clear legend info.
		/// </summary>
		protected virtual void ClearSeriesInfo()
		{
			m_seriesInfo = null;
		}

		/// <summary>
		/// Called when emtadata is needed.
		/// </summary>
		/// <returns>Metadata.</returns>
		protected virtual IChartSeriesInfo GetSeriesInfo()
		{
			return m_seriesInfo;
		}

		/// <summary>
		/// Gets max element size (with border).
		/// </summary>
		/// <param name="g">The Graphics object that is to be used.</param>
		/// <param name="sz">Max size for element.</param>
		/// <returns>The max element size.</returns>
		protected override Size GetContentSize(Graphics g, Size sz)
		{
			Size ret = new Size(-1, -1);

			// Order matters: GetContentHeightHor sets m_row and m_rowser, which GetContentWidthHor
			// then multiplies by, while GetContentWidthVert sets m_col and m_colser, which
			// GetContentHeightVert reads; swapping the calls would size from stale counts.
			if (GetEffectiveOrientation() == LegendOrientation.Horizontal)
			{
				ret.Height = GetContentHeight(g, sz.Width);
				ret.Width = GetContentWidth(g, sz.Height);
			}
			else
			{
				ret.Width = GetContentWidth(g, sz.Height);
				ret.Height = GetContentHeight(g, sz.Width);
			}

			return ret;
		}

		/// <summary>
		/// Gets max content width (without border).
		/// </summary>
		/// <param name="g">The Graphics object that is to be used.</param>
		/// <param name="height">Max height for content.</param>
		/// <returns>The max content width.</returns>
		protected override int GetContentWidth(Graphics g, int height)
		{
			if (GetEffectiveOrientation() == LegendOrientation.Horizontal)
				return GetContentWidthHor(g, height);
			else
				return GetContentWidthVert(g, height);
		}

		/// <summary>
		/// Chooses the column count and entries per column that fit the given height, then returns
		/// the widest of the base width and all columns plus the style frame.
		/// </summary>
		protected int GetContentWidthVert(Graphics g, int height)
		{
			ClearSeriesInfo();
			int ret = base.GetContentWidth(g, height);

			IChartSeriesInfo si = GetSeriesInfo();
			if (si != null && si.Count > 0)
			{
				int rwpp = 0;

				m_col = 1;

				// Unconstrained single-column height; the call also refreshes m_hh and, outside
				// flow mode, m_rowh.
				int height1 = GetContentHeightVert(g, 100000);

				// Along the north or south edge only half the given height is used for columns.
				if (m_compass == CompassEnum.North || m_compass == CompassEnum.South)
					height = ChartMath.HalveInt(height);

				string[] labels = si.GetLabels();

				// Flow mode stacks label heights and opens a new column once the running total
				// passes the height. Labels 20, 20, 20 high with height 50 give totals 20, 40,
				// then 60, which wraps: 2 columns, m_rowh 40.
				if (orientationValue == LegendOrientation.VerticalFlow)
				{
					m_col = 1;
					m_rowh = 0;
					height1 = 0;

					for (int i = 0; i < labels.Length; i++)
					{
						int rh = m_ChartStyle.GetContentHeight(g, 10000, labels[i], null);
						height1 += rh;
						if (height1 > height)
						{
							m_col++;
							height1 = rh;
						}
						if (height1 > m_rowh)
							m_rowh = height1;
					}
				}
				else
				{
					// First guess: how many times the space under the header holds the entries; if
					// the header alone fills the height, one column per series. rwpp is the most
					// entries a column can hold, at least 1.
					if (height1 > height)
					{
						if (height > m_hh)
							m_col = ChartMath.IntegerDivide(height1 - m_hh, height - m_hh) + 1;
						else
							m_col = si.Count;

						if (m_rowh != 0)
						{
							rwpp = ChartMath.IntegerDivide(height - m_hh, m_rowh);

							if (rwpp < 1)
								rwpp = 1;
						}
					}

					m_colser = ChartMath.IntegerDivide(si.Count, m_col);
					if (rwpp == 0)
						rwpp = si.Count;

					// Start from count/columns, clamp into 1..rwpp and grow until every entry has
					// a slot, adding a column whenever a column is full. With 12 series, m_hh 20,
					// m_rowh 20 and height 140: height1 is 260, columns (240/120)+1 = 3, rwpp 6,
					// m_colser 4, and 4×3 covers 12, so the loop stops at once.
					for (; ; )
					{
						if (m_colser > rwpp)
							m_colser = rwpp;

						if (m_colser < 1)
							m_colser = 1;

						if (m_colser * m_col >= si.Count)
							break;

						if (m_colser < rwpp)
							m_colser++;
						else
						{
							m_col++;
							m_colser = ChartMath.IntegerDivide(si.Count, m_col);
						}
					}

					// Drops a last column the others already cover; in the example 4×2 is only 8,
					// so 3 columns stay.
					if (m_colser * (m_col - 1) >= si.Count)
						m_col--;
				}

				if (m_col > si.Count)
					m_col = si.Count;

				int cw = GetLabelsWidth(g, height, labels);

				m_colw = cw;

				if (m_col > 1)
					cw = cw * m_col;

				Rectangle br = new Rectangle(0, 0, cw, height);
				br = m_ChartStyle.GetInnermostRect(br);
				// Adds the frame width once, so the result includes the style's border and padding
				// around the columns.
				cw = cw + cw - br.Width;

				if (cw > ret)
					ret = cw;
			}

			return ret;
		}

		/// <summary>
		/// In HorizontalFlow the width is the widest wrapped row from GetContentHeightHor;
		/// otherwise it is one entry width times entries per row, or times all labels while there
		/// is one row. Also records the frame width in m_dx.
		/// </summary>
		protected virtual int GetContentWidthHor(Graphics g, int height)
		{
			ClearSeriesInfo();
			int ret = base.GetContentWidth(g, height);

			IChartSeriesInfo si = GetSeriesInfo();
			if (si != null && si.Count > 0)
			{
				int rowpp;

				if (orientationValue == LegendOrientation.HorizontalFlow)
					rowpp = m_colw;
				else
				{
					string[] labels = si.GetLabels();

					rowpp = GetLabelsWidth(g, height, labels);
					m_colw = rowpp;
					if (m_row > 1)
						rowpp = rowpp * m_rowser;
					else
						rowpp = rowpp * labels.Length;
				}

				Rectangle br = new Rectangle(0, 0, rowpp, height);
				br = m_ChartStyle.GetInnermostRect(br);

				m_dx = rowpp - br.Width;
				rowpp = rowpp + rowpp - br.Width;

				if (rowpp > ret)
					ret = rowpp;
			}

			return ret;
		}

		/// <summary>
		/// Gets max content height (without border).
		/// </summary>
		/// <param name="g">The Graphics object that is to be used.</param>
		/// <param name="width">Max width for content.</param>
		/// <returns>The max content height.</returns>
		protected override int GetContentHeight(Graphics g, int width)
		{
			if (GetEffectiveOrientation() == LegendOrientation.Horizontal)
				return GetContentHeightHor(g, width);
			else
				return GetContentHeightVert(g, width);
		}

		[XmlAttribute]
		[DefaultValue(LegendOrientation.Auto)]
		internal LegendOrientation Orientation
		{
			get
			{
				return orientationValue;
			}
			set
			{
				orientationValue = value;
				NotifyChanges();
			}
		}

		protected virtual int GetContentHeightVert(Graphics g, int width)
		{
			ClearSeriesInfo();
			// Base height is the header; m_hh keeps it for column math in GetContentWidthVert.
			int ret = base.GetContentHeight(g, width);

			IChartSeriesInfo si = GetSeriesInfo();
			m_hh = ret;
			if (si != null && si.Count > 0)
			{
				// A title adds one extra text line, measured with the sample string "Ag".
				if (Text != null && Text.Length > 0)
					ret += m_ChartStyle.GetContentHeight(g, width, "Ag", null);

				m_hh = ret;
				if (orientationValue == LegendOrientation.VerticalFlow)
					ret += m_rowh;
				else
				{
					string[] labels = si.GetLabels();

					m_rowh = GetMaxLabelHeight(g, width, labels);

					// With several columns only m_colser rows stack, so the height is one column's
					// worth.
					if (m_col > 1)
						ret += m_rowh * m_colser;
					else
						ret += m_rowh * labels.Length;
				}
			}

			return ret;
		}

		/// <summary>
		/// Gets max content height (without border).
		/// </summary>
		/// <param name="g">The Graphics object that is to be used.</param>
		/// <param name="width">Max width for content.</param>
		/// <returns>The max content height.</returns>
		protected int GetContentHeightHor(Graphics g, int width)
		{
			ClearSeriesInfo();
			int ret = 0;

			m_row = 1;
			m_rowser = 0;

			// Measures everything in one row; the call also sets m_colw and m_dx, which the row
			// math below needs.
			int width1 = GetContentWidthHor(g, 100000);

			// Along the east or west edge only half the width is used for rows.
			if (m_compass == CompassEnum.East || m_compass == CompassEnum.West)
				width = ChartMath.HalveInt(width);

			ret = base.GetContentHeight(g, width);

			IChartSeriesInfo si = GetSeriesInfo();
			if (si != null && si.Count > 0)
			{
				string[] labels = si.GetLabels();
				int th = 0;

				// Flow mode adds image-plus-label widths and opens a new row once the total passes
				// the width; m_colw ends as the widest row. Entries 40, 40, 40 wide with width 100
				// give 40, 80, then 120, which wraps: 2 rows, m_colw 80.
				if (orientationValue == LegendOrientation.HorizontalFlow)
				{
					m_row = 1;
					m_colw = 0;
					width1 = 0;
					m_imageWidth = GetImageWidth(g, 10000);

					for (int i = 0; i < labels.Length; i++)
					{
						int colw = m_ChartStyle.GetContentWidth(g, 10000, labels[i], null) + m_imageWidth;
						width1 += colw;
						if (width1 > width)
						{
							m_row++;
							width1 = colw;
						}
						if (width1 > m_colw)
							m_colw = width1;
					}
				}
				else
				{
					// The width > 0 check guards the division; th is the most entries a row can
					// hold after the frame width, at least 1.
					if (width1 > width && width > 0)
					{
						m_row = ChartMath.IntegerDivide(width1, width) + 1;
						if (m_colw != 0)
						{
							th = ChartMath.IntegerDivide(width - m_dx, m_colw);

							if (th < 1)
								th = 1;
						}
					}

					m_rowser = ChartMath.IntegerDivide(si.Count, m_row);
					if (th == 0)
						th = si.Count;

					// Same fitting loop as the vertical case, over rows and entries per row.
					for (; ; )
					{
						if (m_rowser > th)
							m_rowser = th;

						if (m_rowser < 1)
							m_rowser = 1;

						if (m_rowser * m_row >= si.Count)
							break;

						if (m_rowser < th)
							m_rowser++;
						else
						{
							m_row++;
							m_rowser = ChartMath.IntegerDivide(si.Count, m_row);
						}
					}
				}

				if (m_row > si.Count)
					m_row = si.Count;

				int th1 = m_ChartStyle.GetContentHeight(g, width, "Ag", null);
				if (Text != null && Text.Length > 0)
					ret += th1;

				m_rowh = GetMaxLabelHeight(g, width, labels);
				// Subclasses may enlarge the row height through AdjustRowHeight; the total is rows
				// times that height.
				m_rowh = AdjustRowHeight(m_rowh);

				ret += m_row * m_rowh;
			}

			return ret;
		}

		protected virtual int AdjustRowHeight(int rh)
		{
			return rh;
		}

		/// <summary>
		/// The image slot is as wide as five zero digits in the style's font.
		/// </summary>
		protected virtual int GetImageWidth(Graphics g, int height)
		{
			return m_ChartStyle.GetContentWidth(g, height, "00000", null);
		}
		#endregion

		#region Public
		/// <summary>
		/// Draw legend image.
		/// </summary>
		/// <param name="g">The Graphics object that is to be used.</param>
		/// <param name="r">The rectangle that legend drawn in.</param>
		/// <param name="s">The string to draw.</param>
		/// <param name="si">The series index.</param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void DrawLegendImage(Graphics g, Rectangle r, string s, int si)
		{
		}

		/// <summary>
		/// Draw element.
		/// </summary>
		/// <param name="g">The Graphics object that is to be used.</param>
		/// <param name="r">The rectangle that element drawn in.</param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void Draw(Graphics g, Rectangle r)
		{
			if (GetEffectiveOrientation() == LegendOrientation.Horizontal)
				DrawHor(g, r);
			else
				DrawVert(g, r);
		}

		/// <summary>
		/// Draws the background and text, then stacks entries down columns from the top of the
		/// innermost rectangle below the header.
		/// </summary>
		protected void DrawVert(Graphics g, Rectangle r)
		{
			ClearSeriesInfo();

			if (m_visible)
			{
				Rectangle loc = new Rectangle(m_location, m_size);

				if (loc.IntersectsWith(r))
				{
					m_ChartStyle.Draw(g, loc, m_text, m_ChartStyle.Image);

					IChartSeriesInfo si = GetSeriesInfo();
					if (si != null && si.Count > 0)
					{
						// Covers Draw being called before measuring, when these fields are still
						// zero.
						if (m_rowh == 0 || m_colw == 0)
						{
							string[] labels = si.GetLabels();

							if (m_rowh == 0)
							{
								m_rowh = GetMaxLabelHeight(g, loc.Width, labels);
								m_rowh = AdjustRowHeight(m_rowh);
							}

							if (m_colw == 0)
								m_colw = GetLabelsWidth(g, loc.Height, labels);
						}

						loc = m_ChartStyle.GetInnermostRect(loc);

						Rectangle rt = loc;
						int th = m_ChartStyle.GetContentHeight(g, loc.Width, m_text, null);
						if (Text != null && Text.Length > 0)
							th += m_ChartStyle.GetContentHeight(g, loc.Width, "Ag", null);

						loc.Y += th;

						// With positive SizeDefault width and height, the entries per column are
						// recomputed from the height left under the header; loc.Height still holds
						// the full inner height, so th is subtracted here. IsContinious reserves
						// one row.
						if (SizeDefault.Width > 0)
						{
							if (SizeDefault.Height > 0)
							{
								int rc = loc.Height - th;
								string[] labels = si.GetLabels();

								m_rowh = GetMaxLabelHeight(g, loc.Width, labels);
								m_rowh = AdjustRowHeight(m_rowh);

								m_colser = ChartMath.IntegerDivide(rc, m_rowh);

								if (IsContinious)
									m_colser--;

								if (m_colser < 1)
									m_colser = 1;

								m_colw = GetLabelsWidth(g, loc.Height, labels);
							}
						}

						loc.Height = m_rowh;

						Rectangle iloc = loc;
						iloc.Width = m_imageWidth;
						loc.X += m_imageWidth;
						loc.Width -= m_imageWidth;

						// Alignment is overridden while entries are drawn and restored afterwards,
						// with m_ignoreChanges raised for that span and then returned to its
						// earlier value.
						bool ic = m_ignoreChanges;

						m_ignoreChanges = true;

						AlignHorzEnum ss = m_ChartStyle.AlignHorz;
						m_ChartStyle.AlignHorz = AlignHorzEnum.Near;
						AlignVertEnum sv = m_ChartStyle.AlignVert;
						m_ChartStyle.AlignVert = AlignVertEnum.Center;

						string[] ls = si.GetLabelsUnique();
						Rectangle cr = loc;
						int row = 0;
						int ial = 0;

						// Text before a '\0' is what gets drawn; the full string still goes to
						// DrawEntryLabel and DrawLegendImage.
						foreach (string os in ls)
						{
							string os1 = os;
							int j = os.IndexOf('\0');
							if (j >= 0)
								os1 = os.Substring(0, j);

							// Flow mode moves to a new column when the next label would pass the
							// bottom of the inner area; otherwise a column wraps after m_colser
							// entries.
							if (orientationValue == LegendOrientation.VerticalFlow)
							{
								m_rowh = m_ChartStyle.GetContentHeight(g, m_size.Width, os1, null);
								if (loc.Top + m_rowh > rt.Bottom)
								{
									cr.X = cr.X + m_colw;
									loc = cr;
									iloc.X += m_colw;
									row = 0;
								}
								loc.Height = m_rowh;
							}
							else if (row >= m_colser && m_colser != 0)
							{
								cr.X = cr.X + m_colw;
								loc = cr;
								iloc.X += m_colw;
								row = 0;
							}

							DrawEntryLabel(g, loc, os1, os);

							th = m_ChartStyle.GetContentHeight(g, loc.Width, os1, null);
							iloc.Y = loc.Y;
							iloc.Height = m_rowh;
							DrawLegendImage(g, iloc, os, ial);

							loc.Y += m_rowh;

							// The entry rectangle spans image and label, cut back so it does not
							// pass RightEdge.
							Rectangle ar = new Rectangle(iloc.X, iloc.Y, m_colw, m_rowh);
							if (ar.Right > RightEdge)
								ar.Width -= ar.Right - RightEdge;

							si.SetSeriesRect(ial, ar);
							// ial counts entries across all columns, so the index follows the
							// order of GetLabelsUnique.
							ial++;
							row++;
						}

						m_ChartStyle.AlignHorz = ss;
						m_ChartStyle.AlignVert = sv;

						m_ignoreChanges = ic;

						// Keeps the series info after drawing until the next ClearSeriesInfo.
						m_seriesInfo = si;
					}
				}
			}
		}

		/// <summary>
		/// Draws the background and text, then lays entries left to right, wrapping to a new row
		/// below.
		/// </summary>
		protected void DrawHor(Graphics g, Rectangle r)
		{
			ClearSeriesInfo();
			if (m_visible)
			{
				Rectangle loc = new Rectangle(m_location, m_size);

				if (loc.IntersectsWith(r))
				{
					m_ChartStyle.Draw(g, loc, m_text, null);

					IChartSeriesInfo si = GetSeriesInfo();
					if (si != null && si.Count > 0)
					{
						if (m_rowh == 0 || m_colw == 0)
						{
							string[] labels = si.GetLabels();

							if (m_rowh == 0)
							{
								m_rowh = GetMaxLabelHeight(g, loc.Width, labels);
								m_rowh = AdjustRowHeight(m_rowh);
							}

							if (m_colw == 0)
								m_colw = GetLabelsWidth(g, loc.Height, labels);
						}

						loc = m_ChartStyle.GetInnermostRect(loc);

						Rectangle rt = loc;
						int th = m_ChartStyle.GetContentHeight(g, loc.Width, m_text, null);
						if (Text != null && Text.Length > 0)
							th += m_ChartStyle.GetContentHeight(g, loc.Width, "Ag", null);

						loc.Y += th;

						// With positive SizeDefault width and height, entries per row are how many
						// entry widths fit the inner width; IsContinious reserves one.
						if (SizeDefault.Width > 0)
						{
							if (SizeDefault.Height > 0)
							{
								string[] labels = si.GetLabels();

								int cw = loc.Width;

								m_colw = GetLabelsWidth(g, loc.Height, labels);
								m_rowser = ChartMath.IntegerDivide(cw, m_colw);

								if (IsContinious)
									m_rowser--;

								if (m_rowser < 1)
									m_rowser = 1;

								m_rowh = GetMaxLabelHeight(g, loc.Width, labels);
								m_rowh = AdjustRowHeight(m_rowh);
							}
						}

						loc.Height = m_rowh;

						Rectangle iloc = loc;
						iloc.Width = m_imageWidth;
						loc.X += m_imageWidth;
						loc.Width -= m_imageWidth;

						bool ic = m_ignoreChanges;
						m_ignoreChanges = true;

						AlignHorzEnum ss = m_ChartStyle.AlignHorz;
						m_ChartStyle.AlignHorz = AlignHorzEnum.Near;
						AlignVertEnum sv = m_ChartStyle.AlignVert;
						m_ChartStyle.AlignVert = labelVertAlign;

						string[] ls = si.GetLabelsUnique();
						int col = 0;
						Rectangle cr = loc;
						int row = 0;

						foreach (string os in ls)
						{
							string os1 = os;
							int j = os.IndexOf('\0');
							if (j >= 0)
								os1 = os.Substring(0, j);

							// Flow entries take their own width; loc.Left is already past the
							// image slot, so the image width is taken off before comparing with
							// the right edge.
							if (orientationValue == LegendOrientation.HorizontalFlow)
							{
								m_colw = m_imageWidth + m_ChartStyle.GetContentWidth(g, m_size.Height, os1, null);

								if (loc.Left + m_colw - m_imageWidth > rt.Right)
								{
									cr.Y += m_rowh;
									loc = cr;
									iloc.Y += m_rowh;
									row = 0;
								}
							}
							else if (row >= m_rowser && m_rowser != 0)
							{
								cr.Y += m_rowh;
								loc = cr;
								iloc.Y += m_rowh;
								row = 0;
							}

							DrawEntryLabel(g, loc, os1, os);

							th = m_ChartStyle.GetContentHeight(g, loc.Width, os1, null);
							iloc.Y = loc.Y;
							// The image sits just left of its label, because loc was shifted right
							// by m_imageWidth.
							iloc.X = loc.X - iloc.Width;
							iloc.Height = m_rowh;
							DrawLegendImage(g, iloc, os, col);

							loc.X += m_colw;
							loc.Width -= m_colw;

							// Unlike vertical layout, the rectangle's height is the label text
							// height, not the row height.
							si.SetSeriesRect(col, new Rectangle(iloc.X, iloc.Y, m_colw, th));

							col++;
							row++;
						}

						m_ChartStyle.AlignHorz = ss;
						m_ChartStyle.AlignVert = sv;

						m_ignoreChanges = ic;

						m_seriesInfo = si;
					}
				}
			}
		}

		#endregion

		/// <summary>
		/// A zero orientation value picks Vertical for an east or west compass and Horizontal
		/// otherwise; the flow modes map to their base direction, and any other value is returned
		/// as is.
		/// </summary>
		internal LegendOrientation GetEffectiveOrientation()
		{
			if (orientationValue == 0)
			{
				if (Compass == CompassEnum.East || Compass == CompassEnum.West)
					return LegendOrientation.Vertical;
				else
					return LegendOrientation.Horizontal;
			}
			else if (orientationValue == LegendOrientation.HorizontalFlow)
				return LegendOrientation.Horizontal;
			else if (orientationValue == LegendOrientation.VerticalFlow)
				return LegendOrientation.Vertical;
			return orientationValue;
		}

		internal void CopyFrom(baseChartLegend l)
		{
			base.CopyFrom(l);
			this.orientationValue = l.orientationValue;
		}

		/// <summary>
		/// Tallest label at the given width; 0 for an empty array.
		/// </summary>
		internal int GetMaxLabelHeight(Graphics g, int width, string[] s)
		{
			int ret = 0;

			foreach (string st in s)
			{
				int th = m_ChartStyle.GetContentHeight(g, width, st, null);
				if (th > ret)
					ret = th;
			}

			return ret;
		}

		/// <summary>
		/// Widest label plus the image slot; as a side effect it updates m_imageWidth, which
		/// drawing uses to place images.
		/// </summary>
		internal int GetLabelsWidth(Graphics g, int width, string[] s)
		{
			int ret = 0;

			foreach (string st in s)
			{
				int th = m_ChartStyle.GetContentWidth(g, width, st, null);
				if (th > ret)
					ret = th;
			}

			m_imageWidth = GetImageWidth(g, width);

			return ret + m_imageWidth;
		}

		/// <summary>
		/// True only when both default coordinates are non-negative.
		/// </summary>
		internal bool HasDefaultLocation()
		{
			if (LocationDefault.X >= 0 && LocationDefault.Y >= 0)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Subclasses returning true lose one entry slot per column or row when the legend has a
		/// fixed default size.
		/// </summary>
		protected virtual bool IsContinious
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Draws only the displayed text; su, the full label, is there for overrides.
		/// </summary>
		protected virtual void DrawEntryLabel(Graphics g, Rectangle r, string s, string su)
		{
			m_ChartStyle.DrawContent(g, r, s, null);
		}
	}
}
