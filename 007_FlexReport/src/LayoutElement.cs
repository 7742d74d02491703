/*
 * Splits a container of vertically stacked children at a page break. TrySplit finds the child at
 * the content position, asks that child to split, and returns a SplitPositionOutput saying how
 * many children go to the upper part, plus any nested break point. CreateLowerPart then moves
 * those children into a new element of the same type, restacks both sides from zero and recomputes
 * their heights with spacing.
 */
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport;
using C1.Win.FlexReport.Rendering;
using C1.Win.Interop;

internal abstract class LayoutElement : ContainerItem
{
    public SplitBehavior SplitMode;

    protected LayoutElement() { }

    /// <summary>
    /// Advances index at least once and skips zero-height items: with heights [5, 0, 0, 3] and
    /// index 0 it stops at 3. Starting from -1 finds the first visible item, and the result is
    /// false past the end.
    /// </summary>
    public static bool MoveToNextVisible(IList<LayoutItem> items, ref int index)
    {
        do
        {
            index++;
        } while (index < items.Count && DoubleExtensions.IsEqual(items[index].Height, 0d));
        return index < items.Count;
    }

    /// <summary>
    /// If an item ends exactly at position, inside is false and index is left one before the next
    /// visible item. If an item extends past position, inside is true. False means no item reaches
    /// position or no visible item follows.
    /// </summary>
    public static bool FindSplitItem(IList<LayoutItem> items, double position, ref int index, out bool inside)
    {
        while (index < items.Count)
        {
            LayoutItem item = items[index];
            if (DoubleExtensions.IsEqual(item.Bottom, position))
            {
                inside = false;
                if (!MoveToNextVisible(items, ref index))
                    return false;
                index--;
                return true;
            }
            if (DoubleExtensions.IsGreater(item.Bottom, position))
            {
                inside = true;
                return true;
            }
            MoveToNextVisible(items, ref index);
        }
        inside = false;
        return false;
    }

    #region Critical methods
    protected override LayoutItem CreateLowerPart(BreakPoint point)
    {
        SplitPositionOutput pos = (SplitPositionOutput)point;
        LayoutElement item = (LayoutElement)this.CloneEmpty();
        item.Area = Area;
        item.AreaFragment = new RenderAreaFragment(item.Area);
        item.SplitMode = this.SplitMode;
        item.PageBreak = this.PageBreak;
        item.HasTopEdge = this.HasTopEdge;
        item.HasBottomEdge = this.HasBottomEdge;

        double nextPos = 0.0;
        IList<LayoutItem> children = Children;
        IList<LayoutItem> itemChildren = item.Children;

        // The loop always takes from index 0 of the shrinking list. With UserPos 2 and no
        // InternalPos, the first three children move; with an InternalPos, the first two move and
        // the third is split.
        for (int idx = 0; idx < pos.UserPos || idx == pos.UserPos && pos.InternalPos == null; idx++)
        {
            LayoutItem head = children[0];
            children.RemoveAt(0);

            // The fragment is detached from its old parent before it joins the new area's fragment
            // list.
            head.Fragment.ParentFragment.ChildFragments.Remove(head.Fragment);
            itemChildren.Add(head);
            head.Parent = item;
            item.AreaFragment.ChildFragments.Add(head.Fragment);
            head.Top = nextPos;
            nextPos += head.Height;
        }

        if (pos.InternalPos != null)
        {
            // The piece that InsertPart returns joins the new element after the moved children.
            LayoutItem upperPiece = children[0].InsertPart(pos.InternalPos);
            itemChildren.Add(upperPiece);
            upperPiece.Parent = item;
            item.AreaFragment.ChildFragments.Add(upperPiece.Fragment);
            upperPiece.Top = nextPos;
            nextPos += upperPiece.Height;
        }

        // The new part gets top spacing always and bottom spacing only when split borders are
        // shown.
        nextPos += TopSpacing;
        if (Area.BordersSplitVertMode != BordersSplitMode.Hide)
            nextPos += BottomSpacing;
        item.Bounds = new Rect(Left, 0.0, Width, nextPos);

        nextPos = 0.0;
        foreach (LayoutItem child in children)
        {
            child.Top = nextPos;
            nextPos += child.Height;
        }

        // The remaining part gets top spacing only when split borders are shown and bottom spacing
        // always.
        if (Area.BordersSplitVertMode != BordersSplitMode.Hide)
            nextPos += TopSpacing;
        nextPos += BottomSpacing;
        this.Height = nextPos;
        item.HasBottomEdge = false;
        this.HasTopEdge = false;
        return item;
    }

    public override void CopyFrom(LayoutItem source)
    {
        base.CopyFrom(source);
        LayoutElement other = source as LayoutElement;
        if (other != null)
            this.SplitMode = other.SplitMode;
    }

    public override BreakPoint TrySplit(SplitRequest request, MeasureContext context)
    {
        double splitPos, contentPos;
        if (!TryVerticalSplit(request, context, this.SplitMode, out splitPos, out contentPos))
            return null;

        if (!HasChildren)
            return null;

        IList<LayoutItem> children = Children;
        int currentIdx = -1;
        if (!MoveToNextVisible(children, ref currentIdx))
            return null;

        LayoutItem child = null;
        while (currentIdx < children.Count)
        {
            child = children[currentIdx];
            // A child ending exactly at contentPos is a clean break: UserPos points just before
            // the next visible child, and if no visible child follows, nothing is split.
            if (DoubleExtensions.IsEqual(child.Bottom, contentPos))
            {
                if (!MoveToNextVisible(children, ref currentIdx))
                    return null;
                return new SplitPositionOutput
                {
                    Position = splitPos,
                    UserPos = currentIdx - 1,
                };
            }
            if (DoubleExtensions.IsGreater(child.Bottom, contentPos))
                break;

            MoveToNextVisible(children, ref currentIdx);
        }

        if (currentIdx >= children.Count)
            return null;

        // The child is asked to split relative to its own top, and its W shrinks by BottomSpacing
        // when split borders are shown.
        SplitRequest inner = default(SplitRequest);
        inner.D = contentPos - child.Top;
        inner.portion = request.portion;
        inner.W = request.W;
        if (Area.BordersSplitVertMode != BordersSplitMode.Hide)
            inner.W -= BottomSpacing;

        BreakPoint innerPos = child.TrySplit(inner, context);
        // If the child cannot split, a break before it is offered only when no portion is given
        // and the child does not start at the top; for example, Top 0 with TopSpacing 5 returns
        // null.
        if (innerPos == null)
        {
            if (request.portion != null)
                return null;
            if (DoubleExtensions.IsLessOrEqual(child.Top, TopSpacing))
                return null;
            return new SplitPositionOutput
            {
                Position = child.Top + TopSpacing,
                UserPos = currentIdx - 1,
            };
        }

        // The inner offset plus child.Top plus TopSpacing gives the position in this element: 40 +
        // 100 + 5 = 145.
        return new SplitPositionOutput
        {
            Position = innerPos.Position + child.Top + TopSpacing,
            UserPos = currentIdx,
            InternalPos = innerPos,
        };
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
    #endregion

    /// <summary>
    /// UserPos indexes the last child moved whole, or the child to split when InternalPos is set.
    /// </summary>
    protected class SplitPositionOutput : BreakPoint
    {
        public int UserPos;
        public BreakPoint InternalPos;
    }
}
