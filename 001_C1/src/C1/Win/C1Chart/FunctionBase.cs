using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

namespace C1.Win.C1Chart
{
    /// <summary>
    /// Represents a base for function plot objects.
    /// </summary>
    public abstract class FunctionBase : IDisposable, iNotifyChanges, ChartElement
    {
        internal bool autoMax = true; // enable automatic calculation of function Max property 
        internal bool autoMin = true; // enable automatic calculation of function Min property 

        // вычислительная часть функции
        static FunctionCompiler localCompiler = null; // local compiler instance
        FunctionCompilerProxy proxyCompiler = null; // proxy compiler instance
        ArrayList errors = null; // list of compiler errors

        protected bool _byProxy = true;

        // внешний вид функции
        protected int m_npoints = 200; // default number of points used in
        // plotting function
        protected ChartLineStyle m_lstyle = new ChartLineStyle(); // line style of function plot
        protected bool m_legendEntry = true; // legend entry enable
        protected bool m_visible = true; // function visibility
        internal double storedMin; // local copy of function Min
        internal double storedMax; // local copy of function Max
        internal bool dirtyFlag = false;
        protected string m_text = ""; // label of function
        protected bool m_overData = true; // overdata property
        protected FunctionCodeTypeEnum m_codeType;
        protected FunctionCodeLanguageEnum m_codeLang;
        protected PlotLinesMethodEnum m_method;
        System.Drawing.Pen pen = null;
        FunctionsCollection functionsCollection = null;

        internal int GetPointCount(int minSegment, int maxIterations)
        {
            // The minSegment and maxIterations arguments do not affect the result; the count is
            // always PlotNumPoints.
            return m_npoints;
        }


        internal FunctionBase()
        {
            m_lstyle.Color = SystemColors.ControlText;
            m_lstyle.SetParent(this);
            m_lstyle._isDefault = true;
        }

        internal FunctionBase(bool byProxy)
        {
            _byProxy = byProxy;
            m_lstyle.Color = SystemColors.ControlText;
            m_lstyle.SetParent(this);
            m_lstyle._isDefault = true;
        }

        /// <summary>
        /// Gets or sets the parent collection that contains the function.
        /// </summary>
        internal FunctionsCollection Functions
        {
            get { return functionsCollection; }
            set { functionsCollection = value; }
        }

        /// <summary>
        /// Gets the parent chart control.
        /// </summary>
        internal C1Chart Chart
        {
            get
            {
                // There is no chart until the function is added to a collection. Until then
                // NotifyChanges does nothing.
                if (functionsCollection != null)
                    return functionsCollection.Data.ChartControl;
                return null;
            }
        }

        /// <summary>
        /// Checks to see whether a given Y-value is defined (non-discontinous) for this function.
        /// </summary>
        /// <param name="val">The value to test.</param>
        /// <returns>True if the value is undefined, (discontinous) false otherwise.</returns>
        internal bool IsHoleAt(double val)
        {
            // Without a collection or its data, no value is treated as a hole.
            if (functionsCollection != null && functionsCollection.Data != null)
                return functionsCollection.Data.IsHole(val);
            return false;
        }

        /// <summary>
        /// Converts a point in chart system to screen.
        /// </summary>
        /// <param name="x">The X-coordinate chart point.</param>
        /// <param name="y">The Y-coordinate chart point.</param>
        /// <returns>The screen point corresponding to the given chart point.</returns>
        protected PointF ConvertPoint(double x, double y)
        {
            PointF p = PointF.Empty;
            if (functionsCollection.Data.Group.Mapper is CoordinateMapper)
            {
                CoordinateMapper cmap = (CoordinateMapper)functionsCollection.Data.Group.Mapper;
                p = cmap.ToScreenPointF(x, y);
                // When the scale's df flag is set, a non-positive coordinate has no screen
                // position. It is marked NaN so that Draw breaks the line there.
                if (cmap.XScale.LogScale && x <= 0)
                    p.X = float.NaN;
                if (cmap.YScale.LogScale && y <= 0)
                    p.Y = float.NaN;
            }
            else
            {
                // The fallback mapping yields whole pixels, so sub-pixel positions are lost on
                // this path.
                int X = 0;
                int Y = 0;
                functionsCollection.Data.Group.DataCoordToCoord(x, y, ref X, ref Y);
                p.X = X;
                p.Y = Y;
            }
            return p;
        }

