using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Class that represents a dynamic function plot Y = f(x).
	/// </summary>
	public class YFunction : FunctionBase, ICloneable
	{
		object ICloneable.Clone()
		{
            // Recompile runs after the language and code type have been copied, so the clone's
            // compiled function matches its own settings. The earlier CreateFunction call uses the
            // defaults of a new instance.
            YFunction clone = new YFunction(_byProxy);
            clone.autoMax = autoMax;
            clone.autoMin = autoMin;
            clone.storedMax = storedMax;
            clone.storedMin = storedMin;
            clone.codeText = codeText;
            clone.compiledFunction = CreateFunction(codeText, "x", "");
            clone.m_codeLang = m_codeLang;
            clone.m_codeType = m_codeType;
            clone.m_legendEntry = m_legendEntry;
			// ChartLineStyle implements ICloneable
			if (m_lstyle != null)
			{
                // The line style is cloned and re-attached to the clone, so style changes on one
                // function do not notify the other.
                clone.m_lstyle = (ChartLineStyle)((ICloneable)m_lstyle).Clone();
                clone.m_lstyle.SetParent(clone); ;
                clone.m_lstyle._isDefault = true;
			}
            clone.m_method = m_method;
            clone.m_npoints = m_npoints;
            clone.m_overData = m_overData;
            clone.m_text = m_text;
            clone.m_visible = m_visible;
            clone._byProxy = _byProxy;
            clone.Recompile();
            return clone;
		}

        string codeText = "";

		/// <summary>
		/// Initializes a new instance of the YFunction class.
		/// </summary>
		public YFunction()
		{
		}
		/// <summary>
		/// [For internal uses.]
		/// </summary>
		/// <param name="Disposable">If set to true then FunctionJavascriptEngine 
		/// will try to connect to the Interpreter in the Proxy-server process</param>
		public YFunction(bool Disposable) :base(Disposable)
		{
		}

		#region YFunction-specific public properties

		/// <summary>
		/// Gets or sets whether the maximum X value is calculated automatically.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the maximum X value is calculated automatically.")]
        [LocalizedCategory("Plot")]
		[DefaultValue(true)]
        [RefreshProperties(RefreshProperties.All)]
        public bool AutoMax
        {
            get
            {
                return autoMax;
            }
            set
            { 
                if (value != autoMax)
                {
                    // Before automatic mode is switched off, the currently resolved value is
                    // copied in, so the range stays where it is on screen instead of jumping to a
                    // stale storedMax.
                    if (!value)
                        storedMax = Max;
                    autoMax = value;
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets whether the minimum X value is calculated automatically.
        /// </summary>
        [LocalizedDescription("Gets or sets whether the minimum X value is calculated automatically.")]
        [LocalizedCategory("Plot")]
        [DefaultValue(true)]
        [RefreshProperties(RefreshProperties.All)]
        public bool AutoMin
        {
            get
            {
                return autoMin;
            }
            set
            {
                if (value != autoMin)
                {
                    // Before automatic mode is switched off, the currently resolved Min is
                    // captured, for the same reason as AutoMax.
                    if (!value)
                        storedMin = Min;
                    autoMin = value;
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets the function code.
        /// </summary>
        /// <remarks>
        /// If the string is not empty during its assigning new Function is created, dynamically 
        /// compiled and its previous value is discarded. Has no meaning if the object has been 
        /// constructed with a user-defined function.
        /// </remarks>
        [Browsable(false),
        LocalizedDescription("Gets or sets the function code.")]
        public string CodeText
        {
            get
            {
                return codeText;
            }
            set
            {
                if (value != codeText)
                {
                    codeText = value;
                    // Assigning an empty string leaves compiledFunction null, which makes
                    // CodeValid false.
                    compiledFunction = CreateFunction(codeText, "x", "");
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets the multi-line presentation of the function code.
        /// </summary>
        [LocalizedDescription("Gets or sets the multi-line presentation of the function code."),
        LocalizedCategory("Code"),
        RefreshProperties(RefreshProperties.All),
        TypeConverter(typeof(TypeConverter)),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        EditorBrowsable(EditorBrowsableState.Never)]
        public string[] CodeLines
        {
            get
            {
                return TextToLines(CodeText);
            }
            set
            {
                // Lines are joined with "\n". TextToLines drops one trailing empty line, so a
                // round trip of { "a", "" } gives { "a" }.
                CodeText = LinesToText(value);
            }
        }
        /// <summary>
        /// Gets or sets a user-defined custom function object.
        /// </summary>
        [Browsable(false),
        LocalizedDescription("Gets or sets a user-defined custom function object."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ISimpleFunction CustomFunction
        {
            get
            {
                return customFunction;
            }
            set
            {
                // The value is assigned and change notification runs even when the object is
                // unchanged. When set, it takes precedence over compiled code in CalcFunction.
                customFunction = value;
                NotifyChanges();
            }
        }
        /// <summary>
        /// Gets or sets the maximum X value of the plotted function.
        /// </summary>
        /// <remarks>
        /// When the chart is about to display itself, it calculates minimum and maximum values of all 
        /// calculatable data on all axes. Later these values are taken into account at calculating scales, 
        /// which are shown on the axes if the ChartArea.AxisY.AutoMin or ChartArea.AxisY.AutoMax property 
        /// is set to true. Min and Max properties also work when the AutoMin or AutoMax property is set to true 
        /// and they contribute to the result if value set through these properties is greater then the 
        /// calculated minimum or less then the calculated maximum.</remarks>
        [LocalizedDescription("Gets or sets the maximum X value of the plotted function."),
        LocalizedCategory("Plot"),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        RefreshProperties(RefreshProperties.All)]
        public double MaxX
        {
            get
            {
                return Max;
            }
            set
            {
                Max = value;
            }
        }
        /// <summary>
        /// Gets or sets the minimum X value of the plotted function.
        /// </summary>
        /// <remarks>
        /// When the chart is about to display itself, it calculates minimum and maximum values of all 
        /// calculatable data on all axes. Later these values are taken into account at calculating scales, 
        /// which are shown on the axes if the ChartArea.AxisY.AutoMin or ChartArea.AxisY.AutoMax property 
        /// is set to true. Min and Max properties also work when the AutoMin or AutoMax property is set to true 
        /// and they contribute to the result if value set through these properties is greater then the 
        /// calculated minimum or less then the calculated maximum.</remarks>
        [LocalizedDescription("Gets or sets the minimum X value of the plotted function."),
        LocalizedCategory("Plot"),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        RefreshProperties(RefreshProperties.All)]
        public double MinX
        {
            get
            {
                return Min;
            }
            set
            {
                Min = value;
            }
        }
        #endregion

		#region Range overrides

		/// <summary>
		/// Gets or sets the maximum X value of the function.
		/// </summary>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public override double Max
		{
			get
			{
                // While the maximum is automatic, the value comes from the chart's X axis and
                // storedMax is ignored. Without a chart, storedMax is returned.
                if (autoMax && Chart != null)
                    return Chart.ChartObject.AxisX.Maximum;
                return storedMax;
            }
			set
			{
                // Setting a value always turns autoMax off, even when it equals storedMax. That is
                // why the autoMax test also admits an unchanged value.
                if (value != storedMax || autoMax)
                {
                    double oldRange = 0;
                    // Moving Max below the current Min slides Min down to keep the previous width.
                    // For example, with Min 0 and Max 10, setting Max to -5 makes Min -15. Both
                    // ends then become fixed.
                    if (value < Min)
                        oldRange = Max - Min;
                    storedMax = value;
                    autoMax = false;
                    if (oldRange > 0)
                    {
                        storedMin = storedMax - oldRange;
                        autoMin = false;
                    }
                    NotifyChanges();
                }
			}
		}
		/// <summary>
		/// Determines whether the Max property is serialized by the designer.
		/// </summary>
		/// <returns>True if the maximum is set explicitly.</returns>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeMax()
		{
            return !autoMax;
		}

		/// <summary>
		/// Gets or sets the minimum X value of the function.
		/// </summary>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public override double Min
		{
			get
			{
                if (autoMin && Chart != null)
                    return Chart.ChartObject.AxisX.Minimum;
                return storedMin;
            }
			set
			{
                if (value != storedMin || autoMin)
                {
                    double oldRange = 0;
                    // This is the same rule as for Max, mirrored. For example, with Min 0 and Max
                    // 10, setting Min to 20 makes Max 30 and fixes both ends.
                    if (value > Max)
                        oldRange = Max - Min;
                    storedMin = value;
                    autoMin = false;
                    if (oldRange > 0)
                    {
                        storedMax = storedMin + oldRange;
                        autoMax = false;
                    }
                    NotifyChanges();
                }
			}
		}
		/// <summary>
		/// Determines whether the Min property is serialized by the designer.
		/// </summary>
		/// <returns>True if the minimum is set explicitly.</returns>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeMin()
		{
            return !autoMin;
		}

		#endregion


		/// <summary>
		/// Gets the y-coordinate of the function for the given x-coordinate.
		/// </summary>
		/// <param name="x">The point for the independent variable.</param>
		/// <returns>The value for the function at the given coordinate.</returns>
		public double GetY(double x)
		{
            // Evaluation order is the custom object, then compiled code, then the CalculateY
            // handler, which may override the result.
            return CalcFunction(x, customFunction, compiledFunction, CalculateY);
		}
		/// <summary>
		/// Gets the array of function values for the array of points that 
		/// represent independent variables.
		/// </summary>
		/// <param name="x">Array of points for independent variables.</param>
		/// <returns>Array of function function values corresponding to the given X values.</returns>
		public double[] GetYValues(double[] x)
		{
            return CalcFunction(x, customFunction, compiledFunction, CalculateY);
		}
		/// <summary>
		/// Calculate event handler.
		/// </summary>
		public event CalculateFunctionEventHandler CalculateY;


		private static int mhoriz = 3; // smallest horizontal curve portion
		private static int mnMax = 20;

		#region FunctionBase overrides

		protected override PointF[] GetPoints(bool screen)
		{
			// no function found
            if (!CodeValid && CodeText.Length > 0)
                return null;
            // With no valid code, no custom object and no CalculateY handler, there is nothing to
            // evaluate.
            if (!CodeValid && customFunction == null && CalculateY == null)
				return null;
			// Get the function to evaluate.
            double ddatamaxx = autoMax ? Chart.ChartArea.AxisX.Max : storedMax;
            double ddataminx = autoMin ? Chart.ChartArea.AxisX.Min : storedMin;
			// An inverted fixed range is repaired by switching the fixed ends back to automatic.
			// This change persists in autoMin/autoMax, not just for this pass.
			if (ddataminx > ddatamaxx)
			{
                if (!autoMax)
				{
                    autoMax = true;
                    ddatamaxx = Chart.ChartArea.AxisX.Max;
				}
                if (!autoMin)
				{
                    autoMin = true;
                    ddataminx = Chart.ChartArea.AxisX.Min;
				}
			}
			int nPtsHoriz = GetPointCount(mhoriz, mnMax);
			// For example, an axis from 0 to 10 with 200 points gives dinc = 10 / 199 ≈ 0.05025.
			// Equal ends give 0 and return null. PlotNumPoints is at least 2, so the divisor is
			// never 0.
			double dinc = (ddatamaxx - ddataminx) / (double)(nPtsHoriz - 1); 
			if (dinc <= 0.0)
				return null;
			PointF[] points = new PointF[nPtsHoriz];
			// Get a double array for the x values and a double array for the y values
			double[] dblx = new double[nPtsHoriz];
			dblx[0] = ddataminx;
			// The X values are built by repeated addition, so the last one can differ slightly
			// from ddatamaxx through rounding.
			for (int i = 1; i < nPtsHoriz; i++)
				dblx[i] = dblx[i - 1] + dinc;
			// All X values are evaluated in one batch. This lets the compiled evaluator do the
			// work in a single call instead of once per point.
			double[] dbly =  GetYValues(dblx);
			for (int i = 0; i < nPtsHoriz; i++)
			{
				double dx = dblx[i];
				double dy = dbly [i];
				int codey = 0;
				if (i != 0)
					codey = CheckDiscontinuity(dblx[i - 1], dbly[i - 1], dx, dy);
				// A result of -1 blanks the previous point even though it was already stored. So i
				// - 1 is valid here only because CheckDiscontinuity is never called for i = 0.
				if (codey == -1)
				{
					points[i - 1].X = float.NaN;
					points[i - 1].Y = float.NaN;
				}
				if (IsHoleAt(dx) || IsHoleAt(dy) || codey == 1)
				{
					points[i].X = float.NaN;
					points[i].Y = float.NaN;
					continue;
				}
                if (screen)
                {
                    points[i] = ConvertPoint(dx, dy);
                }
                else
                {
                    points[i].X = (float)dx;
                    points[i].Y = (float)dy;
                }
			}
			return points;
		}
        /// <summary>
        /// This mirrors GetPoints but works in data units on DataPoint. Broken points get NaN in
        /// both h and i so that ExtendBounds skips them. Keep the two methods in step.
        /// </summary>
        internal override DataPoint[] GetDataPoints(bool forScreen)
        {
            // no function found
            if (!CodeValid && CodeText.Length > 0)
                return null;
            if (!CodeValid && customFunction == null && CalculateY == null)
                return null;
            // Get the function to evaluate.
            double ddatamaxx = autoMax ? Chart.ChartArea.AxisX.Max : storedMax;
            double ddataminx = autoMin ? Chart.ChartArea.AxisX.Min : storedMin;
            if (ddataminx > ddatamaxx)
            {
                if (!autoMax)
                {
                    autoMax = true;
                    ddatamaxx = Chart.ChartArea.AxisX.Max;
                }
                if (!autoMin)
                {
                    autoMin = true;
                    ddataminx = Chart.ChartArea.AxisX.Min;
                }
            }
            int nPtsHoriz = GetPointCount(mhoriz, mnMax);
            double dinc = (ddatamaxx - ddataminx) / (double)(nPtsHoriz - 1);
            if (dinc <= 0.0)
                return null;
            DataPoint[] points = new DataPoint[nPtsHoriz];
            // Get a double array for the x values and a double array for the y values
            double[] dblx = new double[nPtsHoriz];
            dblx[0] = ddataminx;
            for (int i = 1; i < nPtsHoriz; i++)
                dblx[i] = dblx[i - 1] + dinc;
            double[] dbly = GetYValues(dblx);
            for (int i = 0; i < nPtsHoriz; i++)
            {
                double dx = dblx[i];
                double dy = dbly[i];
                int codey = 0;
                if (i != 0)
                    codey = CheckDiscontinuity(dblx[i - 1], dbly[i - 1], dx, dy);
                if (codey == -1)
                {
                    points[i - 1].X = double.NaN;
                    points[i - 1].Y = double.NaN;
                }
                if (IsHoleAt(dx) || IsHoleAt(dy) || codey == 1)
                {
                    points[i].X = double.NaN;
                    points[i].Y = double.NaN;
                }
                else
                {
                    points[i].X = dx;
                    points[i].Y = dy;
                }
            }
            return points;
        }
		/// <summary>
		/// Utilize FunctionJavascriptEngine's function to recompile the function.
		/// </summary>
		protected internal override void Recompile()
		{
            compiledFunction = CreateFunction(codeText, "x", "");
		}
		#endregion

		// Returns 0 if the segment from (x0, y0) to (x1, y1) is continuous.
		// Returns -1 / 1 if the start / end point should be treated as undefined
		// because the function jumps across zero between them.
		private int CheckDiscontinuity(double x0, double y0, double x1, double y1)
		{
			// in the undefined points break
			if (IsHoleAt(x0) || IsHoleAt(y0))
				return 0;
			// A discontinuity is only suspected when the sign strictly flips between neighbouring
			// samples; touching zero at either end is never treated as a jump. The loop then
			// bisects the interval. It stops as soon as one midpoint narrows the gap, and it gives
			// up after seven midpoints (it reaches 6).
			if (y0 > 0 && y1 < 0 || y0 < 0 && y1 > 0)
			{
				double initialGap = Math.Abs(y1 - y0);
				double low = x0;
				double high = x1;
				int it = 0;
				do
				{
					// For example, take y0 = 2 and y1 = -2, so initialGap is 4. A midpoint value
					// of 0.5 has the sign of y0 and gives a gap of |-2 - 0.5| = 2.5, which is less
					// than 4, so this is an ordinary zero crossing. A pole such as 1/x keeps
					// giving midpoint values of growing size, so the gap never shrinks and the
					// loop ends with a jump verdict.
					double mid = 0.5 * (high + low);
					double midValue = GetY(mid);
					// A hole at the midpoint, or running out of iterations, means a real jump. The
					// side chosen follows the literal test below: -1 blanks the earlier sample and
					// 1 blanks the later one.
					if (IsHoleAt(midValue) || it > 5)
					{
						if (midValue - y0 < y1 - midValue)
							return -1;
						else
							return 1;
					}
					double gap = 0.0;
					// A midpoint value of exactly 0 matches neither sign, so gap stays 0, which is
					// below initialGap. The segment is then accepted as continuous.
					if (Math.Sign(midValue) == Math.Sign(y0))
					{
						gap = Math.Abs(y1 - midValue);
						low = mid;
					}
					if (Math.Sign(midValue) == Math.Sign(y1))
					{
						gap = Math.Abs(midValue - y0);
						high = mid;
					}
					if (gap < initialGap)
						break;
					it++;
				}
				while (true);
			}
			return 0;
		}




	}
}
