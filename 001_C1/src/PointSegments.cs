/*
 * Splits an array of data points into runs of valid points and keeps each run as one DataPoint[]
 * entry of this list. A point is invalid when a coordinate is NaN, infinite or equal to the chosen
 * invalid value. By default an invalid point ends the current run. With IgnoreXInvalid or
 * IgnoreYInvalid set, all kept points go into a single segment, and invalid Y values can be
 * replaced by 0. Optional parallel lists record each segment's source row indexes and which of its
 * entries were zeroed.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;

internal class PointSegments : ArrayList
{
    /// <summary>
    /// Source array that SplitSegments reads; it is set only by the constructors.
    /// </summary>
    private DataPoint[] points = null;
    private bool ignoreXInvalid = false;
    private bool ignoreYInvalid = false;
    /// <summary>
    /// In the default mode, keeps points with an invalid Y inside their run with Y set to 0,
    /// instead of splitting there.
    /// </summary>
    private bool zeroInvalidValues = false;
    /// <summary>
    /// One int[] per segment, at the same position, holding the source index of each point; null
    /// while row tracking is off.
    /// </summary>
    private ArrayList rowIndexes = null;
    /// <summary>
    /// One bool[] per segment, true where an invalid Y was replaced by 0; null while off.
    /// </summary>
    private ArrayList sectionFlags = null;

    internal bool IsInvalid(
        double x)
    {
        // With the default NaN invalid value the equality never holds, because NaN compares
        // unequal to everything; IsNaN catches NaN instead.
        return double.IsNaN(x) || double.IsInfinity(x) || x == invalidValue;
    }


    internal bool HasRowIndexes
    {
        get
        {
            return (rowIndexes != null);
        }
        // Turning this on creates an empty list and turning it off discards recorded indexes.
        // Enable it before SplitSegments so that its entries line up with the segments.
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
        // Only the first constructor leaves room to enable this before a split, because the others
        // split at once.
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
        // Casts the stored entry back to its segment array; IndexerName exposes this indexer under
        // the name Segment.
        get
        {
            return (DataPoint[])base[index];
        }
    }


    /// <summary>
    /// Copies source points [start, end) into a new segment; end equal to start yields an empty
    /// segment.
    /// </summary>
    internal void AddSegment(
        int start, 
        int end, 
        DataPoint[] source)
    {
        // For start 2 and end 4, the segment holds source[2] and source[3] and rows holds {2, 3}.
        int length = end - start;
        DataPoint[] segment = (DataPoint[])Array.CreateInstance(typeof(DataPoint), length);
        bool[] flags = null;
        if (sectionFlags != null)
        {
            flags = (bool[])Array.CreateInstance(typeof(bool), 
                length);
            flags.Initialize();
        }
        if (HasRowIndexes)
        {
            int[] rows = (int[])Array.CreateInstance(typeof(int), 
                length);
            for (int i = 0; i < length; i++)
            {
                rows[i] = start + i;
                segment[i] = source[start + i];
                // Only ZeroInvalidValues triggers replacement here; SplitSegments has already
                // ended runs at points with an invalid X.
                if (zeroInvalidValues && IsInvalid(segment[i].Y))
                {
                    segment[i].Y = 0;
                    if (flags != null)
                    {
                        flags[i] = true;
                    }
                }
            }
            rowIndexes.Add(rows);
        }
        else
        {
            for (int j = 0; j < length; j++)
            {
                segment[j] = source[start + j];
                if (zeroInvalidValues && IsInvalid(segment[j].Y))
                {
                    segment[j].Y = 0;
                    if (flags != null)
                    {
                        flags[j] = true;
                    }
                }
            }
        }
        Add(segment);
        if (sectionFlags != null)
        {
            sectionFlags.Add(flags);
        }
    }


    /// <summary>
    /// Appends to any segments already present without clearing them. A null or empty source adds
    /// nothing.
    /// </summary>
    internal void SplitSegments()
    {
        DataPoint[] source = points;
        if (source == null)
        {
            return;
        }
        int count = source.Length;
        int runStart = 0;
        if (count == 0)
        {
            return;
        }
        int i;
        if (ignoreXInvalid || ignoreYInvalid)
        {
            // First pass sizes the single segment: a point is dropped when its X is invalid, or
            // when its Y is invalid and IgnoreYInvalid is off.
            int validCount = count;
            for (i = 0; i < count; i++)
            {
                if (IsInvalid(source[i].X) || !ignoreYInvalid && IsInvalid(source[i].Y))
                {
                    validCount--;
                }
            }
            int filled = 0;
            DataPoint[] segment = (DataPoint[])Array.CreateInstance(typeof(DataPoint), validCount);
            bool[] flags = null;
            if (sectionFlags != null)
            {
                flags = (bool[])Array.CreateInstance(typeof(bool), validCount);
                flags.Initialize();
            }
            if (HasRowIndexes)
            {
                int[] rows = (int[])Array.CreateInstance(typeof(int), validCount);
                for (i = 0; i < count; i++)
                {
                    if (!IsInvalid(source[i].X))
                    {
                        if (ignoreYInvalid || !IsInvalid(source[i].Y))
                        {
                            rows[filled] = i;
                            segment[filled] = source[i];
                            // A point kept despite an invalid Y gets Y 0 and, when flags are on, a
                            // true flag.
                            if (ignoreYInvalid && IsInvalid(segment[filled].Y))
                            {
                                segment[filled].Y = 0;
                                if (flags != null)
                                {
                                    flags[filled] = true;
                                }
                            }
                            filled++;
                        }
                    }
                }
                rowIndexes.Add(rows);
            }
            else
            {
                for (i = 0; i < count; i++)
                {
                    if (!IsInvalid(source[i].X))
                    {
                        if (ignoreYInvalid || !IsInvalid(source[i].Y))
                        {
                            segment[filled] = source[i];
                            if (ignoreYInvalid && IsInvalid(segment[filled].Y))
                            {
                                segment[filled].Y = 0;
                                if (flags != null)
                                {
                                    flags[filled] = true;
                                }
                            }
                            filled++;
                        }
                    }
                }
            }
            Add(segment);
            if (sectionFlags != null)
            {
                sectionFlags.Add(flags);
            }
        }
        else
        {
            for (i = 0; i < count; i++)
            {
                // && binds tighter than ||, so an invalid X always splits, while an invalid Y
                // splits only when ZeroInvalidValues is off.
                if (IsInvalid(source[i].X) || IsInvalid(source[i].Y) && !zeroInvalidValues)
                {
                    // An invalid point at the run start only moves the start past it, so no empty
                    // segment is added. For Y values {1, NaN, 2, 3, NaN, NaN, 4}, the segments are
                    // {1}, {2, 3} and {4}.
                    if (i <= runStart)
                    {
                        runStart++;
                    }
                    else if (i > runStart)
                    {
                        AddSegment(runStart, i, source);
                        runStart = i + 1;
                    }
                }
            }
            // Flushes the final run; when the array ends in invalid points, runStart has reached count
            // and nothing is added.
            if (i > runStart && runStart < count)
            {
                AddSegment(runStart, i, source);
            }
        }
    }

    private double invalidValue = double.NaN;

    /// <summary>
    /// Stores the source without splitting; set the flags and then call SplitSegments.
    /// </summary>
    internal PointSegments(
        double invalid, 
        DataPoint[] source)
    {
        invalidValue = invalid;
        points = source;
    }


    internal PointSegments(
        double invalid, 
        DataPoint[] source, 
        bool ignoreX)
    {
        invalidValue = invalid;
        points = source;
        ignoreXInvalid = ignoreX;
        // Splits at once, so IgnoreYInvalid, ZeroInvalidValues and section flags are still off for
        // this split.
        SplitSegments();
    }


    internal PointSegments(
        double invalid, 
        DataPoint[] source, 
        bool ignoreX, 
        bool keepRowIndexes)
    {
        invalidValue = invalid;
        points = source;
        ignoreXInvalid = ignoreX;
        if (keepRowIndexes)
        {
            rowIndexes = new ArrayList();
        }
        else
        {
            rowIndexes = null;
        }
        SplitSegments();
    }


    internal int[] GetRowIndexes(
        DataPoint[] segment)
    {
        // IndexOf compares arrays by reference, so segment must be an array taken from this list,
        // and row indexes must be on.
        int index = IndexOf(segment);
        return (int[])rowIndexes[index];
    }


    internal int GetRowIndex(
        DataPoint[] segment, 
        int index)
    {
        int[] rows = GetRowIndexes(segment);
        return rows[index];
    }

    internal bool[] GetSectionFlags(
        int index)
    {
        // Looks the entry up by segment position, unlike GetRowIndexes, which searches by array.
        if (sectionFlags != null)
        {
            return (bool[])sectionFlags[index];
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
