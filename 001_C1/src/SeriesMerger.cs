/*
 * Combines data series point by point. Each MergeWith lays the new points and the current ones on
 * the union of their X values, gives points in the overlapping part the sum of both series'
 * interpolated values, and keeps the result as the new current series. A parallel visibility array
 * marks which merged points stand for new points; old-only points and added boundary points stay
 * hidden apart from one duplicate-X case. The modified flag only ever turns on, and once it is set
 * spline interpolation is turned off. Points is rebuilt lazily after each merge, and TakeSnapshot
 * keeps a copy of it with the flags of that moment.
 */
using System;

internal class SeriesMerger
{
    /// <summary>
    /// Interpolator for the current series; after the parameterless constructor it stays null until
    /// the first MergeWith or Update.
    /// </summary>
    private Interpolator interpolator = null;
    /// <summary>
    /// Cache of interpolator.GetPoints(), cleared by MergeWith.
    /// </summary>
    private DataPoint[] points = null;
    private DataPoint[] snapshot = null;
    /// <summary>
    /// Per-point visibility of the merged series; null means every point counts as visible.
    /// </summary>
    private bool[] visibility = null;
    private bool ordered = false;
    /// <summary>
    /// Set during MergeWith when the series that starts or ends later does so at a non-zero Y. Each
    /// flag adds one boundary slot and is cleared once that slot is written.
    /// </summary>
    private bool extendStart = false;
    private bool extendEnd = false;
    /// <summary>
    /// Only ever OR-ed with new conditions, so once true it stays true.
    /// </summary>
    private bool modified = false;
    private bool snapshotModified;
    private bool snapshotOrdered;

    public SeriesMerger()
    {
    }


    public SeriesMerger(
        DataPoint[] data, 
        bool spline)
    {
        interpolator = new Interpolator(data, spline);
        modified = interpolator.IsMonotonicSeries;
        ordered = interpolator.IsSpline;
    }


