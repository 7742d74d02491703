/*
 * Collects forced page and column breaks for a layout pass. AddPageBreaks turns one item's break
 * setting into before and after entries. SetBreak inserts or updates a single entry at its sorted
 * place, and TrimEdges drops entries that fall on the start or end of the range.
 */
using C1.Win.FlexReport;
using System.Collections.Generic;
using C1.Win.FlexReport.Rendering;

/// <summary>
/// Page and column breaks kept sorted by position (Offset), so the binary search in FindIndex can
/// locate or insert an entry.
/// </summary>
internal class PageBreakList : List<PageBreakEntry>
{
    /// <summary>
    /// Binary search with tolerant equality. On a miss, index is where the position would be
    /// inserted: for offsets [10, 30] and position 20, it checks 10, then 30, and ends with index
    /// 1.
    /// </summary>
    private bool FindIndex(double position, out int index)
    {
        // An empty list gives insertion index 0.
        if (this.Count <= 0)
        {
            index = 0;
            return false;
        }
        int low = 0;
        int high = this.Count - 1;
        do
        {
            index = (high - low) / 2 + low;
            if (DoubleExtensions.IsEqual(base[index].Offset, position))
            {
                return true;
            }
            if (base[index].Offset < position)
            {
                low = index + 1;
            }
            else
            {
                high = index - 1;
            }
        }
        while (low <= high);
        index = low;
        return false;
    }

    public void TrimEdges(double end)
    {
        if (this.Count <= 0)
        {
            return;
        }
        // A break at offset 0 and then one at end are removed. The count is checked again in
        // between, because the first removal can empty the list.
        if (DoubleExtensions.IsEqual(base[0].Offset, 0))
        {
            this.RemoveAt(0);
        }
        if (this.Count <= 0)
        {
            return;
        }
        if (DoubleExtensions.IsEqual(base[this.Count - 1].Offset, end))
        {
            this.RemoveAt(this.Count - 1);
        }
    }

    public void AddPageBreaks(C1.Win.FlexReport.ForcePageBreakEnum breakKind, double end, double position, double top, double bottom, double height)
    {
        if ((breakKind & C1.Win.FlexReport.ForcePageBreakEnum.Before) != 0)
        {
            DrawMode mode;
            switch (breakKind)
            {
                case C1.Win.FlexReport.ForcePageBreakEnum.PageBefore:
                case C1.Win.FlexReport.ForcePageBreakEnum.PageBeforeAndAfter:
                    mode = DrawMode.Page;
                    break;
                default:
                    mode = DrawMode.Column;
                    break;
            }
            // An item starting at or above top puts its before-break at 0 rather than at its own
            // position.
            if (DoubleExtensions.IsLessOrEqual(position, top))
            {
                this.SetBreak(0, mode, true);
            }
            else
            {
                this.SetBreak(position, mode, true);
            }
        }
        if ((breakKind & C1.Win.FlexReport.ForcePageBreakEnum.After) != 0)
        {
            DrawMode mode = breakKind == C1.Win.FlexReport.ForcePageBreakEnum.PageAfter || breakKind == C1.Win.FlexReport.ForcePageBreakEnum.PageBeforeAndAfter
                ? DrawMode.Page
                : DrawMode.Column;
            // If the item reaches bottom, the after-break goes at end instead of at the item's
            // bottom, position + height.
            if (DoubleExtensions.IsGreaterOrEqual(position + height, bottom))
            {
                this.SetBreak(end, mode, false);
            }
            else
            {
                this.SetBreak(position + height, mode, false);
            }
        }
    }

    public PageBreakEntry SetBreak(double position, DrawMode mode, bool before)
    {
        int index;
        // A second break at the same offset overwrites the first one's kind and direction rather
        // than adding an entry.
        if (this.FindIndex(position, out index))
        {
            base[index].Kind = mode;
            base[index].IsBefore = before;
            return base[index];
        }
        PageBreakEntry item = new PageBreakEntry()
        {
            Offset = position,
            Kind = mode,
            IsBefore = before
        };
        this.Insert(index, item);
        return item;
    }
}
