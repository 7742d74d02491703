/*
 * Lets split code work on either axis through one interface. VerticalLayoutEngine maps leading and
 * trailing onto top and bottom, Height, TopSpacing/BottomSpacing and BordersSplitVertMode.
 * HorizontalLayoutEngine maps them onto left and right, Width, LeftSpacing/RightSpacing and
 * BordersSplitHorzMode. The two shared instances point to each other through Opposite, so code
 * working on one axis can read or set the other axis's flags, as
 * FormattedValueRenderObject.CreateSplitPart does. Field splits are routed to the leading field
 * methods for vertical and to the trailing ones for horizontal.
 */
using C1.Win.Document;
using C1.Win.FlexReport;
using C1.Win.FlexReport.Rendering;
using C1.Win.Interop;

internal abstract class LayoutEngine
{
    public static readonly HorizontalLayoutEngine Horizontal;
    public static readonly VerticalLayoutEngine Vertical;
    /// <summary>
    /// The engine for the other axis, set once in the static constructor.
    /// </summary>
    public LayoutEngine Opposite;

    public abstract void SetOwnLines(FormattedValueRenderObject item, bool value);
    public abstract void SetBreakFlag(LayoutItem item, bool value);
    public abstract bool GetBreakFlag(LayoutItem item);
    public abstract BordersSplitMode GetBordersSplitMode(LayoutItem item);
    public abstract double GetFragmentExtent(LayoutItem item);
    public abstract double GetContentExtent(LayoutItem item);
    public abstract double GetLeadingSpacing(LayoutItem item);
    public abstract double GetFragmentStart(LayoutItem item);
    public abstract double GetTrailingSpacing(LayoutItem item);
    public abstract double GetFragmentEnd(LayoutItem item);
    public abstract bool HasLeadingEdge(LayoutItem item);
    public abstract bool HasTrailingEdge(LayoutItem item);
    public abstract void SetLeadingEdge(LayoutItem item, bool value);
    public abstract void SetTrailingEdge(LayoutItem item, bool value);
    public abstract void SetStart(LayoutItem item, double value);
    public abstract void SetExtent(LayoutItem item, double value);
    public abstract bool Overlaps(LayoutItem first, LayoutItem second);
    public abstract LayoutItem SplitPart(LayoutItem item, BreakPoint point);
    public abstract Rect GetFirstPartBounds(LayoutItem item, BreakPoint point);
    public abstract double GetRemainingExtent(LayoutItem item, BreakPoint point);
    public abstract void ApplySplitBounds(LayoutItem item, LayoutItem part, BreakPoint point);
    public abstract BreakPoint Split(LayoutItem item, SplitRequest request, MeasureContext context);
    public abstract FieldLayoutItem ApplyFieldSplit(FieldLayoutItem field, FieldLayoutItem.FieldSplitResult info);
    public abstract SplitBehavior GetSplitBehavior(FieldLayoutItem field);
    public abstract FieldLayoutItem.FieldSplitResult BeginFieldSplit(FieldLayoutItem field, double remain, SplitRequest request, MeasureContext context);
    public abstract SplitBehavior GetSplitBehavior(SubSectionLayout layout);
    public abstract AnchorEnum GetAnchor(FieldLayoutItem field);
    public abstract double GetStartX(FieldLayoutItem field);
    public abstract double GetStartY(FieldLayoutItem field);

    /// <summary>
    /// Both instances must exist before Opposite can be linked, so all four assignments happen
    /// here.
    /// </summary>
    static LayoutEngine()
    {
        Horizontal = new HorizontalLayoutEngine();
        Vertical = new VerticalLayoutEngine();
        Horizontal.Opposite = Vertical;
        Vertical.Opposite = Horizontal;
    }

    protected LayoutEngine()
    {
    }
}

