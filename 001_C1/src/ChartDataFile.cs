using System;
using C1.Win.C1Chart;

/// <summary>
/// What ChartData.SaveDataToFile writes and LoadDataFromFile reads: the series of a chart group,
/// with their settings and values.
/// </summary>
internal class ChartDataFile
{
	ChartDataSeries[] _series = new ChartDataSeries[0];

	public ChartDataFile()
	{
	}

	public ChartDataFile(ChartData data)
	{
		_series = new ChartDataSeries[data.SeriesList.Count];
		((System.Collections.ICollection)data.SeriesList).CopyTo(_series, 0);
	}

	/// <summary>The series, in the order of the group.</summary>
	public ChartDataSeries[] Series
	{
		get { return _series; }
		set { _series = value != null ? value : new ChartDataSeries[0]; }
	}

	/// <summary>Adds the series read from the file to the group's data.</summary>
	public void SavedToControl(ChartData data)
	{
		foreach (ChartDataSeries series in _series)
		{
			ChartDataSeries target = data.SeriesList.AddNewSeries();
			DataSeriesSerializer.Copy(series, target);
		}
	}
}

/// <summary>
/// The settings and values of one series as XML, so that an editor can put a series back as it
/// was.
/// </summary>
internal class DataSeriesSerializer
{
	ChartDataSeries _series;

	public DataSeriesSerializer()
	{
		_series = new ChartDataSeries();
	}

	public DataSeriesSerializer(ChartDataSeries series)
	{
		_series = series;
	}

	/// <summary>The series written or read.</summary>
	public ChartDataSeries Series
	{
		get { return _series; }
		set { _series = value; }
	}

	/// <summary>Gives the read settings and values to the series.</summary>
	public void SetChartDataSeries(ChartDataSeries target)
	{
		Copy(_series, target);
	}

	/// <summary>Copies the settings and values of one series into another.</summary>
	internal static void Copy(ChartDataSeries source, ChartDataSeries target)
	{
		if (source == null || target == null)
			return;
		target.Label = source.Label;
		target.LineStyle.Color = source.LineStyle.Color;
		target.LineStyle.Pattern = source.LineStyle.Pattern;
		target.LineStyle.Thickness = source.LineStyle.Thickness;
		target.SymbolStyle.Color = source.SymbolStyle.Color;
		target.SymbolStyle.Shape = source.SymbolStyle.Shape;
		target.SymbolStyle.Size = source.SymbolStyle.Size;
		target.SymbolStyle.OutlineColor = source.SymbolStyle.OutlineColor;
		target.SymbolStyle.OutlineWidth = source.SymbolStyle.OutlineWidth;
		target.FillStyle.CopyFrom(source.FillStyle);
		target.FitType = source.FitType;
		target.Display = source.Display;
		target.LegendEntry = source.LegendEntry;
		target.Offset = source.Offset;
		target.AutoEnumerate = source.AutoEnumerate;
		target.TooltipText = source.TooltipText;
		target.X.CopyDataIn(source.X.CopyDataOut());
		target.Y.CopyDataIn(source.Y.CopyDataOut());
		target.Y1.CopyDataIn(source.Y1.CopyDataOut());
		target.Y2.CopyDataIn(source.Y2.CopyDataOut());
		target.Y3.CopyDataIn(source.Y3.CopyDataOut());
	}
}

/// <summary>
/// Follows an XML read or write: it is told of each value, and counts them.
/// </summary>
internal class SerializationOwner
{
	int _count;

	/// <summary>The number of values read or written so far.</summary>
	internal int Count
	{
		get { return _count; }
	}

	internal void OnValue()
	{
		_count++;
	}
}
