/*
 * Base for items in the paginated layout tree. Each item pairs a RenderObject, which split pieces
 * in the derived types share, with its own RenderFragment holding bounds and edge flags, and the
 * geometry properties all read and write that fragment. TryComputeSplit holds the split checks
 * used for both axes. AppendPart and InsertPart record the pieces of a split item in a shared
 * PageTable grid. Spacing, half the border plus padding per side, is what the split code subtracts
 * to find content room.
 */
using System.Collections.Generic;
using C1.Win.FlexReport.Rendering;

internal abstract class LayoutItem
{
    private C1.Win.Document.RenderObject renderObject;
    /// <summary>
    /// Bit set read and written through GetFlag and SetFlag; bit 1 is LeadingBreak and bit 2 is
    /// TrailingBreak.
    /// </summary>
    private int flags;

    public C1.Win.Document.RenderObject Render
    {
        get
        {
            return renderObject;
        }
        set
        {
            renderObject = value;
        }
    }
    protected bool GetFlag(int flag)
    {
        return C1.Win.Document.Utils.GetFlag(flags, flag);
    }

    protected void SetFlag(int flag, bool value)
    {
        C1.Win.Document.Utils.SetFlag(ref flags, flag, value);
    }

    private const int LeadingBreakFlag = 1;
    private const int TrailingBreakFlag = 2;
    /// <summary>
    /// Owning item, set by CloneChildren, CreateFromRows and the container split code when items
    /// are moved.
    /// </summary>
    public LayoutItem Parent;
    public NestedElement Page;
    /// <summary>
    /// Grid shared by all pieces of a split item, null until the first AppendPart or InsertPart;
    /// Column and Row give this item's cell in it.
    /// </summary>
    public PageTable Table;
    public int Column;
    public int Row;
    public C1.Win.Document.RenderFragment Fragment;
    /// <summary>
    /// Width of each border side, set by SetBorderThickness; half of it counts toward spacing.
    /// </summary>
    public C1.Win.Interop.Thickness BorderThickness;
    public C1.Win.Interop.Thickness PaddingThickness;
    protected abstract LayoutItem CreateLowerPart(BreakPoint breakPoint);

    public abstract bool HasChildren
    {
        get;
    }

    public abstract IList<LayoutItem> Children
    {
        get;
    }

    /// <summary>
    /// Shared split test along one axis. On success splitAt is the cut from the item's start, and
    /// available is the content room before it, after spacing is removed. A null request.portion means a
    /// free split; non-null means the cut must land exactly as requested.
    /// </summary>
    protected bool TryComputeSplit(SplitRequest request, MeasureContext context, C1.Win.FlexReport.SplitBehavior behavior, C1.Win.Document.BordersSplitMode bordersMode, double size, double leadingSpacing, double trailingSpacing, out double splitAt, out double available)
    {
        // Both outs start at the requested distance, so they are set even when false is returned.
        splitAt = request.D;
        available = splitAt;
        // The default SplitBehavior value refuses every split.
        if (behavior == default(C1.Win.FlexReport.SplitBehavior))
        {
            return false;
        }
        // KeepTogether is honoured once: the render is marked through MarkNotMergedPortion and the
        // split refused. Once ClearMergedPortions has run, NotMergedPortion reports it and the item
        // may be split on a later try.
        if (request.portion == null && behavior == C1.Win.FlexReport.SplitBehavior.KeepTogether && (!context.NotMergedPortion(Render)))
        {
            context.MarkNotMergedPortion(Render);
            return false;
        }
        // A cut at or before the leading spacing would leave no content in the first piece.
        if (DoubleExtensions.IsLessOrEqual(splitAt, leadingSpacing))
        {
            return false;
        }
        // A cut past the content end fails an exact request, while a free one is pulled back to
        // DefaultGap before the trailing spacing. For size 200 with spacings 5 and 5, a request of
        // 300 gives splitAt 180 and available 175, or 170 with repeated borders.
        if (DoubleExtensions.IsGreaterOrEqual(splitAt, size - trailingSpacing))
        {
            if (request.portion != null)
            {
                return false;
            }
            splitAt = size - trailingSpacing - DefaultGap;
            if (DoubleExtensions.IsLessOrEqual(splitAt, leadingSpacing))
            {
                return false;
            }
        }
        // With repeated borders, an exact split needs room for the trailing border within
        // request.W.
        if (request.portion != null && bordersMode != default(C1.Win.Document.BordersSplitMode) && DoubleExtensions.IsGreater(trailingSpacing, request.W))
        {
            return false;
        }
        // Content room before the cut; with repeated borders on a free split, the trailing border
        // must also fit before it.
        available = splitAt - leadingSpacing;
        if (bordersMode != default(C1.Win.Document.BordersSplitMode) && request.portion == null)
        {
            available -= trailingSpacing;
            if (DoubleExtensions.IsLessOrEqual(available, 0))
            {
                return false;
            }
        }
        return true;
    }

