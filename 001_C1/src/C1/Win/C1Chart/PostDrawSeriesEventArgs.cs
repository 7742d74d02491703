using System.Drawing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Provides the data passed by the PostDrawSeries event.
	/// </summary>
	public class PostDrawSeriesEventArgs : System.EventArgs
	{
		/// <summary>
		/// Arguments for the event raised after a series has been drawn.
		/// </summary>
		private Graphics m_g;
		private ChartDataSeries m_series;
		/// <summary>
		/// The Graphics is the caller's drawing surface, passed on as given.
		/// </summary>
		internal PostDrawSeriesEventArgs(ChartDataSeries series, Graphics g)
		{
			m_series = series;
			m_g = g;
		}
		/// <summary>
		/// Gets the Graphics object encapsulating the drawing surface.
		/// </summary>
		/// <value>Read Only</value>
		public Graphics Graphics
		{
			get
			{
				return m_g;
			}
		}
		/// <summary>
		/// Gets the <see cref="ChartDataSeries"/> object being drawn.
		/// </summary>
		/// <value>Read Only</value>
		public ChartDataSeries Series
		{
			get
			{
				return m_series;
			}
		}
	}
}
