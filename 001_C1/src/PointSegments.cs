using System;
using System.Collections;
using System.Runtime.CompilerServices;

/// <summary>
/// Splits a point array into runs of valid points, one array per run, optionally keeping each
/// point's original row index and a flag for values that were replaced by zero.
/// </summary>
internal class PointSegments : ArrayList
{
    private DataPoint[] points = null;
    private bool ignoreXInvalid = false;
    private bool ignoreYInvalid = false;
    private bool zeroInvalidValues = false;
    private ArrayList rowIndexes = null;
    private ArrayList sectionFlags = null;

    internal bool IsInvalid(
        double x)
    {
        // Besides NaN and the infinities, the configured sentinel counts as missing. With the NaN
        // default the equality never holds, so only NaN and infinity apply.
        return double.IsNaN(x) || double.IsInfinity(x) || x == invalidValue;
    }


    internal bool HasRowIndexes
    {
        get
        {
            return (rowIndexes != null);
        }
        set
        {
            if (value && rowIndexes == null)
            {
                rowIndexes = new ArrayList();
            }
            else if (!value && rowIndexes != null)
            {
                rowIndexes = null;
            }
        }
    }


    internal bool HasSectionFlags
    {
        get
        {
            return sectionFlags != null;
        }
        set
        {
            if (value && sectionFlags == null)
            {
                sectionFlags = new ArrayList();
            }
            else if (!value && sectionFlags != null)
            {
                sectionFlags = null;
            }
        }
    }
    [IndexerName("Segment")]
    public DataPoint[] this[int index]
    {
        get
        {
            return (DataPoint[])base[index];
        }
    }


    /// <summary>
    /// Copies source points [a, b) into a new segment; b equal to a yields an empty segment.
    /// </summary>
    internal void AddSegment(
        int a, 
        int b, 
        DataPoint[] c)
    {
        int length = b - a;
        DataPoint[] d = (DataPoint[])Array.CreateInstance(typeof(DataPoint), length);
        bool[] f = null;
        if (sectionFlags != null)
        {
            f = (bool[])Array.CreateInstance(typeof(bool), 
                length);
            f.Initialize();
        }
        if (HasRowIndexes)
        {
            int[] e = (int[])Array.CreateInstance(typeof(int), 
                length);
            for (int i = 0; i < length; i++)
            {
                e[i] = a + i;
                d[i] = c[a + i];
                // Zeroed Y values are flagged so the drawing can still tell them apart from real
                // zeros.
                if (zeroInvalidValues && IsInvalid(d[i].Y))
                {
                    d[i].Y = 0;
                    if (f != null)
                    {
                        f[i] = true;
                    }
                }
            }
            rowIndexes.Add(e);
        }
        else
        {
            for (int j = 0; j < length; j++)
            {
                d[j] = c[a + j];
                if (zeroInvalidValues && IsInvalid(d[j].Y))
                {
                    d[j].Y = 0;
                    if (f != null)
                    {
                        f[j] = true;
                    }
                }
            }
        }
        Add(d);
        if (sectionFlags != null)
        {
            sectionFlags.Add(f);
        }
    }


