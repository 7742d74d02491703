using System;
using System.Drawing;
using System.Xml.Serialization;

/// <summary>
/// Class that holds coordinats precise up to double value.
/// The structure is used internally to hold precise transformation 
/// parameters.
/// </summary>
struct DataPoint
{
	/// <summary>
	/// A point is undefined only when both coordinates hold the sentinel (NaN, or Int32.MinValue
	/// for Point). A point with just one NaN coordinate counts as defined. Offset and the Add
	/// methods leave an undefined point NaN.
	/// </summary>
	private double x;
	private double y;

	/// <summary>
	/// Returns true if the point is defined (both value of X and Y is not INT_MINVALUE)
	/// </summary>
	/// <param name="pt">Point to check</param>
	/// <returns></returns>
	public static bool IsValidPoint(Point pt) { return !(pt.X == System.Int32.MinValue && pt.Y == System.Int32.MinValue); }
	/// <summary>
	/// Returns true if the point is defined (both value of X and Y is not PointF::NaN)
	/// </summary>
	/// <param name="pt">Point to check</param>
	/// <returns></returns>
	public static bool IsValidPointF(PointF pt) { return !(float.IsNaN(pt.X) && float.IsNaN(pt.Y)); }
	/// <summary>
	/// Returns true if the DataPoint is defined
	/// </summary>
	/// <param name="pt">Point to check</param>
	/// <returns></returns>
	public static bool IsValidDoublePoint(DataPoint pt) { return !(double.IsNaN(pt.x) && double.IsNaN(pt.y)); }
	/// <summary>
	/// Returns true if the DataPoint is defined
	/// </summary>
	private bool IsDefined { get { return !(double.IsNaN(x) && double.IsNaN(y)); } }
	/// <summary>
	/// Returns undefined DataPoint
	/// </summary>
	public static DataPoint Empty { get { return new DataPoint(System.Double.NaN, System.Double.NaN); } }
	/// <summary>
	/// Returns undefined PointF
	/// </summary>
	public static PointF EmptyPointF { get { return new PointF(System.Single.NaN, System.Single.NaN); } }
	/// <summary>
	/// Returns undefined Point
	/// </summary>
	public static Point EmptyPoint { get { return new Point(System.Int32.MinValue, System.Int32.MinValue); } }
	/// <summary>
	/// Returns zero (0,0) DataPoint
	/// </summary>
	public static DataPoint Zero { get { return new DataPoint(0,0); } }

	/// <summary>
	/// Initializes a new instance of the DataPoint class with the specified coordinates.
	/// </summary>
	/// <param name="x">The horizontal position of the point.</param>
	/// <param name="y">The vertical position of the point.</param>
	public DataPoint(int x, int y)
	{
		// int converts to double exactly.
		this.x = x;
		this.y = y;
	}
	/// <summary>
	/// Initializes a new instance of the DataPoint class with the specified coordinates.
	/// </summary>
	/// <param name="x">The horizontal position of the point.</param>
	/// <param name="y">The vertical position of the point.</param>
	public DataPoint(float x, float y)
	{
		// float converts to double exactly.
		this.x = x;
		this.y = y;
	}

	/// <summary>
	/// Initializes a new instance of the DataPoint class with the specified coordinates.
	/// </summary>
	/// <param name="x">The horizontal position of the point.</param>
	/// <param name="y">The vertical position of the point.</param>
	public DataPoint(double x, double y)
	{
		this.x = x;
		this.y = y;
	}


	/// <summary>
	/// Initializes a new instance of the DataPoint class with the specified coordinates.
	/// </summary>
	/// <param name="pt">The DataPoint to copy.</param>
	public DataPoint(DataPoint pt)
	{
		this.x = pt.x;
		this.y = pt.y;
	}

	/// <summary>
	/// Initializes a new instance of the DataPoint class with the specified coordinates.
	/// </summary>
	/// <param name="pt">The Point to copy.</param>
	public DataPoint(Point pt)
	{
		// Int32.MinValue in both coordinates is the Point sentinel. It becomes the NaN pair rather
		// than a large negative coordinate.
		if (IsValidPoint(pt))
		{
			this.x = pt.X;
			this.y = pt.Y;
		}
		else
		{
			this.x = System.Double.NaN;
			this.y = System.Double.NaN;
		}
	}

