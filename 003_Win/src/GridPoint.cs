using System;
using System.Drawing;
using C1.Win.C1Chart3D;

/// <summary>
/// One point of a data set: X, Y, Z are the data values, x, y, z the values as plotted (clipped
/// to the axis ranges), vZ the value that contours and zones are computed from, and pX, pY the
/// projected position in view coordinates.
/// </summary>
internal class GridPoint
{
	public double X;
	public double Y;
	public double Z;
	public double x;
	public double y;
	public double z;
	public double vZ;
	public float pX;
	public float pY;
	// Grid data: the flat index column * rowCount + row. Point data: the series index.
	public int HashValue;
	// Point data: the index of the point within its series.
	public int ColumnIndex;

	public GridPoint()
	{
	}

	public GridPoint(Chart3DPoint p)
	{
		X = p.X;
		Y = p.Y;
		Z = p.Z;
	}

	public int Index
	{
		get { return HashValue; }
	}

	public int SubIndex
	{
		get { return ColumnIndex; }
	}

	public float ScreenX
	{
		get { return pX; }
	}

	public float ScreenY
	{
		get { return pY; }
	}
}

/// <summary>
/// A point with its projected position in view coordinates.
/// </summary>
internal class Vector3D
{
	private double _x, _y, _z;
	private float _sx, _sy;

	public Vector3D(double x, double y, double z)
	{
		_x = x;
		_y = y;
		_z = z;
	}

	public void Transform(Matrix3D m)
	{
		PointF p = m.Project(_x, _y, _z);
		_sx = p.X;
		_sy = p.Y;
	}

	public float ScreenX
	{
		get { return _sx; }
	}

	public float ScreenY
	{
		get { return _sy; }
	}
}

/// <summary>
/// A visible face of a bar: its corners in view coordinates, its depth for painter's order and
/// the flat index of the grid point it belongs to.
/// </summary>
internal struct ContourCell
{
	public PointF[] Corners;
	public float Depth;
	public int Index;
}

/// <summary>
/// A 4x4 affine transformation of row vectors (p' = p * M); Project gives the view X, Y.
/// </summary>
internal class Matrix3D
{
	internal double[,] m = new double[4, 4];

	public Matrix3D()
	{
		for (int i = 0; i < 4; i++)
			m[i, i] = 1;
	}

	public static Matrix3D Multiply(Matrix3D a, Matrix3D b)
	{
		Matrix3D r = new Matrix3D();
		for (int i = 0; i < 4; i++)
			for (int j = 0; j < 4; j++)
			{
				double s = 0;
				for (int k = 0; k < 4; k++)
					s += a.m[i, k] * b.m[k, j];
				r.m[i, j] = s;
			}
		return r;
	}

	public static Matrix3D Scaling(double sx, double sy, double sz)
	{
		Matrix3D r = new Matrix3D();
		r.m[0, 0] = sx;
		r.m[1, 1] = sy;
		r.m[2, 2] = sz;
		return r;
	}

	public static Matrix3D Translation(double dx, double dy, double dz)
	{
		Matrix3D r = new Matrix3D();
		r.m[3, 0] = dx;
		r.m[3, 1] = dy;
		r.m[3, 2] = dz;
		return r;
	}

	// Rotation about the X (0), Y (1) or Z (2) axis by whole degrees.
	public static Matrix3D Rotation(int axis, int degrees)
	{
		Matrix3D r = new Matrix3D();
		double c = TrigLookup.Cosine(degrees), s = TrigLookup.Sine(degrees);
		int a = (axis + 1) % 3, b = (axis + 2) % 3;
		r.m[a, a] = c;
		r.m[a, b] = s;
		r.m[b, a] = -s;
		r.m[b, b] = c;
		return r;
	}

	public void Apply(double x, double y, double z, out double rx, out double ry, out double rz)
	{
		rx = x * m[0, 0] + y * m[1, 0] + z * m[2, 0] + m[3, 0];
		ry = x * m[0, 1] + y * m[1, 1] + z * m[2, 1] + m[3, 1];
		rz = x * m[0, 2] + y * m[1, 2] + z * m[2, 2] + m[3, 2];
	}

	public PointF Project(double x, double y, double z)
	{
		double rx, ry, rz;
		Apply(x, y, z, out rx, out ry, out rz);
		return new PointF((float)rx, (float)ry);
	}

	public double Depth(double x, double y, double z)
	{
		return x * m[0, 2] + y * m[1, 2] + z * m[2, 2] + m[3, 2];
	}
}