    /// <summary>
    /// Vertical form: Height, top and bottom spacing, and the vertical borders mode.
    /// </summary>
    protected bool TryVerticalSplit(SplitRequest request, MeasureContext context, C1.Win.FlexReport.SplitBehavior behavior, out double splitAt, out double available)
    {
        return TryComputeSplit(request, context, behavior, Render.BordersSplitVertMode, Height, TopSpacing, BottomSpacing, out splitAt, out available);
    }

    /// <summary>
    /// Horizontal form: Width, left and right spacing, and the horizontal borders mode.
    /// </summary>
    protected bool TryHorizontalSplit(SplitRequest request, MeasureContext context, C1.Win.FlexReport.SplitBehavior behavior, out double splitAt, out double available)
    {
        return TryComputeSplit(request, context, behavior, Render.BordersSplitHorzMode, Width, LeftSpacing, RightSpacing, out splitAt, out available);
    }

    /// <summary>
    /// Returns a new item of the same type with no state copied; Clone pairs it with CopyFrom.
    /// </summary>
    public abstract LayoutItem CloneEmpty();
    /// <summary>
    /// Only types that support a horizontal split override this; the others throw.
    /// </summary>
    protected virtual LayoutItem CreateUpperPart(BreakPoint breakPoint)
    {
        throw new System.InvalidOperationException();
    }
    /// <summary>
    /// Copies flags, border and padding and shares Render by reference, but gives the copy a
    /// separate fragment built with CreateSame and AssignFrom. The source must have a Fragment.
    /// </summary>
    public virtual void CopyFrom(LayoutItem source)
    {
        flags = source.flags;
        this.Render = source.Render;
        Fragment = source.Fragment.CreateSame();
        Fragment.AssignFrom(source.Fragment);
        BorderThickness = source.BorderThickness;
        PaddingThickness = source.PaddingThickness;
    }
    public abstract BreakPoint TrySplit(SplitRequest request, MeasureContext context);

    /// <summary>
    /// Hooks for break passes; the base adds no breaks.
    /// </summary>
    public virtual void ReserveBreaks(C1.Win.FlexReport.BraneLia report, PageBreakList breaks, double end, double position, double top, double bottom)
    {
    }

    public virtual void CollectBreaks(C1.Win.FlexReport.BraneLia report, PageBreakList breaks, double end, double position, double top, double bottom)
    {
    }

    /// <summary>
    /// The base offers no measure point; FieldLayoutItem overrides it with the horizontal check.
    /// </summary>
    public virtual BreakPoint TryMeasure(SplitRequest request, MeasureContext context)
    {
        return null;
    }

    /// <summary>
    /// Subclasses copy their own fields by overriding CopyFrom and calling the base first.
    /// </summary>
    public LayoutItem Clone()
    {
        LayoutItem item = CloneEmpty();
        item.CopyFrom(this);
        return item;
    }