	/// <summary>
	/// Initializes a new instance of the DataPoint class with the specified coordinates.
	/// </summary>
	/// <param name="pt">The PointF to copy.</param>
	public DataPoint(PointF pt)
	{
		if(IsValidPointF(pt))
		{
			this.x = pt.X;
			this.y = pt.Y;
		}
		else
		{
			this.x = System.Double.NaN;
			this.y = System.Double.NaN;
		}
	}

	/// <summary>
	/// Gets or sets the x-coordinate of this DataPoint structure. 
	/// </summary>
	public double X { get { return x; } set { x = value; } }
	/// <summary>
	/// Gets or sets the y-coordinate of this DataPoint structure. 
	/// </summary>
	public double Y { get { return y; } set { y = value; } }

	/// <summary>
	/// Returns true if this DataPoint is (0,0)
	/// </summary>
	public bool IsZero { get { return x == 0 && y == 0; } }

	/// <summary>
	/// Adds the specified values to X and Y.
	/// </summary>
	/// <param name="dx">The value to add to the x-coordinate. </param>
	/// <param name="dy">The value to add to the y-coordinate. </param>
	public void Offset(double dx, double dy)
	{
		X += dx;
		Y += dy;
	}

	/// <summary>
	/// Tests whether obj is a DataPoint structure with the same values as this DataPoint structure.
	/// Returns true if the x and y values of obj are identical.
	/// </summary>
	/// <param name="obj">Point to compare</param>
	/// <returns>True if both points are equal</returns>
	public bool IsEqualTo(DataPoint obj)
	{
		// Exact comparison. NaN never equals itself, so Empty is not equal to Empty; test
		// definedness with IsValidDoublePoint instead.
		return x == obj.x && y == obj.y; 
	}
	/// <summary>
	/// GetHashCode function that could be used by collections
	/// </summary>
	/// <returns>Hashcode</returns>
	public override int GetHashCode()
	{
		return base.GetHashCode();
	}
	/// <summary>
	/// Equals function for collections. See IsEqualTo(DataPoint).
	/// </summary>
	/// <param name="obj">Object to compare with (Could be DataPoint)</param>
	/// <returns>True if the obj is DataPoint with identical values</returns>
	public override bool Equals(object obj)
	{
		return obj is DataPoint ? IsEqualTo((DataPoint)obj) : false;
	}

	/// <summary>
	/// Returns Point with the same values as this DataPoint structure
	/// </summary>
	public Point ToPoint() 
	{
		// Adds 0.5 and then truncates toward zero, so 2.5 gives 3 and 2.4 gives 2, while -2.3
		// gives -1 and -2.7 gives -2. An undefined point maps back to the Int32.MinValue sentinel,
		// so Point to DataPoint to Point keeps EmptyPoint.
		return this.IsDefined ? new Point((int)(x + 0.5), (int)(y + 0.5)) : new Point(System.Int32.MinValue, System.Int32.MinValue);
	}
	/// <summary>
	/// Returns PointF with the same values as this DataPoint structure
	/// </summary>
	public PointF ToPointF() 
	{
		// Narrowing to float keeps about 7 significant digits, so 123456789.0 becomes 123456792.
		return this.IsDefined ? new PointF((float)x, (float)y) : new PointF(System.Single.NaN, System.Single.NaN);
	}

	/// <summary>
	/// Calculates distance between this point and specified point
	/// </summary>
	/// <param name="pt2">Another point used in the calculation</param>
	public double DistanceTo(DataPoint pt2)
	{
		double dX = pt2.x - x;
		double dY = pt2.y - y;
		// NaN in either point yields NaN.
		return System.Math.Sqrt(dX * dX + dY * dY);
	}


	/// <summary>
	/// Adds to this DataPoint the specified values.
	/// </summary>
	/// <param name="pt2">Point to add</param>
	public void Add(DataPoint pt2)
	{
		X += pt2.x;
		Y += pt2.y;
	}

	/// <summary>
	/// Adds to this DataPoint the specified values.
	/// </summary>
	/// <param name="pt2">Point to add</param>
	public void AddPointF(PointF pt2)
	{
		// Adding EmptyPointF makes both coordinates NaN.
		X += pt2.X;
		Y += pt2.Y;
	}

