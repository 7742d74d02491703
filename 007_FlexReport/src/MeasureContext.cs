/*
 * Keeps one boolean per RenderObject in a keyed collection. MarkNotMergedPortion adds an entry
 * with the flag false, ClearMergedPortions sets every flag true, and HasSomeNotMergedPortion
 * reports whether any entry is still false.
 */
using System.Collections.ObjectModel;
using C1.Win.Document;
using C1.Win.FlexReport;

internal class MeasureContext
{
    private HashedSimpleCollection portions;
    public BraneLia ReportInstance;
    public MeasureContext(BraneLia ReportInstance)
    {
        this.ReportInstance = ReportInstance;
        this.portions = new HashedSimpleCollection();
    }
    public bool HasSomeNotMergedPortion()
    {
        foreach (Item item in portions)
        {
            if (!item.NotMergedPortion)
                return true;
        }
        return false;
    }
    public void ClearMergedPortions()
    {
        foreach (Item item in portions)
            item.NotMergedPortion = true;
    }
    public bool NotMergedPortion(RenderObject ro)
    {
        Item item;
        return portions.TryGetValue(ro, out item) && item.NotMergedPortion;
    }
    public void MarkNotMergedPortion(RenderObject ro)
    {
        // The Contains check avoids the exception KeyedCollection.Add throws for a key already
        // present, so marking twice leaves the first entry as it was.
        if (!portions.Contains(ro))
            portions.Add(new Item { RenderObject = ro, NotMergedPortion = false });
    }
    public void MarkMergedPortion(RenderObject ro)
    {
        Item item;
        if (!portions.TryGetValue(ro, out item))
            item = new Item { RenderObject = ro };
        item.NotMergedPortion = true;
    }

    private class Item
    {
        public RenderObject RenderObject;
        public bool NotMergedPortion;
    }

    private class HashedSimpleCollection : KeyedCollection<RenderObject, Item>
    {
        protected override RenderObject GetKeyForItem(Item item)
        {
            return item.RenderObject;
        }

        public bool TryGetValue(RenderObject key, out Item i)
        {
            // The lookup dictionary can be null, as when nothing has been added, so this case
            // answers false.
            if (this.Dictionary == null)
            {
                i = null;
                return false;
            }
            return this.Dictionary.TryGetValue(key, out i);
        }
    }
}
