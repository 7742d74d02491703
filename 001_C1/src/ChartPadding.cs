/*
 * Holds padding for the four sides of a chart rectangle, where a negative value means unset.
 * Changing any side through a property tells the owning rectangle, if there is one, that something
 * changed.
 */
using System.ComponentModel;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

[TypeConverter(typeof(c1ChartTypeConverter))]
class ChartPadding
{
	baseChartRect m_owner;
	/// <summary>
	/// All sides start at -1, so a new instance is unset.
	/// </summary>
	int m_top = -1, m_left = -1, m_bottom = -1, m_right = -1;

	#region Constructor
	/// <summary>
	/// Constructor.
	/// </summary>
	public ChartPadding() { }

	/// <summary>
	/// Only the internal constructor and SetOwner attach an owner; without one, NotifyChanges does
	/// nothing.
	/// </summary>
	internal ChartPadding(baseChartRect owner) { m_owner = owner; }

	/// <summary>
	/// Constructor.
	/// </summary>
	public ChartPadding(int all) { m_top = all; m_left = all; m_bottom = all; m_right = all; }

	/// <summary>
	/// Constructor.
	/// </summary>
	public ChartPadding(int top, int left, int bottom, int right) { m_top = top; m_left = left; m_bottom = bottom; m_right = right; }
	#endregion

	internal void SetOwner(baseChartRect owner) { m_owner = owner; }

	#region Public
	/// <summary>
	/// Top length.
	/// </summary>
	[XmlAttribute]
	[DefaultValue(-1)]
	public int Top
	{
		get { return m_top; }
		set { m_top = value; NotifyChanges(); }
	}

	/// <summary>
	/// Left length.
	/// </summary>
	[XmlAttribute]
	[DefaultValue(-1)]
	public int Left
	{
		get { return m_left; }
		set { m_left = value; NotifyChanges(); }
	}

	/// <summary>
	/// Bottom length.
	/// </summary>
	[XmlAttribute]
	[DefaultValue(-1)]
	public int Bottom
	{
		get { return m_bottom; }
		set { m_bottom = value; NotifyChanges(); }
	}

	/// <summary>
	/// Right length.
	/// </summary>
	[XmlAttribute]
	[DefaultValue(-1)]
	public int Right
	{
		get { return m_right; }
		set { m_right = value; NotifyChanges(); }
	}

	public bool IsUnset
	{
		// True only when no side has a value of zero or more.
		get { return m_top < 0 && m_bottom < 0 && m_left < 0 && m_right < 0; }
	}
	#endregion

	/// <summary>
	/// Takes only the sides the other padding has set (zero or more) and keeps the rest, so
	/// {5,-1,-1,-1} merged in changes just Top to 5. Unlike the setters, it sends no notification.
	/// </summary>
	public void Merge(ChartPadding other)
	{
		if (other.m_top >= 0)
			m_top = other.m_top;
		if (other.m_bottom >= 0)
			m_bottom = other.m_bottom;
		if (other.m_left >= 0)
			m_left = other.m_left;
		if (other.m_right >= 0)
			m_right = other.m_right;
	}

	/// <summary>
	/// Copies all four sides, unset ones included, without notifying the owner.
	/// </summary>
	public void CopyFrom(ChartPadding other)
	{
		m_top = other.m_top;
		m_left = other.m_left;
		m_bottom = other.m_bottom;
		m_right = other.m_right;
	}

	/// <summary>
	/// Notify container about changes.
	/// </summary>
	public void NotifyChanges()
	{
		if (m_owner != null)
			m_owner.NotifyChanges();
	}
}