	/// <summary>
	/// Adds to this DataPoint the specified values.
	/// </summary>
	/// <param name="sz2">Point to add</param>
	public void AddPoint(Point sz2)
	{
		// The sentinel is not checked here. Adding EmptyPoint shifts both coordinates by
		// Int32.MinValue instead of making this point undefined.
		X += sz2.X;
		Y += sz2.Y;
	}

	/// <summary>
	/// Adds to this DataPoint the specified values.
	/// </summary>
	/// <param name="sz2">Size to add</param>
	public void AddSize(SizeD sz2)
	{
		X += sz2.Width;
		Y += sz2.Height;
	}

	/// <summary>
	/// Adds to this DataPoint the specified values.
	/// </summary>
	/// <param name="sz2">Size to add</param>
	public void AddSizeF(SizeF sz2)
	{
		X += sz2.Width;
		Y += sz2.Height;
	}

	/// <summary>
	/// Adds to this DataPoint the specified values.
	/// </summary>
	/// <param name="sz2">Size to add</param>
	public void AddSizeInt(Size sz2)
	{
		X += sz2.Width;
		Y += sz2.Height;
	}

	/// <summary>
	/// Converts the array of DataPoint structures to an array of PointF.
	/// </summary>
	/// <param name="pts">Array of DataPoint to convert</param>
	/// <returns>Array of PointF</returns>
	public static PointF[] ToPointFArray(DataPoint[] pts)
	{
		PointF[] points = null;
		int count = pts.Length;
		// An empty input gives null, not an empty array. A null input throws
		// NullReferenceException at pts.Length, so callers must handle both cases.
		if(count > 0)
		{
			points = (PointF[])System.Array.CreateInstance(typeof(PointF), count);
			for(int i = 0; i < count; i++)
			{
				points[i] = pts[i].ToPointF();
			}
		}
		return points;
	}

	/// <summary>
	/// Converts the array of PointF structures to an array of DataPoint.
	/// </summary>
	/// <param name="points">Array of PointF to convert</param>
	/// <returns>Array of DataPoint</returns>
	public static DataPoint[] FromPointFArray(PointF[] points)
	{
		DataPoint[] pts = null;
		int count = points.Length;
		// Same null and empty rules as ToPointFArray.
		if(count > 0)
		{
			pts = (DataPoint[])System.Array.CreateInstance(typeof(DataPoint), count);
			for(int i = 0; i < count; i++)
			{
				pts[i] = new DataPoint(points[i]);
			}
		}
		return pts;
	}

	/// <summary>
	/// Returns Rectangle that could hold given points.
	/// </summary>
	/// <param name="pts">Points to use for rectangle calculation</param>
	/// <returns>Rectangle that could hold points</returns>
	public static RectangleF BoundingRectangleF(PointF[] pts)
	{
		// Comparisons with NaN are false, so undefined points are skipped. An empty array, or one
		// holding only undefined points, leaves left at MaxValue and right at MinValue, which
		// gives a negative width.
		float left = float.MaxValue, right = float.MinValue;
		float top = float.MaxValue, bottom = float.MinValue;
		foreach(PointF pt2 in pts)
		{
			if(pt2.X < left)
				left = pt2.X;
			if(pt2.Y < top)
				top = pt2.Y;

			if(pt2.X > right)
				right = pt2.X;
			if(pt2.Y > bottom)
				bottom = pt2.Y;
		}
		return new RectangleF(left, top, right - left, bottom - top);
	}

	/// <summary>
	/// Returns Rectangle that could hold given points.
	/// </summary>
	/// <param name="pts">Points to use for rectangle calculation</param>
	/// <returns>Rectangle that could hold points</returns>
	public static LayoutRect BoundingRect(DataPoint[] pts)
	{
		// Same rules as BoundingRectangleF: NaN points are skipped, and an empty array gives a
		// negative width and height.
		double left = double.MaxValue, right = double.MinValue;
		double top = double.MaxValue, bottom = double.MinValue;
		foreach(DataPoint pt2 in pts)
		{
			if(pt2.x < left)
				left = pt2.x;
			if(pt2.y < top)
				top = pt2.y;

			if(pt2.x > right)
				right = pt2.x;
			if(pt2.y > bottom)
				bottom = pt2.y;
		}
		return new LayoutRect(left, top, right - left, bottom - top);
	}
}