    public void SetBorderThickness(C1.Win.Document.Border border)
    {
        BorderThickness = new C1.Win.Interop.Thickness(border.Left.ActualWidth, border.Top.ActualWidth, border.Right.ActualWidth, border.Bottom.ActualWidth);
    }

    /// <summary>
    /// Records a horizontal split: the new piece takes this item's cell, and this item moves one
    /// column right, appended at the end of its row. A fresh item at (0,0) ends with row 0 =
    /// [piece, this] and Column 1, and a second call gives [piece1, piece2, this]. The table starts
    /// with a null placeholder, which the piece fills.
    /// </summary>
    public LayoutItem AppendPart(BreakPoint breakPoint)
    {
        LayoutItem part = CreateUpperPart(breakPoint);
        if (Table == null)
        {
            Table = new PageTable();
            Table.AddRow().Add(null);
        }
        part.Table = Table;
        part.Column = this.Column;
        part.Row = this.Row;
        this.Column++;
        Table.Rows[part.Row][part.Column] = part;
        Table.Rows[this.Row].Add(this);
        return part;
    }

    /// <summary>
    /// Records a vertical split: the new piece takes this item's cell and inherits its border and
    /// padding, and this item moves to a new row added at the end. A fresh item gives row 0 =
    /// [piece], row 1 = [this] and Row 1.
    /// </summary>
    public LayoutItem InsertPart(BreakPoint breakPoint)
    {
        LayoutItem part = CreateLowerPart(breakPoint);
        part.BorderThickness = this.BorderThickness;
        part.PaddingThickness = this.PaddingThickness;
        if (Table == null)
        {
            Table = new PageTable();
            Table.AddRow().Add(null);
        }
        part.Table = Table;
        part.Column = this.Column;
        part.Row = this.Row;
        this.Row++;
        Table.Rows[part.Row][part.Column] = part;
        Table.AddRow().Add(this);
        return part;
    }

    /// <summary>
    /// Stored as the integer LayoutBreak on Render, so every piece sharing that Render sees the
    /// same value.
    /// </summary>
    public C1.Win.FlexReport.ForcePageBreakEnum PageBreak
    {
        get
        {
            return (C1.Win.FlexReport.ForcePageBreakEnum)Render.LayoutBreak;
        }
        set
        {
            Render.LayoutBreak = (int)value;
        }
    }

    public C1.Win.Interop.Rect Bounds
    {
        get
        {
            return Fragment.Bounds;
        }
        set
        {
            Fragment.Bounds = value;
        }
    }

    public double Width
    {
        get
        {
            return Fragment.Bounds.Width;
        }
        set
        {
            // Bounds is read, rebuilt with only this value changed, and written back; the Height,
            // Left and Top setters do the same.
            C1.Win.Interop.Rect rect = Fragment.Bounds;
            Fragment.Bounds = new C1.Win.Interop.Rect(rect.X, rect.Y, value, rect.Height);
        }
    }

    public double Height
    {
        get
        {
            return Fragment.Bounds.Height;
        }
        set
        {
            C1.Win.Interop.Rect rect = Fragment.Bounds;
            Fragment.Bounds = new C1.Win.Interop.Rect(rect.X, rect.Y, rect.Width, value);
        }
    }

    public double Left
    {
        get
        {
            return Fragment.Bounds.X;
        }
        set
        {
            C1.Win.Interop.Rect rect = Fragment.Bounds;
            Fragment.Bounds = new C1.Win.Interop.Rect(value, rect.Y, rect.Width, rect.Height);
        }
    }

    public double Right
    {
        get
        {
            return Fragment.Bounds.Right;
        }
    }

    public double Top
    {
        get
        {
            return Fragment.Bounds.Y;
        }
        set
        {
            C1.Win.Interop.Rect rect = Fragment.Bounds;
            Fragment.Bounds = new C1.Win.Interop.Rect(rect.X, value, rect.Width, rect.Height);
        }
    }