/// <summary>
/// Horizontal axis: left and right edges, Width, and TrailingBreak as the break flag.
/// </summary>
internal class HorizontalLayoutEngine : LayoutEngine
{
    public override void SetOwnLines(FormattedValueRenderObject item, bool value)
    {
        item.IsOwnHorizontalLines = value;
    }
    public override void SetBreakFlag(LayoutItem item, bool value)
    {
        item.TrailingBreak = value;
    }
    public override bool GetBreakFlag(LayoutItem item)
    {
        return item.TrailingBreak;
    }
    public override BordersSplitMode GetBordersSplitMode(LayoutItem item)
    {
        return item.Render.BordersSplitHorzMode;
    }
    public override double GetFragmentExtent(LayoutItem item)
    {
        return item.Fragment.Bounds.Width;
    }
    /// <summary>
    /// Fragment width minus left and right spacing: a fragment 1000 wide with spacing 20 and 30 has
    /// a content extent of 950.
    /// </summary>
    public override double GetContentExtent(LayoutItem item)
    {
        return item.Fragment.Bounds.Width - item.LeftSpacing - item.RightSpacing;
    }
    public override double GetLeadingSpacing(LayoutItem item)
    {
        return item.LeftSpacing;
    }
    public override double GetFragmentStart(LayoutItem item)
    {
        return item.Fragment.Bounds.X;
    }
    public override double GetTrailingSpacing(LayoutItem item)
    {
        return item.RightSpacing;
    }
    public override double GetFragmentEnd(LayoutItem item)
    {
        return item.Fragment.Bounds.Right;
    }
    public override bool HasLeadingEdge(LayoutItem item)
    {
        return item.HasLeftEdge;
    }
    public override bool HasTrailingEdge(LayoutItem item)
    {
        return item.HasRightEdge;
    }
    public override void SetLeadingEdge(LayoutItem item, bool value)
    {
        item.HasLeftEdge = value;
    }
    public override void SetTrailingEdge(LayoutItem item, bool value)
    {
        item.HasRightEdge = value;
    }
    public override void SetStart(LayoutItem item, double value)
    {
        item.Left = value;
    }
    public override void SetExtent(LayoutItem item, double value)
    {
        item.Width = value;
    }
    /// <summary>
    /// The first part starts at X 0 and is Position wide, plus RightSpacing when split borders are
    /// shown: Position 600 with RightSpacing 10 gives 610.
    /// </summary>
    public override Rect GetFirstPartBounds(LayoutItem item, BreakPoint point)
    {
        Rect bounds = item.Bounds;
        bounds.X = 0d;
        bounds.Width = point.Position;
        if (item.Render.BordersSplitHorzMode != BordersSplitMode.Hide)
            bounds.Width += item.RightSpacing;
        return bounds;
    }
    /// <summary>
    /// Width 1500, Position 600 and LeftSpacing 10 give 910 with split borders shown and 900 with
    /// them hidden.
    /// </summary>
    public override double GetRemainingExtent(LayoutItem item, BreakPoint point)
    {
        if (item.Render.BordersSplitHorzMode != BordersSplitMode.Hide)
            return item.Width - point.Position + item.LeftSpacing;
        return item.Width - point.Position;
    }
    /// <summary>
    /// Strict comparisons through DoubleExtensions mean fragments that only touch at an edge do not
    /// overlap.
    /// </summary>
    public override bool Overlaps(LayoutItem first, LayoutItem second)
    {
        Rect a = first.Fragment.Bounds;
        Rect b = second.Fragment.Bounds;
        return DoubleExtensions.IsGreater(a.Right, b.Left) && DoubleExtensions.IsLess(a.Left, b.Right);
    }
    /// <summary>
    /// Horizontal splits use AppendPart, while the vertical engine uses InsertPart.
    /// </summary>
    public override LayoutItem SplitPart(LayoutItem item, BreakPoint point)
    {
        return item.AppendPart(point);
    }
    /// <summary>
    /// Both parts keep the fragment's X and Y. Part is Position wide and item keeps the rest, and
    /// each gains the spacing of the cut edge when split borders are shown.
    /// </summary>
    public override void ApplySplitBounds(LayoutItem item, LayoutItem part, BreakPoint point)
    {
        Rect bounds = item.Fragment.Bounds;
        if (item.Render.BordersSplitHorzMode != BordersSplitMode.Hide)
        {
            part.Bounds = new Rect(bounds.X, bounds.Y, point.Position + item.RightSpacing, bounds.Height);
            item.Bounds = new Rect(bounds.X, bounds.Y, bounds.Width - point.Position + item.LeftSpacing, bounds.Height);
            return;
        }
        part.Bounds = new Rect(bounds.X, bounds.Y, point.Position, bounds.Height);
        item.Bounds = new Rect(bounds.X, bounds.Y, bounds.Width - point.Position, bounds.Height);
    }
    /// <summary>
    /// Horizontal splitting goes through TryMeasure rather than TrySplit.
    /// </summary>
    public override BreakPoint Split(LayoutItem item, SplitRequest request, MeasureContext context)
    {
        return item.TryMeasure(request, context);
    }
    public override FieldLayoutItem ApplyFieldSplit(FieldLayoutItem field, FieldLayoutItem.FieldSplitResult info)
    {
        return field.ApplyTrailingSplit(info);
    }
    /// <summary>
    /// Returns the field's VerticalSplit setting for this axis; the vertical engine returns
    /// HorizontalSplit.
    /// </summary>
    public override SplitBehavior GetSplitBehavior(FieldLayoutItem field)
    {
        return field.VerticalSplit;
    }
    public override FieldLayoutItem.FieldSplitResult BeginFieldSplit(FieldLayoutItem field, double remain, SplitRequest request, MeasureContext context)
    {
        return field.BeginTrailingSplit(remain, request, context);
    }
    /// <summary>
    /// Subsections always split as needed on this axis, while the vertical engine uses the layout's
    /// own SplitMode.
    /// </summary>
    public override SplitBehavior GetSplitBehavior(SubSectionLayout layout)
    {
        return SplitBehavior.SplitIfNeeded;
    }
    /// <summary>
    /// Every field is anchored to the top and starts at 0, 0 here; the vertical engine returns the
    /// field's own values.
    /// </summary>
    public override AnchorEnum GetAnchor(FieldLayoutItem field)
    {
        return AnchorEnum.Top;
    }
    public override double GetStartX(FieldLayoutItem field)
    {
        return 0d;
    }
    public override double GetStartY(FieldLayoutItem field)
    {
        return 0d;
    }
}