        /// <summary>
        /// Creates a function dynamic with given code or returns error
        /// (list of compiler errors).
        /// </summary>
        /// <param name="lang">Language to compile to.</param>
        /// <param name="type">Code type to use.</param>
        /// <param name="code">User function code to compile.</param>
        /// <param name="parName">Name of function parameter in user code.
        /// (Has no meaning in case of function object.)</param>
        /// <param name="errorList">Returned error message(s).</param>
        /// <param name="prefix">Prefix to found errors.</param>
        /// <param name="loose">Whether compilation runs in a relaxed mode.</param>
        /// <returns>The Compiled object.</returns>
        internal object CompileFunction(FunctionCodeLanguageEnum lang, FunctionCodeTypeEnum type, string code, string parName, ArrayList errorList, string prefix, bool loose)
        {
            // The compiler in a separate proxy is used only when _byProxy is set and baseChart.IsPartiallyTrusted()
            // is false. Otherwise one shared static compiler is created on first use and reused by
            // every function.
            if (_byProxy && !C1.Win.C1ChartBase.baseChart.IsPartiallyTrusted())
            {
                return proxyCompiler.CompileInProxy(lang, type, code, parName, errorList, prefix, loose);
            }
            else
            {
                if (localCompiler == null)
                    localCompiler = new FunctionCompiler();
                return localCompiler.CompileFunction(lang, type, code, parName, errorList, prefix, loose);
            }
        }

        /// <summary>
        /// Gets error lines associated with function. 
        /// </summary>
        protected ArrayList ErrorList
        {
            get
            {
                if (errors == null)
                    errors = new ArrayList();
                return errors;
            }
        }

        #region Public Properties (others then in YFunction & XFunction)
 
