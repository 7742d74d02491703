using System;
using System.Drawing;

/// <summary>
/// A label the label arranger places: the point it belongs to, its size, and the position
/// around the point it takes. It counts the conflicts its rectangle has.
/// </summary>
internal class ArrangeItem : IComparable
{
	// the point the label belongs to and the label's size
	internal Point Anchor;
	internal Size Size;
	// the distance between the label and its point
	internal int Direction;
	// the position taken; Fixed labels keep theirs
	internal LabelPosition Position = LabelPosition.MiddleRight;
	internal bool Fixed;
	// the conflicts counted for the label
	internal int Conflicts;
	// the chart label, the text drawn for a data label, and whether the label is hidden
	internal object Tag;
	internal string name;
	internal bool hidden;

	internal ArrangeItem(Point anchor, Size size, int direction)
	{
		Anchor = anchor;
		Size = size;
		Direction = direction;
	}

	internal ArrangeItem(Point anchor, Size size, string text)
	{
		Anchor = anchor;
		Size = size;
		Direction = 2;
		name = text;
	}

	/// <summary>
	/// The rectangle of the label at its position.
	/// </summary>
	internal Rectangle Bounds
	{
		get
		{
			int w = Size.Width, h = Size.Height, d = Direction;
			int ax = Anchor.X, ay = Anchor.Y;
			int x = ax + d, y = ay - h / 2;
			switch (Position)
			{
				case LabelPosition.MiddleLeft: x = ax - d - w; y = ay - h / 2; break;
				case LabelPosition.MiddleRight: x = ax + d; y = ay - h / 2; break;
				case LabelPosition.LeftOf: x = ax - 2 * d - w; y = ay - h / 2; break;
				case LabelPosition.RightOf: x = ax + 2 * d; y = ay - h / 2; break;
				case LabelPosition.Above: x = ax - w / 2; y = ay - d - h; break;
				case LabelPosition.Below: x = ax - w / 2; y = ay + d; break;
				case LabelPosition.TopLeft: x = ax - d - w; y = ay - d - h; break;
				case LabelPosition.TopRight: x = ax + d; y = ay - d - h; break;
				case LabelPosition.BottomLeft: x = ax - d - w; y = ay + d; break;
				case LabelPosition.BottomRight: x = ax + d; y = ay + d; break;
				case LabelPosition.Left2: x = ax - d - w; y = ay - h; break;
				case LabelPosition.Right2: x = ax + d; y = ay - h; break;
				case LabelPosition.Top2: x = ax; y = ay - d - h; break;
				case LabelPosition.Bottom2: x = ax; y = ay + d; break;
				case LabelPosition.Center2: x = ax - w / 2; y = ay - h / 2; break;
				case LabelPosition.Overlap: x = ax; y = ay; break;
			}
			return new Rectangle(x, y, w, h);
		}
	}

	/// <summary>
	/// Whether the rectangles of the two labels overlap.
	/// </summary>
	internal bool Overlaps(ArrangeItem other)
	{
		return Bounds.IntersectsWith(other.Bounds);
	}

	/// <summary>
	/// Whether this label covers the point of the other label.
	/// </summary>
	internal bool CoversAnchorOf(ArrangeItem other)
	{
		return Bounds.Contains(other.Anchor);
	}

	/// <summary>
	/// The point of the label's rectangle nearest to its anchor, where a connecting line ends.
	/// </summary>
	internal Point GetBestGlobalPoint()
	{
		Rectangle r = Bounds;
		int x = Math.Max(r.Left, Math.Min(Anchor.X, r.Right));
		int y = Math.Max(r.Top, Math.Min(Anchor.Y, r.Bottom));
		return new Point(x, y);
	}

	/// <summary>
	/// Outlines the label's rectangle.
	/// </summary>
	internal void Draw(Graphics g)
	{
		g.DrawRectangle(Pens.Gray, Bounds);
	}

	/// <summary>
	/// Labels are placed top to bottom, then left to right.
	/// </summary>
	public int CompareTo(object obj)
	{
		ArrangeItem other = obj as ArrangeItem;
		if (other == null)
			return 1;
		int c = Anchor.Y.CompareTo(other.Anchor.Y);
		return c != 0 ? c : Anchor.X.CompareTo(other.Anchor.X);
	}
}
