using System;
using System.Collections;
using System.Drawing;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Collections.Generic;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents a Parametric Function that can draw parametric functions.
	/// </summary>
	public class ParametricFunction : FunctionBase, ICloneable
	{
		/// <summary>
		/// Creates a fresh instance and recompiles both formulas from their source text instead of
		/// sharing compiled objects. The compiled X and Y objects belong to one owner and are not
		/// passed on to the clone.
		/// </summary>
		object ICloneable.Clone()
		{
			// Copy FunctionalBase members
			ParametricFunction x = new ParametricFunction(_byProxy);

			x.autoMax = autoMax;
			x.autoMin = autoMin;
			x.storedMax = storedMax;
			x.storedMin = storedMin;
			x.codeTextX = this.codeTextX;
			x.CompiledX = CreateFunction(this.codeTextX,"t","X: ");
			x.codeTextY = this.codeTextY;
			x.compiledFunction = CreateFunction(this.codeTextY,"t","Y: ");
			x.m_codeLang = m_codeLang;
			x.m_codeType = m_codeType;
			x.m_legendEntry = this.m_legendEntry;
			if (m_lstyle != null)
			{
				// The line style is deep-copied and re-parented so that edits on the clone do not
				// touch this function. LockUpdate keeps the copy from pushing changes while the
				// clone is still being built.
				x.m_lstyle = (ChartLineStyle)((ICloneable)m_lstyle).Clone();
				x.m_lstyle.SetParent(x);
				x.m_lstyle.LockUpdate = true;
			}
			x.m_method = m_method;
			x.m_npoints = this.m_npoints;
			x.m_overData = this.m_overData;
			x.m_text = this.m_text;
			x.m_visible = this.m_visible;
			x._byProxy = this._byProxy;
			
			// Compiles both formulas again after all fields are set. This leaves the compiled
			// objects matching the copied language and code type.
			x.Recompile();
			if (x.m_lstyle != null)
				x.m_lstyle.LockUpdate = false;
			
			return x;
		}

		/// <summary>
		/// The code of the x value calculation function.
		/// </summary>
		private string codeTextX = "";

		/// <summary>
		/// The code of the y value calculation function.
		/// </summary>
		private string codeTextY = "";

		/// <summary>
		/// The compiled custom function for x value calculation.
		/// </summary>
		internal object CompiledX;

		/// <summary>
		/// The custom simple function for x value calculation.
		/// </summary>
		internal ISimpleFunction CompiledCustomX;

		/// <summary>
		/// The default constructor.
		/// </summary>
		public ParametricFunction() 
		{
			// A parametric curve runs over t in [0, 1] by default, matching the DefaultValue
			// attributes on Min and Max.
			storedMin = 0;
			storedMax = 1;
		}

		/// <summary>
		/// Initializes a new ParametricFunction.
		/// </summary>
		/// <param name="Disposable">Only when creating AppDomain proxy.</param>
		public ParametricFunction(bool Disposable) : base(Disposable)
		{
			storedMin = 0;
			storedMax = 1;
		}
		#region Public Properties

		/// <summary>
		/// Specify is code in CodeText property is of valid structure and can be
		/// compiled if CodeType is CustomFunction.
		/// </summary>
		public override bool CodeValid
		{
			// Valid only when both the X and Y formulas compiled. If either one fails, the whole
			// curve is treated as uncompiled.
			get{ return CompiledX != null && compiledFunction != null;}
		}

		/// <summary>
		/// Gets or sets the function code for the x value calculation.
		/// </summary>
		[Browsable(false)]
		[LocalizedDescription("Gets or sets the function code for the x value calculation.")]
		public string CodeTextX
		{
			get{ return codeTextX;}
			set
			{
				// Recompiles only when the text actually changes, so assigning the same text again
				// does no compile work and raises no change notification.
				if (value != codeTextX)
				{
					codeTextX = value;
					// The "X: " prefix tags compile errors, so messages from the X formula can be
					// told apart from those of the Y formula.
					CompiledX = CreateFunction(codeTextX,"t","X: ");
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the function code for the y value calculation.
		/// </summary>
		[Browsable(false)]
		[LocalizedDescription("Gets or sets the function code for the y value calculation.")]
		public string CodeTextY
		{
			get{ return codeTextY;}
			set
			{
				if (value != codeTextY)
				{
					codeTextY = value;
					compiledFunction = CreateFunction(codeTextY,"t","Y: ");
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the multi-line presentation of the function code
		/// for the x value calculation.
		/// </summary>
		[LocalizedCategory("Code")]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter(typeof(TypeConverter))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("Gets or sets the multi-line presentation of the function code for the x value calculation.")]
		public string[] CodeLinesX
		{
			get{return TextToLines(CodeTextX);}
			set{CodeTextX = LinesToText(value);}
		}

		/// <summary>
		/// Gets or sets the multi-line presentation of the function code
		/// for the y value calculation.
		/// </summary>
		[LocalizedCategory("Code")]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter(typeof(TypeConverter))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("Gets or sets the multi-line presentation of the function code for the y value calculation.")]
		public string[] CodeLinesY
		{
			get{return TextToLines(CodeTextY);}
			set{CodeTextY = LinesToText(value);}
		}

		/// <summary>
		/// Gets or sets a custom simple function object for the x value calculation.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("Gets or sets a custom function object for the x value calculation.")]
		public ISimpleFunction CustomFunctionX
		{
			get{return CompiledCustomX;}
			set
			{
				CompiledCustomX = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// The upper limit the T parameter value when plotting the parametric function.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedCategory("Plot")]
		[LocalizedDescription("Gets or sets the maximum parameter value when plotting the function.")]
		public double MaxT
		{
			// MaxT and MinT are aliases for Max and Min. Both pairs read and write the same stored
			// limits.
			get{return Max;}
			set{Max = value;}
		}

		/// <summary>
		/// The lower limit the T parameter value when plotting the parametric function.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedCategory("Plot")]
		[LocalizedDescription("Gets or sets the minimum parameter value when plotting the function.")]
		public double MinT
		{
			get{return Min;}
			set{Min = value;}
		}

		/// <summary>
		/// The upper limit of T value for plotting
		/// </summary>
		[DefaultValue(1.0)]
		public override double Max
		{
			get{ return base.Max;	}
			set{ base.Max = value;	}
		}

		/// <summary>
		/// The lower limit of T value for plotting
		/// </summary>
		[DefaultValue(0.0)]
		public override double Min
		{
			get{ return base.Min; }
			set{ base.Min = value; }
		}
		
		/// <summary>
		/// Gets or sets a custom simple function object for the y value calculation.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("Gets or sets the custom function object for the y value calculation.")]
		public ISimpleFunction CustomFunctionY
		{
			get{return customFunction;}
			set
			{
				customFunction = value;
				NotifyChanges();
			}
		}
		
		#endregion

		#region Public methods

		/// <summary>
		/// Calculates the x value for pare
		/// </summary>
		/// <param name="t">From Min to Max limits</param>
		/// <returns></returns>
		public double GetX(double t)
		{
			// Uses the custom object, the compiled code or the CalculateX event to get x, with
			// CalcFunction choosing among them.
			return CalcFunction(t,this.CompiledCustomX, this.CompiledX, this.CalculateX);
		}

		/// <summary>
		/// Calculates x values from array pare values
		/// </summary>
		/// <param name="t">From Min to Max limits</param>
		/// <returns></returns>
		public double[] GetXValues(double[] t)
		{
			return CalcFunction(t,this.CompiledCustomX, this.CompiledX, this.CalculateX);
		}
		
		/// <summary>
		/// Calculates the y value for pare
		/// </summary>
		/// <param name="t">From Min to Max limits</param>
		/// <returns></returns>
		public double GetY(double t)
		{
			return CalcFunction(t,this.customFunction, this.compiledFunction, this.CalculateY);
		}

		/// <summary>
		/// Calculates y values from array pare values
		/// </summary>
		/// <param name="t">From Min to Max limits</param>
		/// <returns></returns>
		public double[] GetYValues(double[] t)
		{
			return CalcFunction(t,this.customFunction, this.compiledFunction, this.CalculateY);
		}

		#endregion

		#region Events
		/// <summary>
		/// Event to call when calculating function of argument
		/// </summary>
		public event CalculateFunctionEventHandler CalculateX;

		/// <summary>
		/// Event to call when calculating function of argument
		/// </summary>
		public event CalculateFunctionEventHandler CalculateY;
		#endregion

		/// <summary>
		/// Default plot points
		/// </summary>
		private static int DEF_MIN_POINTS = 2;
		/// <summary>
		/// When no count is set, a curve is sampled at 50 points. Two points is the least that
		/// still gives a line segment.
		/// </summary>
		private static int DEF_NO_POINTS = 50;

		// Get points for painted diagram
		protected override PointF[] GetPoints(bool screen)
		{
			// Check if a compiled function is existing or CodeText is empty
			if (!CodeValid && (codeTextX.Length>0 || codeTextY.Length>0))
				return null;

			// if not compiled code and check if functions exist
			if (!CodeValid)
			{
				// Without compiled code, drawing needs a runtime source for each axis. This is
				// either a custom function object or a Calculate event handler, and if either axis
				// has neither, nothing is drawn.
				if (this.customFunction == null &&
					this.CalculateY == null)

					return null;
	
				if (this.CompiledCustomX == null &&
					this.CalculateX == null)
					return null;
			}

			int pointCount = GetPointCount(DEF_MIN_POINTS,DEF_NO_POINTS);

			// Step size for t. For example, Min 0, Max 1 and 50 points give a step of 1/49 ≈
			// 0.0204. A zero or negative range, or a NaN bound, makes dp fail the test below, so
			// no points are returned.
			double dp = (storedMax-storedMin)/(pointCount-1);
			if (dp <=0)
				return null;

			PointF[] pts = new PointF[pointCount];
			double[] t = new double[pointCount];

			// Each t is built by adding the step to the previous one, so rounding error adds up.
			// The last t may differ slightly from storedMax.
			t[0] = storedMin;
			for (int i=1; i<pointCount; i++)
				t[i] = t[i-1] + dp;

			// Both coordinate arrays are computed in one batch call each, so a compiled formula
			// crosses into the sandbox once per axis rather than once per point.
			double[] xValues= GetXValues(t);
			double[] yValues= GetYValues(t);
			for (int i=0; i<pointCount; i++)
			{
				double tv = t[i];
				double xValue = xValues[i];
				double yValue = yValues[i];
				int cross = 0;
				if (i!=0)
				{
					// check x/y axis crossing
					// x axis cross
					cross = this.CheckCross(t[i-1], xValues[i-1], tv, xValue,true);
					if (cross == 0) cross = this.CheckCross(t[i-1], yValues[i-1], tv, yValue, false);
				}
				// A result of -1 means the break lies nearer the earlier sample, so that point is
				// replaced by NaN to cut the line there.
				if (cross == -1)
				{
					pts[i-1].X = float.NaN;
					pts[i-1].Y = float.NaN;
				}
				// A NaN point breaks the drawn line, so holes and breaks nearer the current sample
				// leave a gap instead of a line joining across a discontinuity.
				if (this.IsHoleAt(xValue)||this.IsHoleAt(yValue)||cross == 1)
				{
					pts[i] = new PointF(float.NaN,float.NaN);
				}
				else 
				{	
					if (screen)
						pts[i] = ConvertPoint(xValue, yValue );

					else
					{
						pts[i].X = (float)xValue;
						pts[i].Y = (float)yValue;
					}
				}
			}
			return pts;
		}
		/// <summary>
		/// Same sampling and break rules as GetPoints, but it keeps the values as doubles in data
		/// coordinates and never converts them to screen space.
		/// </summary>
		internal override DataPoint[] GetDataPoints(bool screen)
		{
			// Check if a compiled function is existing or CodeText is empty
			if (!CodeValid && (codeTextX.Length>0 || codeTextY.Length>0))
				return null;

			// if not compiled code and check if functions exist
			if (!CodeValid)
			{
				if (this.customFunction == null &&
					this.CalculateY == null)

					return null;
	
				if (this.CompiledCustomX == null &&
					this.CalculateX == null)
					return null;
			}

			int pointCount = GetPointCount(DEF_MIN_POINTS,DEF_NO_POINTS);
			double dp = (storedMax-storedMin)/(pointCount-1);
			if (dp <=0)
				return null;

			DataPoint[] pts = new DataPoint[pointCount];
			double[] t = new double[pointCount];

			t[0] = storedMin;
			for (int i=1; i<pointCount; i++)
				t[i] = t[i-1] + dp;

			double[] xValues= GetXValues(t);
			double[] yValues= GetYValues(t);
			for (int i=0; i<pointCount; i++)
			{
				double tv = t[i];
				double xValue = xValues[i];
				double yValue = yValues[i];
				int cross = 0;
				if (i!=0)
				{
					// check x/y axis crossing
					// x axis cross
					cross = this.CheckCross(t[i-1], xValues[i-1], tv, xValue,true);
					if (cross == 0) cross = this.CheckCross(t[i-1], yValues[i-1], tv, yValue, false);
				}
				if (cross == -1)
				{					
					pts[i-1].X = double.NaN;
					pts[i-1].Y = double.NaN;
				}
				if (this.IsHoleAt(xValue)||this.IsHoleAt(yValue)||cross == 1)
				{
					pts[i].X = double.NaN;
					pts[i].Y = double.NaN;
				}
				else
				{
					pts[i].X = xValue;
					pts[i].Y = yValue;
				}
			}
			return pts;
		}
		// Check crossing with axis
		private int CheckCross(double a, double ya, double b, double yb, bool xAxis)
		{
			// Only the earlier sample is checked for a hole here. The current sample is checked by
			// the caller.
			if (this.IsHoleAt(a) || this.IsHoleAt(ya)) return 0;
			// Only a strict sign change counts as a crossing. A zero at either end never starts a
			// search.
			if (ya>0 && yb<0 || (ya<0 && yb>0))
			{
				// crossing point - distance between cross points
				double cd = Math.Abs(yb-ya);
				double ax = a;
				double bx = b;
				int cic = 0;
				while(true)
				{
					// Bisects the t interval. Each step should shrink the value gap on the side
					// that keeps the sign change; a continuous curve does this, and the loop ends.
					double ix = 0.5*(bx+ax);
					double iy = xAxis?GetX(ix):GetY(ix);
					// A hole at the midpoint, or more than 5 bisections that never shrink the gap,
					// is taken as a discontinuity. The break is placed on the side whose value
					// lies closer to the midpoint.
					if (IsHoleAt(iy) || cic>5)
					{
						// check where to return point - define visible
						if (iy-ya<yb-iy) return -1;
						return 1;
					}
					double cd1 = 0;
					// If iy is zero, neither branch runs and cd1 stays 0, which is below cd. The
					// loop then ends and the result counts as a plain crossing.
					if (Math.Sign(iy) == Math.Sign(ya))
					{
						cd1 = Math.Abs(yb-iy);
						ax = ix;
					}
					if (Math.Sign(iy) == Math.Sign(yb))
					{
						cd1 = Math.Abs(iy-ya);
						bx = ix;
					}
					// The gap got smaller, so the curve is treated as continuous across the axis.
					if (cd1<cd) break;
					cic++;
				}
				
			}
			return 0;
		}
		/// <summary>
		/// Create CompiledFunaction
		/// </summary>
		protected internal override void Recompile()
		{
			CompiledX = CreateFunction(codeTextX,"t","X: ");
			compiledFunction = CreateFunction(codeTextY,"t","Y: ");
		}
	}

	/// <summary>
	/// Represents a collection of FunctionBase(s).
	/// </summary>
	public class FunctionsCollection : CollectionBase, IFunctionCollection
	{
		/// <summary>
		/// ChartData parent
		/// </summary>
		private ChartData _cd;

		#region Type name to string conversion
		/// <summary>
		/// Returns a member type name as a string.
		/// </summary>
		/// <param name="member">The member to return the type name for.</param>
		/// <returns>A string representing the type of the member.</returns>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string TypeToString(object member)
		{
			// These names must match the strings that StringToType accepts, so a member can
			// round-trip through the designer.
			if (member is YFunction)
				return "YFunction";
			if (member is ParametricFunction)
				return "ParametricFunction";
			return string.Empty;
		}

		/// <summary>
		/// Creates a member of type specified by strType.
		/// </summary>
		/// <param name="memberType">The type to be created.</param>
		/// <returns>
		/// The member of the types created in Member dialog.
		/// </returns>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)] 
		public System.Type StringToType(string memberType)
		{
			switch (memberType)
			{
				case "YFunction": return typeof(YFunction);
				case "ParametricFunction": return typeof(ParametricFunction);
			}
			return null;
		}

		#endregion
		
		/// <summary>
		/// ChartData Setter
		/// </summary>
		internal ChartData Data
		{
			get
			{
				return _cd;
			}
			set
			{
				_cd = value;
				if (_cd != null)
				{
					// Functions are compiled again once the collection is attached to chart data.
					RecompileAll();		// recompile all functions
				}
			}
		}
		/// <summary>
		/// The default constructor.
		/// </summary>
		internal FunctionsCollection()
		{
		}

		/// <summary>
		/// Gets a unique name for a new function 
		/// of the form "Function x".
		/// </summary>
		/// <returns></returns>
		string GetNewLabelName()
		{
			string name = "";
			int i = 0;
			// Tries "Function 0", "Function 1" and so on, and takes the first label no function
			// uses. The search stops at short.MaxValue even if that label is already taken.
			while (true)
			{
				string test = "Function " + i.ToString();
				// In this loop, found being true means the label is free.
				bool found = true;
				for (int j = 0; j < Count; j++)
				{
					if ( this[j] != null && this[j].Label == test )
					{
						found = false;
						break;
					}
				}
				if (found ||i>=short.MaxValue)
				{
					name = test;
					break;
				}
				++i;
			}
			return name;
		}
		
		/// <summary>
		/// Indexer.
		/// </summary>
		public FunctionBase this[int i]
		{
			get{ return (FunctionBase)this.List[i]; }
		}

		/// <summary>
		/// Adds the specified function to the collection.
		/// </summary>
		/// <param name="f">The function to build the chart.</param>
		/// <returns>The index of the function.</returns>
		public int Add(FunctionBase f)
		{
			// Only Add gives a default label. Insert keeps an empty label as it is.
			if (f.Label.Length == 0)
				f.Label = GetNewLabelName();
			return List.Add(f);
		}

		/// <summary>
		/// Inserts a Function into the collection at the specified index
		/// </summary>
		/// <param name="index">The index of the function</param>
		/// <param name="f">The function to insert into the Functions Collection</param>
		public void Insert(int index, FunctionBase f)
		{
			List.Insert(index,f);
		}

		/// <summary>
		/// Removes a Function from the collection
		/// </summary>
		/// <param name="f">The function to remove from the Functions Collection</param>
		public void Remove(FunctionBase f)
		{
			List.Remove(f);
		}

		/// <summary>
		/// Determines whether a Function is in the collection
		/// </summary>
		/// <param name="f">The function to search for</param>
		/// <returns></returns>
		public bool Contains(FunctionBase f)
		{
			return List.Contains(f);
		}

		/// <summary>
		/// Copies a Function collection into an array.
		/// </summary>
		/// <param name="array">The array into which to copy.</param>
		/// <param name="index">The index at which to begin inserting.</param>
		public void CopyTo(FunctionBase[] array, int index)
		{
			this.List.CopyTo(array, index);
		}

		/// <summary>
		/// Gets the index of a function
		/// </summary>
		/// <param name="f">The function to get the index for</param>
		/// <returns></returns>
		public int IndexOf(FunctionBase f)
		{
			return List.IndexOf(f);
		}

		/// <summary>
		/// Draw functions in collection.
		/// </summary>
		internal void DrawAll(Graphics g)
		{
			foreach (FunctionBase f in this)
				f.Draw(g);
		}

		/// <summary>
		/// Draw functions in collection.
		/// </summary>
		internal void DrawFiltered(Graphics g, bool plotOverData)
		{
			foreach (FunctionBase f in this)
				if ((f.PlotOverData == plotOverData)&&(f.Visible))
					f.Draw(g);
		}

		/// <summary>
		/// Notifies all functions inside that the ChartData changed
		/// </summary>
		internal void RecompileAll()
		{
			foreach (FunctionBase f in this)
				f.Recompile();
		}

		/// <summary>
		/// Raises the Insert event.
		/// </summary>
		/// <param name="index">Zero-based index of the item being inserted.</param>
		/// <param name="value">The item being inserted.</param>
		protected override void OnInsert(int index, object value)
		{
			FunctionBase f = value as FunctionBase;
			if (f != null)
			{
				// Links each function back to this collection before it is stored, so the function
				// can reach the chart data to notify and compile.
				f.Functions = this;
			}
			base.OnInsert (index, value);
		}

		/// <summary>
		/// Raises the InsertComplete event.
		/// </summary>
		/// <param name="index">Zero-based index of the item being inserted.</param>
		/// <param name="value">The item being inserted.</param>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete (index, value);
			NotifyChanges();
		}

		/// <summary>
		/// Raises the RemoveComplete event.
		/// </summary>
		/// <param name="index">Zero-based index of the item being removed.</param>
		/// <param name="value">The item being removed.</param>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);

			NotifyChanges();
		}
		
		/// <summary>
		/// Raises the ClearComplete event.
		/// </summary>
		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
			
			NotifyChanges();
		}

		/// <summary>
		/// Raises the SetComplete event.
		/// </summary>
		/// <param name="index">Zero-based index of the item being set.</param>
		/// <param name="oldValue">The value being replaced.</param>
		/// <param name="newValue">The new value.</param>
		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			base.OnSetComplete (index, oldValue, newValue);
			NotifyChanges();
		}
		
		/// <summary>
		/// Notifies the parent control that the collection of functions has been changed.
		/// </summary>
		internal void NotifyChanges()
		{
			if (_cd != null)
				_cd.NotifyChanges();
		}
		
		/// <summary>
		/// Add YFunction to the collection.
		/// </summary>
		/// <returns></returns>
		internal YFunction AddNewYFunction()
		{
			YFunction yf = new YFunction(Data.ChartControl.m_webChart==null);
			Add(yf);
			return yf;
		}

		/// <summary>
		/// Add new ParametricFunction to the collection.
		/// </summary>
		/// <returns></returns>
		internal ParametricFunction AddNewParametricFunction()
		{
			ParametricFunction pf = new ParametricFunction(Data.ChartControl.m_webChart==null);
			Add(pf);
			return pf;
		}

		/// <summary>
		/// Calculates full values range of plotted functions
		/// </summary>
		/// <returns></returns>
		internal void ComputeRange(ref double xmin, ref double ymin, ref double xmax, ref double ymax)
		{
			foreach (FunctionBase f in this)
				f.ExtendBoundsLogarithmic(ref xmin, ref ymin, ref xmax, ref ymax);
			// correct if not-a-number
			if (double.IsNaN(xmin) && double.IsNaN(xmax))
			{
				xmin = 0; xmax = 1;
			}
			// When only one bound is NaN, the other is set one unit away from the known bound. For
			// example, xmax 5 gives xmin 4.
			if (double.IsNaN(xmin))
				xmin = xmax - 1;
			if (double.IsNaN(xmax))
				xmax = xmin + 1;
			if (xmin == double.MaxValue && xmax == double.MinValue)
			{
				// Empty bounds default to [0.1, 1] here rather than [0, 1], since the bounds come
				// from ExtendBoundsLogarithmic.
				xmin = 0.1; xmax = 1;
			}
			if (ymin == double.MaxValue && ymax == double.MinValue)
			{
				ymin = 0.1; ymax = 1;
			}
		}

		/// <summary>
		/// Calculates working values range of plotted functions
		/// </summary>
		/// <returns></returns>
		internal void ComputeRangeFallback(ref double xmin, ref double ymin, ref double xmax, ref double ymax)
		{
			foreach (FunctionBase f in this)
				f.ExtendBounds(ref xmin, ref ymin, ref xmax, ref ymax);
			// correct if not-a-number
			if (double.IsNaN(xmin) && double.IsNaN(xmax))
			{
				xmin = 0; xmax = 1;
			}
			if (double.IsNaN(xmin))
				xmin = xmax - 1;
			if (double.IsNaN(xmax))
				xmax = xmin + 1;
			// The x range gets no MaxValue/MinValue fallback here. Only y falls back to [0, 1].
			if (ymin == double.MaxValue && ymax == double.MinValue)
			{
				ymin = 0; ymax = 1;
			}
		}

	}
}
