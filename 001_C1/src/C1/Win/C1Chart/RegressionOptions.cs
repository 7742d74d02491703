namespace C1.Win.C1Chart
{
	using System.ComponentModel;
	/// <summary>
	/// Lets the property grid expand these settings under their trend line.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class RegressionOptions
	{
		TrendLine trendLine;
		internal RegressionOptions(TrendLine trendLine)
		{
			this.trendLine = trendLine;
		}
		/// <summary>
		/// Gets or sets the number of terms in regression equation. Only for polynomial and Fourier trend lines.
		/// </summary>
		[DefaultValue(2)]
		[LocalizedDescription("Gets or sets the number of terms in regression equation. Only for polynomial and Fourier trend lines.")]
		public int NumTerms
		{
			get
			{
				return trendLine.NumTerms;
			}
			set
			{
				trendLine.NumTerms = value;
			}
		}
		/// <summary>
		/// Gets or sets whether the trend line uses YIntercept property. Only for polynomial trend line.
		/// </summary>
		[DefaultValue(false)]
		[LocalizedDescription("Gets or sets whether the trend line uses YIntercept property. Only for polynomial trend line.")]
		public bool UseYIntercept
		{
			get
			{
				return trendLine.UseYIntercept;
			}
			set
			{
				trendLine.UseYIntercept = value;
			}
		}
		/// <summary>
		/// Gets or sets the y value at which trend line intercepts x=0 line. Only for polynomial trend line.
		/// </summary>
		[DefaultValue(0d)]
		[LocalizedDescription("Gets or sets the y value at which trend line intercepts x=0 line. Only for polynomial trend line.")]
		public double YIntercept
		{
			get
			{
				return trendLine.YIntercept;
			}
			set
			{
				trendLine.YIntercept = value;
			}
		}
	}
}
