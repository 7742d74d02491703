using System;
using C1.Win.FlexReport.Chart;

/// <summary>
/// Owns its levels: a level may belong to only one collection at a time, tracked through its Owner.
/// </summary>
internal class Chart3DContourLevelCollection
    : ChartObjectCollection<Chart3DContourLevel>
{
    internal override void AddUntyped(object value)
    {
        // A value that is not a Chart3DContourLevel fails this cast with InvalidCastException.
        Chart3DContourLevel item = (Chart3DContourLevel)value;
        InternalAdd(item);
    }

    internal override void InsertItem(int index, Chart3DContourLevel item)
    {
        // Adding a level that already belongs to a collection throws and leaves both collections
        // unchanged.
        if (item.Owner != null)
            throw new ArgumentException(string.Format(C1.Win.FlexReport.Strings.ChartFieldExceptionItemNotBelong, "Chart3DContourLevel"));
        base.InsertItem(index, item);
        // Owner is set only after the base insert, so an insert that fails does not mark the item
        // as owned.
        item.Owner = this;
    }

    internal override void RemoveItem(int index, Chart3DContourLevel item)
    {
        base.RemoveItem(index, item);
        // Clearing Owner lets the removed level be added to a collection again.
        item.Owner = null;
    }

    internal override void ClearItems()
    {
        base.ClearItems();
        foreach (Chart3DContourLevel item in this)
        {
            item.Owner = null;
        }
    }

    /// <summary>
    /// Adds a contour level to the collection.
    /// </summary>
    /// <param name="item">The level to add.</param>
    public void AppendContour(Chart3DContourLevel item)
    {
        InternalAdd(item);
    }

    /// <summary>
    /// Creates a contour level, adds it to the collection and returns it.
    /// </summary>
    public Chart3DContourLevel CreateContour()
    {
        Chart3DContourLevel level = new Chart3DContourLevel();
        AppendContour(level);
        return level;
    }

    /// <summary>
    /// Removes the contour level at the specified index.
    /// </summary>
    /// <param name="index">The index of the level to remove.</param>
    public void DeleteAt(int index)
    {
        InternalRemoveAt(index);
    }

    /// <summary>
    /// Removes a contour level from the collection.
    /// </summary>
    /// <param name="item">The level to remove.</param>
    public void Delete(Chart3DContourLevel item)
    {
        // A level that is not in the collection is ignored without an error.
        int index = this.IndexOf(item);
        if (index >= 0)
            this.DeleteAt(index);
    }

    /// <summary>
    /// Removes all contour levels from the collection.
    /// </summary>
    public void ClearAll()
    {
        InternalClear();
    }
}