/// <summary>
/// Class that holds rectangle precise up to double value.
/// The structure is used internally to hold precise transformation 
/// parameters.
/// </summary>
struct LayoutRect
{
	/// <summary>
	/// Initializes a new instance of the LayoutRect class with the specified location and size.
	/// </summary>
	/// <param name="x">The x-coordinate of the upper-left corner of the rectangle.</param>
	/// <param name="y">The y-coordinate of the upper-left corner of the rectangle.</param>
	/// <param name="width">The width of the rectangle.</param>
	/// <param name="height">The height of the rectangle.</param>
	public LayoutRect(double x, double y, double width, double height)
	{
		// MaxX and MaxY are derived from the location and size, so setting Width moves the right
		// edge. IsEmpty is true only when all four values are zero, so a zero-size rectangle away
		// from the origin is not empty.
		_x = x;
		_y = y;
		_width = width;
		_height = height;
	}
	/// <summary>
	/// Initializes a new instance of the LayoutRect class from the specified Rectangle.
	/// </summary>
	/// <param name="rc">The Rectangle to copy.</param>
	public LayoutRect(Rectangle rc)
	{
		_x = rc.X;
		_y = rc.Y;
		_width = rc.Width;
		_height = rc.Height;
	}

	/// <summary>
	/// Initializes a new instance of the LayoutRect class from the specified RectangleF.
	/// </summary>
	/// <param name="rc">The RectangleF to copy.</param>
	public LayoutRect(RectangleF rc)
	{
		_x = rc.X;
		_y = rc.Y;
		_width = rc.Width;
		_height = rc.Height;
	}
	/// <summary>
	/// Copy constructor
	/// </summary>
	public LayoutRect(LayoutRect rc)
	{
		_x = rc._x;
		_y = rc._y;
		_width = rc._width;
		_height = rc._height;
	}
	/// <summary>
	/// Initializes a new instance of the LayoutRect class with the specified DataPoint and SizeD.
	/// </summary>
	/// <param name="pt">The DataPoint.</param>
	/// <param name="sz">The SizeD.</param>
	public LayoutRect(DataPoint pt, SizeD sz)
	{
		_x = pt.X;
		_y = pt.Y;
		_width = sz.Width;
		_height = sz.Height;
	}

	/// <summary>
	/// Zero LayoutRect
	/// </summary>
	public static LayoutRect Zero { get { return new LayoutRect(0.0, 0.0, 0.0, 0.0); } }

	/// <summary>
	/// Gets or sets the x-coordinate of the upper-left corner of this LayoutRect
	/// </summary>
	public double Left { get { return _x; } set { _x = value; } }
	/// <summary>
	/// Gets or sets the y-coordinate of the upper-left corner of this LayoutRect
	/// </summary>
	public double Top { get { return _y; } set { _y = value; } }
	/// <summary>
	/// Gets or sets the width of this LayoutRect
	/// </summary>
	public double Width { get { return _width; } set { _width = value; } }
	/// <summary>
	/// Gets or sets the height of this LayoutRect
	/// </summary>
	public double Height { get { return _height; } set { _height = value; } }
	/// <summary>
	/// Gets the x-coordinate of the left edge of this LayoutRect
	/// </summary>
	public double MinX { get { return _x; } set { _width += _x - value; _x = value; } }
	/// <summary>
	/// Gets the y-coordinate of the top edge of this LayoutRect
	/// </summary>
	public double MinY { get { return _y; } set { _height += _y - value; _y = value; } }
	/// <summary>
	/// Gets the x-coordinate of the right edge of this LayoutRect
	/// </summary>
	public double MaxX { get { return _x + _width; } set { _width = value - _x; } }
	/// <summary>
	/// Gets the y-coordinate of the bottom edge of this LayoutRect
	/// </summary>
	public double MaxY { get { return _y + _height; } set { _height = value - _y; } }
	/// <summary>
	/// True if LayoutRect is empty
	/// </summary>
	public bool IsEmpty { get { return _x == 0 && _y == 0 && _width == 0 && _height == 0; } }
	/// <summary>
	/// Gets DataPoint that represents the upper-left corner of this LayoutRect structure
	/// </summary>
	public DataPoint Location { get { return new DataPoint(_x, _y); } }
	/// <summary>
	/// Gets SizeD that represents the size of this LayoutRect structure
	/// </summary>
	public SizeD Size { get { return new SizeD(_width, _height); } }
	/// <summary>
	/// Inflates this LayoutRect by the specified amount.
	/// </summary>
	/// <param name="dx">The amount to inflate this LayoutRect horizontally</param>
	/// <param name="dy">The amount to inflate this LayoutRect vertically</param>
	public void Inflate(double dx, double dy)
	{
		// Each side moves out by the amount given, so the width grows by twice dx. For example,
		// (10, 10, 20, 20) inflated by 5 becomes (5, 5, 30, 30). Negative amounts shrink the
		// rectangle and can leave a negative size, for which Contains is always false.
		_x -= dx;
		_width += dx + dx;
		_y -= dy;
		_height += dy + dy;
	}

