using System.Drawing.Drawing2D;

namespace C1.Win.FlexReport.Chart
{
	// The enums of the chart field's settings. Where the 2D (C1.Win.C1Chart) or 3D (C1.Win.C1Chart3D)
	// chart has the same setting, the members keep its names and order, so a value maps onto the
	// chart by its number.

	/// <summary>The type of a 2D chart group.</summary>
	public enum Chart2DType
	{
		XYPlot,
		Pie,
		Bar,
		Area,
		Polar,
		Radar,
		Bubble,
		HiLo,
		HiLoOpenClose,
		Candle,
		Gantt,
		Step,
		Histogram,
	}

	/// <summary>The type of a 3D chart group.</summary>
	public enum Chart3DType
	{
		Surface,
		Bar,
		Scatter,
	}

	/// <summary>The identity of an axis of a 2D chart.</summary>
	public enum ChartAxisId
	{
		X,
		Y,
		Y2,
	}

	/// <summary>The side of the chart a title, legend or axis is placed on.</summary>
	public enum ChartCompass
	{
		North,
		South,
		East,
		West,
	}

	/// <summary>The position of a label relative to the point it is attached to.</summary>
	public enum ChartLabelCompass
	{
		East,
		North,
		South,
		West,
		NorthEast,
		NorthWest,
		SouthEast,
		SouthWest,
		Auto,
		Radial,
		RadialText,
		Orthogonal,
	}

	/// <summary>How a chart label is attached.</summary>
	public enum ChartAttachMethod
	{
		Coordinate,
		DataCoordinate,
		DataIndex,
		DataIndexY,
	}

	/// <summary>The plane of a label of a 3D chart.</summary>
	public enum ChartLabelView3D
	{
		None,
	}

	/// <summary>The pattern of a line.</summary>
	public enum ChartLinePattern
	{
		Solid,
		Dash,
		Dot,
		DashDot,
		DashDotDot,
		None,
	}

	/// <summary>The join of line segments.</summary>
	public enum ChartLineJoin
	{
		Miter = LineJoin.Miter,
		Bevel = LineJoin.Bevel,
		Round = LineJoin.Round,
		MiterClipped = LineJoin.MiterClipped,
	}

	/// <summary>The shape of the symbol of a data point.</summary>
	public enum ChartSymbolShape
	{
		None,
		Dot,
		Box,
		Tri,
		Diamond,
		Star,
		VerticalLine,
		HorizontalLine,
		Cross,
		Circle,
		Square,
		InvertedTri,
		OpenTri,
		OpenInvertedTri,
		OpenDiamond,
		DiagCross,
	}

	/// <summary>How the points of a series are joined.</summary>
	public enum ChartFitType
	{
		Line,
		Spline,
		Beziers,
		NurbShape,
	}

	/// <summary>The kind of a fill.</summary>
	public enum ChartFillType
	{
		SolidColor,
		Gradient,
		Hatch,
		Texture,
	}

	/// <summary>The direction of a gradient fill.</summary>
	public enum ChartGradientStyle
	{
		None,
		Horizontal,
		Vertical,
		Diagonal,
		DiagonalBack,
		Radial,
		FromCenter,
		HorizontalCenter,
		VerticalCenter,
		DiagonalCenter,
		DiagonalBackCenter,
	}

	/// <summary>The pattern of a hatch fill.</summary>
	public enum ChartHatchStyle
	{
		Horizontal = HatchStyle.Horizontal,
		Vertical = HatchStyle.Vertical,
		ForwardDiagonal = HatchStyle.ForwardDiagonal,
		BackwardDiagonal = HatchStyle.BackwardDiagonal,
		Cross = HatchStyle.Cross,
		DiagonalCross = HatchStyle.DiagonalCross,
	}

	/// <summary>How the frequencies of a histogram series are shown.</summary>
	public enum ChartHistogramDisplayType
	{
		Histogram,
		FrequencyGraph,
		SteppedFrequencyGraph,
	}

	/// <summary>How the intervals of a histogram series are made.</summary>
	public enum ChartHistogramIntervalMethod
	{
		Automatic,
		SemiAutomatic,
		XDataBoundaries,
	}

	/// <summary>The shape of an alarm zone.</summary>
	public enum ChartAlarmZoneShape
	{
		Rectangle,
		Ellipse,
		Polygon,
	}

	/// <summary>The appearance of an axis value label.</summary>
	public enum ChartValueLabelAppearance
	{
		Label,
	}

	/// <summary>The shape of the bars of a bar chart.</summary>
	public enum ChartBarAppearance
	{
		Default,
		Cone,
		Pyramid,
	}

	/// <summary>How the legend of a pie chart lists the slices.</summary>
	public enum ChartPieLegendLayout
	{
		None,
	}

	/// <summary>How the slices of a pie chart are set apart.</summary>
	public enum ChartPieSliceDetachment
	{
		NoDetachment,
	}

	/// <summary>How the colors of the categories and series are chosen.</summary>
	public enum ChartColorMode
	{
		Default,
	}

	/// <summary>The colors a <see cref="ColorGenerator"/> gives.</summary>
	public enum ChartColorGeneration
	{
		Standard,
		GrayScale,
		Pastel,
		Warm,
		Cool,
		CustomByDataColor,
		CustomByPalette,
	}

	/// <summary>The width of the bars of a 3D bar chart.</summary>
	public enum Chart3DBarFormat
	{
		Fixed,
		Histogram,
	}

	/// <summary>How the contours of a 3D chart are drawn.</summary>
	public enum Chart3DContourMethod
	{
		Default,
		Lines,
		Bands,
	}

	/// <summary>How the zones of a 3D chart are filled.</summary>
	public enum Chart3DZoneMethod
	{
		Contours,
		Cells,
	}

	/// <summary>The type of the legend of a 3D chart.</summary>
	public enum Chart3DLegendType
	{
		Continuous,
		Stepped,
	}

	/// <summary>The separator of the ranges of a stepped 3D legend.</summary>
	public enum Chart3DLegendSeparator
	{
		Ellipsis,
		Dash,
		To,
	}

	/// <summary>The orientation of the legend entries.</summary>
	public enum ChartLegendOrientation
	{
		Auto,
		Horizontal,
		Vertical,
	}
}
