using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Where a chart label is attached: a point of the chart (X and Y in pixels of the chart), a data
	/// coordinate (X and Y in data units of a group), or a data point (group, series and point index).
	/// </summary>
	public class ChartAttachMethodData : ChartObject
	{
		private const string GroupIndexProp = "GroupIndex";
		private const string SeriesIndexProp = "SeriesIndex";
		private const string PointIndexProp = "PointIndex";
		private const string XProp = "X";
		private const string YProp = "Y";

		private int groupIndex;
		private int seriesIndex;
		private int pointIndex;
		private double x;
		private double y;

		/// <summary>Gets or sets the index of the chart group.</summary>
		[C1Description("ChartAttachMethodData.GroupIndex", "The index of the chart group.")]
		[DefaultValue(0)]
		[NotifyParentProperty(true)]
		public int GroupIndex
		{
			get { return groupIndex; }
			set { if (groupIndex != value) { groupIndex = value; OnPropertyChanged(GroupIndexProp); } }
		}

		/// <summary>Gets or sets the index of the series.</summary>
		[C1Description("ChartAttachMethodData.SeriesIndex", "The index of the series.")]
		[DefaultValue(0)]
		[NotifyParentProperty(true)]
		public int SeriesIndex
		{
			get { return seriesIndex; }
			set { if (seriesIndex != value) { seriesIndex = value; OnPropertyChanged(SeriesIndexProp); } }
		}

		/// <summary>Gets or sets the index of the point in the series.</summary>
		[C1Description("ChartAttachMethodData.PointIndex", "The index of the point in the series.")]
		[DefaultValue(0)]
		[NotifyParentProperty(true)]
		public int PointIndex
		{
			get { return pointIndex; }
			set { if (pointIndex != value) { pointIndex = value; OnPropertyChanged(PointIndexProp); } }
		}

		/// <summary>Gets or sets the X coordinate.</summary>
		[C1Description("ChartAttachMethodData.X", "The X coordinate.")]
		[DefaultValue(0d)]
		[NotifyParentProperty(true)]
		public double X
		{
			get { return x; }
			set { if (x != value) { x = value; OnPropertyChanged(XProp); } }
		}

		/// <summary>Gets or sets the Y coordinate.</summary>
		[C1Description("ChartAttachMethodData.Y", "The Y coordinate.")]
		[DefaultValue(0d)]
		[NotifyParentProperty(true)]
		public double Y
		{
			get { return y; }
			set { if (y != value) { y = value; OnPropertyChanged(YProp); } }
		}

		internal override bool IsDefault
		{
			get { return base.IsDefault && groupIndex == 0 && seriesIndex == 0 && pointIndex == 0 && x == 0 && y == 0; }
		}

		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartAttachMethodData d = source as ChartAttachMethodData;
			if (d == null)
				return;
			groupIndex = d.groupIndex;
			seriesIndex = d.seriesIndex;
			pointIndex = d.pointIndex;
			x = d.x;
			y = d.y;
		}

		private static readonly AttachMethodDataPropsTable propsTable = new AttachMethodDataPropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class AttachMethodDataPropsTable : C1PropsTable<ChartAttachMethodData>
		{
			public AttachMethodDataPropsTable()
			{
				RegisterProp(GroupIndexProp, (w, o) => w.WriteInt(GroupIndexProp, o.groupIndex, 0), (r, o) => o.groupIndex = r.ReadInt());
				RegisterProp(SeriesIndexProp, (w, o) => w.WriteInt(SeriesIndexProp, o.seriesIndex, 0), (r, o) => o.seriesIndex = r.ReadInt());
				RegisterProp(PointIndexProp, (w, o) => w.WriteInt(PointIndexProp, o.pointIndex, 0), (r, o) => o.pointIndex = r.ReadInt());
				RegisterProp(XProp, (w, o) => w.WriteDouble(XProp, o.x, 0), (r, o) => o.x = r.ReadDouble());
				RegisterProp(YProp, (w, o) => w.WriteDouble(YProp, o.y, 0), (r, o) => o.y = r.ReadDouble());
			}
		}
	}

	/// <summary>
	/// The arrangement of the chart labels whose compass is Auto: the chart places each such label
	/// on the side of its point where it overlaps the least.
	/// </summary>
	public class ChartAutoLabelArrangement : ChartObject
	{
		private static readonly C1PropsTable<ChartAutoLabelArrangement> propsTable = new C1PropsTable<ChartAutoLabelArrangement>();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}
	}
}