	/// <summary>
	/// Inflates this LayoutRect by the specified amount.
	/// </summary>
	/// <param name="sz">The amount to inflate this LayoutRect</param>
	public void InflateBySize(SizeD sz)
	{
		Inflate(sz.Width, sz.Height);
	}

	/// <summary>
	/// Offsets the location of this LayoutRect by the specified amount.
	/// </summary>
	/// <param name="x">The amount to offset the location horizontally</param>
	/// <param name="y">The amount to offset the location vertically</param>
	public void Translate(double x, double y)
	{
		_x += x;
		_y += y;
	}

	/// <summary>
	/// Offsets the location of this LayoutRect by the specified DataPoint amount.
	/// </summary>
	/// <param name="pt">The DataPoint used to offset this LayoutRect</param>
	public void TranslateBy(DataPoint pt)
	{
		Translate(pt.X, pt.Y);
	}

	/// <summary>
	/// Tests whether rc is a LayoutRect with the same location and size of this LayoutRect.
	/// </summary>
	/// <param name="rc">The LayoutRect to test.</param>
	public bool IsEqualTo(LayoutRect rc)
	{
		return (_x == rc._x && _y == rc._y && _width == rc._width && _height == rc._height);
	}

	/// <summary>
	/// GetHashCode function that could be used by collections
	/// </summary>
	/// <returns>Hashcode</returns>
	public override int GetHashCode()
	{
		return base.GetHashCode();
	}

	/// <summary>
	/// Equals function for collections. See IsEqualTo(LayoutRect).
	/// </summary>
	/// <param name="obj">Object to compare with (Could be LayoutRect)</param>
	/// <returns>True if the obj is LayoutRect with identical values</returns>
	public override bool Equals(object obj)
	{
		return obj is LayoutRect ? IsEqualTo((LayoutRect)obj) : false;
	}

	/// <summary>
	/// Converts this LayoutRect to a Rectangle.
	/// </summary>
	/// <returns>A Rectangle that represents this LayoutRect.</returns>
	public Rectangle ToRectangle()
	{
		return new Rectangle(Location.ToPoint(), Size.ToSize());
	}

	/// <summary>
	/// Converts this LayoutRect to a RectangleF.
	/// </summary>
	/// <returns>A RectangleF that represents this LayoutRect.</returns>
	public RectangleF ToRectangleF()
	{
		return new RectangleF(Location.ToPointF(), Size.ToSizeF());
	}

	/// <summary>
	/// Determines if the specified point is contained within the rectangular region defined by this LayoutRect.
	/// </summary>
	/// <param name="x">The x-coordinate of the point.</param>
	/// <param name="y">The y-coordinate of the point.</param>
	public bool Contains(double x, double y)
	{
		// Edges are inclusive, so a point on MaxX or MaxY is inside. Negative sizes are not
		// normalised, which leaves MaxX below MinX so nothing matches.
		return x >= MinX && x <= MaxX && y >= MinY && y <= MaxY;
	}

	/// <summary>
	/// Determines if the specified point is contained within the rectangular region defined by this LayoutRect.
	/// </summary>
	/// <param name="pt">The DataPoint.</param>
	public bool ContainsPoint(DataPoint pt)
	{
		return Contains(pt.X, pt.Y);
	}

	/// <summary>
	/// Determines if the specified rectangle is contained whithin rectangular region defined by this LayoutRect.
	/// true only if all coordinates are enclosed
	/// </summary>
	/// <param name="rc">The LayoutRect.</param>
	public bool ContainsRect(LayoutRect rc)
	{
		// All four corners of rc must pass the inclusive test, so a rectangle equal to this one is
		// contained.
		return Contains(rc._x, rc._y) && Contains(rc.MaxX, rc.MinY) && Contains(rc.MinX, rc.MaxY) && Contains(rc.MaxX, rc.MaxY);
	}

