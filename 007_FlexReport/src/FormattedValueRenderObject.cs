/*
 * Splits a field's formatted text between pages along either axis. A split takes two calls.
 * BeginSplit or BeginTrailingSplit measures the text and returns a TextSplitInfo with character
 * ranges and the extent used. ApplyLeadingSplit or ApplyTrailingSplit then turns that result into
 * a new leading part. The IsOwn*Lines flags, set from alignment and writing mode, make the first
 * step skip measuring and the second copy the whole range instead of dividing it.
 */
using C1.Win.Document;
using C1.Win.Document.Util;

internal class FormattedValueRenderObject : FieldLayoutItem
{
    /// <summary>
    /// Bits in the inherited flag set that back IsOwnVerticalLines and IsOwnHorizontalLines.
    /// </summary>
    private const int BitOwnVerticalLines = 4;
    private const int BitOwnHorizontalLines = 8;
    protected const int BitIsOwnVerticalLines = 16;

    /// <summary>
    /// Fewest text lines each side of a split must keep; SplitText refuses text with fewer than
    /// twice this many lines, so a value of 2 needs at least 4.
    /// </summary>
    public int MinLineCountAfterSplit;

    public FormattedValueRenderObject(C1.Win.FlexReport.FieldBase field) : base(field)
    {
    }

    public RenderTextBase RenderTextOrigin
    {
        get { return (RenderTextBase)Render; }
        set { Render = value; }
    }
    public RenderTextFragment FragmentDefaultMode
    {
        get { return (RenderTextFragment)Fragment; }
        set { Fragment = value; }
    }
    public bool IsOwnVerticalLines
    {
        get { return GetFlag(BitOwnVerticalLines); }
        set { SetFlag(BitOwnVerticalLines, value); }
    }
    public bool IsOwnHorizontalLines
    {
        get { return GetFlag(BitOwnHorizontalLines); }
        set { SetFlag(BitOwnHorizontalLines, value); }
    }
    public bool? VerticalLines
    {
        get { return FragmentDefaultMode.VerticalLines; }
        set { FragmentDefaultMode.VerticalLines = value; }
    }

    // {{ Text splitting

    #region Split Text
    public class TextSplitInfo : FieldSplitResult
    {
        /// <summary>
        /// Character ranges of the two parts, as indices into the whole text rather than into this
        /// fragment.
        /// </summary>
        public int BeforeStart;
        public int BeforeLength;
        public int AfterStart;
        public int AfterLength;
    }
    #endregion

    /// <summary>
    /// Returns null when the text cannot be split; otherwise Extent is the size of the leading part
    /// in twips, since remain is converted from twips.
    /// </summary>
    private FieldSplitResult SplitText(double remain, SplitRequest request, MeasureContext context, bool ownLines, LayoutEngine engine)
    {
        TextSplitInfo tsi;
        if (ownLines)
        {
            tsi = new TextSplitInfo();
            tsi.Extent = remain;
            return tsi;
        }

        RenderTextFragment textFragment = this.FragmentDefaultMode;
        if (!textFragment.HasText()) // There is no text. There's nothing to split.
        {
            tsi = new TextSplitInfo();
            tsi.Extent = remain;
            return tsi;
        }

        var m = context.ReportInstance.TextMeasurement;
        var layout = m.TextLayout;

        double? width;
        double? height;
        double remainPixels;
        // Vertical splitting fixes the width to the content width, leaves the height free and
        // measures remain in Y pixels; horizontal splitting does the reverse.
        if (engine == LayoutEngine.Vertical)
        {
            width = m.ToPixelsX(ContentWidth, UnitTypeEnum.Twip);
            height = null;
            remainPixels = m.ToPixelsY(remain, UnitTypeEnum.Twip);
        }
        else
        {
            width = null;
            height = m.ToPixelsY(ContentHeight, UnitTypeEnum.Twip);
            remainPixels = m.ToPixelsX(remain, UnitTypeEnum.Twip);
        }

        textFragment.BuildTextLayout(m, layout, width, height, null, false, UnitTypeEnum.Twip);

        layout.MeasureAutoSize();
        // VerticalLines becomes true when the measured lines do not flow vertically.
        textFragment.VerticalLines = (layout.LinesFlowDirection & TextFlowDirectionEnum.Vertical) == 0;

        // Also covers an empty layout.
        if (layout.Lines.Count <= 0 || layout.Lines.Count < MinLineCountAfterSplit * 2)
            return null;

        var sp = new C1TextLayout.SplitPositionInfo();
        if (!layout.GetSplitPosition(remainPixels, MinLineCountAfterSplit, ref sp))
            return null;

        // Split positions are relative to the fragment, so FirstCharIndex is added: for a fragment
        // starting at 40, a split whose after part begins at local index 12 gives AfterStart 52.
        tsi = new TextSplitInfo
        {
            BeforeStart = sp.Before.FirstCharIndex + textFragment.FirstCharIndex,
            BeforeLength = sp.Before.Length,
            AfterStart = sp.After.FirstCharIndex + textFragment.FirstCharIndex,
            AfterLength = sp.After.Length,
        };

        // In the -1 case Extent stays at remain; otherwise the pixel size of the before part is
        // converted back to twips on the split axis.
        if (sp.Before.Length == -1) // If EmptyPosition
            tsi.Extent = remain;
        else if (engine == LayoutEngine.Vertical)
            tsi.Extent = m.FromPixelsY(sp.Before.Size, UnitTypeEnum.Twip);
        else
            tsi.Extent = m.FromPixelsX(sp.Before.Size, UnitTypeEnum.Twip);

        return tsi;
    }

