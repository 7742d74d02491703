using System;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Specifies the type of chart a <see cref="ChartGroup"/> draws.
	/// </summary>
	public enum Chart2DTypeEnum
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

	/// <summary>
	/// Specifies the line pattern of a data series.
	/// </summary>
	public enum LinePatternEnum
	{
		Solid,
		Dash,
		Dot,
		DashDot,
		DashDotDot,
		None,
	}

	/// <summary>
	/// Specifies the shape of the symbols of a data series.
	/// </summary>
	public enum SymbolShapeEnum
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

	/// <summary>
	/// Specifies the gradient filling of a background. The values match those of the style
	/// engine, so the two are cast by value.
	/// </summary>
	public enum GradientStyleEnum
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
		/// <summary>The gradient runs down from the top left corner to the bottom right corner (the same filling as DiagonalBack).</summary>
		DiagonalDown = DiagonalBack,
	}

	/// <summary>
	/// Specifies the hatch filling of a background. The values match those of the style engine.
	/// </summary>
	public enum HatchStyleEnum
	{
		None = C1.Util.Styles.HatchStyleEnum.None,
		Horizontal = C1.Util.Styles.HatchStyleEnum.Horizontal,
		Vertical = C1.Util.Styles.HatchStyleEnum.Vertical,
		ForwardDiagonal = C1.Util.Styles.HatchStyleEnum.ForwardDiagonal,
		BackwardDiagonal = C1.Util.Styles.HatchStyleEnum.BackwardDiagonal,
		Cross = C1.Util.Styles.HatchStyleEnum.Cross,
		DiagonalCross = C1.Util.Styles.HatchStyleEnum.DiagonalCross,
		Percent05 = C1.Util.Styles.HatchStyleEnum.Percent05,
		Percent10 = C1.Util.Styles.HatchStyleEnum.Percent10,
		Percent20 = C1.Util.Styles.HatchStyleEnum.Percent20,
		Percent25 = C1.Util.Styles.HatchStyleEnum.Percent25,
		Percent30 = C1.Util.Styles.HatchStyleEnum.Percent30,
		Percent40 = C1.Util.Styles.HatchStyleEnum.Percent40,
		Percent50 = C1.Util.Styles.HatchStyleEnum.Percent50,
		Percent60 = C1.Util.Styles.HatchStyleEnum.Percent60,
		Percent70 = C1.Util.Styles.HatchStyleEnum.Percent70,
		Percent75 = C1.Util.Styles.HatchStyleEnum.Percent75,
		Percent80 = C1.Util.Styles.HatchStyleEnum.Percent80,
		Percent90 = C1.Util.Styles.HatchStyleEnum.Percent90,
		LightDownwardDiagonal = C1.Util.Styles.HatchStyleEnum.LightDownwardDiagonal,
		LightUpwardDiagonal = C1.Util.Styles.HatchStyleEnum.LightUpwardDiagonal,
		DarkDownwardDiagonal = C1.Util.Styles.HatchStyleEnum.DarkDownwardDiagonal,
		DarkUpwardDiagonal = C1.Util.Styles.HatchStyleEnum.DarkUpwardDiagonal,
		WideDownwardDiagonal = C1.Util.Styles.HatchStyleEnum.WideDownwardDiagonal,
		WideUpwardDiagonal = C1.Util.Styles.HatchStyleEnum.WideUpwardDiagonal,
		LightVertical = C1.Util.Styles.HatchStyleEnum.LightVertical,
		LightHorizontal = C1.Util.Styles.HatchStyleEnum.LightHorizontal,
		NarrowVertical = C1.Util.Styles.HatchStyleEnum.NarrowVertical,
		NarrowHorizontal = C1.Util.Styles.HatchStyleEnum.NarrowHorizontal,
		DarkVertical = C1.Util.Styles.HatchStyleEnum.DarkVertical,
		DarkHorizontal = C1.Util.Styles.HatchStyleEnum.DarkHorizontal,
		DashedDownwardDiagonal = C1.Util.Styles.HatchStyleEnum.DashedDownwardDiagonal,
		DashedUpwardDiagonal = C1.Util.Styles.HatchStyleEnum.DashedUpwardDiagonal,
		DashedHorizontal = C1.Util.Styles.HatchStyleEnum.DashedHorizontal,
		DashedVertical = C1.Util.Styles.HatchStyleEnum.DashedVertical,
		SmallConfetti = C1.Util.Styles.HatchStyleEnum.SmallConfetti,
		LargeConfetti = C1.Util.Styles.HatchStyleEnum.LargeConfetti,
		ZigZag = C1.Util.Styles.HatchStyleEnum.ZigZag,
		Wave = C1.Util.Styles.HatchStyleEnum.Wave,
		DiagonalBrick = C1.Util.Styles.HatchStyleEnum.DiagonalBrick,
		HorizontalBrick = C1.Util.Styles.HatchStyleEnum.HorizontalBrick,
		Weave = C1.Util.Styles.HatchStyleEnum.Weave,
		Plaid = C1.Util.Styles.HatchStyleEnum.Plaid,
		Divot = C1.Util.Styles.HatchStyleEnum.Divot,
		DottedGrid = C1.Util.Styles.HatchStyleEnum.DottedGrid,
		DottedDiamond = C1.Util.Styles.HatchStyleEnum.DottedDiamond,
		Shingle = C1.Util.Styles.HatchStyleEnum.Shingle,
		Trellis = C1.Util.Styles.HatchStyleEnum.Trellis,
		Sphere = C1.Util.Styles.HatchStyleEnum.Sphere,
		SmallGrid = C1.Util.Styles.HatchStyleEnum.SmallGrid,
		SmallCheckerBoard = C1.Util.Styles.HatchStyleEnum.SmallCheckerBoard,
		LargeCheckerBoard = C1.Util.Styles.HatchStyleEnum.LargeCheckerBoard,
		OutlinedDiamond = C1.Util.Styles.HatchStyleEnum.OutlinedDiamond,
		SolidDiamond = C1.Util.Styles.HatchStyleEnum.SolidDiamond,
	}

	/// <summary>
	/// Specifies the line style of a border. The values match those of the style engine.
	/// </summary>
	public enum BorderStyleEnum
	{
		Invalid = -1,
		None = C1.Util.Styles.Borders.BorderStyleEnum.None,
		Solid = C1.Util.Styles.Borders.BorderStyleEnum.Solid,
		MediumSolid = C1.Util.Styles.Borders.BorderStyleEnum.MediumSolid,
		ThickSolid = C1.Util.Styles.Borders.BorderStyleEnum.ThickSolid,
		Opaque = C1.Util.Styles.Borders.BorderStyleEnum.Opaque,
	}

	/// <summary>
	/// Specifies the horizontal alignment of an element's text.
	/// </summary>
	public enum AlignHorzEnum
	{
		Near = C1.Util.Styles.AlignHorzEnum.Near,
		Center = C1.Util.Styles.AlignHorzEnum.Center,
		Far = C1.Util.Styles.AlignHorzEnum.Far,
		Justify = C1.Util.Styles.AlignHorzEnum.Justify,
		General = C1.Util.Styles.AlignHorzEnum.General,
	}

	/// <summary>
	/// Specifies the vertical alignment of an element's text.
	/// </summary>
	public enum AlignVertEnum
	{
		Top = C1.Util.Styles.AlignVertEnum.Top,
		Center = C1.Util.Styles.AlignVertEnum.Center,
		Bottom = C1.Util.Styles.AlignVertEnum.Bottom,
	}

	/// <summary>
	/// Specifies the placement of an element's image.
	/// </summary>
	public enum AlignImageEnum
	{
		Left = C1.Util.Styles.AlignImageEnum.Left,
		Right = C1.Util.Styles.AlignImageEnum.Right,
		Top = C1.Util.Styles.AlignImageEnum.Top,
		Bottom = C1.Util.Styles.AlignImageEnum.Bottom,
		Center = C1.Util.Styles.AlignImageEnum.Center,
		Scale = C1.Util.Styles.AlignImageEnum.Scale,
		Stretch = C1.Util.Styles.AlignImageEnum.Stretch,
		Tile = C1.Util.Styles.AlignImageEnum.Tile,
		Hide = C1.Util.Styles.AlignImageEnum.Hide,
	}

	/// <summary>
	/// Specifies the rotation of an element's text.
	/// </summary>
	public enum RotationEnum
	{
		Rotate0 = C1.Util.Styles.RotationEnum.Rotate0,
		Rotate90 = C1.Util.Styles.RotationEnum.Rotate90,
		Rotate180 = C1.Util.Styles.RotationEnum.Rotate180,
		Rotate270 = C1.Util.Styles.RotationEnum.Rotate270,
	}

	/// <summary>
	/// Specifies the format of the axis annotation. The values match
	/// <see cref="C1.Win.C1ChartBase.AnnotationFormatEnum"/>.
	/// </summary>
	public enum FormatEnum
	{
		NumericGeneral = C1ChartBase.AnnotationFormatEnum.NumericGeneral,
		NumericCurrency = C1ChartBase.AnnotationFormatEnum.NumericCurrency,
		NumericExponential = C1ChartBase.AnnotationFormatEnum.NumericExponential,
		NumericPercentage = C1ChartBase.AnnotationFormatEnum.NumericPercentage,
		NumericRoundtrip = C1ChartBase.AnnotationFormatEnum.NumericRoundtrip,
		NumericHexadecimal = C1ChartBase.AnnotationFormatEnum.NumericHexadecimal,
		NumericManual = C1ChartBase.AnnotationFormatEnum.NumericManual,
		DateGeneral = C1ChartBase.AnnotationFormatEnum.DateGeneral,
		DateShort = C1ChartBase.AnnotationFormatEnum.DateShort,
		DateLong = C1ChartBase.AnnotationFormatEnum.DateLong,
		DateFull = C1ChartBase.AnnotationFormatEnum.DateFull,
		DateFullShortTime = C1ChartBase.AnnotationFormatEnum.DateFullShortTime,
		DateGeneralShortTime = C1ChartBase.AnnotationFormatEnum.DateGeneralShortTime,
		DateShortTime = C1ChartBase.AnnotationFormatEnum.DateShortTime,
		DateLongTime = C1ChartBase.AnnotationFormatEnum.DateLongTime,
		DateMonth = C1ChartBase.AnnotationFormatEnum.DateMonth,
		DateYear = C1ChartBase.AnnotationFormatEnum.DateYear,
		DateRFC1123 = C1ChartBase.AnnotationFormatEnum.DateRFC1123,
		DateSortable = C1ChartBase.AnnotationFormatEnum.DateSortable,
		DateUniversalSortable = C1ChartBase.AnnotationFormatEnum.DateUniversalSortable,
		DateUniversal = C1ChartBase.AnnotationFormatEnum.DateUniversal,
		DateManual = C1ChartBase.AnnotationFormatEnum.DateManual,
	}

	/// <summary>
	/// Specifies which coordinates are used to find the data point nearest to a point.
	/// </summary>
	public enum CoordinateFocusEnum
	{
		XandYCoord,
		XCoord,
		YCoord,
	}

	/// <summary>
	/// Specifies how a data series is displayed.
	/// </summary>
	public enum SeriesDisplayEnum
	{
		Show,
		Hide,
		Exclude,
		ExcludeHoles,
	}

	/// <summary>
	/// Specifies how the curve of a series is fitted through its points.
	/// </summary>
	public enum FitTypeEnum
	{
		Line,
		Spline,
		Beziers,
		NurbShape,
	}

	/// <summary>
	/// Specifies which appearance properties change when a data element is highlighted.
	/// </summary>
	[Flags]
	public enum DataAppearanceEnum
	{
		None = 0,
		Offset = 0x1,
		SymbolSize = 0x2,
		SymbolColor = 0x4,
		SymbolOutlineColor = 0x8,
		SymbolShape = 0x10,
		LineColor = 0x20,
		LineThickness = 0x40,
		LinePattern = 0x80,
		LineLineJoin = 0x100,
		LineMiterLimit = 0x200,
		FillColor1 = 0x400,
		FillColor2 = 0x800,
		FillAlpha = 0x1000,
		FillType = 0x2000,
		FillGradientStyle = 0x4000,
		FillHatchStyle = 0x8000,
		FillImage = 0x10000,
	}

	/// <summary>
	/// Specifies how the colors of the data series are generated.
	/// </summary>
	public enum ColorGeneration
	{
		Standard,
		GrayScale,
		Pastel,
		Warm,
		Cool,
		Custom,
		CopyCurrentToCustom,
	}

	/// <summary>
	/// Specifies the axes an interactive action changes.
	/// </summary>
	[Flags]
	public enum AxisFlagEnum
	{
		X = 1,
		Y = 2,
		Z = 4,
		AxesXY = X | Y,
	}

	/// <summary>
	/// Specifies the position of a label relative to the point it is attached to.
	/// </summary>
	public enum LabelCompassEnum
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

	/// <summary>
	/// Specifies the action a mouse or keyboard input starts.
	/// </summary>
	public enum ActionResult
	{
		None,
		Rotate,
		Scale,
		Translate,
		Zoom,
	}

	/// <summary>
	/// Specifies the type of a trend line.
	/// </summary>
	public enum TrendLineTypeEnum
	{
		Polynom,
		Exponent,
		Logarithmic,
		Power,
		Fourier,
		MovingAverage,
		Average,
		Minimum,
		Maximum,
	}

	/// <summary>
	/// Specifies the plot element that is highlighted.
	/// </summary>
	public enum PlotElementEnum
	{
		Points,
		Series,
	}

	/// <summary>
	/// Specifies how a histogram is displayed.
	/// </summary>
	public enum DisplayTypeEnum
	{
		Histogram,
		FrequencyGraph,
		SteppedFrequencyGraph,
	}

	/// <summary>
	/// Specifies how the points a point style applies to are selected.
	/// </summary>
	public enum PointStyleSelectionEnum
	{
		Index,
		Custom,
		SeriesMinX,
		SeriesMaxX,
		SeriesMinY,
		SeriesMaxY,
		DataMinX,
		DataMaxX,
		DataMinY,
		DataMaxY,
	}

	/// <summary>
	/// Specifies how the histogram intervals are built.
	/// </summary>
	public enum IntervalMethodEnum
	{
		Automatic,
		SemiAutomatic,
		XDataBoundaries,
	}

	/// <summary>
	/// Specifies the type of a filling.
	/// </summary>
	public enum FillTypeEnum
	{
		SolidColor,
		Gradient,
		Hatch,
		Texture,
	}

	/// <summary>
	/// Specifies how a label is attached to the chart.
	/// </summary>
	public enum AttachMethodEnum
	{
		Coordinate,
		DataCoordinate,
		DataIndex,
		DataIndexY,
	}

	/// <summary>
	/// Specifies a shading slot of the 3D view.
	/// </summary>
	public enum ColorSlot
	{
		Horizontal2,
		Vertical2,
	}

	/// <summary>
	/// Specifies the region of the chart a point lies in.
	/// </summary>
	public enum ChartRegionEnum
	{
		Nowhere = 0,
		Chart = 1,
		Header = 2,
		Footer = 3,
		Legend = 4,
		ChartArea = 5,
		XAxis = 6,
		YAxis = 7,
		Y2Axis = 8,
		PlotArea = 9,
		ChartLabel = 10,
	}

	/// <summary>
	/// Specifies the buttons shown on an axis scroll bar.
	/// </summary>
	[Flags]
	public enum AxisScrollBarButtonFlags
	{
		NoButtons = 0,
		ScrollButtons = 1,
		ScaleButton = 2,
		ScaleAndScrollButtons = ScrollButtons | ScaleButton,
	}

	/// <summary>
	/// Specifies how a data element becomes highlighted.
	/// </summary>
	public enum HighlightActivationEnum
	{
		Disabled,
		MouseOver,
		Click,
	}

	/// <summary>
	/// Specifies the kind of code a function holds.
	/// </summary>
	public enum FunctionCodeTypeEnum
	{
		Formula,
		Method,
		Unit,
	}

	/// <summary>
	/// Specifies the language of a function's code.
	/// </summary>
	public enum FunctionCodeLanguageEnum
	{
		CSharp,
		VB,
	}

	/// <summary>
	/// Specifies where the points of a polygon come from.
	/// </summary>
	public enum PolygonSourceEnum
	{
		DataSeries,
		Arrays,
	}

	/// <summary>
	/// Specifies the shading of the 3D sides.
	/// </summary>
	public enum ShadingEnum
	{
		None,
		ColorDark,
	}

	/// <summary>
	/// Specifies how the lines of a function are plotted.
	/// </summary>
	public enum PlotLinesMethodEnum
	{
		Lines,
		Splines,
	}

	/// <summary>
	/// Specifies the filter applied to the points of a series before they are plotted.
	/// </summary>
	public enum PlotFilterMethodEnum
	{
		None,
		Alternative,
	}

	/// <summary>
	/// Specifies a data array of a series.
	/// </summary>
	public enum DataArrayEnum
	{
		Y,
		Y1,
		Y2,
		Y3,
	}

	/// <summary>
	/// Specifies the look of the axis scroll bar.
	/// </summary>
	public enum ScrollBarAppearanceEnum
	{
		Normal,
		Flat,
		XP,
	}

	/// <summary>
	/// Specifies the keys that scroll the axis scroll bar.
	/// </summary>
	[Flags]
	public enum ScrollKeyFlags
	{
		None = 0,
		Arrows = 1,
	}

	/// <summary>
	/// Specifies the shape of an alarm zone.
	/// </summary>
	public enum AlarmZoneShapeEnum
	{
		Rectangle,
		Ellipse,
		Polygon,
	}

	/// <summary>
	/// Specifies how a value label is drawn.
	/// </summary>
	public enum ValueLabelAppearanceEnum
	{
		Label,
	}

	/// <summary>
	/// Specifies the input that selects an element.
	/// </summary>
	public enum SelectActionEnum
	{
		MouseOver,
		Click,
	}

	/// <summary>
	/// Specifies how the interaction mode stays active.
	/// </summary>
	[Flags]
	public enum InteractionAppearance
	{
		Default = 0,
		Sticky = 1,
	}

	/// <summary>
	/// Specifies how a printed chart is scaled on the page.
	/// </summary>
	public enum PrintScaleEnum
	{
		ActualSize = global::PrintScaleMode.ActualSize,
		ScaleToFit = global::PrintScaleMode.ScaleToFit,
		ScaleToWidth = global::PrintScaleMode.ScaleToWidth,
		ScaleToHeight = global::PrintScaleMode.ScaleToHeight,
		Stretch = global::PrintScaleMode.Stretch,
	}

	/// <summary>
	/// Identifies an axis.
	/// </summary>
	public enum AxisIdEnum
	{
		AxisX,
		AxisY,
		AxisY2,
	}

	/// <summary>
	/// Specifies the options of the automatic label arrangement.
	/// </summary>
	[Flags]
	public enum AutoLabelArrangementOptions
	{
		Default = 0,
		AutoArrangeDataAndOtherLabels = 0x100,
	}

	/// <summary>
	/// Specifies the method of the automatic label arrangement.
	/// </summary>
	public enum AutoLabelArrangementMethodEnum
	{
		Greedy,
		Annealing,
		Decimation,
	}

	/// <summary>
	/// Specifies how the points of a series relate to the points of the other series.
	/// </summary>
	public enum Chart2DLayoutEnum
	{
		None,
	}

	/// <summary>
	/// Specifies the shape of 3D bars.
	/// </summary>
	public enum BarAppearanceEnum
	{
		Bar,
		Cone,
		Pyramid,
	}

	/// <summary>
	/// Specifies which values label the axis of a Gantt chart.
	/// </summary>
	public enum GanttAxisLabelEnum
	{
		XValues,
		StartAndEnd,
	}

}

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Specifies how an axis is annotated.
	/// </summary>
	public enum AnnotationMethodEnum
	{
		Values,
		ValueLabels,
	}
}
