using System;
using System.Collections;
using System.ComponentModel;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Reads and applies the chart layouts offered by the designer galleries. A layout is a set
	/// of flags: chart type (1 scatter, 2 bar, none surface), 4 mesh, 8 shading, 16 contours
	/// (scatter: depth cue), 32 zones, 64 drop lines, 128 seen from above.
	/// </summary>
	internal class ChartTypeApplier
	{
		internal const int Scatter = 1;
		internal const int Bar = 2;
		internal const int Meshed = 4;
		internal const int Shaded = 8;
		internal const int Contoured = 16;
		internal const int Zoned = 32;
		internal const int DropLines = 64;
		internal const int TopView = 128;

		private C1Chart3D _chart;
		private int _layout;

		internal ChartTypeApplier(C1Chart3D chart)
		{
			_chart = chart;
			_layout = GetChartType(chart);
		}

		internal C1Chart3D Chart
		{
			get { return _chart; }
		}

		/// <summary>
		/// Returns the layout of a chart.
		/// </summary>
		internal static int GetChartType(C1Chart3D chart)
		{
			if (chart == null || chart.ChartGroups.Group0 == null)
				return Meshed | Shaded;
			Chart3DGroup g = chart.ChartGroups.Group0;
			int layout = 0;
			if (g.ChartType == Chart3DTypeEnum.Scatter)
				layout |= Scatter | Meshed | Shaded;
			else if (g.ChartType == Chart3DTypeEnum.Bar)
				layout |= Bar;
			if (g.ChartType != Chart3DTypeEnum.Scatter)
			{
				if (g.Elevation.IsMeshed) layout |= Meshed;
				if (g.Elevation.IsShaded) layout |= Shaded;
				if (g.Contour.IsContoured) layout |= Contoured;
				if (g.Contour.IsZoned) layout |= Zoned;
			}
			else
			{
				if (g.Elevation.DepthCue) layout |= Zoned;
				if (g.Elevation.DropLines) layout |= DropLines;
			}
			if (Math.Abs(chart.ChartArea.View.RotationX - 90) < 0.5)
				layout |= TopView;
			return layout;
		}

		/// <summary>
		/// Returns the layout with the flags that do not apply to its chart type cleared.
		/// </summary>
		internal static int GetLayoutIndex(int layout)
		{
			if ((layout & Scatter) != 0)
				return layout & (Scatter | Meshed | Shaded | Zoned | DropLines | TopView);
			return layout & ~(Scatter | DropLines);
		}

		/// <summary>
		/// Chooses the layout that Update applies.
		/// </summary>
		internal void SelectType(int layout)
		{
			_layout = layout;
		}

		/// <summary>
		/// Applies the chosen layout to a chart.
		/// </summary>
		internal void Update(C1Chart3D chart)
		{
			if (chart == null)
				return;
			chart.ChartGroups.Initialize();
			Chart3DGroup g = chart.ChartGroups.Group0;
			chart.BeginInit();
			if ((_layout & Scatter) != 0)
			{
				g.ChartType = Chart3DTypeEnum.Scatter;
				g.Elevation.DepthCue = (_layout & Zoned) != 0;
				g.Elevation.DropLines = (_layout & DropLines) != 0;
			}
			else
			{
				g.ChartType = (_layout & Bar) != 0 ? Chart3DTypeEnum.Bar : Chart3DTypeEnum.Surface;
				g.Elevation.IsMeshed = (_layout & Meshed) != 0;
				g.Elevation.IsShaded = (_layout & Shaded) != 0;
				g.Contour.IsContoured = (_layout & Contoured) != 0;
				g.Contour.IsZoned = (_layout & Zoned) != 0;
			}
			Chart3DView view = chart.ChartArea.View;
			if ((_layout & TopView) != 0)
			{
				view.RotationX = 90;
				view.RotationZ = 0;
			}
			else if (Math.Abs(view.RotationX - 90) < 0.5)
				view.ResetTransformation();
			chart.EndInit();
		}

		/// <summary>
		/// Returns the name of a layout for the galleries.
		/// </summary>
		internal string GetString(int layout)
		{
			ArrayList parts = new ArrayList();
			if ((layout & Scatter) != 0)
			{
				parts.Add(LocalizationManager.GetString("Scatter"));
				if ((layout & Zoned) != 0) parts.Add(LocalizationManager.GetString("depth cue"));
				if ((layout & DropLines) != 0) parts.Add(LocalizationManager.GetString("drop lines"));
			}
			else
			{
				parts.Add(LocalizationManager.GetString((layout & Bar) != 0 ? "Bar" : "Surface"));
				if ((layout & Meshed) != 0) parts.Add(LocalizationManager.GetString("mesh"));
				if ((layout & Shaded) != 0) parts.Add(LocalizationManager.GetString("shaded"));
				if ((layout & Contoured) != 0) parts.Add(LocalizationManager.GetString("contours"));
				if ((layout & Zoned) != 0) parts.Add(LocalizationManager.GetString("zones"));
			}
			if ((layout & TopView) != 0)
				parts.Add(LocalizationManager.GetString("from above"));
			return string.Join(", ", (string[])parts.ToArray(typeof(string)));
		}
	}
}