	/// <summary>
	/// Determines if any corner of the specified rectangle lies within rectangular region defined by this LayoutRect.
	/// </summary>
	/// <param name="rc">The LayoutRect.</param>
	public bool IntersectsWith(LayoutRect rc)
	{
		// Only the corners of rc are tested against this rectangle. An rc that fully encloses this
		// one has no corner inside, so the result is false, and swapping the arguments can change
		// the answer.
		return Contains(rc._x, rc._y) || Contains(rc.MaxX, rc.MinY) || Contains(rc.MinX, rc.MaxY) || Contains(rc.MaxX, rc.MaxY);
	}
	/// <summary>
	/// Performs an intersection of this LayoutRect with another one.
	/// </summary>
	/// <param name="rc2">The second LayoutRect</param>
	/// <returns>A LayoutRect that bounds the overlapping area, or Zero if there is none.</returns>
	public LayoutRect Intersect(LayoutRect rc2)
	{
		// There are four cases: rc2 starts right of or left of this rectangle's left edge, then
		// below or above its top edge. In each case the result starts at the larger left and top
		// and ends at the smaller right and bottom. Example: this (0, 0, 10, 10) with rc2 (5, 5,
		// 10, 10) gives (5, 5, 5, 5). No overlap leaves Zero. Rectangles that only touch along an
		// edge give a zero-width or zero-height result on that edge.
		LayoutRect result = Zero;
		if(rc2._x >= _x)
		{
			if(rc2._x <= MaxX)
			{
				if(rc2._y >= _y)
				{
					if(rc2._y <= MaxY)
					{
						result._x = rc2._x;
						result._y = rc2._y;
						if(rc2.MaxX <= MaxX)
							result._width = rc2._width;
						else
							result._width = MaxX - result._x;
						if(rc2.MaxY <= MaxY)
							result._height = rc2._height;
						else
							result._height = MaxY - result._y;
					}
				}
				else if(rc2.MaxY >= _y)
				{
					result._x = rc2._x;
					result._y = _y;
					if(rc2.MaxX <= MaxX)
						result._width = rc2._width;
					else
						result._width = MaxX - result._x;
					if(rc2.MaxY <= MaxY)
						result._height = rc2.MaxY - result._y;
					else
						result._height = MaxY - result._y;
				}
			}
		}
		else if(rc2.MaxX >= _x)
		{
			if(rc2._y >= _y)
			{
				if(rc2._y <= MaxY)
				{
					result._x = _x;
					result._y = rc2._y;
					if(rc2.MaxX >= MaxX)
						result._width = _width;
					else
						result._width = rc2.MaxX - result._x;
					if(rc2.MaxY >= MaxY)
						result._height = MaxY - result._y;
					else
						result._height = rc2.MaxY - result._y;
				}
			}
			else if(rc2.MaxY >= _y)
			{
				result._x = _x;
				result._y = _y;
				if(rc2.MaxX >= MaxX)
					result._width = _width;
				else
					result._width = rc2.MaxX - result._x;
				if(rc2.MaxY >= MaxY)
					result._height = _height;
				else
					result._height = rc2.MaxY - result._y;
			}
		}
		return result;
	}

	private double _x, _y, _width, _height;
}

/// <summary>
/// Class transformation matrix precise up to double value.
/// The structure is used internally to hold precise transformation 
/// parameters.
/// </summary>
class CoordinateMapper2
{
	double m11 = 1.0, m12 = 0.0;
	double m21 = 0.0, m22 = 1.0;
	double offX = 0.0, offY = 0.0;

	/// <summary>
	/// Initializes a new instance of the CoordinateMapper2 class with identity matrix
	/// </summary>
	public CoordinateMapper2()
	{
	}

	/// <summary>
	/// Initializes a new instance of the CoordinateMapper2 class with specific matrix
	/// </summary>
	/// <param name="m11"></param>
	/// <param name="m12"></param>
	/// <param name="m21"></param>
	/// <param name="m22"></param>
	/// <param name="dx"></param>
	/// <param name="dy"></param>
	public CoordinateMapper2(double m11, double m12, double m21, double m22, double dx, double dy)
	{
		this.m11 = m11;
		this.m12 = m12;
		this.m21 = m21;
		this.m22 = m22;
		offX = dx;
		offY = dy;
	}

