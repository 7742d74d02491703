using System;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Provides transform for <see cref="C1Chart.PreviewTransform"/> and <see cref="C1Chart.Transform"/> events.
	/// </summary>
	public class TransformEventArgs : EventArgs
	{
		// constructed by the library
		internal TransformEventArgs(double minX, double minY, double minY2, double maxX, double maxY, double maxY2)
		{
			// Values arrive in min/max order per axis; the handler may overwrite any of them
			// before the library reads them back.
			m_minX = minX;
			m_minY = minY;
			m_minY2 = minY2;
			m_maxX = maxX;
			m_maxY = maxY;
			m_maxY2 = maxY2;
		}

		double m_minX;
		double m_minY;
		double m_minY2;
		double m_maxX;
		double m_maxY;
		double m_maxY2;
		/// <summary>
		/// Defaults to false, so the transformation goes ahead unless a handler sets Cancel.
		/// </summary>
		bool m_cancel;

		/// <summary>
		/// Gets or sets the new AxisX minimum.
		/// </summary>
		[LocalizedDescription("Gets or sets the new AxisX minimum.")]
		public double MinX
		{
			get
			{
				return m_minX;
			}
			// No check that the minimum stays below MaxX; the handler is responsible for a
			// consistent range.
			set
			{
				m_minX = value;
			}
		}
		/// <summary>
		/// Gets or sets the new AxisY minimum.
		/// </summary>
		[LocalizedDescription("Gets or sets the new AxisY minimum.")]
		public double MinY
		{
			get
			{
				return m_minY;
			}
			set
			{
				m_minY = value;
			}
		}
		/// <summary>
		/// Gets or sets the new AxisY2 minimum.
		/// </summary>
		[LocalizedDescription("Gets or sets the new AxisY2 minimum.")]
		public double MinY2
		{
			get
			{
				return m_minY2;
			}
			set
			{
				m_minY2 = value;
			}
		}
		/// <summary>
		/// Gets or sets the new AxisX maximum.
		/// </summary>
		[LocalizedDescription("Gets or sets the new AxisX maximum.")]
		public double MaxX
		{
			get
			{
				return m_maxX;
			}
			set
			{
				m_maxX = value;
			}
		}
		/// <summary>
		/// Gets or sets the new AxisY maximum.
		/// </summary>
		[LocalizedDescription("Gets or sets the new AxisY maximum.")]
		public double MaxY
		{
			get
			{
				return m_maxY;
			}
			set
			{
				m_maxY = value;
			}
		}
		/// <summary>
		/// Gets or sets the new AxisY2 maximum.
		/// </summary>
		[LocalizedDescription("Gets or sets the new AxisY2 maximum.")]
		public double MaxY2
		{
			get
			{
				return m_maxY2;
			}
			set
			{
				m_maxY2 = value;
			}
		}
		/// <summary>
		/// Gets or sets a value indicating whether the transformation should be canceled.
		/// </summary>
		[LocalizedDescription("Gets or sets a value indicating whether the transformation should be canceled.")]
		public bool Cancel
		{
			get
			{
				return m_cancel;
			}
			set
			{
				m_cancel = value;
			}
		}
	}
}
