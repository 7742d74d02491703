/*
 * Stores the X and Y coordinates of one series as two double arrays, either of which may be null
 * or shorter than the other, plus a data type for each coordinate kind. The series length is the
 * longer array, and any slot past an array's end reads as the holder's hole value. The holder
 * supplies the hole and the typed X and Y arrays, whose type-specific holes are mapped back to the
 * plain hole when pairs or points are read. Readers and writers work per kind (GetValues,
 * TrySetValue, SetLength) or per point (GetPoint, SetPoint, the indexer, SetPoints).
 */
using System;
using System.ComponentModel;
using System.Drawing;
using C1.Win.C1Chart;

[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartToStringTypeConverter))]
internal class CoordStore
{
    /// <summary>
    /// Source of the hole value, the IsHole test and the typed X and Y arrays whose converted holes
    /// are compared against stored values.
    /// </summary>
    private ChartCoordBase m_holder;
    internal double[] XValues;
    internal double[] YValues;
    /// <summary>
    /// Indexed by CoordKind, so entry 0 is X, 1 is Y and 2 is Point; X and Y start as double.
    /// </summary>
    internal Type[] DataTypes = new Type[] { typeof(double), typeof(double), typeof(PointF) };

    internal CoordStore(ChartCoordBase holder)
    {
        m_holder = holder;
    }

    private float toSingle(double value)
    {
        return C1ChartDataConverter.ToFloat(value, true, false);
    }

    internal double HoleValue
    {
        get
        {
            return m_holder.Hole;
        }
    }

    internal bool IsHoleValue(double value)
    {
        return m_holder.IsHole(value);
    }

    /// <summary>
    /// Only ever shortens: null or empty arrays, a negative length, or a length not below the
    /// current one leave the array as is. Example: five values and length 3 keep the first three;
    /// length 7 changes nothing.
    /// </summary>
    internal void Resize(ref double[] values, int length)
    {
        if (values == null || values.Length == 0 || length < 0 || length >= values.Length)
            return;

        double[] shortened = new double[length];
        for (int i = 0; i < length; i++)
            shortened[i] = values[i];
        values = shortened;
    }

    /// <summary>
    /// A null array counts as zero, so X of length 4 with Y null gives 4.
    /// </summary>
    internal int Count
    {
        get
        {
            int xLength = 0;
            int yLength = 0;
            if (XValues != null)
                xLength = XValues.Length;
            if (YValues != null)
                yLength = YValues.Length;
            return Math.Max(xLength, yLength);
        }
        set
        {
            // Setting 0 leaves non-empty arrays as empty arrays rather than null, because Resize
            // builds a zero-length copy.
            if (value < 0)
                value = 0;

            // Growing extends X only, so a shorter Y stays shorter and reads past its end yield
            // the hole; a longer one is cut. A null X stays null.
            if (XValues != null && value > XValues.Length)
            {
                XValues = ExtendArrayOrNull(XValues, value, HoleValue);
            }
            Resize(ref XValues, value);
            Resize(ref YValues, value);
        }
    }

    /// <summary>
    /// Builds 0, 1, …, count-1; a count of zero or less gives null, not an empty array.
    /// </summary>
    internal static double[] CreateSequence(int count)
    {
        if (count <= 0)
            return null;

        double[] sequence = new double[count];
        for (int i = 0; i < count; i++)
            sequence[i] = i;
        return sequence;
    }

    /// <summary>
    /// Never shortens: the result is a new array at least as long as the input, with the old values
    /// copied and the rest filled. Example: {1, 2}, length 4, fill h gives {1, 2, h, h}; a null
    /// input gives all h.
    /// </summary>
    internal static double[] ExtendArray(double[] values, int length, double fill)
    {
        if (values != null && values.Length > length)
            length = values.Length;

        double[] extended = new double[length];
        int start = 0;
        if (values != null)
        {
            start = values.Length;
            values.CopyTo(extended, 0);
        }
        for (int i = start; i < length; i++)
            extended[i] = fill;
        return extended;
    }

    internal static double[] ExtendArrayOrNull(double[] values, int length, double fill)
    {
        if (values == null)
            return null;
        return ExtendArray(values, length, fill);
    }

    /// <summary>
    /// A null X reads as the index itself, so point 3 has x = 3; an X or Y shorter than Count
    /// yields the hole past its end.
    /// </summary>
    public DataPoint GetPoint(int index)
    {
        int count = Count;
        if (index < 0 || index >= count)
            throw new ArgumentOutOfRangeException();

        double x;
        if (XValues != null && index < XValues.Length)
            x = XValues[index];
        else if (XValues == null)
            x = index;
        else
            x = HoleValue;

        double y;
        if (YValues != null && index < YValues.Length)
            y = YValues[index];
        else
            y = HoleValue;

        return new DataPoint(x, y);
    }

