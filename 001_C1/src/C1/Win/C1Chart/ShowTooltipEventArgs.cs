using System;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The ShowTooltipEventArgs are passed with the ShowTooltip event.
	/// </summary>
	public class ShowTooltipEventArgs : EventArgs
	{
		private string  _toolTipText = string.Empty;
		/// <summary>
		/// An index of -1 means the tooltip is not tied to a group, series or point.
		/// </summary>
		private int _groupIndex = -1, _seriesIndex = -1, _pointIndex = -1;

	

		internal ShowTooltipEventArgs(string tooltip)
		{
			_toolTipText = tooltip;
		}

		internal ShowTooltipEventArgs(string tooltip, int group, int series, int point)
		{
			_toolTipText = tooltip;
			_groupIndex = group; _seriesIndex = series; _pointIndex = point;
		}

		/// <summary>
		/// Gets or sets the tooltip text.
		/// </summary>
		[LocalizedDescription("Gets or sets the tooltip text.")]
		public string TooltipText
		{
			get { return _toolTipText; }
			set { _toolTipText = value; }
		}

		/// <summary>
		/// Gets the chart group index.
		/// </summary>
		[LocalizedDescription("Gets the chart group index.")]
		public int GroupIndex
		{
			get { return _groupIndex; }
		}

		/// <summary>
		/// Gets the data series index.
		/// </summary>
		[LocalizedDescription("Gets the data series index.")]
		public int SeriesIndex
		{
			get { return _seriesIndex; }
		}

		/// <summary>
		/// Gets the data point index.
		/// </summary>
		[LocalizedDescription("Gets the data point index.")]
		public int PointIndex
		{
			get { return _pointIndex; }
		}
	}

}
