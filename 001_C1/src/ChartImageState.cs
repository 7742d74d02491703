using System;
using System.Collections.Generic;
using System.Drawing;
using C1.Win.C1Chart;

/// <summary>
/// Keeps the pictures of a chart across a reload of its settings (the saved settings hold no
/// pictures), and names the value arrays the chart types bind.
/// </summary>
internal static class ChartImageState
{
	/// <summary>
	/// The pictures of the titles, of the chart labels and of the series fills, in that order.
	/// </summary>
	public static Image[] SaveImages(C1Chart chart)
	{
		List<Image> images = new List<Image>();
		images.Add(chart.Header.Image);
		images.Add(chart.Footer.Image);
		foreach (C1.Win.C1Chart.Label label in chart.ChartLabels.LabelsCollection)
			images.Add(label.Image);
		foreach (ChartGroup group in chart.ChartGroups.ChartGroupsCollection)
			foreach (ChartDataSeries series in group.ChartData.SeriesList)
				images.Add(series.FillStyle.Image);
		return images.ToArray();
	}

	/// <summary>
	/// Gives the pictures saved by <see cref="SaveImages"/> back, in the same order, as far as the
	/// chart still has the elements.
	/// </summary>
	public static void RestoreImages(C1Chart chart, Image[] images)
	{
		if (images == null)
			return;
		int i = 0;
		if (i < images.Length) chart.Header.Image = images[i++];
		if (i < images.Length) chart.Footer.Image = images[i++];
		foreach (C1.Win.C1Chart.Label label in chart.ChartLabels.LabelsCollection)
			if (i < images.Length) label.Image = images[i++];
		foreach (ChartGroup group in chart.ChartGroups.ChartGroupsCollection)
			foreach (ChartDataSeries series in group.ChartData.SeriesList)
				if (i < images.Length) series.FillStyle.Image = images[i++];
	}

	/// <summary>
	/// The names of the value arrays (X, Y, Y1, Y2, Y3) a series of the chart type uses.
	/// </summary>
	public static string[] GetValueNames(Chart2DTypeEnum chartType)
	{
		string[] names;
		switch (chartType)
		{
			case Chart2DTypeEnum.Bubble:
				names = new string[] { "X", "Y", "Size" };
				break;
			case Chart2DTypeEnum.HiLo:
				names = new string[] { "X", "High", "Low" };
				break;
			case Chart2DTypeEnum.Gantt:
				names = new string[] { "X", "Start", "End" };
				break;
			case Chart2DTypeEnum.HiLoOpenClose:
			case Chart2DTypeEnum.Candle:
				names = new string[] { "X", "High", "Low", "Open", "Close" };
				break;
			default:
				names = new string[] { "X", "Y" };
				break;
		}
		for (int i = 0; i < names.Length; i++)
			names[i] = LocalizationManager.GetString(names[i]);
		return names;
	}
}
