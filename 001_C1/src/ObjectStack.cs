/*
 * A last-in, first-out stack built on ArrayList. The top is the last element, so Push appends and
 * Pop removes from the end.
 */
using System.Collections;

internal class ObjectStack : ArrayList
{
    public void Push(object value)
    {
        Add(value);
    }

    public object Pop()
    {
        // On an empty stack the index is -1, and the indexer throws; Peek returns null instead.
        int index = Count - 1;
        object result = this[index];
        RemoveAt(index);
        return result;
    }

    public object Peek()
    {
        int index = Count - 1;
        if (index >= 0)
        {
            return this[index];
        }
        return null;
    }

    public object Top => Peek();

    public int Size => Count;

    public bool IsEmpty => Count == 0;

    public bool IsValidIndex(int index)
    {
        if (index >= 0)
        {
            return index < Count;
        }
        return false;
    }
}