    internal void SplitSegments()
    {
        DataPoint[] a = points;
        if (a == null)
        {
            return;
        }
        int b = a.Length;
        int k = 0;
        if (b == 0)
        {
            return;
        }
        int i;
        // In ignore mode no split happens: invalid points are dropped and a single segment holds
        // the rest. Bad X always drops a point; bad Y drops it only when Y errors are not ignored,
        // and is otherwise replaced by zero.
        if (ignoreXInvalid || ignoreYInvalid)
        {
            // First pass sizes the output exactly, so the second pass fills every slot.
            int p = b;
            for (i = 0; i < b; i++)
            {
                if (IsInvalid(a[i].X) || !ignoreYInvalid && IsInvalid(a[i].Y))
                {
                    p--;
                }
            }
            int s = 0;
            DataPoint[] d = (DataPoint[])Array.CreateInstance(typeof(DataPoint), p);
            bool[] r = null;
            if (sectionFlags != null)
            {
                r = (bool[])Array.CreateInstance(typeof(bool), p);
                r.Initialize();
            }
            if (HasRowIndexes)
            {
                int[] e = (int[])Array.CreateInstance(typeof(int), p);
                for (i = 0; i < b; i++)
                {
                    if (!IsInvalid(a[i].X))
                    {
                        if (ignoreYInvalid || !IsInvalid(a[i].Y))
                        {
                            e[s] = i;
                            d[s] = a[i];
                            if (ignoreYInvalid && IsInvalid(d[s].Y))
                            {
                                d[s].Y = 0;
                                if (r != null)
                                {
                                    r[s] = true;
                                }
                            }
                            s++;
                        }
                    }
                }
                rowIndexes.Add(e);
            }
            else
            {
                for (i = 0; i < b; i++)
                {
                    if (!IsInvalid(a[i].X))
                    {
                        if (ignoreYInvalid || !IsInvalid(a[i].Y))
                        {
                            d[s] = a[i];
                            if (ignoreYInvalid && IsInvalid(d[s].Y))
                            {
                                d[s].Y = 0;
                                if (r != null)
                                {
                                    r[s] = true;
                                }
                            }
                            s++;
                        }
                    }
                }
            }
            Add(d);
            if (sectionFlags != null)
            {
                sectionFlags.Add(r);
            }
        }
        else
        {
            for (i = 0; i < b; i++)
            {
                if (IsInvalid(a[i].X) || IsInvalid(a[i].Y) && !zeroInvalidValues)
                {
                    // Consecutive invalid points, or one at the very start, only move the start of
                    // the next run forward and never create an empty segment.
                    if (i <= k)
                    {
                        k++;
                    }
                    else if (i > k)
                    {
                        AddSegment(k, i, a);
                        k = i + 1;
                    }
                }
            }
            // Flushes the final run; when the array ends in invalid points, k has reached b and
            // nothing is added.
            if (i > k && k < b)
            {
                AddSegment(k, i, a);
            }
        }
    }

    private double invalidValue = double.NaN;

    internal PointSegments(
        double a, 
        DataPoint[] b)
    {
        invalidValue = a;
        points = b;
    }


    /// <summary>
    /// Splitting happens in the constructor, so flags changed later have no effect until
    /// SplitSegments is called again.
    /// </summary>
    internal PointSegments(
        double a, 
        DataPoint[] b, 
        bool c)
    {
        invalidValue = a;
        points = b;
        ignoreXInvalid = c;
        SplitSegments();
    }


    internal PointSegments(
        double a, 
        DataPoint[] b, 
        bool c, 
        bool d)
    {
        invalidValue = a;
        points = b;
        ignoreXInvalid = c;
        if (d)
        {
            rowIndexes = new ArrayList();
        }
        else
        {
            rowIndexes = null;
        }
        SplitSegments();
    }


    /// <summary>
    /// The lookup goes by the identity of the segment array; passing a copy finds no entry.
    /// </summary>
    internal int[] GetRowIndexes(
        DataPoint[] a)
    {
        int b = IndexOf(a);
        return (int[])rowIndexes[b];
    }


    internal int GetRowIndex(
        DataPoint[] a, 
        int b)
    {
        int[] c = GetRowIndexes(a);
        return c[b];
    }

    internal bool[] GetSectionFlags(
        int a)
    {
        if (sectionFlags != null)
        {
            return (bool[])sectionFlags[a];
        }
        return null;
    }


    internal bool IgnoreXInvalid
    {
        get
        {
            return ignoreXInvalid;
        }
        set
        {
            ignoreXInvalid = value;
        }
    }


    internal bool ZeroInvalidValues
    {
        get
        {
            return zeroInvalidValues;
        }
        set
        {
            zeroInvalidValues = value;
        }
    }


    internal bool IgnoreYInvalid
    {
        get
        {
            return ignoreYInvalid;
        }
        set
        {
            ignoreYInvalid = value;
        }
    }


    internal double InvalidValue
    {
        get
        {
            return invalidValue;
        }
        set
        {
            invalidValue = value;
        }
    }
}
