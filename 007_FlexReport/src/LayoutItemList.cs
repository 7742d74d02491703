/*
 * A list of one kind of layout item that can also be handed out as a list of plain layout items,
 * as the Children properties do. Each explicit IList<LayoutItem> member forwards to the List<T0>
 * member after a cast, so passing a non-null item that is not a T0 throws InvalidCastException.
 */
using System.Collections.Generic;

internal class LayoutItemList<T0> : List<T0>, IList<LayoutItem> where T0 : LayoutItem
{
    /// <summary>
    /// Deep copy: each child is rebuilt with CloneEmpty and CopyFrom and gets parent as its Parent,
    /// so no item is shared with the source list.
    /// </summary>
    public LayoutItemList<T0> CloneChildren(LayoutItem parent)
    {
        LayoutItemList<T0> list = new LayoutItemList<T0>();
        list.CopyChildren(this, parent);
        return list;
    }

    public void CopyChildren(LayoutItemList<T0> source, LayoutItem parent)
    {
        // Existing items are dropped first, so the list ends as an exact copy of source.
        Clear();
        foreach (T0 t in source)
        {
            T0 item = (T0)(t.CloneEmpty());
            item.CopyFrom(t);
            item.Parent = parent;
            this.Add(item);
        }
    }

    #region IList<LayoutItem>

    int System.Collections.Generic.IList<LayoutItem>.IndexOf(LayoutItem item)
    {
        return IndexOf((T0)item);
    }

    void System.Collections.Generic.IList<LayoutItem>.Insert(int index, LayoutItem item)
    {
        this.Insert(index, (T0)item);
    }

    void System.Collections.Generic.IList<LayoutItem>.RemoveAt(int index)
    {
        // Calls the public List<T0> method rather than this explicit one, so there is no
        // recursion; Clear below works the same way.
        this.RemoveAt(index);
    }

    LayoutItem System.Collections.Generic.IList<LayoutItem>.this[int index] {
        get 
        {
            return this[index];
        }
        set
        {
            this[index] = (T0)value;
        }
    }

    void System.Collections.Generic.ICollection<LayoutItem>.Add(LayoutItem item)
    {
        this.Add((T0)item);
    }

    void System.Collections.Generic.ICollection<LayoutItem>.Clear()
    {
        this.Clear();
    }

    bool System.Collections.Generic.ICollection<LayoutItem>.Contains(LayoutItem item)
    {
        return this.Contains((T0)item);
    }

    void System.Collections.Generic.ICollection<LayoutItem>.CopyTo(LayoutItem[] array, int arrayIndex)
    {
        // The non-generic copy accepts any array whose element type T0 is assignable to,
        // so a plain LayoutItem[] works.
        ((System.Collections.ICollection)this).CopyTo(array, arrayIndex);
    }

    int System.Collections.Generic.ICollection<LayoutItem>.Count {
        get { return Count; }
    }

    bool System.Collections.Generic.ICollection<LayoutItem>.IsReadOnly
    {
        // The list can be changed through this view.
        get { return false; }
    }

    bool System.Collections.Generic.ICollection<LayoutItem>.Remove(LayoutItem item)
    {
        return this.Remove((T0)item);
    }
    System.Collections.Generic.IEnumerator<LayoutItem> System.Collections.Generic.IEnumerable<LayoutItem>.GetEnumerator()
    {
        // The list's own enumerator, seen as one of layout items (T0 is one); going through
        // IEnumerable<T0> would call this method again when T0 is LayoutItem itself.
        IEnumerator<T0> items = base.GetEnumerator();
        return items;
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return this.GetEnumerator();
    }

    #endregion
}
