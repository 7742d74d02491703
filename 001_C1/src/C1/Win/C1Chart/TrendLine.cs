/*
 * Computes and draws a trend line for one data series of a chart, and builds its legend text. Draw
 * calls CalculatePoints. That method copies the series X values and the chosen Y array, drops
 * holes, and branches on the custom object or the line type. It then maps the results to screen
 * points and returns them for Draw to clip and stroke. The regression calculator keeps its fitted
 * state, and m_calculatedValue keeps the last constant-line value. Setters that change the model
 * call ResetRegression, and every setter calls NotifyChanges to clear cached values. The owner
 * collection must be set, and the series index must be valid, before anything is drawn or
 * labelled.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using System.ComponentModel;
using System.Windows.Forms;


namespace C1.Win.C1Chart
{
    /// <summary>
    /// Represents the trend line applying to the chart series object.
    /// </summary>
	public sealed class TrendLine : ChartElement, iNotifyChanges, ICloneable
	{
        #region Fields

        /// <summary>
        /// Distance in X units that the line extends below the series' smallest X. ForecastDown
        /// caps it at the chart X axis minimum.
        /// </summary>
        private double forecastBackward;
        /// <summary>
        /// Distance in X units that the line extends past the series' largest X. ForecastUp caps it
        /// at the chart X axis maximum.
        /// </summary>
        private double forecastForward;
        private TrendLineTypeEnum trendLineType;
        private DataArrayEnum dataArray;
        /// <summary>
        /// Index into the owner data's SeriesList. When it is out of range, dataSeries is null and
        /// Draw does nothing.
        /// </summary>
        private int seriesIndex;
        /// <summary>
        /// When set, this object replaces the built-in calculation for the plotted points, the
        /// label text and GetY.
        /// </summary>
        private ICustomTrendLine customTrendLine;
        /// <summary>
        /// Statistics that the fit fills in. The RegressionStatistics getter creates it on first
        /// read, so earlier fits receive null.
        /// </summary>
        private RegressionStatistics m_rs;
        private RegressionOptions m_rOptions;
        private PlotLinesMethodEnum plotLinesMethod;
        /// <summary>
        /// Reused buffer for sampled regression points. CalculatePoints returns this same array
        /// whenever more than two points are plotted.
        /// </summary>
        private PointF[] m_pfs;
        /// <summary>
        /// Averaged X and Y arrays that CalculateMovingAverage reads when they are non-null.
        /// ClearCache resets both to null.
        /// </summary>
        private double[] m_dataArrayX;
        private double[] m_dataArrayY;
        /// <summary>
        /// Order passed to the regression. It also bounds which #COEFFn placeholders BuildLabel
        /// looks for.
        /// </summary>
        private int numTerms = 2;
        private int period = 2;
        /// <summary>
        /// Template for the label. BuildLabel swaps each placeholder for its argument index, so the
        /// braces become composite-format items.
        /// </summary>
        private string text = "{#SHORTTRENDTYPE}.({#DSLABEL})";
        private bool legendEntry = true;
        /// <summary>
        /// Number of samples for curved regression lines. The PlotNumPoints setter keeps it between
        /// 2 and 10000.
        /// </summary>
        private int plotNumPoints = 200;
        private bool plotOverData = true;
        private bool visible = true;
        /// <summary>
        /// Holds the fitted model. IsFitted stays true until ResetRegression invalidates it, so a
        /// refit only happens after a setting that affects the fit changes.
        /// </summary>
        private Regression regressionCalculator = new Regression();
        private ChartLineStyle lineStyle = new ChartLineStyle();
        /// <summary>
        /// NaN means not computed. It holds the last Minimum, Maximum or Average result, which all
        /// three share, until ClearCache resets it.
        /// </summary>
        private double m_calculatedValue = double.NaN;

        #endregion

        #region ICloneable implementation

		/// <summary>
		/// Copies settings only. The clone gets no owner collection, no custom trend line, no
		/// fitted regression and no cached values, so it refits on first use after being added to a
		/// collection.
		/// </summary>
		object ICloneable.Clone()
		{
            TrendLine trendLine = new TrendLine();
            trendLine.forecastBackward = forecastBackward;
            trendLine.dataArray = dataArray;
            trendLine.forecastForward = forecastForward;
            trendLine.legendEntry = legendEntry;
            if (lineStyle != null)
            {
                // The style is cloned and re-parented, so later edits to the copy's style belong
                // to the copy, not to this instance.
                trendLine.lineStyle = (ChartLineStyle)((ICloneable)lineStyle).Clone();
                trendLine.lineStyle.SetParent(trendLine);
                trendLine.lineStyle._isDefault = true;
            }
            trendLine.plotLinesMethod = plotLinesMethod;
            trendLine.plotNumPoints = plotNumPoints;
            trendLine.numTerms = numTerms;
            trendLine.plotOverData = plotOverData;
            trendLine.period = period;
            trendLine.seriesIndex = seriesIndex;
            trendLine.text = text;
            trendLine.trendLineType = trendLineType;
            trendLine.visible = visible;
            if (m_rOptions != null)
            {
                if (trendLine.m_rOptions == null)
                    trendLine.m_rOptions = new RegressionOptions(trendLine);
                // The constructor already creates the clone's options object, so the values are
                // copied onto it field by field instead of sharing this instance's options.
                trendLine.m_rOptions.NumTerms = m_rOptions.NumTerms;
                trendLine.m_rOptions.UseYIntercept = m_rOptions.UseYIntercept;
                trendLine.m_rOptions.YIntercept = m_rOptions.YIntercept;
            }
            return trendLine;
		}

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the object that implements ICustomTrendLine interface.
        /// </summary>
        [Browsable(false)]
        [LocalizedDescription("Gets or sets the object that implements ICustomTrendLine interface.")]
        public ICustomTrendLine CustomTrendLine
        {
            get { return customTrendLine; }
            set
            {
                // Assigning the same reference does nothing, so caches survive a redundant set.
                if (customTrendLine != value)
                {
                    customTrendLine = value;
                    NotifyChanges();
                }
            }
        }

        private TrendLinesCollection parentCollection;
        /// <summary>
        /// Set by the owning collection. Until then dataSeries is null, so nothing is drawn and
        /// BuildLabel returns the raw template.
        /// </summary>
        internal TrendLinesCollection OwnerCollection
        {
            get { return parentCollection; }
            set { parentCollection = value; }
        }

        /// <summary>
        /// Resolves the series afresh on every read instead of storing it, so reordering the
        /// owner's series list changes which series is used. It gives null with no owner or with an
        /// index such as -1, or one equal to the series count.
        /// </summary>
        private ChartDataSeries dataSeries
        {
            get
            {
                if (parentCollection != null &&
                    seriesIndex >= 0 && seriesIndex < parentCollection.OwnerData.SeriesList.Count)
                    return parentCollection.OwnerData[seriesIndex];
                return null;
            }
        }

        /// <summary>
        /// Selects the dependent array named by DataArray. It gives null when there is no series or
        /// for any value other than Y through Y3.
        /// </summary>
        private ChartDataArray seriesDataArray
        {
            get
            {
                if (dataSeries != null)
                    switch (dataArray)
                    {
                        case DataArrayEnum.Y: return dataSeries.Y;
                        case DataArrayEnum.Y1: return dataSeries.Y1;
                        case DataArrayEnum.Y2: return dataSeries.Y2;
                        case DataArrayEnum.Y3: return dataSeries.Y3;
                    }
                return null;
            }
        }

        /// <summary>
        /// The X axis is the chart-wide one, unlike axisY below, which depends on the group.
        /// </summary>
        private ChartAxis axisX
        {
            get
            {
                if (dataSeries != null)
                    return dataSeries.OwnerGroup.Chart.ChartObject.AxisX;
                return null;
            }
        }

        /// <summary>
        /// The Y axis is the owner group's: Y2 for the second group, else Y.
        /// </summary>
        private ChartAxis axisY
        {
            get
            {
                if (dataSeries != null)
                    return dataSeries.OwnerGroup.ValueAxis;
                return null;
            }
        }

        #endregion

        /// <summary>
        /// Creates options bound to this instance and adopts the default line style, marking it as
        /// default.
        /// </summary>
        public TrendLine()
		{
            m_rOptions = new RegressionOptions(this);
            lineStyle.SetParent(this);
            lineStyle._isDefault = true;
        }

        #region Default Values

        /// <summary>
        /// Assigns a colour only when none is set. It takes the series line colour if the series
        /// draws lines, otherwise its symbol colour, slightly darkened with ControlPaint.Dark. It
        /// falls back to black when that colour is empty or transparent.
        /// </summary>
        internal void UpdateLineColor()
        {
            if (dataSeries == null)
                return;

            if (!LineStyle.Color.IsEmpty)
                return;

            Color c = Color.Empty;
            if (dataSeries.LineStyle.Pattern != LinePatternEnum.None)
                c = dataSeries.LineStyle.Color;
            else if (dataSeries.SymbolStyle.Shape != SymbolShapeEnum.None)
                c = dataSeries.SymbolStyle.Color;

            if (!c.IsEmpty && c != Color.Transparent)
                LineStyle.Color = ControlPaint.Dark(c, 0.1f);
            else
                LineStyle.Color = Color.Black;
        }

        /// <summary>
        /// whether two points are enough to plot the trend line
        /// </summary>
        private bool UsePointsToSkip()
        {
            if (customTrendLine != null)
                return false;
            // These models are straight lines, for example a polynomial with two terms, a + b*x,
            // so the two end points of the forecast range are enough and no sampling is needed.
            return (trendLineType == TrendLineTypeEnum.Polynom && numTerms == 2)
                    || trendLineType == TrendLineTypeEnum.Average
                    || trendLineType == TrendLineTypeEnum.Maximum
                    || trendLineType == TrendLineTypeEnum.Minimum;
        }

        /// <summary>
        /// can numTerms and yIntercept be used as parameters
        /// </summary>
        private bool UseCoefficients()
        {
            if (customTrendLine != null)
                return false;
            // Only regression models have an equation. Moving average and the constant types
            // return false, so GetCoefficients and RegressionStatistics give null for them.
            return (trendLineType == TrendLineTypeEnum.MovingAverage
                    || trendLineType == TrendLineTypeEnum.Average
                    || trendLineType == TrendLineTypeEnum.Maximum
                    || trendLineType == TrendLineTypeEnum.Minimum) == false;
        }

        /// <summary>
        /// Example: series max X 10, forecastForward 5 and axis max 12 give min(15, 12) = 12, so
        /// the line never runs past the axis.
        /// </summary>
        private double ForecastUp(ChartGroup group)
        {
            return Math.Min(dataSeries.CachedMaxX + forecastForward, group.Chart.ChartArea.AxisX.Max);
        }

        /// <summary>
        /// Example: series min X 2, forecastBackward 5 and axis min 0 give max(-3, 0) = 0.
        /// </summary>
        private double ForecastDown(ChartGroup group)
        {
            return Math.Max(dataSeries.CachedMinX - forecastBackward, group.Chart.ChartArea.AxisX.Min);
        }

        #endregion

        #region ** points calculation
		/// <summary>
		/// Converts data coordinates to screen coordinates. A CoordinateMapper keeps float
		/// precision. Other mappers go through the group's integer conversion, so points snap to
		/// whole pixels.
		/// </summary>
		private void MapPoint(ChartGroup group, ref PointF point, double x, double y)
		{
			CoordinateMapper mapper;
			if (group.Mapper is CoordinateMapper)
			{
				mapper = (CoordinateMapper)group.Mapper;
				point = mapper.ToScreenPointF(x, y);
				return;
			}
			int px = 0;
			int py = 0;
			group.DataCoordToCoord(x, y, ref px, ref py);
			point.X = (float)px;
			point.Y = (float)py;
		}

		/// <summary>
		/// Keeps only the pairs in which neither value is a hole. Pairs beyond the shorter array
		/// are dropped too. Example: xs of length 5 and ys of length 4 with no holes leave both
		/// arrays at length 4, so the outputs always have equal length.
		/// </summary>
		private void RemoveHoles(ref double[] xs, ref double[] ys)
		{
			int num = Math.Min(xs.Length, ys.Length);
			ChartDataSeries ds = dataSeries;

            ArrayList l1 = new ArrayList(num);
            ArrayList l2 = new ArrayList(num);

			for (int i = 0; i < num; i++)
                if (!ds.IsHole(xs[i]) && !ds.IsHole(ys[i]))
                {
                    l1.Add(xs[i]);
                    l2.Add(ys[i]);
                }

            if (l1.Count != xs.Length)
            {
                xs = new double[l1.Count];
                l1.CopyTo(xs);
            }
            if (l2.Count != ys.Length)
            {
                ys = new double[l2.Count];
                l2.CopyTo(ys);
            }
		}
		
		/// <summary>
		/// Sorts the copied arrays together by X. Each output point takes the X of the last value
		/// in a window of period points and the mean of that window's Y values. Example: period 3
		/// and 5 points give 3 points, and the first uses indices 0 to 2 at X = xs[2]. It needs
		/// more points than period, so exactly period points give null.
		/// </summary>
		private PointF[] CalculateMovingAveragePoints(ChartGroup group, double[] xs, double[] ys)
		{
			if (xs.Length <= period)
				return null;

			Array.Sort(xs, ys);

			PointF[] points = new PointF[xs.Length - period + 1];

			for (int i = 0; i < points.Length; i++)
			{
				double x = xs[((i+period)-(1))];
				double y = ys[((i+period)-(1))];
				for (int j = 1; j < period; j++)
				{
					y += ys[((i+period)-(j)-(1))];
				}

				y /= (double)period;

                this.MapPoint(group, ref points[i], x, y);
			}
			return points;
		}

		/// <summary>
		/// Lets the custom object compute its own arrays. It needs at least two X values and a Y
		/// array of the same length. The X and Y bounds start at the axis limits and widen to
		/// include every custom point, and IsSpanTooLarge then decides clipNeeded. Mapping uses the
		/// series' owner group, not a passed group.
		/// </summary>
		internal PointF[] CalculateCustom(double[] xValues, double[] yValues, ref bool clipNeeded)
		{
			customTrendLine.Calculate(this, xValues, yValues);
			double[] customX = customTrendLine.GetXValues();
			double[] customY = customTrendLine.GetYValues();
			if (customX == null || customY == null || customX.Length < 2 || customX.Length != customY.Length)
				return null;

			PointF[] points = new PointF[customX.Length];

			double xmin = axisX.Minimum;
			double xmax = axisX.Maximum;
			double ymin = axisY.Minimum;
			double ymax = axisY.Maximum;

			for (int i = 0; i < points.Length; i++)
			{
				if (customX[i] > xmax)
					xmax = customX[i];
				if (customX[i] < xmin)
					xmin = customX[i];

				if (customY[i] > ymax)
					ymax = customY[i];
				if (customY[i] < ymin)
					ymin = customY[i];

                MapPoint(dataSeries.OwnerGroup, ref points[i], customX[i], customY[i]);
			}
			clipNeeded = ChartMath.IsSpanTooLarge(xmin, ymin, xmax, ymax, axisX, axisY);

			return points;
		}

		/// <summary>
		/// Central point calculation for Draw. It returns null when there is no data, when the fit
		/// fails, or when the regression throws an overflow or null reference exception, and Draw
		/// then skips the line. Only the custom and regression paths set clipNeeded.
		/// </summary>
		internal PointF[] CalculatePoints(ChartGroup group, ref bool clipNeeded)
		{
			double[] xs = (double[])dataSeries.X.CopyDataOut(typeof(double));
			double[] ys = (double[])seriesDataArray.CopyDataOut(typeof(double));
			if (xs == null || ys == null || xs.Length == 0 || ys.Length == 0)
				return null;

			RemoveHoles(ref xs, ref ys);

            if (customTrendLine != null)
                return CalculateCustom(xs, ys, ref clipNeeded);

			switch(trendLineType)
			{
				case TrendLineTypeEnum.MovingAverage:
					return CalculateMovingAveragePoints(group, xs, ys);
				
				case TrendLineTypeEnum.Minimum:
				case TrendLineTypeEnum.Maximum:
					// Minimum and Maximum are horizontal lines across the forecast range, at the
					// cached or computed extreme.
					double y = (trendLineType == TrendLineTypeEnum.Minimum) ? 
						CalculateMinimum() : CalculateMaximum();

					PointF[] points = new PointF[2];
                    MapPoint(group, ref points[0], ForecastDown(group), y);
                    MapPoint(group, ref points[1], ForecastUp(group), y);

					return points;

				case TrendLineTypeEnum.Average:
					// Horizontal line at the mean Y of the cleaned pairs. When no pair is left,
					// the method falls through to return null.
					double sum = 0;
					int count = 0;
					for (int i = 0; i < xs.Length; i++)
						if (!dataSeries.IsHole(xs[i]) && !dataSeries.IsHole(ys[i]))
						{
                            sum += ys[i];
                            count++;
                        }

					if (count > 0)
					{
						sum /= count;

                        PointF[] rc = new PointF[2];
                        MapPoint(group, ref rc[0], ForecastDown(group), sum);
                        MapPoint(group, ref rc[1], ForecastUp(group), sum);
                        return rc;
					}
					break;
				default:
					try
					{
                        // The cast maps by numeric value, so the order of the trend line types
                        // must line up with the regression types.
                        regressionCalculator.RegressionType = (Regression.RegressionType2)trendLineType;
                        regressionCalculator.Order = numTerms;

						// Fits only when no current fit exists. m_rs is passed so that the
						// statistics are filled by the same fit when that object exists.
						if (!(regressionCalculator.IsFitted) && 
                            !(regressionCalculator.Fit(xs, ys, m_rs)))
                            return null;

                        // Two-point lines get a fresh array. Sampled curves reuse m_pfs and
                        // reallocate it only when the point count changes.
                        int pointCount = this.UsePointsToSkip() ? 2 : plotNumPoints;
                        PointF[] pfs;
                        if (pointCount == 2)
                            pfs = new PointF[pointCount];
                        else
                        {
                            if (m_pfs == null || m_pfs.Length != pointCount)
                                m_pfs = new PointF[pointCount];
                            pfs = m_pfs;
                        }
                        double xTo = ForecastUp(group);
                        double xFrom = ForecastDown(group);
                        // Example: xFrom 0, xTo 10 and 200 points give a step of 10/199, so the
                        // last sample lands exactly on xTo.
                        double step = (xTo - xFrom) / (pointCount - 1);

                        if (trendLineType == TrendLineTypeEnum.Logarithmic || trendLineType == TrendLineTypeEnum.Power)
                        {
                            // Logarithm and power are undefined for x <= 0. Samples then start at
                            // xTo/pointCount instead. Example: xTo 10 and 200 points give a step
                            // of 0.05, and the samples run from 0.05 to 0.05 + 199*0.05 = 10.
                            if (xFrom <= 0)
                            {
                                step = xTo / pointCount;
                                xFrom = step;
                            }
                        }

                        double xCur = xFrom;
                        // The Y bounds start at the axis range and widen to every predicted value,
                        // so a curve that leaves the range far enough makes IsSpanTooLarge request
                        // clipping.
                        double yMax = group.Chart.ChartObject.AxisY.Maximum;
                        double yMin = group.Chart.ChartObject.AxisY.Minimum;
                        for (int i = 0; i < pointCount; i++)
                        {
                            if (i != 0)
                                xCur += step;

                            double yValue = regressionCalculator.Predict(xCur);
                            if (yValue > yMax)
                                yMax = yValue;
                            if (yValue < yMin)
                                yMin = yValue;

                            this.MapPoint(group, ref pfs[i], xCur, yValue);
                        }

                        clipNeeded = ChartMath.IsSpanTooLarge(xFrom, yMin, xTo, yMax, group.Chart.ChartObject.AxisX, group.Chart.ChartObject.AxisY);
                        return pfs;
					}
					catch (OverflowException)
					{
					}
					catch (NullReferenceException)
                    {
                    }
                    break;
            }
            return null;
		}

		#endregion

        #region Drawing

        /// <summary>
        /// Draws segment by segment and skips any segment with a NaN end, so a NaN point leaves a
        /// gap instead of spoiling the whole polyline.
        /// </summary>
        private void DrawLineWithDistinctPoints(Graphics g, Pen pen, PointF[] points)
        {
            for (int i = 0; i < points.Length - 1; i++)
            {
                if (!float.IsNaN(points[i].X) && !float.IsNaN(points[i].Y) && !float.IsNaN(points[i + 1].X) && !float.IsNaN(points[i + 1].Y))
                    g.DrawLine(pen, points[i], points[i + 1]);
            }
        }

        /// <summary>
        /// Needs a group and a resolved series. The clipping flag starts false and only
        /// CalculatePoints can set it.
        /// </summary>
        internal void Draw(Graphics graph, ChartGroup cg)
        {
            if (cg == null || dataSeries == null)
                return;

            bool withRefinement = false;
            PointF[] points = this.CalculatePoints(cg, ref withRefinement);
            if (points == null)
                return;

            // A line pattern of None draws nothing. The pattern value is cast straight to a GDI+
            // DashStyle.
            if (lineStyle.Pattern != LinePatternEnum.None)
            {
                Pen pen = new Pen(lineStyle.Color, (float)lineStyle.Thickness);
                pen.DashStyle = (DashStyle)lineStyle.Pattern;
                pen.LineJoin = LineJoin.Round;
                // When the span is too large, the points are clipped to the plot area. Each piece
                // that remains is drawn separately, so off-screen parts are not stroked.
                if (withRefinement)
                {
                    Array lines = ChartMath.ClipPolyline(cg.Chart.ChartObject.PlotArea.Bounds, points);
                    if (lines != null)
                    {
                        for (int i = 0; i < lines.Length; i++)
                        {
                            PointF[] ps = (PointF[])lines.GetValue(i);
                            // Splines use DrawCurve. One-pixel solid lines go segment by segment
                            // to skip NaN gaps. Other pens use DrawLines as one polyline, so
                            // dashes and joins run on without a break.
                            if (plotLinesMethod == PlotLinesMethodEnum.Splines)
                                graph.DrawCurve(pen, ps);
                            else
                                if (pen.Width == 1 && pen.DashStyle == DashStyle.Solid)
                                    DrawLineWithDistinctPoints(graph, pen, ps);
                                else
                                    graph.DrawLines(pen, ps);
                        }
                    }
                }
                else
                {
                    if (plotLinesMethod == PlotLinesMethodEnum.Splines)
                        graph.DrawCurve(pen, points);
                    else
                        if (pen.Width == 1 && pen.DashStyle == DashStyle.Solid)
                            DrawLineWithDistinctPoints(graph, pen, points);
                        else
                            graph.DrawLines(pen, points);
                }
                pen.Dispose();
            }
        }

        #endregion

        #region INotifyChanges

        /// <summary>
        /// NotifyChanges
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void NotifyChanges()
        {
            // Passes the change up to the owning collection, then drops the cached values. It does
            // not refit; setters that affect the fit call ResetRegression first.
            if (OwnerCollection != null)
                OwnerCollection.NotifyChanges();
            ClearCache();
        }

        #endregion

        #region Caption
        /// <summary>
        /// Placeholders that BuildLabel replaces. trendTypes is indexed by the numeric value of the
        /// line type, so its order must follow the enum's order.
        /// </summary>
        private static string[] fields = new string[] { "#DSLABEL", "#TRENDTYPE", "#SHORTTRENDTYPE", "#NTERMS", "#PERIOD" };
        private static string coeffLiteral = "#COEFF";
        private static string formulaLiteral = "#FORMULA";
        private static string[] trendTypes = new string[] {"Poly", "Expo", "Ln", "Pow", "Fourier", "MovAvg", "Avg", "Min", "Max"};


        /// <summary>
        /// For #COEFFn it parses n and returns that coefficient, or an empty string when n is not a
        /// number or out of range. Example: #COEFF1 gives c[1]. A bare #COEFF falls through to the
        /// switch and yields an empty string.
        /// </summary>
        private object GetFieldValue(string field)
        {
            if (field.StartsWith(coeffLiteral))
            {
                string sIndex = field.Substring(coeffLiteral.Length);
                if (sIndex.Length > 0)
                {
                    try
                    {
                        int index = int.Parse(sIndex);
                        double[] c = GetCoefficients();
                        if (c != null && index < c.Length)
                            return c[index];
                        return string.Empty;
                    }
                    catch (FormatException)
                    {
                        return string.Empty;
                    }
                }
            }

            switch (field)
            {
                case "#DSLABEL":
                    // Relies on dataSeries being resolved; BuildLabel checks this before it calls
                    // here.
                    return dataSeries.Label;
                case "#TRENDTYPE":
                    return trendLineType.ToString();
                case "#SHORTTRENDTYPE":
                    return trendTypes[(int)trendLineType];
                case "#NTERMS":
                    return numTerms.ToString();
                case "#PERIOD":
                    return period.ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// Turns the template into a composite format string. Each placeholder becomes its index
        /// into the argument array, and string.Format fills it in. Example: the default template
        /// becomes "{1}.({0})" with #DSLABEL as argument 0 and "Poly" as argument 1. That gives
        /// "Poly.(label)" for a polynomial.
        /// </summary>
        internal string BuildLabel()
        {
            if (customTrendLine != null)
                return customTrendLine.Text;

            if (text == null || text.Length == 0)
                return string.Empty;

            if (dataSeries == null)
                return text;

            string label = text;
            int replNum = 0;

            // The first pass only counts placeholders to size the argument array. The second pass
            // must find them in the same order.
            foreach (string s in fields)
                if (label.IndexOf(s) != -1)
                    replNum++;

            // Coefficient placeholders count only for indices below numTerms.
            for (int i = 0; i < numTerms; i++)
                if (label.IndexOf(coeffLiteral + i.ToString()) != -1)
                    replNum++;

            // #FORMULA counts only when a closing brace follows it. The text in between is a
            // format specifier for the coefficients. Example: "{#FORMULA:F2}" formats each
            // coefficient with "{0:F2}".
            int indexOfFormulaLit = label.IndexOf(formulaLiteral);
            int indexClosingBrace = -1;
            if (indexOfFormulaLit != -1)
                indexClosingBrace = label.IndexOf("}", indexOfFormulaLit);

            if (indexClosingBrace != -1)
                replNum++;

            if (replNum > 0)
            {
                object[] pars = (object[])Array.CreateInstance(typeof(object), replNum);
                // Reused as a running index, so each placeholder's number matches its slot in
                // pars.
                replNum = 0;

                foreach (string s in fields)
                {
                    if (label.IndexOf(s) != -1)
                    {
                        pars[replNum] = GetFieldValue(s);
                        label = label.Replace(s, replNum.ToString());
                        replNum++;
                    }
                }

                for (int i = 0; i < numTerms; i++)
                {
                    string s = coeffLiteral + i.ToString();
                    if (label.IndexOf(s) != -1)
                    {
                        pars[replNum] = GetFieldValue(s);
                        label = label.Replace(s, replNum.ToString());
                        replNum++;
                    }
                }
                try
                {
                    // Searched again because earlier replacements have shifted the text.
                    indexOfFormulaLit = label.IndexOf(formulaLiteral);
                    indexClosingBrace = -1;
                    if (indexOfFormulaLit != -1)
                        indexClosingBrace = label.IndexOf("}", indexOfFormulaLit);

                    if (indexClosingBrace != -1)
                    {
                        string s = label.Substring(indexOfFormulaLit + formulaLiteral.Length, indexClosingBrace - indexOfFormulaLit - formulaLiteral.Length);
                        pars[replNum] = Formula(s);
                        label = label.Replace(formulaLiteral + s, replNum.ToString());
                        replNum++;
                    }

                    // Stray braces cause a FormatException, and a null series label or coefficient
                    // array can cause a NullReferenceException. Either way the raw template is
                    // returned.
                    label = string.Format(label, pars);
                }
                catch (FormatException)
                {
                    return text;
                }
                catch (NullReferenceException)
                {
                    return text;
                }
            }

            return label;
        }

        /// <summary>
        /// Turns a formatted coefficient into a signed term. Example: "-2.5" becomes " - 2.5" and
        /// "3" becomes " + 3".
        /// </summary>
        private string AddNextTerm(string s)
        {
            if (!s.StartsWith("-"))
                s = " + " + s;
            else
                s = " - " + s.Substring(1);
            return s;
        }

        /// <summary>
        /// Writes the fitted equation from the current coefficients, each formatted with the given
        /// specifier. Example: a polynomial with coefficients [1, -2, 3] gives "1 - 2*x + 3*x^2".
        /// </summary>
        private string Formula(string formatterForCoef)
        {
            double[] c = GetCoefficients();
            StringBuilder sb = new StringBuilder();
            string format = "{0" + formatterForCoef + "}";

            switch (trendLineType)
            {
                case TrendLineTypeEnum.Polynom:
                    sb.AppendFormat(format, c[0]);
                    sb.Append(AddNextTerm(string.Format(format, c[1])));
                    sb.Append("*x");
                    for (int i = 2; i < c.Length; i++)
                    {
                        sb.Append(AddNextTerm(string.Format(format, c[i])));
                        sb.Append("*x^");
                        sb.Append(i);
                    }
                    break;

                case TrendLineTypeEnum.Logarithmic:
                    sb.AppendFormat(format, c[0]);
                    sb.Append(" * ln(");
                    sb.AppendFormat(format, c[1]);
                    sb.Append("*x)");
                    break;

                case TrendLineTypeEnum.Exponent:
                    sb.AppendFormat(format, c[0]);
                    sb.Append(" * exp(");
                    sb.AppendFormat(format, c[1]);
                    sb.Append("*x)");
                    break;

                case TrendLineTypeEnum.Power:
                    sb.AppendFormat(format, c[0]);
                    sb.Append(" * x^");
                    sb.AppendFormat(format, c[1]);
                    break;

                case TrendLineTypeEnum.Fourier:
                    sb.AppendFormat(format, c[0]);
                    sb.Append(AddNextTerm(string.Format(format, c[1])));
                    sb.Append("cos(x)");
                    if (c.Length > 2)
                    {
                        sb.Append(AddNextTerm(string.Format(format, c[2])));
                        sb.Append("sin(x)");
                    }
                    // Fourier terms after the first cosine and sine pair alternate. An odd index
                    // gives a cosine and an even one a sine, with frequency (i+1)/2. Example:
                    // index 3 gives cos(2*x) and index 4 gives sin(2*x).
                    for (int i = 3; i < c.Length; i++)
                    {
                        sb.Append(AddNextTerm(string.Format(format, c[i])));
                        int print = (i + 1) / 2;
                        if ((i % 2) == 1)
                            sb.AppendFormat("cos({0}*x)", print);
                        else
                            sb.AppendFormat("sin({0}*x)", print);
                    }
                    break;

                default:
                    // Types without a formula are shown by their type name.
                    return trendLineType.ToString();
            }

            return sb.ToString();
        }

        #endregion

        /// <summary>
        /// Drops the fit so the next use refits, and clears the cached values.
        /// </summary>
        internal void ResetRegression()
        {
            regressionCalculator.Invalidate();
            ClearCache();
        }

        #region Public properties

        #region Design Time

        /// <summary>
		/// Gets or sets type of trendline
		/// </summary>
		[DefaultValue(TrendLineTypeEnum.Polynom)]
		[LocalizedDescription("Gets or sets type of trendline")]
		public TrendLineTypeEnum TrendLineType
		{
			get { return trendLineType; }
			set
			{
				// A new model type makes the old coefficients meaningless, so the fit is reset.
				if (trendLineType != value)
				{
					trendLineType = value;
                    ResetRegression();
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the number of terms in regression equation. Only for polynomial and Fourier trends.
		/// </summary>
		[DefaultValue(2)]
		[LocalizedDescription("Gets or sets the number of terms in regression equation. Only for polynomial and Fourier trends.")]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public int NumTerms
		{
			get { return numTerms; }
			set
			{
				// Unlike the other setters, this one resets and notifies on every assignment, even
				// of the same value.
				numTerms = value;
                ResetRegression();
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the number of data points used to calculate a moving average.
		/// </summary>
		[DefaultValue(2)]
		[LocalizedDescription("Gets or sets period for Moving Average trendline.")]
		public int Period
		{
			get { return period; }
			set
			{
				// Zero and negative values are ignored. The regression is not reset because the
				// moving average does not use it.
				if (period != value && value > 0)
				{
					period = value;
					NotifyChanges();
				}
			}
		}
        #endregion

        #region Run Time

		/// <summary>
		/// Contains properties for the trend line.
		/// </summary>
		[LocalizedCategory("Plot")]
		[LocalizedDescription("Gets or sets the line style.")]
		public ChartLineStyle LineStyle
		{
			get { return lineStyle; }
			set
			{
				if (lineStyle != value)
				{
					// The new style is adopted as a child of this instance and marked as default.
					lineStyle = value;
                    if (lineStyle != null)
                    {
                        lineStyle.SetParent(this);
                        lineStyle._isDefault = true;
                    }
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets how long the trendline extends comparing series data minimum.
		/// </summary>
		[LocalizedCategory("Plot")]
		[DefaultValue(0d)]
		[LocalizedDescription("Gets or sets how long the trendline extends comparing series data minimum.")]
		public double ForecastBackward
		{
			get { return forecastBackward; }
			set
			{
				if (forecastBackward != value)
				{
					forecastBackward = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets how long the trendline extends comparing series data maximum.
		/// </summary>
		[LocalizedCategory("Plot")]
		[DefaultValue(0d)]
		[LocalizedDescription("Gets or sets how long the trendline extends comparing series data maximum.")]
		public double ForecastForward
		{
			get { return forecastForward; }
			set
			{
				if (forecastForward != value)
				{
					forecastForward = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the trendline is plotted over or behind data.
		/// </summary>
		[DefaultValue(true)]
		[LocalizedCategory("Plot")]
		[LocalizedDescription("Gets or sets whether the trendline is plotted over or behind data.")]
        public bool PlotOverData
		{
			get { return plotOverData; }
			set
			{
				if (value != plotOverData)
				{
					plotOverData = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the trendline appears in the legend.
		/// </summary>
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the trendline appears in the legend.")]
		public bool LegendEntry
		{
			get { return legendEntry; }
			set
			{
				if (legendEntry != value)
				{
					legendEntry = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the text that will be shown in legend.
		/// </summary>
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the text that will be shown in legend.")]
		public string Text
		{
			get 
            {
                if (customTrendLine != null)
                    return customTrendLine.Text;
                return text;
            }
			set
			{
				if (text != value)
				{
					text = value;
					NotifyChanges();
				}
			}
		}
        
        /// <summary>
        /// Determines what array to use as dependent variable in calculations.
        /// </summary>
        [DefaultValue(DataArrayEnum.Y)]
        [LocalizedDescription("Gets or sets the array of y values that is used for trendline.")]
        public DataArrayEnum DataArray
        {
            get { return dataArray; }
            set
            {
                if (dataArray != value)
                {
                    dataArray = value;
                    ResetRegression();
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// Gets or sets the number of data points should be used to plot trendline.
        /// </summary>
		[LocalizedCategory("Plot")]
		[DefaultValue(200)]
        [LocalizedDescription("Gets or sets the number of points of trendline plotting.")]
		public int PlotNumPoints
		{
			get { return plotNumPoints; }
			set
			{
				// Values outside 2 to 10000 are ignored silently. The lower bound keeps the step
				// divisor pointCount - 1 above zero.
				if (plotNumPoints != value && value > 1 && value <= 10000)
				{
					plotNumPoints = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Determines lines plotting method.
		/// </summary>
		[LocalizedCategory("Plot")]
		[DefaultValue(PlotLinesMethodEnum.Lines)]
		[LocalizedDescription("Gets or sets the method of trendline plotting.")]
		public PlotLinesMethodEnum PlotLinesMethod
		{
			get { return plotLinesMethod; }
			set 
			{
				if (value != plotLinesMethod)
				{
					plotLinesMethod = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the trendline is visible.
		/// </summary>
		[LocalizedCategory("Plot")]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the trendline is visible.")]
		public bool Visible
		{
			get { return visible; }
			set
			{
				if (value != visible)
				{
					visible = value;
					NotifyChanges();
				}
			}
		} 

		/// <summary>
		/// Gets the text that displays on the trendline.
		/// </summary>
		[Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [EditorBrowsable(EditorBrowsableState.Never)]
		public string Label
		{
			// Rebuilt from the template on every read.
			get { return BuildLabel(); }
			set { }
		}

		/// <summary>
		/// Gets or sets the data series index that is used for trendline plotting.
		/// </summary>
		[DefaultValue(0)]
        [TypeConverter(typeof(IndexTypeConverter))]
        [RefreshProperties(RefreshProperties.Repaint)]
        [LocalizedDescription("Gets or sets the data series index that is used for trendline plotting.")]
		public int SeriesIndex
		{
			get	{ return seriesIndex;			}
			set	
			{
				if (seriesIndex != value)
				{
					seriesIndex = value;
					// Another series means other data, so the fit is reset.
					ResetRegression();
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets the number of data series available for trendline plotting.
		/// </summary>
        internal int SeriesCount
		{
            // IndexTypeConverter finds this by reflection as the non-public "SeriesIndex" +
            // "Count" to build the design-time index list. It needs OwnerCollection to be set.
            get { return this.OwnerCollection.OwnerData.SeriesList.Count; }
		}

		/// <summary>
		/// Gets the data series label that is used for trendline plotting.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [LocalizedDescription("Gets the data series label that is used for trendline plotting.")]
		public string SeriesLabel
		{
			get
			{
				if (dataSeries != null)
					return dataSeries.Label;
				// The literal "none" stands in when the index does not resolve to a series.
				return "none";
            }
        }

        /// <summary>
        /// Gets the collection of statistics information about regression
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [LocalizedDescription("Gets the statistics information about regression.")]
        public RegressionStatistics RegressionStatistics
        {
            // On first read it creates the statistics object and forces a refit so the object gets
            // filled. Later reads refit only when the fit was invalidated. Returns null for
            // non-regression types or when fitting fails.
            get
            {
                if (UseCoefficients())
                {
                    if (m_rs == null || !(regressionCalculator.IsFitted))
                    {
                        bool calculated = false;
                        if (m_rs == null)
                        {
                            m_rs = new RegressionStatistics();
                            calculated = ComputeRegression(true);
                        }
                        else
                            calculated = EnsureRegression();
                        if (!calculated)
                            return null;
                    }
                    return m_rs;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the options for regression calculation
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [LocalizedDescription("Gets the options for regression calculation.")]
        public RegressionOptions RegressionOptions
        {
            get { return m_rOptions; }
        }

		/// <summary>
		/// Specifies whether the trend line uses YIntercept property.
		/// </summary>
		[DefaultValue(false)]
        [LocalizedDescription("Gets or set whether the trend line uses YIntercept property. Only for polynomial trend line.")]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool UseYIntercept
		{
            get { return regressionCalculator.HasIntercept; }
			set
            {
                regressionCalculator.HasIntercept = value;
                if (UseCoefficients() && !(regressionCalculator.IsFitted))
                    NotifyChanges();
            }
        }

		/// <summary>
		/// Gets or sets the value at which the trend line crosses x=0 axis.
		/// </summary>
		[DefaultValue(0d)]
        [LocalizedDescription("Gets or set the value at which trend line intercepts x=0 line. Only for polynomial trend line.")]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public double YIntercept
		{
            get { return regressionCalculator.Intercept; }
			set
            {
                regressionCalculator.Intercept = value;
                if (UseCoefficients() && !(regressionCalculator.IsFitted))
                	NotifyChanges();
			}
		}
        #endregion

        #endregion

        #region Methods

        /// <summary>
        /// Gets the array of coeffficients of trendline equation.
        /// </summary>
        [LocalizedDescription("Gets the array of coeffficients of trendline equation.")]
        [Browsable(false)]
        public double[] GetCoefficients()
        {
            // Fits on demand, then returns the calculator's coefficient array.
            if (UseCoefficients())
            {
                if (!(regressionCalculator.IsFitted))
                    EnsureRegression();
                return regressionCalculator.Coefficients;
            }
            return null;
        }

        /// <summary>
        /// The custom object takes precedence, then the regression prediction. Constant lines
        /// ignore x, and the moving average interpolates. Any other type returns 0.
        /// </summary>
        public double GetY(double x)
        {
            if (customTrendLine != null)
                return customTrendLine.GetY(x);

            if (UseCoefficients())
            {
                if (!(regressionCalculator.IsFitted))
                    EnsureRegression();
                return regressionCalculator.Predict(x);
            }

            double y = 0;
            switch (TrendLineType)
            {
                case TrendLineTypeEnum.Maximum:
                    y = CalculateMaximum();
                    break;
                case TrendLineTypeEnum.Minimum:
                    y = CalculateMinimum();
                    break;
                case TrendLineTypeEnum.Average:
                    y = CalculateAverage();
                    break;
                case TrendLineTypeEnum.MovingAverage:
                    y = CalculateMovingAverage(x);
                    break;
            }
            return y;
        }

        #endregion

        #region Common methods

        /// <summary>
        /// Resets the shared constant value and the moving-average arrays so they are recomputed
        /// from current data.
        /// </summary>
        private void ClearCache()
        {
            if (!double.IsNaN(m_calculatedValue))
                m_calculatedValue = double.NaN;
            if (m_dataArrayX != null)
                m_dataArrayX = null;
            if (m_dataArrayY != null)
                m_dataArrayY = null;
        }

        /// <summary>
        /// The same copy-and-clean step CalculatePoints uses. It needs dataSeries and
        /// seriesDataArray to be resolved.
        /// </summary>
        private void GetDataArrays(out double[] x, out double[] y)
        {
            x = dataSeries.X.CopyDataOut(typeof(double)) as double[];
            y = seriesDataArray.CopyDataOut(typeof(double)) as double[];
            RemoveHoles(ref x, ref y);
        }

        /// <summary>
        /// Cached in the shared value. For the Y array it uses the series' cached maximum; other
        /// arrays scan the cleaned values. With no values left, the scan leaves double.MinValue.
        /// </summary>
        private double CalculateMaximum()
        {
            if (!double.IsNaN(m_calculatedValue))
                return m_calculatedValue;

            double max = 0;
            if (dataArray == DataArrayEnum.Y)    // optimization for Y array
                max = dataSeries.CachedMaxY;
            else
            {
                double[] x, y;
                GetDataArrays(out x, out y);
                max = double.MinValue;
                foreach (double d in y)
                    max = Math.Max(max, d);
            }

            m_calculatedValue = max;
            return max;
        }

        /// <summary>
        /// Mirrors CalculateMaximum. With no values left, the scan leaves double.MaxValue.
        /// </summary>
        private double CalculateMinimum()
        {
            if (!double.IsNaN(m_calculatedValue))
                return m_calculatedValue;

            double min = 0;
            if (dataArray == DataArrayEnum.Y)    // optimization for Y array
                min = dataSeries.CachedMinY;
            else
            {
                double[] x, y;
                GetDataArrays(out x, out y);
                min = double.MaxValue;
                foreach (double d in y)
                    min = Math.Min(min, d);
            }

            m_calculatedValue = min;
            return min;
        }

        /// <summary>
        /// Mean of the cleaned values of the selected array, stored in the shared cache.
        /// </summary>
        private double CalculateAverage()
        {
            if (!double.IsNaN(m_calculatedValue))
                return m_calculatedValue;

            double[] x, y;
            GetDataArrays(out x, out y);
            double sum = 0;
            foreach (double d in y)
                sum += d;
            sum /= y.Length;

            m_calculatedValue = sum;
            return sum;
        }

        /// <summary>
        /// Builds the averaged points with the same window as the plotted line. This one accepts
        /// exactly period points. It then interpolates linearly between neighbours. Example:
        /// averaged points (3,2) and (5,4) with x = 4 give 2 + 1*2/2 = 3. Below the first X or
        /// above the last it returns 0, and equal neighbouring X values return the later Y.
        /// </summary>
        private double CalculateMovingAverage(double x)
        {
            double retVal = 0;
            double[] xs = m_dataArrayX;
            double[] ys = m_dataArrayY;

            if (xs == null || ys == null)
            {
                double[] allX, allY;
                GetDataArrays(out allX, out allY);
                if (allX.Length >= period)
                {
                    Array.Sort(allX, allY);

                    int newLength = (allX.Length - period + 1);
                    xs = new double[newLength];
                    ys = new double[newLength];
                    for (int i = 0; i < newLength; i++)
                    {
                        double sx = allX[((i+period)-(1))];
                        double sy = allY[((i+period)-(1))];
                        for (int j = 1; j < period; j++)
                            sy += allY[((i+period)-(j)-(1))];

                        sy /= (double)period;
                        xs[i] = sx;
                        ys[i] = sy;
                    }
                }

            }
            if (xs == null || xs.Length == 0)
                return retVal;

            if (x < xs[0])
                return retVal;

            for (int i = 1; i < xs.Length; i++)
                if (x >= xs[i-1] && x <= xs[i])
                {
                    if (xs[i-1] == xs[i])
                    {
                        retVal = ys[i];
                        break;
                    }
                    retVal = ys[i-1] + (x - xs[i-1])*(ys[i]-ys[i-1])/(xs[i]-xs[i-1]);
                    break;
                }

            return retVal;
        }

        /// <summary>
        /// Shows the built label when a template exists; otherwise it uses the base text.
        /// </summary>
        public override string ToString()
        {
            if (text != null && text.Length > 0)
                return BuildLabel();
            return base.ToString();
        }

        #endregion

        #region Calculations for regression
        /// <summary>
        /// Fits only when no current fit exists.
        /// </summary>
        internal bool EnsureRegression()
        {
            return ComputeRegression(false);
        }

        /// <summary>
        /// Copies and cleans the data, then sets the model type and order. With recalcAlways it
        /// refits even over a current fit, which fills a new statistics object. Returns false on
        /// empty data without touching the calculator; otherwise it returns whether a fit now
        /// exists.
        /// </summary>
        internal bool ComputeRegression(bool recalcAlways)
        {
            double[] x = (double[])dataSeries.X.CopyDataOut(typeof(double));
            double[] y = (double[])seriesDataArray.CopyDataOut(typeof(double));
            if (x == null || y == null || x.Length == 0 || y.Length == 0)
                return false;

            RemoveHoles(ref x, ref y);

            regressionCalculator.RegressionType = (Regression.RegressionType2)trendLineType;
            regressionCalculator.Order = numTerms;

            if (!(regressionCalculator.IsFitted) || recalcAlways)
                regressionCalculator.Fit(x, y, m_rs);

            return regressionCalculator.IsFitted;
        }
        #endregion
    }
}
