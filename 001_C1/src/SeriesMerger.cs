using System;

/// <summary>
/// Merges a new series into an existing one over the union of their X values, building a visibility
/// mask that marks which merged points belong to the new series.
/// </summary>
internal class SeriesMerger
{
    private Interpolator interpolator = null;
    private DataPoint[] points = null;
    private DataPoint[] snapshot = null;
    private bool[] visibility = null;
    private bool ordered = false;
    private bool extendStart = false;
    private bool extendEnd = false;
    private bool modified = false;
    private bool snapshotModified;
    private bool snapshotOrdered;

    public SeriesMerger()
    {
    }


    public SeriesMerger(
        DataPoint[] a, 
        bool b)
    {
        interpolator = new Interpolator(a, b);
        modified = interpolator.IsMonotonicSeries;
        ordered = interpolator.IsSpline;
    }


    public DataPoint[] Points
    {
        get
        {
            // Built lazily from the interpolator; MergeWith clears the cache so the next read
            // reflects the merged data.
            if (points == null)
            {
                points = interpolator.GetPoints();
            }
            return points;
        }
    }


    public DataPoint[] Snapshot
    {
        get
        {
            return snapshot;
        }
    }


    public bool SnapshotModified
    {
        get
        {
            return snapshotModified;
        }
    }


    public bool SnapshotOrdered
    {
        get
        {
            return snapshotOrdered;
        }
    }


    /// <summary>
    /// All points start visible; the array is created once and reused until a merge discards it.
    /// </summary>
    public bool[] GetVisibility()
    {
        if (visibility == null)
        {
            DataPoint[] df = Points;
            if (df != null)
            {
                int length = df.Length;
                visibility = (bool[])Array.CreateInstance(typeof(bool), length);
                for (int i = 0; i < length; i++)
                {
                    visibility[i] = true;
                }
            }
        }
        return visibility;
    }


    public bool IsPointVisible(
        int a)
    {
        // With no mask yet, every index counts as visible, so callers need not build one first.
        if (visibility == null)
        {
            return true;
        }
        return visibility[a];
    }


    public bool Modified
    {
        get
        {
            return modified;
        }
    }


    /// <summary>
    /// Swaps in place from both ends; a middle element of an odd-length array stays where it is.
    /// Throws if Points has not yet been read, since the cache may still be null.
    /// </summary>
    public void Reverse()
    {
        int length = points.Length;
        for (int i = 0, j = length - 1; j > i; i++, j--)
        {
            DataPoint a = points[i];
            points[i] = points[j];
            points[j] = a;
        }
    }


    public void TakeSnapshot()
    {
        // A shallow clone: the array is new, but the flags are copied alongside so a later merge
        // cannot change what the snapshot reports.
        snapshot = (DataPoint[])points.Clone();
        snapshotOrdered = ordered;
        snapshotModified = modified;
    }


    public void Update(
        DataPoint[] a, 
        bool b)
    {
        MergeWith(a, b, null);
    }


    /// <summary>
    /// A set flag at index c in the hidden mask wins over the proposed visibility; a null mask
    /// leaves it unchanged.
    /// </summary>
    private bool ApplyHidden(
        bool a, 
        bool[] b, 
        int c)
    {
        if (b != null && b[c])
        {
            return false;
        }
        return a;
    }


