using System.ComponentModel;
using System.Xml.Serialization;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// Whether chart labels are placed by the automatic arrangement.
	/// </summary>
	public enum LabelArrangement
	{
		None,
		Automatic,
	}

	/// <summary>
	/// The settings of the automatic arrangement of chart labels: which positions around its
	/// point a label may take, how far from the point, and the search that places them.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class AutoLabelArrangement
	{
		internal ArrangeFlags m_options;
		internal int m_edge;
		// the distance in pixels between a label and its point
		internal int m_direction = 2;
		internal ArrangeMode m_method = (ArrangeMode)2;
		private int m_maxIterations = 500;
		private int m_boundPenalty = 10;

		/// <summary>
		/// Repaints the chart after a change.
		/// </summary>
		protected virtual void NotifyChanges()
		{
		}

		/// <summary>
		/// Gets or sets the largest number of steps of the annealing search.
		/// </summary>
		[DefaultValue(500), XmlAttribute]
		public int MaxIterations
		{
			get { return m_maxIterations; }
			set
			{
				m_maxIterations = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the distance in pixels between a label and its point.
		/// </summary>
		[DefaultValue(2), XmlAttribute]
		public int Distance
		{
			get { return m_direction; }
			set
			{
				m_direction = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Whether the labels are arranged: some positions are chosen or a search other than
		/// decimation runs.
		/// </summary>
		internal LabelArrangement Arrangement
		{
			get
			{
				return (m_options == 0 && m_method == (ArrangeMode)2) ? LabelArrangement.None : LabelArrangement.Automatic;
			}
		}

		internal ArrangeFlags ArrangeOptions
		{
			get { return m_options; }
		}

		internal ArrangeMode ArrangeMethod
		{
			get { return m_method; }
		}

		internal int BoundPenalty
		{
			get { return m_boundPenalty; }
		}
	}
}