	/// <summary>
	/// Converts this CoordinateMapper2 structure to an array of 6 doubles
	/// where 0:m11, 1:m12, 2:m21, 3:m22, 4:offX, 5:offY
	/// </summary>
	public double[] Elements {
		get {
			// A new array is built on each read, so changing it does not alter this mapper.
			return new double[6]{m11, m12, m21, m22, offX, offY};
		} 
	}

	/// <summary>
	/// Gets OffX of the matrix
	/// </summary>
	public double OffsetX {
		get {
			return offX;
		} 
	}

	/// <summary>
	/// Gets OffY of the matrix
	/// </summary>
	public double OffsetY {
		get {
			return offY;
		} 
	}

	/// <summary>
	/// Tests whether two CoordinateMapper2 structures are identical
	/// </summary>
	/// <param name="mx">CoordinateMapper2 to compare with</param>
	/// <returns>True if this CoordinateMapper2 is identical CoordinateMapper2 otherwise false</returns>
	public bool IsSameAs(CoordinateMapper2 mx)
	{
		// Exact comparison of all six values, so a mapper holding NaN never matches, even itself.
		// A null mx throws NullReferenceException.
		if (m11 == mx.m11 && m12 == mx.m12 && m21 == mx.m21 && m22 == mx.m22 && offX == mx.offX && offY == mx.offY) 
		{
			return true;
		}
		else 
		{
			return false;
		}
	}

	/// <summary>
	/// True if this matrix is identity matrix
	/// </summary>
	public bool IsIdentity 
	{
		get 
		{
			// Exact comparison, so a value off by rounding error, such as 0.9999999999999999,
			// reports false.
			if (m11 == 1.0 && m12 == 0.0 && m21 == 0.0 && m22 == 1.0 && offX == 0.0 && offY == 0.0) 
			{
				return true;
			}
			else 
			{
				return false;
			}
		}
	}


	/// <summary>
	/// Converts this CoordinateMapper2 structure to the identity matrix. 
	/// </summary>
	public void SetIdentity() 
	{
		m11 = 1.0;	m12 = 0.0;
		m21 = 0.0;	m22 = 1.0;
		offX = 0.0;	 offY = 0.0;
	}

	/// <summary>
	/// Performs no operation.
	/// </summary>
	public void Reset()
	{
	}

	/// <summary>
	/// Row-vector layout as in System.Drawing.Drawing2D.Matrix: x' = m11*x + m21*y + offX and y' =
	/// m12*x + m22*y + offY. With m11 = 2, m22 = 3 and offsets (10, 20), the point (1, 1) maps to
	/// (12, 23).
	/// </summary>
	private double MATRIX_TRANSFORM_X(double x, double y)
	{
		return ((m11 * x) + (m21 * y) + offX);
	}
	private double MATRIX_TRANSFORM_Y(double x, double y)
	{
		return ((m12 * x) + (m22 * y) + offY);
	}


	/// <summary>
	/// Transforms the array of Point structures in place using this matrix
	/// </summary>
	/// <param name="pts">array of points to convert</param>
	public void TransformPoints(Point[] pts)
	{
		// Unlike TransformToPointFArray, a null array throws here instead of returning null.
		if(pts == null) throw new ArgumentNullException();
		for(int i = 0; i < pts.Length; i++)
		{
			// Both results come from the untouched X and Y before either is written back.
			// Assigning X first would feed the new X into the Y formula.
			double newx = MATRIX_TRANSFORM_X(pts[i].X, pts[i].Y);
			double newy = MATRIX_TRANSFORM_Y(pts[i].X, pts[i].Y);
			// Math.Round rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
			// DataPoint.ToPoint turns 2.5 into 3 instead.
			pts[i].X = (int)System.Math.Round(newx);
			pts[i].Y = (int)System.Math.Round(newy);
		}
	}

