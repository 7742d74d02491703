/*
 * Layout element backed by its own ChildItems list, which LayoutElement's split code reads and
 * edits through Children.
 */
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport;

/// <summary>
/// Element whose children live in ChildItems. CreateRenderField sets up the list, the area and
/// the fragment together.
/// </summary>
internal class RenderFieldOutput : LayoutElement
{
    public LayoutItemList<LayoutItem> ChildItems;

    protected RenderFieldOutput() : base() { }

    public override LayoutItem CloneEmpty()
    {
        return new RenderFieldOutput();
    }

    public override void CopyFrom(LayoutItem item)
    {
        base.CopyFrom(item);
        RenderFieldOutput other = item as RenderFieldOutput;
        // ChildItems comes from CloneChildren called with this object as argument; a null list in
        // the source stays null.
        if (other != null)
            ChildItems = (other.ChildItems == null ? null : other.ChildItems.CloneChildren(this));
    }

    public override void CollectBreaks(BraneLia report, PageBreakList breaks, double offsetX, double offsetY, double clipTop, double clipBottom)
    {
        base.CollectBreaks(report, breaks, offsetX, offsetY, clipTop, clipBottom);
        if (HasChildren)
        {
            foreach (LayoutItem child in Children)
            {
                child.CollectBreaks(report, breaks, offsetX, offsetY + TopSpacing + child.Top, clipTop + TopSpacing, clipBottom - BottomSpacing);
            }
        }
    }

    public override bool HasChildren
    {
        // ChildItems must be set, as CreateRenderField does, before this is read.
        get { return ChildItems.Count > 0; }
    }

    /// <summary>
    /// Returning ChildItems lets LayoutElement.TrySplit and CreateLowerPart work on this list
    /// directly.
    /// </summary>
    public override IList<LayoutItem> Children
    {
        get { return ChildItems; }
    }

    /// <summary>
    /// Sets ChildItems, Area and a fragment for that area, so HasChildren and the split code can
    /// run on the result.
    /// </summary>
    public static RenderFieldOutput CreateRenderField()
    {
        RenderFieldOutput result = new RenderFieldOutput
        {
            ChildItems = new LayoutItemList<LayoutItem>(),
        };
        result.Area = new RenderArea();
        result.AreaFragment = new RenderAreaFragment(result.Area);
        return result;
    }
}