    /// <summary>
    /// Builds the leading part of a split; res shares this object's render object and gets a new
    /// fragment of the same kind.
    /// </summary>
    private FieldLayoutItem CreateSplitPart(FieldSplitResult info, bool first, LayoutEngine engine)
    {
        TextSplitInfo tsi = (TextSplitInfo)info;
        FormattedValueRenderObject res = new FormattedValueRenderObject(Field);
        res.RenderTextOrigin = this.RenderTextOrigin;
        res.FragmentDefaultMode = (RenderTextFragment)this.FragmentDefaultMode.CreateSame();

        res.VerticalLines = this.VerticalLines;
        res.IsOwnHorizontalLines = this.IsOwnHorizontalLines;
        res.IsOwnVerticalLines = this.IsOwnVerticalLines;

        // With own lines, res receives the same character range as this. Both are flagged as
        // broken on this axis, and res copies this object's break flag for the other axis.
        if (first)
        {
            engine.Opposite.SetBreakFlag(res, engine.Opposite.GetBreakFlag(this));
            engine.SetBreakFlag(res, true);
            engine.SetBreakFlag(this, true);
            res.FragmentDefaultMode.FirstCharIndex = this.FragmentDefaultMode.FirstCharIndex;
            res.FragmentDefaultMode.Length = this.FragmentDefaultMode.Length;
        }
        else
        {
            // Otherwise the text is divided: res takes the before range, this keeps the after
            // range, and the break flags of both are cleared.
            engine.SetBreakFlag(res, false);
            engine.SetBreakFlag(this, false);

            res.FragmentDefaultMode.FirstCharIndex = tsi.BeforeStart;
            res.FragmentDefaultMode.Length = tsi.BeforeLength;
            this.FragmentDefaultMode.FirstCharIndex = tsi.AfterStart;
            this.FragmentDefaultMode.Length = tsi.AfterLength;
        }

        return res;
    }

    protected internal override FieldLayoutItem ApplyLeadingSplit(FieldSplitResult info)
    {
        return CreateSplitPart(info, IsOwnVerticalLines, LayoutEngine.Vertical);
    }

    protected internal override FieldSplitResult BeginSplit(double remain, SplitRequest request, MeasureContext context)
    {
        return SplitText(remain, request, context, IsOwnVerticalLines, LayoutEngine.Vertical);
    }

    protected internal override FieldLayoutItem ApplyTrailingSplit(FieldSplitResult info)
    {
        return CreateSplitPart(info, IsOwnHorizontalLines, LayoutEngine.Horizontal);
    }

    protected internal override FieldSplitResult BeginTrailingSplit(double remain, SplitRequest request, MeasureContext context)
    {
        return SplitText(remain, request, context, IsOwnHorizontalLines, LayoutEngine.Horizontal);
    }

    // }} Text Splitting

    public override LayoutItem CloneEmpty()
    {
        return new FormattedValueRenderObject(Field);
    }
    /// <summary>
    /// Copies MinLineCountAfterSplit on top of the base copy; a source of another type copies only
    /// base state.
    /// </summary>
    public override void CopyFrom(LayoutItem item) // NOTE: Don't forget to update this method when adding new fields to class.
    {
        base.CopyFrom(item);
        FormattedValueRenderObject twsrf = item as FormattedValueRenderObject;
        if (twsrf != null)
        {
            this.MinLineCountAfterSplit = twsrf.MinLineCountAfterSplit;
        }
    }

    /// <summary>
    /// Set for every writing mode other than LeftRight. For LeftRight, an inherited alignment
    /// clears the flag; otherwise the flag is set unless the alignment is General or a Top
    /// alignment, so CenterBottom gives true and LeftTop false.
    /// </summary>
    public void SetOwnVerticalLines(C1.Win.FlexReport.FieldAlignEnum align, bool inherited, WritingMode writingMode)
    {
        if (writingMode != WritingMode.LeftRight)
        {
            IsOwnVerticalLines = true;
            return;
        }

        if (inherited)
        {
            IsOwnVerticalLines = false;
            return;
        }

        IsOwnVerticalLines =
            align != C1.Win.FlexReport.FieldAlignEnum.General
            && align != C1.Win.FlexReport.FieldAlignEnum.LeftTop
            && align != C1.Win.FlexReport.FieldAlignEnum.CenterTop
            && align != C1.Win.FlexReport.FieldAlignEnum.RightTop;
    }

    /// <summary>
    /// Set for LeftRight. Otherwise an inherited alignment clears it, RightLeft sets it only for
    /// General and the Top alignments, and any other mode sets it only for the Bottom alignments.
    /// </summary>
    public void SetOwnHorizontalLines(C1.Win.FlexReport.FieldAlignEnum align, bool inherited, WritingMode writingMode)
    {
        if (writingMode == WritingMode.LeftRight)
        {
            IsOwnHorizontalLines = true;
            return;
        }

        if (inherited)
        {
            IsOwnHorizontalLines = false;
            return;
        }

        if (writingMode == WritingMode.RightLeft)
        {
            IsOwnHorizontalLines =
                align == C1.Win.FlexReport.FieldAlignEnum.General
                || align == C1.Win.FlexReport.FieldAlignEnum.LeftTop
                || align == C1.Win.FlexReport.FieldAlignEnum.CenterTop
                || align == C1.Win.FlexReport.FieldAlignEnum.RightTop;
            return;
        }

        IsOwnHorizontalLines =
            align == C1.Win.FlexReport.FieldAlignEnum.LeftBottom
            || align == C1.Win.FlexReport.FieldAlignEnum.CenterBottom
            || align == C1.Win.FlexReport.FieldAlignEnum.RightBottom;
    }
}