	/// <summary>
	/// Transforms the array of PointF structures in place using this matrix
	/// </summary>
	/// <param name="pts">array of points to convert</param>
	public void TransformPointFs(PointF[] pts)
	{
		if(pts == null) throw new ArgumentNullException();
		for(int i = 0; i < pts.Length; i ++)
		{
			double newx = MATRIX_TRANSFORM_X(pts[i].X, pts[i].Y);
			double newy = MATRIX_TRANSFORM_Y(pts[i].X, pts[i].Y);
			// Same float narrowing as DataPoint.ToPointF, applied in place.
			pts[i].X = (float)newx;
			pts[i].Y = (float)newy;
		}
	}

	/// <summary>
	/// Transforms the array of DataPoint structures in place using this matrix
	/// </summary>
	/// <param name="pts">array of points to convert</param>
	public void TransformDoublePoints(DataPoint[] pts)
	{
		if(pts == null) throw new ArgumentNullException();
		for(int i = 0; i < pts.Length; i ++)
		{
			double newx = MATRIX_TRANSFORM_X(pts[i].X, pts[i].Y);
			double newy = MATRIX_TRANSFORM_Y(pts[i].X, pts[i].Y);
			pts[i].X = newx;
			pts[i].Y = newy;
		}
	}

	/// <summary>
	/// Converts the array of DataPoint structures to array of PointF using this matrix
	/// </summary>
	/// <param name="pts">array of points to convert</param>
	/// <returns>array of corresponding points</returns>
	public PointF[] TransformToPointFArray(DataPoint[] pts)
	{
		// A null input gives null and an empty input gives an empty array. This is the reverse of
		// DataPoint.ToPointFArray, which throws on null and returns null when empty.
		if(pts == null) return null;
		PointF[] newpts = (PointF[])System.Array.CreateInstance(typeof(PointF), pts.Length);
		for(int i = 0; i < pts.Length; i ++)
		{
			newpts[i].X = (float)MATRIX_TRANSFORM_X(pts[i].X, pts[i].Y);
			newpts[i].Y = (float)MATRIX_TRANSFORM_Y(pts[i].X, pts[i].Y);
		}
		return newpts;
	}

	/// <summary>
	/// Converts the array of DataPoint structures to array of DataPoints using this matrix
	/// </summary>
	/// <param name="pts">array of points to convert</param>
	/// <returns>array of corresponding points</returns>
	public DataPoint[] TransformToDoublePoints(DataPoint[] pts)
	{
		if(pts == null) return null;
		DataPoint[] newpts = (DataPoint[])System.Array.CreateInstance(typeof(DataPoint), pts.Length);
		for(int i = 0; i < pts.Length; i ++)
		{
			newpts[i].X = MATRIX_TRANSFORM_X(pts[i].X, pts[i].Y);
			newpts[i].Y = MATRIX_TRANSFORM_Y(pts[i].X, pts[i].Y);
		}
		return newpts;
	}

	/// <summary>
	/// Converts the LayoutRect structure to another LayoutRect using this matrix. Transforms two corners to 
	/// produce a boundign rect that could hold transofrmed rectangle
	/// </summary>
	/// <param name="rc">Rectangle to convert</param>
	/// <returns>Corresponding translated rectangle</returns>
	public LayoutRect TransformRect(LayoutRect rc)
	{
		// Only two opposite corners are mapped, so the result matches the mapped rectangle when
		// m12 and m21 are zero (scale and offset only). Min and Abs keep the width and height
		// non-negative under a negative scale. With m11 = -1, the rectangle (0, 0, 10, 5) gives
		// left -10 and width 10.
		DataPoint[] pts = new DataPoint[2];
		pts[0] = rc.Location;
		pts[1] = new DataPoint(rc.MaxX, rc.MaxY);

		TransformDoublePoints(pts);

		double left = System.Math.Min(pts[0].X, pts[1].X);
		double Top = System.Math.Min(pts[0].Y, pts[1].Y);
		double width = System.Math.Abs(pts[0].X - pts[1].X);
		double height = System.Math.Abs(pts[0].Y - pts[1].Y);

		return new LayoutRect(left, Top, width, height);
	}
	/// <summary>
	/// Converts the points structures to PointF using this matrix
	/// </summary>
	/// <param name="pt">points to convert</param>
	/// <returns>Corresponding translated point</returns>
	public PointF TransformToPointF(DataPoint pt)
	{
		float x = (float)MATRIX_TRANSFORM_X(pt.X, pt.Y);
		float y = (float)MATRIX_TRANSFORM_Y(pt.X, pt.Y);
		return new PointF(x, y);
	}
}
