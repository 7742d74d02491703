using System.Drawing;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	#region ColorGeneration Editor

	/// <summary>
	/// Custom editor for the <see cref="ColorGeneration"/> type.
	/// This editor displays in the visual studio properties windows
	/// a list of rectangles each having the colors of the resulting color generation type.
	/// </summary>
	[System.ComponentModel.Browsable(false)]
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public class ColorGenerationEditor : System.Drawing.Design.UITypeEditor 
	{
		#region ColorGenerationEditor

		/// <summary>
		/// Indicates that we would like visual studio editor to draw a small representation of the value
		/// in the properties window
		/// </summary>
		public override bool GetPaintValueSupported(System.ComponentModel.ITypeDescriptorContext context)
		{
			return true;
		}

		/// <summary>
		/// Draw paint board with palette of colors that represents
		/// a color generation type
		/// </summary>
		public static void PaintCGValue(Graphics g, Rectangle bounds, 
            ColorGeneration colorgen)
		{
			try
			{
				// The Custom and CopyCurrentToCustom values have no fixed palette, so they are
				// drawn as a "C" on a white background instead.
				if(colorgen != ColorGeneration.Custom && colorgen != ColorGeneration.CopyCurrentToCustom)
				{
					Color[] cg = ColorPalettes.GetPalette(colorgen).Colors;
					if(cg!=null)
					{
						// Integer division leaves the remainder at the right edge undrawn. For
						// example, a width of 20 gives 3-pixel cells covering 18 pixels.
						int cellWidth = bounds.Width/6;//div by 6
						int cellHeight = bounds.Height;

						int currX = bounds.Left+1;//shift for 1
						int currY = bounds.Top;

						// Palette entries 4 through 9 are drawn, so the palette needs at least 10
						// colors. Any exception thrown while painting is swallowed by the empty
						// catch.
						for(int i=4;i<10;++i)//take last 6
						{
							using(SolidBrush sb = new SolidBrush(cg[i]))
							{
								g.FillRectangle(sb,currX, currY, cellWidth, cellHeight);
								currX+=cellWidth;
							}
						}
					}
				}
				else
				{
					string s = "C";
					using(Font f = new Font("Arial", 8.0f))
					{
						SizeF sz = g.MeasureString(s, f);
						PointF point = new PointF(
							bounds.Left + (bounds.Width - sz.Width) / 2,
							bounds.Top + (bounds.Height - (int)sz.Height) / 2);
						g.FillRectangle(Brushes.White, bounds);
						g.DrawString(s, f, Brushes.Black, point);
					}
				}
			}
			catch
			{
			}
		}

        /// <summary>
        /// Paint the colorgeneration value
        /// </summary>
		public override void PaintValue(System.Drawing.Design.PaintValueEventArgs e)
		{
			// Values of any other type are left unpainted.
			if(e.Value is ColorGeneration)
				PaintCGValue(e.Graphics, e.Bounds, (ColorGeneration)e.Value);
		}
		#endregion
	}
	#endregion
}
