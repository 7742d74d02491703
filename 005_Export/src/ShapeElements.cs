/*
 * Gives each shape kind its own element class whose instances start out with no canvas and a fixed
 * default pair of points. Every constructor calls the base with a null Canvas2, puts the start
 * point at the origin and the end point at (-1,-1), and leaves all other state to the base class.
 * Kind and Category are overridden, and every class here returns ElementCategory.Default2, so Kind
 * is the only override that tells one class from another. Most classes derive from RtfShape; one
 * run derives from TextElement. PointPairShape11 is the only class that adds a member of its own,
 * an Angle.
 */
using System.Drawing;

// The element classes of the shape kinds that WordShape.ShapeType creates and no other file holds.
// Each is set by two points, as its neighbours are, and reports the kind it is created for.

internal class SegmentAnnotation42 : RtfShape
{
	/// <summary>
	/// The cast to Canvas2 picks which base constructor receives the null, so the element is made
	/// without a canvas. The end point (-1,-1) is one unit less than the start point (0,0) on each
	/// axis. Any code that reads these points before a caller sets them therefore gets a pair that
	/// is not the same point. This constructor body is the same in every class of the file, so a
	/// change to the default points has to be made in each class to keep them alike.
	/// </summary>
	public SegmentAnnotation42() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	/// <summary>
	/// The Kind override is what makes this class differ from its RtfShape neighbours. A caller
	/// that needs to know which shape an element is gets the answer here, not from the class name.
	/// </summary>
	internal override ShapeKind Kind { get { return ShapeKind.Rectangle; } }
	/// <summary>
	/// Default2 is returned by every class in this file, so Category never separates one of these
	/// elements from another. Only Kind does that.
	/// </summary>
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// Apart from the kind it reports, this class is built exactly like the rectangle class above it.
/// It reports the rounded rectangle.
/// </summary>
internal class SegmentAnnotation43 : RtfShape
{
	public SegmentAnnotation43() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.RoundRectangle; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// Reports the ellipse kind. The same null canvas and the same default points as its neighbours.
/// </summary>
internal class SegmentAnnotation44 : RtfShape
{
	public SegmentAnnotation44() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Ellipse; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation45 : RtfShape
{
	public SegmentAnnotation45() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.e; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// Reports the isosceles triangle kind. Like the others, it has no state of its own beyond what
/// RtfShape holds.
/// </summary>
internal class SegmentAnnotation46 : RtfShape
{
	public SegmentAnnotation46() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.IsoscelesTriangle; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// Reports the right triangle kind. It is set up the same way as the isosceles triangle class above
/// it.
/// </summary>
internal class SegmentAnnotation47 : RtfShape
{
	public SegmentAnnotation47() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.RightTriangle; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation48 : RtfShape
{
	public SegmentAnnotation48() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.h; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation49 : RtfShape
{
	public SegmentAnnotation49() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.i; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// From here on, the number in each PointPairShape name matches the number in the ShapeKind member
/// it reports (PointPairShape01 gives Kind01, PointPairShape16 gives Kind16). PointPairShape11 and
/// PointPairShape12 break this: they report Arc and Line.
/// </summary>
internal class PointPairShape01 : RtfShape
{
	public PointPairShape01() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind01; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape02 : RtfShape
{
	public PointPairShape02() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind02; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape03 : RtfShape
{
	public PointPairShape03() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind03; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape04 : RtfShape
{
	public PointPairShape04() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind04; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape05 : RtfShape
{
	public PointPairShape05() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind05; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape06 : RtfShape
{
	public PointPairShape06() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind06; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape07 : RtfShape
{
	public PointPairShape07() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind07; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape08 : RtfShape
{
	public PointPairShape08() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind08; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape09 : RtfShape
{
	public PointPairShape09() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind09; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape10 : RtfShape
{
	public PointPairShape10() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind10; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// The only class in the file that carries extra data. Angle is an auto-property, so it reads 0f
/// until something assigns it, and the constructor leaves it at that default.
/// </summary>
internal class PointPairShape11 : RtfShape
{
	public PointPairShape11() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	// Angle of the arc in degrees as RtfFilter gives it (start minus sweep); no writer reads it yet.
	internal float Angle { get; set; }
	/// <summary>
	/// Arc is reported whatever value Angle holds. The angle does not change the kind.
	/// </summary>
	internal override ShapeKind Kind { get { return ShapeKind.Arc; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// Reports Line. It uses the same two default points as the others, so a new line element runs from
/// (0,0) to (-1,-1) until its points are set.
/// </summary>
internal class PointPairShape12 : RtfShape
{
	public PointPairShape12() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Line; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// The numbering of names and kinds lines up again here: PointPairShape13 reports Kind13.
/// </summary>
internal class PointPairShape13 : RtfShape
{
	public PointPairShape13() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind13; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape14 : RtfShape
{
	public PointPairShape14() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind14; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape15 : RtfShape
{
	public PointPairShape15() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind15; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// The SegmentAnnotation numbers do not follow the order of the classes in the file, or the kinds
/// they report. This one comes after PointPairShape15. Find a class by the Kind it returns, not by
/// the number in its name.
/// </summary>
internal class SegmentAnnotation04 : RtfShape
{
	public SegmentAnnotation04() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ag; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation05 : RtfShape
{
	public SegmentAnnotation05() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ah; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation06 : RtfShape
{
	public SegmentAnnotation06() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ai; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation07 : RtfShape
{
	public SegmentAnnotation07() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.aj; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation08 : RtfShape
{
	public SegmentAnnotation08() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ak; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation09 : RtfShape
{
	public SegmentAnnotation09() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.al; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation10 : RtfShape
{
	public SegmentAnnotation10() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.am; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation11 : RtfShape
{
	public SegmentAnnotation11() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.an; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation12 : RtfShape
{
	public SegmentAnnotation12() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ao; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// PointPairShape16 through PointPairShape37 follow one after another. Each one reports the
/// ShapeKind member with the same number.
/// </summary>
internal class PointPairShape16 : RtfShape
{
	public PointPairShape16() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind16; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape17 : RtfShape
{
	public PointPairShape17() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind17; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape18 : RtfShape
{
	public PointPairShape18() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind18; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape19 : RtfShape
{
	public PointPairShape19() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind19; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape20 : RtfShape
{
	public PointPairShape20() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind20; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape21 : RtfShape
{
	public PointPairShape21() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind21; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape22 : RtfShape
{
	public PointPairShape22() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind22; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape23 : RtfShape
{
	public PointPairShape23() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind23; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape24 : RtfShape
{
	public PointPairShape24() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind24; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape25 : RtfShape
{
	public PointPairShape25() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind25; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape26 : RtfShape
{
	public PointPairShape26() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind26; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape27 : RtfShape
{
	public PointPairShape27() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind27; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape28 : RtfShape
{
	public PointPairShape28() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind28; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape29 : RtfShape
{
	public PointPairShape29() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind29; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape30 : RtfShape
{
	public PointPairShape30() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind30; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape31 : RtfShape
{
	public PointPairShape31() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind31; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape32 : RtfShape
{
	public PointPairShape32() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind32; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape33 : RtfShape
{
	public PointPairShape33() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind33; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape34 : RtfShape
{
	public PointPairShape34() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind34; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape35 : RtfShape
{
	public PointPairShape35() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind35; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape36 : RtfShape
{
	public PointPairShape36() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind36; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape37 : RtfShape
{
	public PointPairShape37() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind37; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// Another run of SegmentAnnotation classes begins here. Like the run above, it is built in the
/// same way and differs only in the reported kind.
/// </summary>
internal class SegmentAnnotation15 : RtfShape
{
	public SegmentAnnotation15() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.df; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation16 : RtfShape
{
	public SegmentAnnotation16() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dg; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation17 : RtfShape
{
	public SegmentAnnotation17() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dh; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation18 : RtfShape
{
	public SegmentAnnotation18() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.di; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation19 : RtfShape
{
	public SegmentAnnotation19() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dj; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation20 : RtfShape
{
	public SegmentAnnotation20() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dk; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation21 : RtfShape
{
	public SegmentAnnotation21() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dl; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation22 : RtfShape
{
	public SegmentAnnotation22() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dm; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation23 : RtfShape
{
	public SegmentAnnotation23() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dn; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation24 : RtfShape
{
	public SegmentAnnotation24() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dp; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// SegmentAnnotation13 sits between SegmentAnnotation24 and SegmentAnnotation26 in the file. Its
/// place and its number have no bearing on what it does; only the kind it returns matters.
/// </summary>
internal class SegmentAnnotation13 : RtfShape
{
	public SegmentAnnotation13() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dr; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation26 : RtfShape
{
	public SegmentAnnotation26() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ds; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation27 : RtfShape
{
	public SegmentAnnotation27() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dt; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation28 : RtfShape
{
	public SegmentAnnotation28() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.du; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation29 : RtfShape
{
	public SegmentAnnotation29() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dv; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation30 : RtfShape
{
	public SegmentAnnotation30() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dw; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation31 : RtfShape
{
	public SegmentAnnotation31() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dx; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation32 : RtfShape
{
	public SegmentAnnotation32() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dy; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation33 : RtfShape
{
	public SegmentAnnotation33() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.dz; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation34 : RtfShape
{
	public SegmentAnnotation34() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ea; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation35 : RtfShape
{
	public SegmentAnnotation35() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.eb; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation36 : RtfShape
{
	public SegmentAnnotation36() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ec; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation37 : RtfShape
{
	public SegmentAnnotation37() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ed; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation38 : RtfShape
{
	public SegmentAnnotation38() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ee; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation39 : RtfShape
{
	public SegmentAnnotation39() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ef; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation40 : RtfShape
{
	public SegmentAnnotation40() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.eg; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// The classes from here to md derive from TextElement rather than RtfShape. They are still made
/// the same way: a null Canvas2 to the base and the same two default points. For that to work,
/// TextElement has to offer a constructor that takes a Canvas2, settable StartPoint and EndPoint,
/// and overridable Kind and Category members.
/// </summary>
internal class lo : TextElement
{
	/// <summary>
	/// The same constructor body as the RtfShape classes. It passes the null to TextElement's
	/// Canvas2 constructor instead.
	/// </summary>
	public lo() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ff; } }
	/// <summary>
	/// Even as a TextElement, Category stays Default2, so the base type is what separates these
	/// classes from the shape classes, not the category.
	/// </summary>
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lp : TextElement
{
	public lp() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fg; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lq : TextElement
{
	public lq() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fh; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lr : TextElement
{
	public lr() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fi; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class ls : TextElement
{
	public ls() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fj; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lt : TextElement
{
	public lt() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fk; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lu : TextElement
{
	public lu() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fl; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lv : TextElement
{
	public lv() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fm; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lw : TextElement
{
	public lw() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fn; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lx : TextElement
{
	public lx() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fo; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class ly : TextElement
{
	public ly() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fp; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class lz : TextElement
{
	public lz() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fq; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class ma : TextElement
{
	public ma() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fr; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class mb : TextElement
{
	public mb() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fs; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class mc : TextElement
{
	public mc() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ft; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// md is the last TextElement class in the file. The classes after it go back to RtfShape.
/// </summary>
internal class md : TextElement
{
	public md() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fu; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// RtfShape again, from here to the end of the file. The setup is unchanged: null canvas, (0,0) to
/// (-1,-1), and Default2.
/// </summary>
internal class SegmentAnnotation41 : RtfShape
{
	public SegmentAnnotation41() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fv; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation14 : RtfShape
{
	public SegmentAnnotation14() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fw; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// SegmentAnnotation01, 02 and 03 come near the end of the file, not at its start. This is another
/// case where the name order does not follow the file order.
/// </summary>
internal class SegmentAnnotation01 : RtfShape
{
	public SegmentAnnotation01() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fy; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation02 : RtfShape
{
	public SegmentAnnotation02() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.fz; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class SegmentAnnotation03 : RtfShape
{
	public SegmentAnnotation03() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.ga; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

/// <summary>
/// PointPairShape38 through PointPairShape43 close the file. Each reports the ShapeKind member with
/// the same number, as in the earlier PointPairShape runs.
/// </summary>
internal class PointPairShape38 : RtfShape
{
	public PointPairShape38() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind38; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape39 : RtfShape
{
	public PointPairShape39() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind39; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape40 : RtfShape
{
	public PointPairShape40() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind40; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape41 : RtfShape
{
	public PointPairShape41() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind41; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape42 : RtfShape
{
	public PointPairShape42() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind42; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}

internal class PointPairShape43 : RtfShape
{
	/// <summary>
	/// The last constructor, identical to the first one. Any new shape class added to the file
	/// should keep the same null canvas, the same default points and the Default2 category so that
	/// it matches the others.
	/// </summary>
	public PointPairShape43() : base((Canvas2)null) { StartPoint = new Point(0, 0); EndPoint = new Point(-1, -1); }
	internal override ShapeKind Kind { get { return ShapeKind.Kind43; } }
	internal override ElementCategory Category { get { return ElementCategory.Default2; } }
}