    public void SetPoint(DataPoint point, int index)
    {
        int count = Count;
        if (index < 0 || index >= count)
            throw new ArgumentOutOfRangeException();

        double hole = HoleValue;
        // Replaces the implicit index X with a real sequence so the written X does not shift other
        // points; count is at least 1 here because of the index check.
        if (XValues == null)
            XValues = CreateSequence(count);

        // The array is extended only for a non-hole value; a hole past the end is not written, as
        // it already reads as the hole there.
        if (index >= XValues.Length && !m_holder.IsHole(point.X))
            XValues = ExtendArrayOrNull(XValues, count, hole);
        if (index < XValues.Length)
            XValues[index] = point.X;

        if ((YValues == null || index >= YValues.Length) && !m_holder.IsHole(point.Y))
            YValues = ExtendArray(YValues, count, hole);
        if (YValues != null && index < YValues.Length)
            YValues[index] = point.Y;
    }

    internal Type GetDataType(CoordKind kind)
    {
        return DataTypes[(int)kind];
    }

    /// <summary>
    /// Kinds other than X and Y leave no array to read the hole from.
    /// </summary>
    internal void SetDataType(CoordKind kind, Type type)
    {
        ChartCoordArray array = null;
        switch (kind)
        {
            case CoordKind.X:
                array = m_holder.X;
                break;
            case CoordKind.Y:
                array = m_holder.Y;
                break;
        }

        // The hole is read as converted to the old type, then again after the type changes; if the
        // two doubles differ, stored entries equal to the old hole are rewritten in place so they
        // stay holes.
        C1ChartDataConverter oldConverter = new C1ChartDataConverter(array.Hole);
        double oldHole = oldConverter.DoubleVal;
        DataTypes[(int)kind] = type;
        C1ChartDataConverter newConverter = new C1ChartDataConverter(array.Hole);
        double newHole = newConverter.DoubleVal;

        if (oldHole != newHole)
        {
            double[] values = GetValues(kind);
            if (values != null)
            {
                for (int i = 0; i < values.Length; i++)
                {
                    if (values[i] == oldHole)
                        values[i] = newHole;
                }
            }
        }
    }

    /// <summary>
    /// Returns the stored array itself, not a copy, so writes through it change the store; the
    /// Point kind gives null.
    /// </summary>
    internal double[] GetValues(CoordKind kind)
    {
        double[] values = null;
        switch (kind)
        {
            case CoordKind.X:
                values = XValues;
                break;
            case CoordKind.Y:
                values = YValues;
                break;
        }
        return values;
    }

    /// <summary>
    /// Keeps the passed array by reference; the Point kind is ignored.
    /// </summary>
    internal void SetValues(CoordKind kind, double[] values)
    {
        switch (kind)
        {
            case CoordKind.X:
                XValues = values;
                return;
            case CoordKind.Y:
                YValues = values;
                return;
        }
    }

    internal int GetLength(CoordKind kind)
    {
        double[] values = GetValues(kind);
        if (values != null)
            return values.Length;
        return 0;
    }

    /// <summary>
    /// A length of zero or less sets the array to null, unlike the Count setter which leaves empty
    /// arrays. Longer lengths pad with the hole; an equal length returns without any change.
    /// </summary>
    internal void SetLength(CoordKind kind, int length)
    {
        double[] values = null;
        if (length > 0)
        {
            values = GetValues(kind);
            if (values == null)
                values = ExtendArray(values, length, HoleValue);
            else if (values.Length < length)
                values = ExtendArrayOrNull(values, length, HoleValue);
            else if (values.Length > length)
                Resize(ref values, length);
            else
                return;
        }
        SetValues(kind, values);
    }

