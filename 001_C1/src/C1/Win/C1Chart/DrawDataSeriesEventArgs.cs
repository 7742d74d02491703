using System;
using System.Drawing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Provides data for <see cref="C1Chart.DrawDataSeries"/> event.
	/// </summary>
	public class DrawDataSeriesEventArgs : EventArgs
	{
		/// <summary>
		/// Both dispose flags default to true, so a brush or pen assigned by a handler is owned and
		/// disposed by the chart unless the handler clears the flag.
		/// </summary>
		bool m_disposeBrush = true;
		RectangleF m_bounds = RectangleF.Empty;
		bool m_disposePen = true;

		// constructed by the library
		internal DrawDataSeriesEventArgs(int groupIndex, int seriesIndex, RectangleF bounds)
		{
			m_groupIndex = groupIndex;
			m_seriesIndex = seriesIndex;
			m_bounds = bounds;
		}
		internal DrawDataSeriesEventArgs(int groupIndex, int seriesIndex, RectangleF bounds, bool isLegend)
		{
			m_groupIndex = groupIndex;
			m_seriesIndex = seriesIndex;
			m_bounds = bounds;
			m_isLegend = isLegend;
		}

		int m_groupIndex;
		int m_seriesIndex;
		Brush m_brush;
		bool m_isLegend;
		Pen m_pen;

		/// <summary>
		/// Gets index of chart group.
		/// </summary>
		[LocalizedDescription("Gets index of chart group.")]
		public int GroupIndex
		{
			get
			{
				return m_groupIndex;
			}
		}
		/// <summary>
		/// Gets index of chart data series.
		/// </summary>
		[LocalizedDescription("Gets index of chart data series.")]
		public int SeriesIndex
		{
			get
			{
				return m_seriesIndex;
			}
		}
		/// <summary>
		/// Gets or sets a brush that will be used for data plotting.
		/// </summary>
		[LocalizedDescription("Gets or sets a brush that will be used for data plotting.")]
		public Brush Brush
		{
			get
			{
				return m_brush;
			}
			// Assigning a new brush does not dispose the previous one.
			set
			{
				m_brush = value;
			}
		}
		/// <summary>
		/// Gets or sets a value indicating whether the brush should be disposed by chart.
		/// </summary>
		[LocalizedDescription("Gets or sets a value indicating whether the brush should be disposed by chart.")]
		public bool DisposeBrush
		{
			get
			{
				return m_disposeBrush;
			}
			set
			{
				m_disposeBrush = value;
			}
		}
		/// <summary>
		/// Gets or sets a pen that will be used for data plotting.
		/// </summary>
		[LocalizedDescription("Gets or sets a pen that will be used for data plotting.")]
		public Pen Pen
		{
			get
			{
				return m_pen;
			}
			set
			{
				m_pen = value;
			}
		}
		/// <summary>
		/// Gets or sets a value indicating whether the pen should be disposed by chart.
		/// </summary>
		[LocalizedDescription("Gets or sets a value indicating whether the pen should be disposed by chart.")]
		public bool DisposePen
		{
			get
			{
				return m_disposePen;
			}
			set
			{
				m_disposePen = value;
			}
		}
		/// <summary>
		/// Gets bounds in that data series will be plotted.
		/// </summary>
		[LocalizedDescription("Gets bounds in that data series will be plotted.")]
		public RectangleF Bounds
		{
			get
			{
				return m_bounds;
			}
		}
		/// <summary>
		/// Gets a value indicating whether the legend item is drawing.
		/// </summary>
		[LocalizedDescription("Gets a value indicating whether the legend item is drawing.")]
		public bool IsLegend
		{
			get
			{
				return m_isLegend;
			}
		}

		/// <summary>
		/// Called after drawing; it disposes only what the flags mark as owned and skips null brush
		/// or pen. Clear the flag when passing a shared object such as a system brush, or it will
		/// be disposed under other users.
		/// </summary>
		internal void DisposeOwnedObjects()
		{
			if (DisposeBrush && Brush != null)
			{
				Brush.Dispose();
			}
			if (DisposePen && Pen != null)
			{
				Pen.Dispose();
			}
		}
	}
}