    public double Bottom
    {
        get
        {
            return Fragment.Bounds.Bottom;
        }
    }

    /// <summary>
    /// Edge flags live on the fragment, so each piece of a split keeps its own; the four properties
    /// below read single edges from it.
    /// </summary>
    public int EdgeFlags
    {
        get
        {
            return Fragment.EdgeFlags;
        }
        set
        {
            Fragment.EdgeFlags = value;
        }
    }

    public bool HasLeftEdge
    {
        get
        {
            return Fragment.IsLeftEdge;
        }
        set
        {
            Fragment.IsLeftEdge = value;
        }
    }

    public bool HasTopEdge
    {
        get
        {
            return Fragment.IsTopEdge;
        }
        set
        {
            Fragment.IsTopEdge = value;
        }
    }

    public bool HasRightEdge
    {
        get
        {
            return Fragment.IsRightEdge;
        }
        set
        {
            Fragment.IsRightEdge = value;
        }
    }

    public bool HasBottomEdge
    {
        get
        {
            return Fragment.IsBottomEdge;
        }
        set
        {
            Fragment.IsBottomEdge = value;
        }
    }

    /// <summary>
    /// Unlike the edges, break flags live on the item rather than the fragment; CopyFrom carries
    /// them over.
    /// </summary>
    public bool LeadingBreak
    {
        get
        {
            return GetFlag(LeadingBreakFlag);
        }
        set
        {
            this.SetFlag(LeadingBreakFlag, value);
        }
    }

    public bool TrailingBreak
    {
        get
        {
            return GetFlag(TrailingBreakFlag);
        }
        set
        {
            this.SetFlag(TrailingBreakFlag, value);
        }
    }
    /// <summary>
    /// Room left before the content end when a free split overshoots it; the container split also
    /// uses it to try a cut just above a row's bottom.
    /// </summary>
    protected const double DefaultGap = 15;
    protected const int ContinuedFlag = 4;

    /// <summary>
    /// Width without left and right spacing; with no edges and no repeated borders, this equals
    /// Width.
    /// </summary>
    public double ContentWidth
    {
        get
        {
            return Bounds.Width - LeftSpacing - RightSpacing;
        }
    }

    public double ContentHeight
    {
        get
        {
            return Bounds.Height - TopSpacing - BottomSpacing;
        }
    }

    /// <summary>
    /// Spacing counts half the border width, since the border is drawn on the bounds line, plus
    /// padding. A side not on an edge has none unless borders repeat on a split across it: the
    /// horizontal mode for the left and right sides, the vertical mode for the top and bottom.
    /// </summary>
    public double LeftSpacing
    {
        get
        {
            if (!HasLeftEdge && Render.BordersSplitHorzMode == default(C1.Win.Document.BordersSplitMode))
            {
                return 0;
            }
            return BorderThickness.Left / 2 + PaddingThickness.Left;
        }
    }

    public double TopSpacing
    {
        get
        {
            if (!HasTopEdge && Render.BordersSplitVertMode == default(C1.Win.Document.BordersSplitMode))
            {
                return 0;
            }
            return BorderThickness.Top / 2 + PaddingThickness.Top;
        }
    }

    public double RightSpacing
    {
        get
        {
            if (!HasRightEdge && Render.BordersSplitHorzMode == default(C1.Win.Document.BordersSplitMode))
            {
                return 0;
            }
            return BorderThickness.Right / 2 + PaddingThickness.Right;
        }
    }

    public double BottomSpacing
    {
        get
        {
            if (!HasBottomEdge && Render.BordersSplitVertMode == default(C1.Win.Document.BordersSplitMode))
            {
                return 0;
            }
            return BorderThickness.Bottom / 2 + PaddingThickness.Bottom;
        }
    }
}
