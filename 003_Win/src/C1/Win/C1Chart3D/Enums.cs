using System;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Specifies the chart type of a chart group.
	/// </summary>
	public enum Chart3DTypeEnum
	{
		/// <summary>Surface chart.</summary>
		Surface,
		/// <summary>Bar chart.</summary>
		Bar,
		/// <summary>Scatter chart.</summary>
		Scatter
	}

	/// <summary>
	/// Specifies the layout of the chart data.
	/// </summary>
	public enum DataLayoutEnum
	{
		/// <summary>Regular grid.</summary>
		GridData,
		/// <summary>Irregular grid.</summary>
		IrGridData,
		/// <summary>Point series.</summary>
		PointData
	}

	/// <summary>
	/// Specifies the format of a data file.
	/// </summary>
	public enum DataFormatEnum
	{
		/// <summary>The legacy text data format (.dat files).</summary>
		Chart7,
		/// <summary>XML.</summary>
		Xml
	}

	/// <summary>
	/// Specifies whether a data set is bound to a data source.
	/// </summary>
	public enum Chart3DSetTypeEnum
	{
		/// <summary>The data set holds its own values.</summary>
		Unbound
	}

	/// <summary>
	/// Specifies an axis.
	/// </summary>
	public enum AxisTypeEnum
	{
		/// <summary>No axis.</summary>
		None,
		/// <summary>X axis.</summary>
		AxisX,
		/// <summary>Y axis.</summary>
		AxisY,
		/// <summary>Z axis.</summary>
		AxisZ
	}

	/// <summary>
	/// Specifies how axis annotations are made.
	/// </summary>
	public enum AnnotationMethodEnum
	{
		/// <summary>Annotations show the axis values.</summary>
		Values,
		/// <summary>Annotations show the value labels of the axis.</summary>
		ValueLabels,
		/// <summary>Annotations show the row or column labels of the grid (X and Y axes).</summary>
		DataLabels
	}

	/// <summary>
	/// Specifies the predefined color sets of the contour styles.
	/// </summary>
	public enum ColorSetEnum
	{
		/// <summary>Colors set by the user.</summary>
		Custom,
		/// <summary>Red to violet.</summary>
		Rainbow,
		/// <summary>Violet to red.</summary>
		RevRainbow,
		/// <summary>Black to white.</summary>
		BlackWhite,
		/// <summary>White to black.</summary>
		WhiteBlack,
		/// <summary>Green to blue.</summary>
		GreenBlue,
		/// <summary>Red to white.</summary>
		RedWhite,
		/// <summary>Blue to pink.</summary>
		BluePink,
		/// <summary>Blue, white and red.</summary>
		BlueWhiteRed,
		/// <summary>Black, red and yellow.</summary>
		BlackRedYellow,
		/// <summary>Green, purple and yellow.</summary>
		GreenPurpleYellow
	}

	/// <summary>
	/// Specifies the width format of bars.
	/// </summary>
	public enum BarFormatEnum
	{
		/// <summary>Bars have a fixed width, in percent of the cell.</summary>
		Fixed,
		/// <summary>Bars fill their cells.</summary>
		Histogram
	}

	/// <summary>
	/// Specifies how zones are computed.
	/// </summary>
	public enum ZoneMethodEnum
	{
		/// <summary>Zones follow the contour lines.</summary>
		Contours,
		/// <summary>Each cell is filled with one color.</summary>
		Cells
	}

	/// <summary>
	/// Specifies how contours are computed.
	/// </summary>
	public enum ContourMethodEnum
	{
		/// <summary>Contours are traced through the triangles of each cell.</summary>
		Default,
		/// <summary>Contour lines are traced through whole cells.</summary>
		Lines,
		/// <summary>Contour bands are traced through whole cells.</summary>
		Bands
	}

	/// <summary>
	/// Specifies the kind of legend.
	/// </summary>
	public enum LegendTypeEnum
	{
		/// <summary>One entry for each contour level.</summary>
		Continuous,
		/// <summary>One entry for each zone between two levels.</summary>
		Stepped
	}

	/// <summary>
	/// Specifies the orientation of the legend.
	/// </summary>
	public enum LegendOrientationEnum
	{
		/// <summary>Follows the side the legend is attached to.</summary>
		Auto,
		/// <summary>Entries in a row.</summary>
		Horizontal,
		/// <summary>Entries in a column.</summary>
		Vertical
	}

	/// <summary>
	/// Specifies the separator between two values of a stepped legend entry.
	/// </summary>
	public enum LegendSeparatorEnum
	{
		/// <summary>"..."</summary>
		Ellipsis,
		/// <summary>" - "</summary>
		Dash,
		/// <summary>" to "</summary>
		To
	}

	/// <summary>
	/// Specifies a line pattern.
	/// </summary>
	public enum LinePatternEnum
	{
		/// <summary>Solid line.</summary>
		Solid,
		/// <summary>Dashed line.</summary>
		Dash,
		/// <summary>Dotted line.</summary>
		Dot,
		/// <summary>Dash-dot line.</summary>
		DashDot,
		/// <summary>Dash-dot-dot line.</summary>
		DashDotDot,
		/// <summary>No line.</summary>
		None
	}

	/// <summary>
	/// Specifies the shape of a symbol.
	/// </summary>
	public enum SymbolShapeEnum
	{
		/// <summary>No symbol.</summary>
		None,
		/// <summary>Filled square.</summary>
		Box,
		/// <summary>Filled circle.</summary>
		Dot,
		/// <summary>Open circle.</summary>
		Circle,
		/// <summary>Filled triangle.</summary>
		Tri,
		/// <summary>Filled diamond.</summary>
		Diamond,
		/// <summary>Cross.</summary>
		Cross
	}

	/// <summary>
	/// Specifies how the chart is redrawn while it is rotated or moved with the mouse.
	/// </summary>
	public enum PreviewMethodEnum
	{
		/// <summary>The full chart is drawn while moving.</summary>
		Normal,
		/// <summary>Only the bounding cube is drawn while moving.</summary>
		Cube
	}

	/// <summary>
	/// Specifies the actions of the chart interaction.
	/// </summary>
	public enum ActionEnum
	{
		/// <summary>No action.</summary>
		None,
		/// <summary>Starts a mouse drag.</summary>
		ModifyStart,
		/// <summary>Ends a mouse drag.</summary>
		ModifyEnd,
		/// <summary>Rotates the chart.</summary>
		Rotate,
		/// <summary>Scales the chart.</summary>
		Scale,
		/// <summary>Moves the chart.</summary>
		Translate,
		/// <summary>Zooms into a rectangle.</summary>
		ZoomUpdate,
		/// <summary>Resets rotation, scale and translation.</summary>
		Reset,
		/// <summary>Rotation is free.</summary>
		SetAxisNone,
		/// <summary>Rotation is about the X axis.</summary>
		SetAxisX,
		/// <summary>Rotation is about the Y axis.</summary>
		SetAxisY,
		/// <summary>Rotation is about the Z axis.</summary>
		SetAxisZ
	}

	/// <summary>
	/// Specifies the border style.
	/// </summary>
	public enum BorderStyleEnum
	{
		/// <summary>No border.</summary>
		None = C1.Util.Styles.Borders.BorderStyleEnum.None,
		/// <summary>Solid border.</summary>
		Solid = C1.Util.Styles.Borders.BorderStyleEnum.Solid,
		/// <summary>Medium solid border.</summary>
		MediumSolid = C1.Util.Styles.Borders.BorderStyleEnum.MediumSolid,
		/// <summary>Thick solid border.</summary>
		ThickSolid = C1.Util.Styles.Borders.BorderStyleEnum.ThickSolid,
		/// <summary>Opaque border.</summary>
		Opaque = C1.Util.Styles.Borders.BorderStyleEnum.Opaque
	}

	/// <summary>
	/// Kind of input event that an interaction map answers to.
	/// </summary>
	internal enum InputEventKind
	{
		MouseDown,
		MouseUp,
		Move,
		KeyPress
	}
}
