using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// An item the visual effects painter draws: a shape of one colour, with the rectangle or
/// region it is clipped to.
/// </summary>
internal abstract class PaintItem
{
	internal ItemKind Type;
	internal Color brushcolor;
	// the clip of the item: a rectangle, else a region, else none
	internal RectangleF bound = RectangleF.Empty;
	internal Region clippath;

	protected PaintItem(ItemKind type, Color color)
	{
		Type = type;
		brushcolor = color;
	}
}

/// <summary>
/// A rectangle, such as a bar.
/// </summary>
internal class RectItem : PaintItem
{
	internal RectangleF size;

	internal RectItem(Color color, RectangleF rect) : base(ItemKind.Rect, color)
	{
		size = rect;
	}
}

/// <summary>
/// A pie slice: the part of the ellipse in size from start sweeping sweep degrees.
/// </summary>
internal class PieItem : PaintItem
{
	internal RectangleF size;
	internal float start;
	internal float sweep;

	internal PieItem(Color color, RectangleF rect, float start, float sweep) : base(ItemKind.Pie, color)
	{
		size = rect;
		this.start = start;
		this.sweep = sweep;
	}
}

/// <summary>
/// A slice of a ring: between the ellipses size and innersize.
/// </summary>
internal class ArcItem : PaintItem
{
	internal RectangleF size;
	internal RectangleF innersize;
	internal float start;
	internal float sweep;

	internal ArcItem(Color color, RectangleF outer, RectangleF inner, float start, float sweep) : base(ItemKind.Donut, color)
	{
		size = outer;
		innersize = inner;
		this.start = start;
		this.sweep = sweep;
	}
}

/// <summary>
/// A filled path, such as a widened line, a symbol or an area. With linepath set, the path is
/// a line that is turned into its outline before it is drawn.
/// </summary>
internal class ColoredPath : PaintItem
{
	internal GraphicsPath gpath;
	internal bool linepath;
	// the path is a closed curve
	internal bool Closed;

	internal ColoredPath(Color color) : base(ItemKind.Line, color)
	{
	}

	internal ColoredPath(Color color, GraphicsPath path) : base(ItemKind.Line, color)
	{
		gpath = path;
	}

	protected ColoredPath(ItemKind type, Color color, GraphicsPath path) : base(type, color)
	{
		gpath = path;
	}
}

/// <summary>
/// A path filled plainly, without the light of the visual effects.
/// </summary>
internal class GradientPath : ColoredPath
{
	internal GradientPath(Color color, GraphicsPath path) : base(ItemKind.Axis, color, path)
	{
	}
}

/// <summary>
/// The items a renderer hands to the visual effects painter to be drawn together, shadows
/// first.
/// </summary>
internal class ClipBatch : IDisposable
{
	private ArrayList m_items = new ArrayList();

	internal void Add(PaintItem item)
	{
		if (item != null)
			m_items.Add(item);
	}

	internal int Count
	{
		get { return m_items.Count; }
	}

	internal PaintItem this[int index]
	{
		get { return (PaintItem)m_items[index]; }
	}

	public void Dispose()
	{
		foreach (PaintItem item in m_items)
		{
			ColoredPath path = item as ColoredPath;
			if (path != null && path.gpath != null)
			{
				path.gpath.Dispose();
				path.gpath = null;
			}
		}
		m_items.Clear();
	}
}
