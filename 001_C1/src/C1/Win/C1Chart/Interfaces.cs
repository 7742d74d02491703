using System;
using System.Drawing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// A function of one variable that the chart calls to compute the points of a function plot.
	/// Runtime-compiled function code implements it.
	/// </summary>
	public interface ISimpleFunction
	{
		/// <summary>Calculates the value of the function at x.</summary>
		double Calculate(double x);
	}

	/// <summary>
	/// A trend line whose points are computed by user code.
	/// </summary>
	public interface ICustomTrendLine
	{
		/// <summary>Calculates the trend line for the given data.</summary>
		void Calculate(TrendLine tl, double[] x, double[] y);
		/// <summary>Gets the x values of the calculated trend line.</summary>
		double[] GetXValues();
		/// <summary>Gets the y values of the calculated trend line.</summary>
		double[] GetYValues();
		/// <summary>Gets the value of the trend line at x.</summary>
		double GetY(double x);
		/// <summary>Gets the text of the trend line.</summary>
		string Text { get; }
	}

	/// <summary>
	/// An element of the chart that has an entry in the legend.
	/// </summary>
	public interface ChartElement
	{
		/// <summary>Gets the text of the legend entry.</summary>
		string Label { get; }
	}

	/// <summary>
	/// An element that repaints its chart when it changes.
	/// </summary>
	public interface iNotifyChanges
	{
		/// <summary>Notifies the owner that the element changed.</summary>
		void NotifyChanges();
	}

	/// <summary>
	/// The chart control.
	/// </summary>
	public interface IC1ChartBase
	{
	}
}

namespace C1.Win.C1Chart.Designer
{
	/// <summary>
	/// A control that lists the data fields a chart can bind to.
	/// </summary>
	public interface IDataFieldProvider
	{
		/// <summary>Gets the field names of the data source.</summary>
		string[] GetFieldNames(object dataSource);
		/// <summary>Called when the data fields bound by the chart change.</summary>
		void FieldNamesChanged();
	}
}

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// The owner of a chart rectangle: the chart control or another rectangle.
	/// </summary>
	public interface iChartRect
	{
		/// <summary>Gets the size of the owner.</summary>
		Size Size { get; }
		/// <summary>Gets the scale factor applied while drawing.</summary>
		SizeF DrawFactor { get; }
		/// <summary>Invalidates the owner.</summary>
		void Invalidate();
		/// <summary>Invalidates a part of the owner.</summary>
		void Invalidate(Rectangle r);
	}

	/// <summary>
	/// The list of series a legend shows.
	/// </summary>
	public interface IChartSeriesInfo
	{
		/// <summary>Gets the number of entries.</summary>
		int Count { get; }
		/// <summary>Gets the labels of the entries.</summary>
		string[] GetLabels();
		/// <summary>Gets the labels of the entries, each label once.</summary>
		string[] GetLabelsUnique();
		/// <summary>Keeps the bounds the legend laid the entry out in.</summary>
		void SetSeriesRect(int index, System.Drawing.Rectangle r);
	}
}

/// <summary>
/// Maps between types and the names they are serialized under.
/// </summary>
internal interface IFunctionCollection
{
	string TypeToString(object value);
	Type StringToType(string name);
}

/// <summary>
/// An element made of several rectangles, each of which can be hit-tested.
/// </summary>
internal interface IRectangleMapProvider
{
	int RectCount { get; }
	Rectangle GetRect(int i);
}

/// <summary>
/// An object that holds coordinates (X and Y values or points) for a chart label or
/// polygon.
/// </summary>
public interface ChartCoordBase
{
	/// <summary>Repaints the chart after the coordinates changed.</summary>
	void NotifyChanges();
	/// <summary>Gets the value that marks a missing coordinate.</summary>
	double Hole { get; }
	/// <summary>Whether the value marks a missing coordinate.</summary>
	bool IsHole(double x);
	/// <summary>Gets the number of points.</summary>
	int Length { get; }
	/// <summary>Gets the store of the coordinates.</summary>
	object CoordData { get; }
	/// <summary>Gets the X values.</summary>
	C1.Win.C1Chart.ChartCoordArray X { get; }
	/// <summary>Gets the Y values.</summary>
	C1.Win.C1Chart.ChartCoordArray Y { get; }
}
