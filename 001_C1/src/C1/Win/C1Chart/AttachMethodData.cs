using System.ComponentModel;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Used to specify how a label should be attached to a data point in the chart
	/// </summary>
	[TypeConverter(typeof(AttachMethodData.TypeConverter))]
	public class AttachMethodData
	{
		/// <summary>
		/// Back reference to the label that owns this data; null for a free-standing instance, in
		/// which case changes notify no one.
		/// </summary>
		ChartLabelCore m_label = null;

		internal void NotifyChanges()
		{
			if (m_label != null)
			{
				m_label.NotifyChanges();
			}
		}

		/// <summary>
		/// -1 marks an unset index or coordinate; a label whose group index stays -1 has no current
		/// group and, unless attached by Coordinate, is not positioned.
		/// </summary>
		int m_groupIndex = -1;
		int m_seriesIndex = -1;
		int m_pointIndex = -1;
		double m_x = -1.0;
		double m_y = -1.0;

		/// <summary>
		/// Constructs a new AttachMethodData object using the default values
		/// </summary>
		/// <remarks>
		/// Default values are:
		/// <list>
		/// 	<item><term>GroupIndex</term><description>-1</description></item>
		/// 	<item><term>SeriesIndex</term><description>-1</description></item>
		/// 	<item><term>PointIndex</term><description>-1</description></item>
		/// 	<item><term>X</term><description>-1.0</description></item>
		/// 	<item><term>Y</term><description>-1.0</description></item>
		/// </list>
		/// </remarks>
		public AttachMethodData()
		{
		}

		/// <summary>
		/// Sets the owner so that property changes made through this object reach the label.
		/// </summary>
		internal AttachMethodData(ChartLabelCore tag)
		{
			m_label = tag;
		}

		internal void SetOwner(ChartLabelCore tag)
		{
			m_label = tag;
		}

		/// <summary>
		/// Copies values only; the owner stays the same, so notifications still go to this object's
		/// label and no change notice is raised.
		/// </summary>
		/// <summary>
		/// Sets the group without notifying the owner; null clears it.
		/// </summary>
		internal void SetParentGroup(ChartGroup group)
		{
			m_groupIndex = (group != null && group.Chart != null) ? group.Chart.ChartGroups.ChartGroupsCollection.IndexOf(group) : -1;
		}

		internal void CopyFrom(AttachMethodData source)
		{
			m_groupIndex = source.m_groupIndex;
			m_seriesIndex = source.m_seriesIndex;
			m_pointIndex = source.m_pointIndex;
			m_x = source.m_x;
			m_y = source.m_y;
		}

		/// <summary>
		/// Gets or sets the group index of the data point to attach a label when the label specifies <see cref="AttachMethodEnum.DataIndex"/> attachment
		/// </summary>
		[LocalizedDescription("Gets or sets the group index of the data point to attach a label when the label specifies DataIndex attachment"),
		 RefreshProperties(RefreshProperties.Repaint)]
		public int GroupIndex
		{
			get
			{
				return m_groupIndex;
			}
			// Every setter notifies the owner, even when the value does not change.
			set
			{
				m_groupIndex = value;
				NotifyChanges();
			}
		}
		/// <summary>
		/// Gets or sets the series index of the data point to attach a label when the label specifies <see cref="AttachMethodEnum.DataIndex"/> attachment
		/// </summary>
		[LocalizedDescription("Gets or sets the series index of the data point to attach a label when the label specifies DataIndex attachment"),
		 RefreshProperties(RefreshProperties.Repaint)]
		public int SeriesIndex
		{
			get
			{
				return m_seriesIndex;
			}
			set
			{
				m_seriesIndex = value;
				NotifyChanges();
			}
		}
		/// <summary>
		/// Gets or sets the point index of the data point to attach a label when the label specifies <see cref="AttachMethodEnum.DataIndex"/> attachment
		/// </summary>
		[LocalizedDescription("Gets or sets the point index of the data point to attach a label when the label specifies DataIndex attachment"),
		 RefreshProperties(RefreshProperties.Repaint)]
		public int PointIndex
		{
			get
			{
				return m_pointIndex;
			}
			set
			{
				m_pointIndex = value;
				NotifyChanges();
			}
		}
		/// <summary>
		/// Gets or sets the X coordinate (data or client) when the label species <see cref="AttachMethodEnum.DataCoordinate"/> or <see cref="AttachMethodEnum.Coordinate"/> attachment
		/// </summary>
		[LocalizedDescription("Gets or sets the X coordinate (data or client) when the label species Coordinate or DataCoordinate attachment"),
		 RefreshProperties(RefreshProperties.Repaint)]
		public double X
		{
			get
			{
				return m_x;
			}
			set
			{
				m_x = value;
				NotifyChanges();
			}
		}
		/// <summary>
		/// Gets or sets the Y coordinate (data or client) when the label species <see cref="AttachMethodEnum.DataCoordinate"/> or <see cref="AttachMethodEnum.Coordinate"/> attachment
		/// </summary>
		[LocalizedDescription("Gets or sets the Y coordinate (data or client) when the label species Coordinate or DataCoordinate attachment"),
		 RefreshProperties(RefreshProperties.Repaint)]
		public double Y
		{
			get
			{
				return m_y;
			}
			set
			{
				m_y = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Exact comparison of all five fields including the doubles; a null argument throws.
		/// </summary>
		internal bool IsSameAs(AttachMethodData other)
		{
			return (other.m_x == m_x && other.m_y == m_y && other.m_pointIndex == m_pointIndex
				&& other.m_seriesIndex == m_seriesIndex && other.m_groupIndex == m_groupIndex);
		}

		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public class TypeConverter : C1ChartBase.c1ChartToStringTypeConverter
		{
			// convert from string
			protected override object ObjFromString(object obj, string str)
			{
				// A context object of this type is created first so the base parser has an
				// instance of the right type to fill from the string.
				object ctx = CreateContextObject(obj, typeof(AttachMethodData));
				return base.ObjFromString(ctx, str);
			}
		}
	} 
}