        /// <summary>
        /// Gets or sets the maximum value of function.
        /// </summary>
        /// <remarks>For YFunction maximum x-value; for XFunction - maximum y-value.</remarks>
        [Browsable(false),
        EditorBrowsable(EditorBrowsableState.Never)]
        // this property is hidden for simplicity
        public virtual double Max
        {
            get
            {
                return storedMax;
            }
            set
            {
                if (value != storedMax)
                {
                    storedMax = value;
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// Gets or sets the minimum value of function.
        /// </summary>
        /// <remarks>For YFunction minimum x-value; for XFunction - minimum y-value.</remarks>
        [Browsable(false),
        EditorBrowsable(EditorBrowsableState.Never)]
        // this property is hidden for simplicity
        public virtual double Min
        {
            get
            {
                return storedMin;
            }
            set
            {
                if (value != storedMin)
                {
                    storedMin = value;
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// Gets whether the function compiles correctly.
        /// </summary>
        [LocalizedDescription("Gets whether the function compiles correctly."),
        LocalizedCategory("Code"),
        ]
        public virtual bool CodeValid
        {
            get
            {
                // A custom object or event handler can still plot when this is false.
                return compiledFunction != null;
            }
        }

        /// <summary>
        /// Gets the string descriptions of any compiler errors.
        /// </summary>
        [LocalizedDescription("Gets the string descriptions of any compiler errors."),
        LocalizedCategory("Code")
        ]
        public string[] CodeErrors
        {
            get
            {
                // This returns null, not an empty array, when there are no errors.
                if (errors != null && errors.Count > 0)
                {
                    string[] errs = new string[errors.Count];
                    errors.CopyTo(errs);
                    return errs;
                }
                else
                    return null;
            }
        }
        /// <summary>
        /// Gets or sets whether the code will be compiled as formula, a method or as full compile unit.
        /// </summary>
        /// <remarks>
        /// Formula defines right part of X to Y relationship (i.e. "x*x*sin(x)"), method defines function body 
        /// (i.e. "{return x*x*sin(x);}"), compile unit allows to define the function as class member
        /// (i.e. "public double f(double x) {return x*x*sin(x);}").
        /// </remarks>
        [LocalizedDescription("Gets or sets whether the code will be compiled as formula, a method or as full compile unit.")]
        [LocalizedCategory("Code")]
        [DefaultValue(FunctionCodeTypeEnum.Formula)]
        [RefreshProperties(RefreshProperties.All)]
        public FunctionCodeTypeEnum CodeType
        {
            get
            {
                return m_codeType;
            }
            set
            {
                if (value != m_codeType)
                {
                    m_codeType = value;
                    Recompile();
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets the programming language used for compiling (C# or VB).
        /// </summary>
        [LocalizedDescription("Gets or sets the programming language used for compiling (C# or VB).")]
        [LocalizedCategory("Code")]
        [DefaultValue(FunctionCodeLanguageEnum.CSharp)]
        [RefreshProperties(RefreshProperties.All)]
        public FunctionCodeLanguageEnum CodeLanguage
        {
            get
            {
                return m_codeLang;
            }
            set
            {
                if (value != m_codeLang)
                {
                    m_codeLang = value;
                    Recompile();
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets the line style used for plotting the function.
        /// </summary>
        [LocalizedDescription("Gets or sets the line style used for plotting the function.")]
        [LocalizedCategory("Plot")]
        public ChartLineStyle LineStyle
        {
            get { return m_lstyle; }
            set
            {
                if (m_lstyle != value)
                {
                    m_lstyle = value;
                    if (m_lstyle != null)
                    {
                        m_lstyle.SetParent(this);
                        m_lstyle._isDefault = true;
                    }
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets the method used for plotting the function.
        /// </summary>
        [LocalizedDescription("Gets or sets the method used for plotting the function.")]
        [LocalizedCategory("Plot")]
        [DefaultValue(PlotLinesMethodEnum.Lines)]
        public PlotLinesMethodEnum PlotLinesMethod
        {
            get
            {
                return m_method;
            }
            set
            {
                if (value != m_method)
                {
                    m_method = value;
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets the number of points used when plotting the function.
        /// </summary>
        [LocalizedDescription("Gets or sets the number of points used when plotting the function.")]
        [LocalizedCategory("Plot")]
        [DefaultValue(200)]
        public int PlotNumPoints
        {
            get
            {
                return m_npoints;
            }
            set
            {
                // Values outside 2 to 10000 are ignored without an error. The lower limit keeps
                // the step divisor in GetPoints above zero.
                if (m_npoints != value && value >= 2 && value <= 10000)
                {
                    m_npoints = value;
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets whether the function plot is visible.
        /// </summary>
        [LocalizedDescription("Gets or sets whether the function plot is visible.")]
        [LocalizedCategory("Plot")]
        [DefaultValue(true)]
        public bool Visible
        {
            get
            {
                return m_visible;
            }
            set
            {
                if (m_visible != value)
                {
                    m_visible = value;
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets whether the function will be shown in legend.
        /// </summary>
        [LocalizedDescription("Gets or sets whether the function will be shown in legend.")]
        [DefaultValue(true)]
        public bool LegendEntry
        {
            get
            {
                return m_legendEntry;
            }
            set
            {
                if (m_legendEntry != value)
                {
                    m_legendEntry = value;
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets the label of the function.
        /// </summary>
        [LocalizedDescription("Gets or sets the label of the function.")]
        public string Label
        {
            get
            {
                return m_text;
            }
            set
            {
                if (m_text != value)
                {
                    m_text = value;
                    NotifyChanges();
                }
            }
        }
        /// <summary>
        /// Gets or sets whether the function is plotted over or behind data series plots.
        /// </summary>
        [LocalizedDescription("Gets or sets whether the function is plotted over or behind data series plots.")]
        [LocalizedCategory("Plot")]
        [DefaultValue(true)]
        public bool PlotOverData
        {
            get
            {
                return m_overData;
            }
            set
            {
                if (value != m_overData)
                {
                    m_overData = value;
                    NotifyChanges();
                }
            }
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Frees allocated resources.
        /// </summary>
        public void Dispose()
        {
            if (pen != null)
            {
                pen.Dispose();
                pen = null;
            }
            if (proxyCompiler != null)
            {
                FunctionCompilerProxy compilerProxy = proxyCompiler;
                // The field is cleared before Dispose is called, so a second Dispose, or a
                // re-entrant one, finds null and does not dispose the proxy twice.
                proxyCompiler = null;
                compilerProxy.Dispose();
            }
        }
        #endregion

        /// <summary>
        /// Notifies the chart object that function changes status.
        /// </summary>
        [Browsable(false),
        EditorBrowsable(EditorBrowsableState.Never)]
        public void NotifyChanges()
        {
            if (Chart != null)
            {
                // The flag is set before Invalidate so that the next paint recalculates function
                // data.
                Chart.IsLayoutChanged = true;
                Chart.Invalidate();
            }  
        }

        // Return the string representation of the object.
        /// <summary>
        /// Returns a <see cref="String"/> that represents the current <see cref="Object"/>.
        /// </summary>
        /// <returns>The string representation of the function.</returns>
        public override string ToString()
        {
            // An empty label falls back to the type name.
            if (m_text != null && m_text.Length > 0)
                return m_text;
            return base.ToString();
        }

        bool IsValidPoint(PointF point)
        {
            if (float.IsNaN(point.X) || float.IsNaN(point.Y) || 
                float.IsInfinity(point.X) || float.IsInfinity(point.Y))
                return false;
            return true;
        }

        bool IsFarFromCenter(PointF point, Point center, float maxDx, float maxDy)
        {
            if (Math.Abs(point.X - center.X) > maxDx || Math.Abs(point.Y - center.Y) > maxDy)
                return true;
            return false; 
        }

        void DrawSegments(Graphics g, PointF[] points)
        {
            for (int i = 0; i < points.Length - 1; i++)
            {
                g.DrawLine(pen, points[i], points[i + 1]);
            }
        }

        void DrawPolyline(Graphics g, PointF[] pts, Rectangle clip, bool needsClipping)
        {
            if (needsClipping)
            {
                // Clipping can split one run into several pieces, and each piece is drawn
                // separately. A null result falls through without drawing anything.
                Array pieces = ChartMath.ClipPolyline(clip, pts);
                if (pieces != null)
                {
                    for (int i = 0; i < pieces.Length; i++)
                    {
                        PointF[] points = (PointF[])pieces.GetValue(i);
                        if (m_method == PlotLinesMethodEnum.Splines)
                        {
                            // A one-pixel solid pen is drawn as straight segments even in Splines
                            // mode. Other pens draw a curve through the points.
                            if (pen.Width == 1 && pen.DashStyle == DashStyle.Solid)
                                DrawSegments(g, points);
                            else
                                g.DrawCurve(pen, points);
                        }
                        else
                            g.DrawLines(pen, points);
                    }
                    return;
                }
            }
            else
            {
                if (m_method == PlotLinesMethodEnum.Lines)
                {
                    // In Lines mode, a one-pixel solid pen is drawn one segment at a time. Any
                    // other method than Lines draws a cardinal curve.
                    if (pen.Width == 1 && pen.DashStyle == DashStyle.Solid)
                        DrawSegments(g, pts);
                    else
                        g.DrawLines(pen, pts);
                }
                else
                    g.DrawCurve(pen, pts);
            }
        }

        /// <summary>
        /// Function rendering.
        /// </summary>
        /// <param name="g">The Graphics context.</param>
        internal void Draw(Graphics g)
        {
            if (functionsCollection == null)
                return;
            PointF[] screenPoints = GetPoints(true);
            if (screenPoints == null)
                return;
            if (LineStyle.Pattern != LinePatternEnum.None)
            {
                if (pen == null)
                {
                    pen = new Pen(LineStyle.Color, LineStyle.Thickness);
                    pen.DashStyle = (DashStyle)LineStyle.Pattern;
                    pen.LineJoin = LineJoin.Round;
                }
                else
                {
                    pen.Color = LineStyle.Color;
                    pen.Width = LineStyle.Thickness;
                }
                // The dash pattern is reapplied on every draw because a reused pen would otherwise
                // keep an old pattern.
                pen.DashStyle = (DashStyle)LineStyle.Pattern;
                ArrayList arl = new ArrayList(screenPoints.Length);
                // Each run of valid points between NaN breaks is drawn as its own polyline.
                // Clipping is switched on for a run only if one of its points lies more than 100
                // plot widths or heights from the plot centre. For example, a 400-pixel-wide plot
                // gives maxDx = 40000.
                Rectangle ezCenter = functionsCollection.Data.ChartControl.ChartObject.PlotArea.Bounds;
                float maxDx = top * ezCenter.Width;
                float maxDy = top * ezCenter.Height;
                Point ezCenterPoint = new Point(ezCenter.X + ezCenter.Width / 2, ezCenter.Y + ezCenter.Height / 2);
                bool aExt = false;
                for (int i = 0; i < screenPoints.Length; i++)
                {
                    if (!IsValidPoint(screenPoints[i]))
                    {
                        // A run of a single point has no segment and is discarded.
                        if (arl.Count > 1)
                        {
                            PointF[] array = new PointF[arl.Count];
                            arl.CopyTo(array);
                            DrawPolyline(g, array, ezCenter, aExt);
                        }
                        arl.Clear();
                        aExt = false;
                        continue;
                    }
                    if (!aExt)
                    {
                        // Once a point in the current run is far from the centre, aExt stays true
                        // until the next break, so the whole run is clipped.
                        aExt = IsFarFromCenter(screenPoints[i], ezCenterPoint, maxDx, maxDy);
                    }
                    arl.Add(screenPoints[i]);
                }
                // The trailing run replaces screenPoints only when breaks occurred. When every
                // point is valid, the counts match and the original array is drawn as is.
                if (arl.Count > 1 && arl.Count != screenPoints.Length)
                {
                    PointF[] array2 = new PointF[arl.Count];
                    arl.CopyTo(array2);
                    screenPoints = array2;
                }
                if (arl.Count > 1)
                {
                    DrawPolyline(g, screenPoints, ezCenter, aExt);
                }
            }
        }

        /// <summary>
        /// Creates a function object with given code or returns errors.
        /// </summary>
        /// <param name="code">User function code to compile.</param>
        /// <param name="parName">Name of function parameter in user code.</param>
        /// <param name="prefix">Prefix to found errors.</param>
        /// <returns>The Compiled object.</returns>
        protected object CreateFunction(string code, string parName, string prefix)
        {
            object ret = null;
            // remove old errors of the given lang
            if (prefix.Length > 0)
            {
                string[] lines = new string[ErrorList.Count];
                ErrorList.CopyTo(lines);
                ErrorList.Clear();
                for (int i = 0; i < lines.Length; i++)
                {
                    if (!lines[i].StartsWith(prefix))
                        ErrorList.Add(lines[i]);
                }
            }
            else
                ErrorList.Clear();

            // Null or empty code is not compiled and yields null.
            if (code != null && code.Length > 0)
            {
                // Relaxed compilation is requested only when the function belongs to a chart and
                // either of the flags af or u is set on it.
                bool loose = (Chart != null && (Chart.LooksLikeInDesigner || Chart.m_isWeb));
                ret = CompileFunction(m_codeLang, m_codeType, code, parName, ErrorList, prefix, loose);
            }

            return ret;
        }

        /// <summary>
        /// Converts an array of strings to multi-line text.
        /// </summary>
        /// <param name="ss">Text lines to convert.</param>
        /// <returns>The string of separated text lines by "\n".</returns>
        protected string LinesToText(string[] ss)
        {
            if (ss == null || ss.Length == 0)
                return "";

            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < ss.Length; i++)
            {
                sb.Append(ss[i]);
                if (i != ss.Length - 1)
                    sb.Append("\n");
            }
            return sb.ToString();  
        }

        /// <summary>
        /// Converts multi-line text to an array of strings.
        /// </summary>
        /// <param name="txt">Text to convert.</param>
        /// <returns>The array of text lines.</returns>
        protected string[] TextToLines(string txt)
        {
            // Empty or null text yields null rather than an empty array.
            if (txt == null || txt.Length == 0)
                return null;

            ArrayList al = new ArrayList();
            int i = 0;
            // Splitting is on "\n" only, so "\r" stays in the lines. For example, "a\nb\n" gives {
            // "a", "b" } and "\n\n" gives { "", "" }.
            do
            {
                int j = txt.IndexOf("\n", i);
                if (j == -1)
                    break;
                al.Add(txt.Substring(i, j - i));
                i = j + "\n".Length;
            } while (i < txt.Length);

            if (i < txt.Length)
                al.Add(txt.Substring(i, txt.Length - i));

            string[] res = new string[al.Count];
            al.CopyTo(res);
            return res;
        }

        /// <summary>
        /// Calculates a function value using dynamically code.
        /// </summary>
        /// <param name="x">The X-coordinate at which to evaluate.</param>
        /// <param name="user">.Net Function object defined by user.</param>
        /// <param name="compiled">The comiled function object.</param>
        /// <param name="evh">Function calculation event handler.</param>
        /// <returns>The value for the function at the given X-coordinate.</returns>
        protected double CalcFunction(double x, ISimpleFunction user, object compiled, CalculateFunctionEventHandler evh)
        {
            // With no custom object and no compiled code, the value passed on is 0. The handler,
            // if any, can still supply the real result.
            double iret = 0;
            if (user != null)
            {
                iret = user.Calculate(x);
            }
            else if (compiled != null)
            {
                if (proxyCompiler != null)
                {
                    iret = proxyCompiler.Calculate(compiled, x);
                }
                else if (localCompiler != null)
                {
                    iret = localCompiler.Calculate(compiled, x);
                }
            }

            if (evh != null)
            {
                C1.Win.C1Chart.CalculateFunctionEventArgs args =
                    new C1.Win.C1Chart.CalculateFunctionEventArgs(x, iret);
                evh(this, args);

                // The handler's Result replaces the computed value and is what gets returned.
                iret = args.Result;
            }
            return iret;
        }

        /// <summary>
        /// Calculates a function values using dynamically code for given X values.
        /// </summary>
        /// <param name="x">The array of X-coordinates at which to evaluate.</param>
        /// <param name="user">.Net Function object defined by user.</param>
        /// <param name="compiled">The comiled function object.</param>
        /// <param name="evh">Function calculation event handler.</param>
        /// <returns>The values for the function at the given X-coordinates.</returns>
        protected double[] CalcFunction(double[] x, ISimpleFunction user, object compiled, CalculateFunctionEventHandler evh)
        {
            if (x == null || x.Length == 0)
                return null;
            // The array starts zeroed and is replaced entirely by the compiler's result. So if
            // there is compiled code but no compiler instance, every value stays 0 before the
            // handler runs.
            double[] res = new double[x.Length];
            if (user != null)
            {
                for (int i = 0; i < x.Length; i++)
                    res[i] = user.Calculate(x[i]);
            }
            else if (compiled != null)
            {
                if (proxyCompiler != null)
                {
                    res = proxyCompiler.Calculate(compiled, x);
                }
                else if (localCompiler != null)
                {
                    res = localCompiler.Calculate(compiled, x);
                }
            }

            if (evh != null)
            {
                // The handler runs once per X value, in order, and each result overrides the batch
                // value.
                for (int i = 0; i < x.Length; i++)
                {
                    C1.Win.C1Chart.CalculateFunctionEventArgs args =
                        new C1.Win.C1Chart.CalculateFunctionEventArgs(x[i], res[i]);
                    evh(this, args);
                    res[i] = args.Result;
                }
            }
            return res;
        }

        /// <summary>
        /// Recompiles user code of function.
        /// </summary>
        protected internal virtual void Recompile()
        { }

        internal void ExtendBounds(ref double minX, ref double minY, ref double maxX, ref double maxY)
        {
            DataPoint[] points = GetDataPoints(false);
            // A YFunction's points do not widen the X bounds. Only its fixed Min/Max can widen
            // them, and only when they lie beyond the current bounds or the bound is NaN.
            bool b2 = this is YFunction;
            if (points != null)
            {
                for (int i = 0; i < points.Length; i++)
                {
                    if (!Double.IsNaN(points[i].X) && !Double.IsNaN(points[i].Y))
                    {
                        if (!b2 && (points[i].X < minX || Double.IsNaN(minX)))
                            minX = points[i].X;
                        // Y is compared without a NaN check, so a NaN starting minY or maxY is
                        // never replaced here.
                        if (points[i].Y < minY)
                            minY = points[i].Y;
                        if (!b2 && (points[i].X > maxX || Double.IsNaN(maxX)))
                            maxX = points[i].X;
                        if (points[i].Y > maxY)
                            maxY = points[i].Y;
                    }
                }
                if (b2 && !autoMin && (storedMin < minX || Double.IsNaN(minX)))
                    minX = storedMin;
                if (b2 && !autoMax && (storedMax > maxX || Double.IsNaN(maxX)))
                    maxX = storedMax;
            }
        }

        internal void ExtendBoundsLogarithmic(ref double minX, ref double minY, ref double maxX, ref double maxY)
        {
            DataPoint[] points = GetDataPoints(false);
            bool b2 = this is YFunction;
            if (points != null)
            {
                for (int i = 0; i < points.Length; i++)
                {
                    if (!Double.IsNaN(points[i].X) && !Double.IsNaN(points[i].Y))
                    {
                        if (!b2 && (points[i].X < minX || Double.IsNaN(minX)))
                        {
                            // For logarithmic axes, non-positive values are never used as bounds,
                            // including fixed Min/Max.
                            if (points[i].X > 0)
                                minX = points[i].X;
                        }
                        if (points[i].Y < minY && points[i].Y > 0)
                            minY = points[i].Y;
                        if (!b2 && (points[i].X > maxX || Double.IsNaN(maxX)))
                        {
                            if (points[i].X > 0)
                                maxX = points[i].X;
                        }
                        if (points[i].Y > maxY && points[i].Y > 0)
                            maxY = points[i].Y;
                    }
                }
                if (b2 && !autoMin && (storedMin < minX || Double.IsNaN(minX)))
                    if (storedMin > 0)
                        minX = storedMin;
                if (b2 && !autoMax && (storedMax > maxX || Double.IsNaN(maxX)))
                    if (storedMax > 0)
                        maxX = storedMax;
            }
        }

        protected abstract PointF[] GetPoints(bool screen);

        internal abstract DataPoint[] GetDataPoints(bool forScreen);

        internal ISimpleFunction customFunction;
        internal object compiledFunction;
        private static readonly float top = 100;
    }
}
