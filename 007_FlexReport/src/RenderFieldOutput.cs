using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport;

/// <summary>
/// Element whose children live in cntRestField. CreateRenderField sets up the list, the area and
/// the fragment together.
/// </summary>
internal class RenderFieldOutput : LayoutElement
{
    public LayoutItemList<LayoutItem> cntRestField;

    protected RenderFieldOutput() : base() { }

    public override LayoutItem CloneEmpty()
    {
        return new RenderFieldOutput();
    }

    public override void CopyFrom(LayoutItem item)
    {
        base.CopyFrom(item);
        RenderFieldOutput c1f = item as RenderFieldOutput;
        // Children are cloned with this object as owner, so the source and the copy do not share a
        // list.
        if (c1f != null)
            cntRestField = (c1f.cntRestField == null ? null : c1f.cntRestField.CloneChildren(this));
    }

    public override void CollectBreaks(BraneLia report, PageBreakList breaks, double offsetX, double offsetY, double clipTop, double clipBottom)
    {
        base.CollectBreaks(report, breaks, offsetX, offsetY, clipTop, clipBottom);
        if (HasChildren)
        {
            foreach (LayoutItem child in Children)
            {
                // Child offsets add the top spacing, and the clip is narrowed by both spacings.
                child.CollectBreaks(report, breaks, offsetX, offsetY + TopSpacing + child.Top, clipTop + TopSpacing, clipBottom - BottomSpacing);
            }
        }
    }

    public override bool HasChildren
    {
        // cntRestField must be set, as CreateRenderField does, before this is read.
        get { return cntRestField.Count > 0; }
    }

    public override IList<LayoutItem> Children
    {
        get { return cntRestField; }
    }

    public static RenderFieldOutput CreateRenderField()
    {
        RenderFieldOutput result = new RenderFieldOutput
        {
            cntRestField = new LayoutItemList<LayoutItem>(),
        };
        result.Area = new RenderArea();
        result.AreaFragment = new RenderAreaFragment(result.Area);
        return result;
    }
}