    /// <summary>
    /// An index is valid up to Count even when this kind's array is shorter, in which case the hole
    /// is returned. Example: X of length 2, Y of length 5, index 3 on X returns true with the hole.
    /// </summary>
    public bool TryGetValue(CoordKind kind, int index, ref double value)
    {
        double[] values = GetValues(kind);
        if (index >= 0)
        {
            if (index < Count || (values != null && index < values.Length))
            {
                value = GetValueOrDefault(values, index, HoleValue);
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Writes in place when the slot exists; otherwise grows this kind's array to index + 1 with
    /// holes. Since no array is longer than Count, an index at or past Count returns false.
    /// </summary>
    public bool TrySetValue(CoordKind kind, int index, double value)
    {
        double[] values = GetValues(kind);
        double[] original = values;
        if (index >= 0)
        {
            if (index < Count || (values != null && index < values.Length))
            {
                if (values == null || index >= values.Length)
                    values = ExtendArray(values, index + 1, HoleValue);
                values[index] = value;
                if (values != original)
                    SetValues(kind, values);
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// No lower-bound check; callers reject negative indexes first.
    /// </summary>
    internal static double GetValueOrDefault(double[] values, int index, double defaultValue)
    {
        if (values != null && index < values.Length)
            defaultValue = values[index];
        return defaultValue;
    }

    /// <summary>
    /// Returns a new two-element array; a value equal to the X or Y array's typed hole, converted
    /// to double, is replaced by the plain hole.
    /// </summary>
    public double[] this[int index]
    {
        get
        {
            int count = Count;
            if (index < 0 || index >= count)
                throw new ArgumentOutOfRangeException();

            double hole = HoleValue;
            double[] pair = new double[2];

            pair[0] = GetValueOrDefault(XValues, index, hole);
            C1ChartDataConverter xConverter = new C1ChartDataConverter(m_holder.X.Hole);
            double xHole = xConverter.DoubleVal;
            if (pair[0] == xHole)
                pair[0] = HoleValue;

            pair[1] = GetValueOrDefault(YValues, index, hole);
            C1ChartDataConverter yConverter = new C1ChartDataConverter(m_holder.Y.Hole);
            double yHole = yConverter.DoubleVal;
            if (pair[1] == yHole)
                pair[1] = HoleValue;

            return pair;
        }
        set
        {
            // The pair is stored as a point: implicit index X values are materialized, and a hole
            // value past the end of a series is not written, as it already reads as the hole there.
            SetPoint(new DataPoint(value[0], value[1]), index);
        }
    }

    /// <summary>
    /// Both arrays are replaced by new arrays of the same length; a null argument clears both to
    /// null.
    /// </summary>
    public void SetPoints(DataPoint[] points)
    {
        if (points == null)
        {
            XValues = null;
            YValues = null;
            return;
        }

        int count = points.Length;
        double[] xs = new double[count];
        double[] ys = new double[count];
        for (int i = 0; i < count; i++)
        {
            xs[i] = points[i].X;
            ys[i] = points[i].Y;
        }
        XValues = xs;
        YValues = ys;
    }

    /// <summary>
    /// Same as SetPoints, with each float widened to double.
    /// </summary>
    public void SetPointFs(PointF[] points)
    {
        if (points == null)
        {
            XValues = null;
            YValues = null;
            return;
        }

        int count = points.Length;
        double[] xs = new double[count];
        double[] ys = new double[count];
        for (int i = 0; i < count; i++)
        {
            xs[i] = points[i].X;
            ys[i] = points[i].Y;
        }
        XValues = xs;
        YValues = ys;
    }

    /// <summary>
    /// Unlike GetPoint, a null X here yields the hole rather than the index; values equal to the
    /// per-axis typed hole are also mapped to the plain hole.
    /// </summary>
    public DataPoint[] GetPoints()
    {
        C1ChartDataConverter xConverter = new C1ChartDataConverter(m_holder.X.Hole);
        double xHole = xConverter.DoubleVal;
        C1ChartDataConverter yConverter = new C1ChartDataConverter(m_holder.Y.Hole);
        double yHole = yConverter.DoubleVal;

        int count = Count;
        double hole = HoleValue;
        double[] xs = XValues;
        double[] ys = YValues;
        int xLength = 0;
        int yLength = 0;
        if (xs != null)
            xLength = xs.Length;
        if (ys != null)
            yLength = ys.Length;

        DataPoint[] points = new DataPoint[count];
        for (int i = 0; i < count; i++)
        {
            if (i < xLength && xs[i] != xHole)
                points[i].X = xs[i];
            else
                points[i].X = hole;

            if (i < yLength && ys[i] != yHole)
                points[i].Y = ys[i];
            else
                points[i].Y = hole;
        }
        return points;
    }

    /// <summary>
    /// No typed-hole mapping is applied; stored values and the hole are only converted to float.
    /// </summary>
    public PointF[] GetPointFs()
    {
        int count = Count;
        float hole = toSingle(HoleValue);
        double[] xs = XValues;
        double[] ys = YValues;
        int xLength = 0;
        int yLength = 0;
        if (xs != null)
            xLength = xs.Length;
        if (ys != null)
            yLength = ys.Length;

        PointF[] points = new PointF[count];
        for (int i = 0; i < count; i++)
        {
            if (i < xLength)
                points[i].X = toSingle(xs[i]);
            else
                points[i].X = hole;

            if (i < yLength)
                points[i].Y = toSingle(ys[i]);
            else
                points[i].Y = hole;
        }
        return points;
    }

    /// <summary>
    /// The numeric values double as indexes into DataTypes, so the order must match that array.
    /// </summary>
    internal enum CoordKind : int
    {
        X = 0,
        Y = 1,
        Point = 2,
    }
}
