using System;

/// <summary>
/// Candidate positions of a label around its anchor, tried by the label arranger.
/// </summary>
internal enum LabelPosition
{
	MiddleLeft,
	MiddleRight,
	LeftOf,
	RightOf,
	Above,
	Below,
	BottomLeft,
	BottomRight,
	Left2,
	Right2,
	TopLeft,
	TopRight,
	Center2,
	Overlap,
	Top2,
	Bottom2,
}

/// <summary>
/// Groups of label positions the arranger may use; DataAndOtherLabels marks the arrangement of
/// data and other labels together and is no position.
/// </summary>
[Flags]
internal enum ArrangeFlags
{
	TopCorners = 0x1,
	BottomCorners = 0x2,
	Sides = 0x4,
	SidesAboveAnchor = 0x8,
	AboveBelowFromAnchor = 0x10,
	AboveBelow = 0x20,
	SidesFar = 0x40,
	OnAnchor = 0x80,
	DataAndOtherLabels = 0x100,
}

/// <summary>
/// Algorithm of the label arranger.
/// </summary>
internal enum ArrangeMode
{
	Greedy,
	Annealing,
}

/// <summary>
/// Kind of a paint item of the visual effects painter.
/// </summary>
internal enum ItemKind
{
	Rect,
	Pie,
	Donut,
	Line,
	Axis,
}

/// <summary>
/// Options of a paint pass of the visual effects painter.
/// </summary>
[Flags]
internal enum PaintOptions
{
	None = 0,
	Default = 0x1,
	Shadow = 0x2,
	Depth = 0x4,
	Depth3D = 0x8,
	Grouped = 0x10,
}

/// <summary>
/// Parts of an axis scroll bar a point can hit, and the first and last positions a scroll can
/// go to.
/// </summary>
internal enum ScrollHitPart
{
	None,
	IncreaseButton,
	DecreaseButton,
	ScaleButton,
	Thumb,
	TrackBeforeThumb,
	TrackAfterThumb,
	First,
	Last,
}

/// <summary>
/// Visual state of a scroll bar button.
/// </summary>
internal enum ButtonVisualStyle
{
	Normal,
	Hot,
	Pressed,
}

/// <summary>
/// How a printed chart is scaled on the page.
/// </summary>
internal enum PrintScaleMode
{
	ActualSize,
	ScaleToFit,
	ScaleToWidth,
	ScaleToHeight,
	Stretch,
}

/// <summary>
/// Shape of a point marker; the values match <see cref="C1.Win.C1Chart.SymbolShapeEnum"/>, which
/// is cast to it.
/// </summary>
internal enum SymbolShape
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
	OpenBox,
	InvertedTri,
	OpenTri,
	OpenInvertedTri,
	OpenDiamond,
	DiagonalCross,
}