/// <summary>
/// Vertical axis: top and bottom edges, Height, and LeadingBreak as the break flag.
/// </summary>
internal class VerticalLayoutEngine : LayoutEngine
{
    public override void SetOwnLines(FormattedValueRenderObject item, bool value)
    {
        item.IsOwnVerticalLines = value;
    }
    public override void SetBreakFlag(LayoutItem item, bool value)
    {
        item.LeadingBreak = value;
    }
    public override bool GetBreakFlag(LayoutItem item)
    {
        return item.LeadingBreak;
    }
    public override BordersSplitMode GetBordersSplitMode(LayoutItem item)
    {
        return item.Render.BordersSplitVertMode;
    }
    public override double GetFragmentExtent(LayoutItem item)
    {
        return item.Fragment.Bounds.Height;
    }
    /// <summary>
    /// Fragment height minus top and bottom spacing: 800 with spacing 10 and 15 gives 775.
    /// </summary>
    public override double GetContentExtent(LayoutItem item)
    {
        return item.Fragment.Bounds.Height - item.TopSpacing - item.BottomSpacing;
    }
    public override double GetLeadingSpacing(LayoutItem item)
    {
        return item.TopSpacing;
    }
    public override double GetFragmentStart(LayoutItem item)
    {
        return item.Fragment.Bounds.Y;
    }
    public override double GetTrailingSpacing(LayoutItem item)
    {
        return item.BottomSpacing;
    }
    public override double GetFragmentEnd(LayoutItem item)
    {
        return item.Fragment.Bounds.Bottom;
    }
    public override bool HasLeadingEdge(LayoutItem item)
    {
        return item.HasTopEdge;
    }
    public override bool HasTrailingEdge(LayoutItem item)
    {
        return item.HasBottomEdge;
    }
    public override void SetLeadingEdge(LayoutItem item, bool value)
    {
        item.HasTopEdge = value;
    }
    public override void SetTrailingEdge(LayoutItem item, bool value)
    {
        item.HasBottomEdge = value;
    }
    public override void SetStart(LayoutItem item, double value)
    {
        item.Top = value;
    }
    public override void SetExtent(LayoutItem item, double value)
    {
        item.Height = value;
    }
    /// <summary>
    /// The first part starts at Y 0 and is Position high, plus BottomSpacing when split borders are
    /// shown: Position 400 with BottomSpacing 8 gives 408.
    /// </summary>
    public override Rect GetFirstPartBounds(LayoutItem item, BreakPoint point)
    {
        Rect bounds = item.Bounds;
        bounds.Y = 0d;
        bounds.Height = point.Position;
        if (item.Render.BordersSplitVertMode != BordersSplitMode.Hide)
            bounds.Height += item.BottomSpacing;
        return bounds;
    }
    /// <summary>
    /// Height 1000, Position 400 and TopSpacing 8 leave 608 with split borders shown and 600 with
    /// them hidden.
    /// </summary>
    public override double GetRemainingExtent(LayoutItem item, BreakPoint point)
    {
        if (item.Render.BordersSplitVertMode != BordersSplitMode.Hide)
            return item.Height - point.Position + item.TopSpacing;
        return item.Height - point.Position;
    }
    /// <summary>
    /// Same strict test as the horizontal engine, applied to top and bottom.
    /// </summary>
    public override bool Overlaps(LayoutItem first, LayoutItem second)
    {
        Rect a = first.Fragment.Bounds;
        Rect b = second.Fragment.Bounds;
        return DoubleExtensions.IsGreater(a.Bottom, b.Top) && DoubleExtensions.IsLess(a.Top, b.Bottom);
    }
    public override LayoutItem SplitPart(LayoutItem item, BreakPoint point)
    {
        return item.InsertPart(point);
    }
    /// <summary>
    /// Part gets Position plus BottomSpacing and item keeps the rest plus TopSpacing when split
    /// borders are shown; otherwise the two heights are Position and the rest.
    /// </summary>
    public override void ApplySplitBounds(LayoutItem item, LayoutItem part, BreakPoint point)
    {
        Rect bounds = item.Fragment.Bounds;
        if (item.Render.BordersSplitVertMode != BordersSplitMode.Hide)
        {
            part.Bounds = new Rect(bounds.X, bounds.Y, bounds.Width, point.Position + item.BottomSpacing);
            item.Bounds = new Rect(bounds.X, bounds.Y, bounds.Width, bounds.Height - point.Position + item.TopSpacing);
            return;
        }
        part.Bounds = new Rect(bounds.X, bounds.Y, bounds.Width, point.Position);
        item.Bounds = new Rect(bounds.X, bounds.Y, bounds.Width, bounds.Height - point.Position);
    }
    /// <summary>
    /// Vertical field splits go to the leading pair, ApplyLeadingSplit and BeginSplit.
    /// </summary>
    public override FieldLayoutItem ApplyFieldSplit(FieldLayoutItem field, FieldLayoutItem.FieldSplitResult info)
    {
        return field.ApplyLeadingSplit(info);
    }
    /// <summary>
    /// Vertical splits use TrySplit, which LayoutElement overrides to split its children.
    /// </summary>
    public override BreakPoint Split(LayoutItem item, SplitRequest request, MeasureContext context)
    {
        return item.TrySplit(request, context);
    }
    public override SplitBehavior GetSplitBehavior(FieldLayoutItem field)
    {
        return field.HorizontalSplit;
    }
    public override FieldLayoutItem.FieldSplitResult BeginFieldSplit(FieldLayoutItem field, double remain, SplitRequest request, MeasureContext context)
    {
        return field.BeginSplit(remain, request, context);
    }
    public override SplitBehavior GetSplitBehavior(SubSectionLayout layout)
    {
        return layout.SplitMode;
    }
    public override AnchorEnum GetAnchor(FieldLayoutItem field)
    {
        return field.Anchor;
    }
    public override double GetStartX(FieldLayoutItem field)
    {
        return field.StartX;
    }
    public override double GetStartY(FieldLayoutItem field)
    {
        return field.StartY;
    }
}
