using System;
using System.Runtime;
using System.Collections;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Drawing;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Represents the collection of <see cref="Chart3DContourStyle"/> objects that are used to draw contour plot.
	/// <seealso cref="Chart3DContourStyle"/>
	/// <seealso cref="Chart3DDataSeries"/>
	/// <seealso cref="Chart3DDataSeries.ContourStyles"/>
	/// <seealso cref="Chart3D"/>
	/// </summary>
	public class Chart3DContourStylesCollection : CollectionBase
	{
		#region Constructors
		internal Chart3DContourStylesCollection()
		{
		}
		#endregion Constructors

		#region Fields
		internal Chart3DContour OwnerContour;
		internal Chart3DColorsCollection Colors;
		private int m_colCount = 100;
		internal System.Drawing.Color EndColor = System.Drawing.Color.Red;
		internal System.Drawing.Color StartColor = System.Drawing.Color.Black;
		internal bool NotifyEnabled = true;
		#endregion Fields

		#region Properties and indexers
		/// <summary>
		/// Gets a <see cref="Chart3DContourStyle"/> at the specified index.
		/// </summary>
		public Chart3DContourStyle this[int i] => (Chart3DContourStyle)List[i]!;

		/// <summary>
		/// True only when the styles hold exactly the fills that Fill would produce and every style
		/// keeps its default line. In that case no redistribution is needed.
		/// </summary>
		internal bool ColorsMatch
		{
			get
			{
				// count cannot be changed in auto mode
				if (Count != m_colCount || Colors.Count < 2)
				{
					// A size mismatch or a palette of fewer than two colors can never match the generated fills.
					return false;
				}
				int prevCol = -1;
				int count = 0;
				// d is how many styles share one pair of neighbouring colors.
				double d = m_colCount / (Colors.Count - 1f);

				for (int i = 0; i < m_colCount; i++)
				{
					// color position
					int r = ChartMath.FloatToInt(i * (Colors.Count - 1f) / m_colCount);
					// count restarts at each new color pair, so every pair blends from its lower
					// color, and count is the style's offset within that pair.
					if (r != prevCol)
					{
						count = 0;
						prevCol = r;
					}
					else
					{
						count++;
					}
					// count / d is the fraction of the way from Colors[r] to Colors[r + 1]; with
					// 100 styles and 3 colors, d is 50, so style 49 is at 49/50 = 0.98 of the way
					// to its next color.
					Color expected = GetTransitionColor(count / d, Colors[r], Colors[r + 1]);
					if (this[i].FillColor != expected)
					{
						return false;
					}
					if (!this[i].IsDefaultLine)
					{
						return false;
					}
				}
				// all checks passed, we does not need to redistribute contour styles
				return true;
			}
		}
		#endregion Properties

		#region Methods
		// Public Methods

		/// <summary>
		/// Determines whether this <see cref="Chart3DContourStylesCollection"/> class contains the specified <paramref name="style"/> parameter.
		/// </summary>
		/// <param name="style">Contour style to find.</param>
		/// <returns><b>True</b> if the specified <paramref name="style"/> exists, otherwise, <b>False</b>.</returns>
		public bool Contains(Chart3DContourStyle style) => List.Contains(style);

		/// <summary>
		/// Copies the entire <see cref="Chart3DContourStylesCollection"/> to a compatible one-dimensional array, starting at the specified <paramref name="index">index</paramref> of the target array.
		/// </summary>
		/// <param name="array">The one-dimensional array that is the destination of the elements copied from <see cref="Chart3DContourStylesCollection"/>. The array must have zero-based indexing.</param>
		/// <param name="index">The zero-based index in <see cref="Chart3DContourStylesCollection"/> at which copying begins.</param>
		public void CopyTo(Chart3DContourStyle[] array, int index)
			=> List.CopyTo(array, index);

		/// <summary>
		/// Searches for the specified <see cref="Chart3DContourStyle"/> and returns the zero-based index of the first occurrence within the entire <see cref="Chart3DContourStylesCollection"/>.
		/// </summary>
		/// <param name="style">Contour style to locate in the <see cref="Chart3DContourStylesCollection"/>. The value can be <b>null</b>.</param>
		/// <returns>The zero-based index of the first occurrence of <paramref name="style">style</paramref> within the entire <see cref="Chart3DContourStylesCollection"/>, if found; otherwise, –1.</returns>
		public int IndexOf(Chart3DContourStyle style) => List.IndexOf(style);

		private Color GetTransitionColor(double position)
			=> GetTransitionColor(position, StartColor, EndColor);

		/// <summary>
		/// Blends each ARGB channel linearly. Position is clamped to [0, 1]; for example, 0.5
		/// between Black and Red gives (255, 128 or 127, 0, 0), depending on how DoubleToInt
		/// rounds.
		/// </summary>
		private Color GetTransitionColor(double position, Color clrMin, Color clrMax)
		{
			if (position < 0)
			{
				position = 0;
			}
			if (position > 1)
			{
				position = 1;
			}

			int a1 = clrMin.A, a2 = clrMax.A,
				r1 = clrMin.R, r2 = clrMax.R,
				g1 = clrMin.G, g2 = clrMax.G,
				b1 = clrMin.B, b2 = clrMax.B;
			return Color.FromArgb(
				ChartMath.DoubleToInt(a1 + (a2 - a1) * position),
				ChartMath.DoubleToInt(r1 + (r2 - r1) * position),
				ChartMath.DoubleToInt(g1 + (g2 - g1) * position),
				ChartMath.DoubleToInt(b1 + (b2 - b1) * position));
		}

		/// <summary>
		/// Maps a hue angle to one RGB component for the HSL-to-RGB conversion. A hue is wrapped by
		/// only one turn, which is enough for values within ±360 of the range.
		/// </summary>
		private float MGetRGBValue(float n1, float n2, float hue)
		{
			if (hue > 360)
			{
				hue -= 360;
			}
			if (hue < 0)
			{
				hue += 360;
			}

			if (hue < 60)
			{
				return n1 + ((n2 - n1) * hue / 60);
			}
			if (hue < 180)
			{
				return n2;
			}
			if (hue < 240)
			{
				return n1 + ((n2 - n1) * (240 - hue) / 60);
			}
			return n1;
		}

		/// <summary>
		/// Interpolates hue, saturation and brightness separately between StartColor and EndColor,
		/// then converts the result back to RGB. Alpha is not carried over.
		/// </summary>
		private Color HSLBlend(float position)
		{
			if (position < 0)
			{
				position = 0;
			}
			if (position > 1)
			{
				position = 1;
			}

			// get HSL components
			float h1 = StartColor.GetHue();
			float h2 = EndColor.GetHue();
			float s1 = StartColor.GetSaturation();
			float s2 = EndColor.GetSaturation();
			float l1 = StartColor.GetBrightness();
			float l2 = EndColor.GetBrightness();

			// The hue is interpolated directly, with no shortest-arc handling, so going from 350
			// to 10 passes through the middle hues.
			float h = h1 + ((h2 - h1) * position);
			float s = s1 + ((s2 - s1) * position);
			float l = l1 + ((l2 - l1) * position);
			float temp2;
			if (l <= 0.5)
			{
				temp2 = l * (1.0F + s);
			}
			else
			{
				temp2 = (l + s) - (l * s);
			}
			float temp1 = 2.0F * l - temp2;
			float tr = MGetRGBValue(temp1, temp2, h + 120F);
			float tg = MGetRGBValue(temp1, temp2, h);
			float tb = MGetRGBValue(temp1, temp2, h - 120F);
			return Color.FromArgb((int)((tr * 255.0F) + 0.5F), (int)((tg * 255.0F) + 0.5F), (int)((tb * 255.0F) + 0.5F));
		}

		/// <summary>
		/// Notifications are suppressed while each FillColor is set, so that the per-style Changed
		/// events don't redraw the owner once for every style. The caller sends one NotifyChanges
		/// afterwards.
		/// </summary>
		private void Fill()
		{
			NotifyEnabled = false;
			int prevCol = -1;
			int count = 0;
			double d = m_colCount / (Colors.Count - 1f);

			for (int i = 0; i < m_colCount; i++)
			{
				// color position
				int r = ChartMath.FloatToInt(i * (Colors.Count - 1f) / m_colCount);
				if (r != prevCol)
				{
					count = 0;
					prevCol = r;
				}
				else
				{
					count++;
				}
				// this[i] assumes that Count is at least m_colCount; Synchronize and ResetDefaults
				// ensure this before calling Fill.
				this[i].FillColor = GetTransitionColor(count / d, Colors[r], Colors[r + 1]);
				this[i].LineStyle.TempChange();
			}
			NotifyEnabled = true;
		}

		internal void AddRange(Chart3DContourStyle[] styles)
		{
			// this case is used most likely while serialization
			InnerList.AddRange(styles);
		}

		/// <summary>
		/// Inserts a <see cref="Chart3DContourStyle"/> into the <see cref="Chart3DContourStylesCollection"/> at the specified <paramref name="index">index</paramref>;
		/// </summary>
		/// <param name="index">The zero-based index at which style should be inserted.</param>
		/// <param name="style"><see cref="Chart3DContourStyle"/> to insert.</param>
		public void Insert(int index, Chart3DContourStyle style) => List.Insert(index, style);

		/// <summary>
		/// The styles are rebuilt only when the count differs, so existing style objects, and their
		/// event hookups, survive a plain recolour.
		/// </summary>
		internal void Synchronize()
		{
			// remove old collection and create new one
			if (Count != m_colCount)
			{
				Clear();
				for (int i = 0; i < m_colCount; i++)
				{
					Add(new Chart3DContourStyle());
				}
			}

			// The palette is populated before Fill, because Fill reads Colors[r + 1].
			Colors.EnsureDefaultColors();

			Fill();
			NotifyChanges();
		}

		internal void ResetDefaults()
		{
			m_colCount = 100;
			// remove old collection and create new one
			Clear();
			for (int i = 0; i < m_colCount; i++)
			{
				Add(new Chart3DContourStyle());
			}

			Colors.EnsureDefaultColors();

			Fill();
			NotifyChanges();
		}

		/// <summary>
		/// Removes a specific <see cref="Chart3DContourStyle"/> object from the collection.
		/// </summary>
		/// <param name="style"><see cref="Chart3DContourStyle"/> to delete.</param>
		public void Remove(Chart3DContourStyle style) => List.Remove(style);

		// events handlers

		private void cStyle_Changed(object? sender, EventArgs e)
		{
			// This fires for every style edit. It is skipped while Fill runs, because
			// NotifyEnabled is false then.
			if (NotifyEnabled && OwnerContour != null)
			{
				OwnerContour.InvalidateOwner();
			}
		}

		private void NotifyChanges()
		{
			if (NotifyEnabled && OwnerContour != null)
			{
				OwnerContour.NotifyChanges();
			}
		}
		#endregion Methods

		/// <summary>
		/// Appends a <see cref="Chart3DContourStyle"/> to the end of the <see cref="Chart3DContourStylesCollection"/>.
		/// </summary>
		/// <param name="style">The <see cref="Chart3DContourStyle"/> to be appended to the end of the <see cref="Chart3DContourStylesCollection"/>.</param>
		public int Add(Chart3DContourStyle style) => List.Add(style);

		protected override void OnInsertComplete(int index, object? value)
		{
			base.OnInsertComplete(index, value);
			// Subscribing here also covers styles added through Add and Insert; AddRange goes to
			// InnerList, so those styles get no Changed handler.
			if (value is Chart3DContourStyle)
			{
				((Chart3DContourStyle)value).Changed += new EventHandler(cStyle_Changed);
			}
		}

		protected override void OnRemoveComplete(int index, object? value)
		{
			base.OnRemoveComplete(index, value);
			// Unsubscribing keeps removed styles from invalidating the chart afterwards.
			if (value is Chart3DContourStyle)
			{
				((Chart3DContourStyle)value).Changed -= new EventHandler(cStyle_Changed);
			}
		}
	}
}