    public void MergeWith(
        DataPoint[] a, 
        bool b, 
        bool[] c)
    {
        if (interpolator != null)
        {
            points = null;
            visibility = null;
            Interpolator added = new Interpolator(a, b);
            double[] t = added.GetYValues();
            double[] x = interpolator.GetYValues();
            int i = 0, j = 0, k = 0, l = t.Length, m = x.Length;
            if (m > 0 && l > 0)
            {
                // Extend the start when one series begins before the other and the other's first Y
                // is nonzero; a one-point new series never triggers the second case.
                extendStart = t[0] < x[0] && interpolator.points[0].Y != 0 || x[0] < t[0] && added.points[0].Y != 0 && l != 1;
            }
            else
            {
                extendStart = false;
            }
            if (m > 0 && l > 0)
            {
                extendEnd = t[l - 1] > x[m - 1] && interpolator.points[m - 1].Y != 0 || x[m - 1] > t[l - 1] && added.points[l - 1].Y != 0 && l != 1;
            }
            else
            {
                extendEnd = false;
            }
            modified = modified || extendStart || extendEnd || added.IsMonotonicSeries;
            // Once the data has been marked modified, the merged series is never treated as
            // ordered.
            b = b && !modified;
            ordered = b;
            // First pass only counts X values present in both series, so the merged length is l +
            // m - shared. For example, new X {1,2,3} and old X {2,4} share one value, giving 4
            // slots plus any extension points.
            while (i < l && j < m)
            {
                if (t[i] < x[j])
                {
                    i++;
                }
                else if (t[i] > x[j])
                {
                    j++;
                }
                else
                {
                    i++;
                    j++;
                    k++;
                }
            }
            k = l + m - k;
            if (extendStart)
            {
                k++;
            }
            if (extendEnd)
            {
                k++;
            }
            // Visibility starts all false; only points taken from the new series are later
            // switched on.
            a = (DataPoint[])Array.CreateInstance(typeof(DataPoint), k);
            visibility = (bool[])Array.CreateInstance(typeof(bool), a.Length);
            visibility.Initialize();
            j = 0;
            i = 0;
            k = 0;
            if (extendStart)
            {
                if (t[0] < x[0])
                {
                    while (i < l)
                    {
                        if (t[i] < x[0])
                        {
                            visibility[k] = ApplyHidden(true, c, i);
                            a[k] = new DataPoint(t[i], added.points[i].Y);
                            k++;
                            i++;
                        }
                        else if (t[i] == x[0])
                        {
                            visibility[k] = false;
                            a[k] = new DataPoint(t[i], added.points[i].Y);
                            k++;
                            break;
                        }
                        else
                        {
                            visibility[k] = false;
                            // The new series jumps past the old start, so a hidden point is
                            // interpolated at the old first X to close the stack edge.
                            a[k] = new DataPoint(x[0], added.Evaluate(x[0]));
                            k++;
                            // Evaluate may advance an internal cursor; resetting lets the fill-in
                            // pass below evaluate from the start again.
                            added.ResetCursor();
                            break;
                        }
                    }
                }
                else
                {
                    while (j < m)
                    {
                        if (x[j] < t[0])
                        {
                            visibility[k] = false;
                            a[k] = new DataPoint(x[j], interpolator.points[j].Y);
                            k++;
                            j++;
                        }
                        else if (x[j] == t[0])
                        {
                            visibility[k] = false;
                            a[k] = new DataPoint(x[j], interpolator.points[j].Y);
                            k++;
                            break;
                        }
                        else
                        {
                            visibility[k] = false;
                            a[k] = new DataPoint(t[0], interpolator.Evaluate(t[0]));
                            k++;
                            interpolator.ResetCursor();
                            break;
                        }
                    }
                }
                // Cleared so the flag does not leak into the next merge.
                extendStart = false;
            }
            // Each slot starts as a copy of DataPoint.Empty, so Y keeps its default and is filled in
            // by the final pass where that default is NaN.
            DataPoint ds = DataPoint.Empty;
            while (i < l && j < m)
            {
                DataPoint o = ds;
                bool p = true;
                if (t[i] < x[j])
                {
                    p = ApplyHidden(true, c, i);
                    o.X = t[i];
                    i++;
                }
                else if (t[i] > x[j])
                {
                    o.X = x[j];
                    // Points only in the old series stay hidden, except the upper of two duplicate
                    // X entries in modified data.
                    p = modified && j > 0 && x[j - 1] == x[j] && interpolator.points[j - 1].Y < interpolator.points[j].Y;
                    j++;
                }
                else
                {
                    o.X = t[i];
                    p = ApplyHidden(true, c, i);
                    // On a shared X with a duplicate that rises next, this entry is hidden and the
                    // following one is shown instead.
                    if (p && modified && j < m - 1 && x[j] == x[j + 1] && interpolator.points[j].Y < interpolator.points[j + 1].Y)
                    {
                        p = false;
                    }
                    i++;
                    j++;
                }
                visibility[k] = p;
                a[k] = o;
                k++;
            }
            if (i < l)
            {
                if (extendEnd)
                {
                    double t5 = x[m - 1];
                    visibility[k] = false;
                    a[k] = new DataPoint(t5, added.Evaluate(t5));
                    k++;
                    added.ResetCursor();
                    extendEnd = false;
                }
                while (i < l)
                {
                    visibility[k] = ApplyHidden(true, c, i);
                    a[k] = added.points[i].ToPoint();
                    k++;
                    i++;
                }
            }
            if (j < m)
            {
                if (extendEnd)
                {
                    double t6 = t[l - 1];
                    visibility[k] = false;
                    a[k] = new DataPoint(t6, interpolator.Evaluate(t6));
                    k++;
                    interpolator.ResetCursor();
                    extendEnd = false;
                }
                while (j < m)
                {
                    // Trailing points from the old series are always hidden.
                    visibility[k] = false;
                    a[k] = interpolator.points[j].ToPoint();
                    k++;
                    j++;
                }
            }
            k = a.Length;
            // Any Y left as NaN becomes the sum of both series interpolated at that X, which
            // stacks the new series on the old.
            for (i = 0; i < k; i++)
            {
                double filler = a[i].X;
                if (double.IsNaN(a[i].Y))
                {
                    a[i].Y = interpolator.Evaluate(filler) + added.Evaluate(filler);
                }
            }
        }
        // Without a previous interpolator the incoming data is used as is; otherwise the merged
        // array replaces it.
        interpolator = new Interpolator(a, b);
        ordered = interpolator.IsSpline;
        modified = modified || interpolator.IsMonotonicSeries;
    }
}
