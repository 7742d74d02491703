using System;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Serialization;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Represents a point of a point series.
	/// </summary>
	public struct Chart3DPoint
	{
		private double _x, _y, _z;

		/// <summary>
		/// Creates a point with the specified coordinates.
		/// </summary>
		public Chart3DPoint(double x, double y, double z)
		{
			_x = x;
			_y = y;
			_z = z;
		}

		/// <summary>
		/// Gets or sets the X coordinate.
		/// </summary>
		[XmlAttribute]
		public double X
		{
			get { return _x; }
			set { _x = value; }
		}

		/// <summary>
		/// Gets or sets the Y coordinate.
		/// </summary>
		[XmlAttribute]
		public double Y
		{
			get { return _y; }
			set { _y = value; }
		}

		/// <summary>
		/// Gets or sets the Z coordinate.
		/// </summary>
		[XmlAttribute]
		public double Z
		{
			get { return _z; }
			set { _z = value; }
		}

		/// <summary>
		/// Returns the coordinates as text.
		/// </summary>
		public override string ToString()
		{
			return string.Format(CultureInfo.CurrentCulture, "{0}; {1}; {2}", _x, _y, _z);
		}
	}

	/// <summary>
	/// A vector in the chart's world space; Side projects it to view coordinates pX, pY.
	/// </summary>
	internal class Chart3DV3
	{
		internal double x, y, z;
		internal double pX, pY;

		internal Chart3DV3(double x, double y, double z)
		{
			Set(x, y, z);
		}

		internal void Set(double x, double y, double z)
		{
			this.x = x;
			this.y = y;
			this.z = z;
		}

		internal void Side(Matrix3D m)
		{
			double rz;
			m.Apply(x, y, z, out pX, out pY, out rz);
		}

		internal double Dot(Chart3DV3 v)
		{
			return x * v.x + y * v.y + z * v.z;
		}
	}
}
