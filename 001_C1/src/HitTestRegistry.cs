using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// The boxes a renderer drew the points of its series in, kept for hit testing.
/// </summary>
internal class HitTestRegistry
{
	readonly Dictionary<long, HitTestEntry> _entries = new Dictionary<long, HitTestEntry>();

	static long Key(int series, int point)
	{
		return ((long)series << 32) | (uint)point;
	}

	/// <summary>Keeps the box of a point; a later box of the same point replaces it.</summary>
	public void Add(HitTestEntry entry)
	{
		_entries[Key(entry.SeriesIndex, entry.PointIndex)] = entry;
	}

	/// <summary>The box of a point, or Empty when it was not drawn.</summary>
	public RectangleF GetBounds(int series, int point)
	{
		HitTestEntry entry;
		return _entries.TryGetValue(Key(series, point), out entry) ? (RectangleF)entry.Bounds : RectangleF.Empty;
	}
}

/// <summary>
/// The box a point of a series was drawn in.
/// </summary>
internal class HitTestEntry
{
	internal readonly int SeriesIndex;
	internal readonly int PointIndex;
	internal readonly Rectangle Bounds;

	public HitTestEntry(int seriesIndex, int pointIndex, Rectangle bounds)
	{
		SeriesIndex = seriesIndex;
		PointIndex = pointIndex;
		Bounds = bounds;
	}
}