    public DataPoint[] Points
    {
        get
        {
            // Requires an interpolator; the cache is rebuilt on the first read after each merge.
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
    /// Builds an all-true array sized to Points when none exists; after a merge it returns the
    /// array that MergeWith produced.
    /// </summary>
    public bool[] GetVisibility()
    {
        if (visibility == null)
        {
            DataPoint[] merged = Points;
            if (merged != null)
            {
                int length = merged.Length;
                visibility = new bool[length];
                for (int i = 0; i < length; i++)
                {
                    visibility[i] = true;
                }
            }
        }
        return visibility;
    }


    public bool IsPointVisible(
        int index)
    {
        if (visibility == null)
        {
            return true;
        }
        return visibility[index];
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
    /// </summary>
    public void Reverse()
    {
        // Reads Points first so the cached array exists, then swaps elements within that same
        // array.
        int length = Points.Length;
        for (int i = 0, j = length - 1; j > i; i++, j--)
        {
            DataPoint swap = points[i];
            points[i] = points[j];
            points[j] = swap;
        }
    }


    public void TakeSnapshot()
    {
        // The snapshot is a separate array, so later reversals or merges do not reorder it.
        snapshot = (DataPoint[])Points.Clone();
        snapshotOrdered = ordered;
        snapshotModified = modified;
    }


    public void Update(
        DataPoint[] data, 
        bool spline)
    {
        MergeWith(data, spline, null);
    }


    /// <summary>
    /// A set flag at the given index in the hidden mask wins over the proposed visibility; a null mask
    /// leaves it unchanged.
    /// </summary>
    private bool ApplyHidden(
        bool visible, 
        bool[] hidden, 
        int index)
    {
        if (hidden != null && hidden[index])
        {
            return false;
        }
        return visible;
    }


    /// <summary>
    /// With no interpolator yet, this only builds one from data. Otherwise it walks both X arrays
    /// in step over three passes: one counts the slots, one places points and visibility, and one
    /// fills blank Y values with the sum of both interpolations. hidden is indexed by position in
    /// data.
    /// </summary>
    public void MergeWith(
        DataPoint[] data, 
        bool spline, 
        bool[] hidden)
    {
        if (interpolator != null)
        {
            points = null;
            visibility = null;
            Interpolator added = new Interpolator(data, spline);
            double[] newX = added.GetXValues();
            double[] oldX = interpolator.GetXValues();
            int i = 0, j = 0, k = 0, newCount = newX.Length, oldCount = oldX.Length;
            if (oldCount > 0 && newCount > 0)
            {
                // True when the series that starts later begins at a non-zero Y. A single-point
                // new series never triggers it when the old series starts first.
                extendStart = newX[0] < oldX[0] && interpolator.points[0].Y != 0 || oldX[0] < newX[0] && added.points[0].Y != 0 && newCount != 1;
            }
            else
            {
                extendStart = false;
            }
            if (oldCount > 0 && newCount > 0)
            {
                extendEnd = newX[newCount - 1] > oldX[oldCount - 1] && interpolator.points[oldCount - 1].Y != 0 || oldX[oldCount - 1] > newX[newCount - 1] && added.points[newCount - 1].Y != 0 && newCount != 1;
            }
            else
            {
                extendEnd = false;
            }
            // Any extension or a monotonic new series marks the merge as modified, and a modified
            // merge never uses spline.
            modified = modified || extendStart || extendEnd || added.IsMonotonicSeries;
            spline = spline && !modified;
            ordered = spline;
            // First pass only counts X values present in both series, so the merged length is
            // newCount + oldCount - shared. For example, new X {1,2,3} and old X {2,4} share one
            // value, giving 4 slots plus any extension points.
            while (i < newCount && j < oldCount)
            {
                if (newX[i] < oldX[j])
                {
                    i++;
                }
                else if (newX[i] > oldX[j])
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
            k = newCount + oldCount - k;
            if (extendStart)
            {
                k++;
            }
            if (extendEnd)
            {
                k++;
            }
            data = new DataPoint[k];
            visibility = new bool[data.Length];
            visibility.Initialize();
            j = 0;
            i = 0;
            k = 0;
            // Copies the earlier series' leading points, which are visible only when they are new
            // points. It then writes one hidden point at the later series' first X, carrying only
            // the earlier series' value, without advancing past it, so the main loop emits that X
            // again with the sum. For new X {0,1,2} and old X {1,2} with a non-zero old Y at 1,
            // the result is (0, new) visible, (1, new) hidden, then (1, sum) and (2, sum).
            if (extendStart)
            {
                if (newX[0] < oldX[0])
                {
                    while (i < newCount)
                    {
                        if (newX[i] < oldX[0])
                        {
                            visibility[k] = ApplyHidden(true, hidden, i);
                            data[k] = new DataPoint(newX[i], added.points[i].Y);
                            k++;
                            i++;
                        }
                        else if (newX[i] == oldX[0])
                        {
                            visibility[k] = false;
                            data[k] = new DataPoint(newX[i], added.points[i].Y);
                            k++;
                            break;
                        }
                        else
                        {
                            visibility[k] = false;
                            data[k] = new DataPoint(oldX[0], added.Evaluate(oldX[0]));
                            k++;
                            added.ResetCursor();
                            break;
                        }
                    }
                }
                else
                {
                    while (j < oldCount)
                    {
                        if (oldX[j] < newX[0])
                        {
                            visibility[k] = false;
                            data[k] = new DataPoint(oldX[j], interpolator.points[j].Y);
                            k++;
                            j++;
                        }
                        else if (oldX[j] == newX[0])
                        {
                            visibility[k] = false;
                            data[k] = new DataPoint(oldX[j], interpolator.points[j].Y);
                            k++;
                            break;
                        }
                        else
                        {
                            visibility[k] = false;
                            data[k] = new DataPoint(newX[0], interpolator.Evaluate(newX[0]));
                            k++;
                            interpolator.ResetCursor();
                            break;
                        }
                    }
                }
                extendStart = false;
            }
            // Each slot starts as a copy of DataPoint.Empty, so Y keeps its default and is filled in
            // by the final pass where that default is NaN.
            DataPoint blank = DataPoint.Empty;
            while (i < newCount && j < oldCount)
            {
                DataPoint point = blank;
                bool visible = true;
                if (newX[i] < oldX[j])
                {
                    visible = ApplyHidden(true, hidden, i);
                    point.X = newX[i];
                    i++;
                }
                else if (newX[i] > oldX[j])
                {
                    point.X = oldX[j];
                    // An old-only point shows only after a modified merge, and only when it is the
                    // second of two old points at the same X with a rising Y.
                    visible = modified && j > 0 && oldX[j - 1] == oldX[j] && interpolator.points[j - 1].Y < interpolator.points[j].Y;
                    j++;
                }
                else
                {
                    point.X = newX[i];
                    visible = ApplyHidden(true, hidden, i);
                    // A shared point is hidden when the old series has a second point at this X
                    // with a larger Y.
                    if (visible && modified && j < oldCount - 1 && oldX[j] == oldX[j + 1] && interpolator.points[j].Y < interpolator.points[j + 1].Y)
                    {
                        visible = false;
                    }
                    i++;
                    j++;
                }
                visibility[k] = visible;
                data[k] = point;
                k++;
            }
            // New points remain after the old series ends. They get an optional hidden boundary
            // point at the old series' last X with the new series' value, then the remaining new
            // points with their own Y, visible unless masked.
            if (i < newCount)
            {
                if (extendEnd)
                {
                    double lastOldX = oldX[oldCount - 1];
                    visibility[k] = false;
                    data[k] = new DataPoint(lastOldX, added.Evaluate(lastOldX));
                    k++;
                    added.ResetCursor();
                    extendEnd = false;
                }
                while (i < newCount)
                {
                    visibility[k] = ApplyHidden(true, hidden, i);
                    data[k] = added.points[i].ToPoint();
                    k++;
                    i++;
                }
            }
            // Old points remain after the new series ends. They get an optional hidden boundary
            // point at the new series' last X, then the old tail, all hidden and keeping their old
            // Y.
            if (j < oldCount)
            {
                if (extendEnd)
                {
                    double lastNewX = newX[newCount - 1];
                    visibility[k] = false;
                    data[k] = new DataPoint(lastNewX, interpolator.Evaluate(lastNewX));
                    k++;
                    interpolator.ResetCursor();
                    extendEnd = false;
                }
                while (j < oldCount)
                {
                    visibility[k] = false;
                    data[k] = interpolator.points[j].ToPoint();
                    k++;
                    j++;
                }
            }
            // Only slots still holding a NaN Y get the sum of both interpolations at their X.
            k = data.Length;
            for (i = 0; i < k; i++)
            {
                double filler = data[i].X;
                if (double.IsNaN(data[i].Y))
                {
                    data[i].Y = interpolator.Evaluate(filler) + added.Evaluate(filler);
                }
            }
        }
        // The merged array becomes the current series, so the next merge adds on top of it.
        interpolator = new Interpolator(data, spline);
        ordered = interpolator.IsSpline;
        modified = modified || interpolator.IsMonotonicSeries;
    }
}
