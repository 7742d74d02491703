/*
 * Holds a width and height as doubles, built from integer, float, double or System.Drawing sizes
 * and converted back to Size, SizeF or a DataPoint whose X is the width and Y the height.
 */
using System.Drawing;

internal struct SizeD
{
	private double width;
	private double height;

	public SizeD(int width, int height)
	{
		this.width = (double)width;
		this.height = (double)height;
	}

	public SizeD(float width, float height)
	{
		this.width = (double)width;
		this.height = (double)height;
	}

	public SizeD(double width, double height)
	{
		this.width = width;
		this.height = height;
	}

	public SizeD(System.Drawing.Size size)
	{
		this.width = (double)size.Width;
		this.height = (double)size.Height;
	}

	public SizeD(System.Drawing.SizeF size)
	{
		this.width = (double)size.Width;
		this.height = (double)size.Height;
	}

	public SizeD(SizeD size)
	{
		this.width = size.width;
		this.height = size.height;
	}

	public static SizeD Zero
	{
		get
		{
			return new SizeD(0, 0);
		}
	}

	public double Width
	{
		get
		{
			return this.width;
		}
		set
		{
			this.width = value;
		}
	}

	public double Height
	{
		get
		{
			return this.height;
		}
		set
		{
			this.height = value;
		}
	}

	/// <summary>
	/// True only when both are exactly zero.
	/// </summary>
	public bool IsEmpty
	{
		get
		{
			return this.width == 0.0 && this.height == 0.0;
		}
	}

	public System.Drawing.Size ToSize()
	{
		// Rounds by adding 0.5 and truncating: 2.5 becomes 3, but truncation moves toward zero, so
		// -1.6 becomes -1.
		return new System.Drawing.Size((int)(this.width + 0.5), (int)(this.height + 0.5));
	}

	public System.Drawing.SizeF ToSizeF()
	{
		return new System.Drawing.SizeF((float)this.width, (float)this.height);
	}

	public DataPoint ToPointD()
	{
		return new DataPoint(this.width, this.height);
	}

	/// <summary>
	/// Exact floating-point comparison; Equals uses it for boxed SizeD values and is false for any
	/// other type.
	/// </summary>
	public bool IsSameAs(SizeD other)
	{
		return this.width == other.width && this.height == other.height;
	}

	public override int GetHashCode()
	{
		return base.GetHashCode();
	}

	public override bool Equals(object obj)
	{
		return obj is SizeD && this.IsSameAs((SizeD)obj);
	}
}
