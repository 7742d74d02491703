using System.Collections.Generic;
using System.Drawing;
using C1.Win.C1Chart;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// The colors of one of the 2D chart's color generations, in the order the chart gives them to
	/// its series.
	/// </summary>
	internal class C1ColorGenerator
	{
		private readonly ColorPalette palette;
		private readonly List<Color> colors = new List<Color>();

		private C1ColorGenerator(ColorPalette palette)
		{
			this.palette = palette;
		}

		/// <summary>
		/// The generator of one of the chart's own generations (Standard, GrayScale, Pastel, Warm, Cool).
		/// </summary>
		internal static C1ColorGenerator ColorToC1ColorGenerator(ChartColorGeneration generation)
		{
			return new C1ColorGenerator(new ColorPalette(ColorPalettes.GetPalette((ColorGeneration)generation).Colors));
		}

		/// <summary>
		/// Starts again from the first color.
		/// </summary>
		internal void Reset()
		{
			palette.Reset();
			colors.Clear();
		}

		/// <summary>
		/// The color of the series with the given index.
		/// </summary>
		internal Color GetNextColor(int index)
		{
			while (colors.Count <= index)
				colors.Add(palette.GetNextColor());
			return colors[index];
		}
	}
}
