using System.Drawing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Provides the data passed by the DrawSeries event.
	/// </summary>
	/// <remarks>
	/// If the Cancel property of the e parameter is true, then the Chart control will not draw the
	/// Series but instead will rely on your code to draw the Series.
	/// </remarks>
	public class DrawSeriesEventArgs : PostDrawSeriesEventArgs
	{
		/// <summary>
		/// Defaults to false, so the chart draws the series unless a handler sets Cancel.
		/// </summary>
		bool m_c;

		/// <summary>
		/// Raised before drawing; Cancel lets the handler take over drawing the series.
		/// </summary>
		internal DrawSeriesEventArgs(ChartDataSeries series, Graphics g) : base(series, g)
		{
		}

		/// <summary>
		/// Determines whether the Chart Control should not handle the drawing of the
		/// Series.
		/// </summary>
		/// <value>Read-Write.</value>
		/// <remarks>If this property is <b>true</b>, the Chart control will not draw the Series
		/// but rely on the programmer to do it instead.</remarks>
		/// <seealso cref="DrawSeriesEventArgs"/>
		public bool Cancel
		{
			get
			{
				return m_c;
			}
			set
			{
				m_c = value;
			}
		}
	}
}
