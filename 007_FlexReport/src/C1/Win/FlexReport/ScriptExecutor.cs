using System;
using System.Collections.Generic;
using System.Globalization;
using C1.Win.Document;
using C1.Win.FlexReport.ScriptEngine;
using Expression = C1.Win.FlexReport.ScriptEngine.Expression;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Runs the scripts and expressions of a report. It keeps the stack of data scopes (report, groups), answers
	/// the names a script reads (data fields of the current record, report objects, Page and Pages, parameters),
	/// computes aggregates over the records of the current scope, and reports script errors to the report.
	/// </summary>
	public class ScriptExecutor : ReportScriptContextBase, IScriptContext
	{
		private readonly BraneLia report;
		private DataScope dataScope;
		private readonly Dictionary<Expression, Queue<CalculationContext>> secondPass = new Dictionary<Expression, Queue<CalculationContext>>();
		private readonly Dictionary<string, Block> parsedScripts = new Dictionary<string, Block>();
		private CalculationContext currentSecondPass;

		internal ScriptExecutor(BraneLia report)
		{
			this.report = report;
		}

		public override ScriptEngine.ScriptEngine ScriptEngine => report.ActiveScriptEngine;

		public override BraneLia Report => report;

		public CultureInfo Culture => report.ActualCulture;

		/// <summary>
		/// Names a caller adds for one evaluation.
		/// </summary>
		internal IReportScriptContext ExtraContext { get; set; }

		/// <summary>
		/// True while the deferred updates of a finished run are evaluated, when the page count is known.
		/// </summary>
		internal bool SecondPass { get; set; }

		#region Data scopes

		/// <summary>
		/// The data scope names are read from.
		/// </summary>
		public DataScope DataScope => dataScope;

		/// <summary>
		/// Makes a scope current and returns the scope current before.
		/// </summary>
		public DataScope SetDataScope(DataScope scope)
		{
			DataScope old = dataScope;
			dataScope = scope;
			return old;
		}

		/// <summary>
		/// Makes a scope current, below the current one.
		/// </summary>
		public void PushDataScope(DataScope scope)
		{
			scope.Parent = dataScope;
			dataScope = scope;
		}

		/// <summary>
		/// Goes back to the parent of the current scope.
		/// </summary>
		public void PopDataScope()
		{
			if (dataScope != null)
				dataScope = dataScope.Parent;
		}

		/// <summary>
		/// Forgets the scopes, parsed scripts and second-pass registrations of the last run.
		/// </summary>
		public void Reset()
		{
			dataScope = null;
			secondPass.Clear();
			parsedScripts.Clear();
			SecondPass = false;
			currentSecondPass = null;
		}

		#endregion

		#region Parsing and evaluation

		/// <summary>
		/// Parses an expression. A syntax error throws.
		/// </summary>
		public override ExpressionInfo Parse(string expression)
		{
			Expression e = ScriptEngine.ParseExpression(expression);
			return new ExpressionInfo(e, ReadsPageNames(e));
		}

		/// <summary>
		/// True when the expression reads Page or Pages (as a name or a call).
		/// </summary>
		private static bool ReadsPageNames(Expression expression)
		{
			bool found = false;
			expression.Walk(n =>
			{
				if ((n is NameExpr name && IsPageName(name.Name)) || (n is CallExpr c && c.Target == null && IsPageName(c.Name)))
					found = true;
			});
			return found;
		}

		private static bool IsPageName(string name)
		{
			return string.Equals(name, "Page", StringComparison.OrdinalIgnoreCase) || string.Equals(name, "Pages", StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Evaluates a parsed expression in the current scope. A failure is reported to the report, and gives
		/// <paramref name="defaultValue"/>.
		/// </summary>
		public override bool Evaluate(Expression expression, object defaultValue, out object result)
		{
			CalculationContext saved = currentSecondPass;
			if (SecondPass && secondPass.TryGetValue(expression, out Queue<CalculationContext> queue) && queue.Count > 0)
				currentSecondPass = queue.Dequeue();
			try
			{
				result = ScriptEngine.Evaluate(expression, this);
				return true;
			}
			catch (Exception ex)
			{
				result = defaultValue;
				ReportError(ex);
				return false;
			}
			finally
			{
				currentSecondPass = saved;
			}
		}

		/// <summary>
		/// Parses and evaluates an expression.
		/// </summary>
		public bool Evaluate(string expression, string name, out object result)
		{
			ExpressionInfo info = Parse(expression);
			return Evaluate(info.Expression, null, out result);
		}

		/// <summary>
		/// Evaluates an expression given as text in the current scope; an empty expression, or one that fails,
		/// gives null.
		/// </summary>
		internal object EvaluateText(string expression)
		{
			if (string.IsNullOrEmpty(expression))
				return null;
			Evaluate(expression, expression, out object result);
			return result;
		}

		/// <summary>
		/// Evaluates an expression given as text to a number; NaN when it is empty, fails or gives no number.
		/// </summary>
		internal double EvaluateDouble(string expression)
		{
			return TryToDbl(EvaluateText(expression), false, out double d) ? d : double.NaN;
		}

		/// <summary>
		/// Parses statements; the global script also defines its Subs, Functions and variables.
		/// </summary>
		public void ParseStatement(Script script)
		{
			Block block = ScriptEngine.ParseStatements(script.Text);
			if (script.IsGlobal)
				DefineGlobals(block);
		}

		private void DefineGlobals(Block block)
		{
			foreach (var s in block.Items)
				if (s is Procedure || s is DimStatement)
					ScriptEngine.Execute(new Block { Items = { s } }, this);
		}

		/// <summary>
		/// Defines the Subs and Functions of the report's global script.
		/// </summary>
		public void ParseGlobalScripts()
		{
			string text = report.GlobalScripts;
			if (string.IsNullOrEmpty(text))
				return;
			try
			{
				ParseStatement(new Script(text, BraneLia.c_ScriptNameGlobalScripts, true));
			}
			catch (Exception ex)
			{
				ReportError(ex);
			}
		}

		/// <summary>
		/// Runs statements. With <paramref name="reportErrors"/>, an error is passed to the report's error handling;
		/// otherwise it is only logged.
		/// </summary>
		public void Execute(string code, string name, bool reportErrors)
		{
			if (string.IsNullOrEmpty(code))
				return;
			try
			{
				if (!parsedScripts.TryGetValue(code, out Block block))
					parsedScripts[code] = block = ScriptEngine.ParseStatements(code);
				ScriptEngine.Execute(block, this);
			}
			catch (Exception ex)
			{
				if (reportErrors)
					ReportError(new ScriptException(name + ": " + ex.Message, ex));
				else
					report.AddToLog(LogEntrySeverity.Warning, name + ": " + ex.Message);
			}
		}

		/// <summary>
		/// Runs a script; the global script defines its Subs and Functions and runs its other statements.
		/// </summary>
		public void Execute(Script script, bool reportErrors)
		{
			if (script == null || string.IsNullOrEmpty(script.Text))
				return;
			try
			{
				Block block = ScriptEngine.ParseStatements(script.Text);
				ScriptEngine.Execute(block, this);
			}
			catch (Exception ex)
			{
				if (reportErrors)
					ReportError(new ScriptException(script.Name + ": " + ex.Message, ex));
			}
		}

		private void ReportError(Exception ex)
		{
			if (report.IgnoreScriptErrors)
			{
				report.AddToLog(LogEntrySeverity.Warning, ex.Message);
				return;
			}
			report.HandleReportError(ex, false);
		}

		/// <summary>
		/// Registers an expression that reads the page count, so it is evaluated again once all pages exist. True
		/// when the expression needs that.
		/// </summary>
		public bool PrepareForSecondPass(Expression expression, CalculationContext context, ScriptEngine.ScriptEngine engine, out string numberFormat)
		{
			numberFormat = null;
			if (!ReadsPageNames(expression))
				return false;
			if (!secondPass.TryGetValue(expression, out Queue<CalculationContext> queue))
				secondPass[expression] = queue = new Queue<CalculationContext>();
			queue.Enqueue(context);
			return true;
		}

		#endregion

		#region Values

		public bool TryToDbl(object value, bool strict, out double result)
		{
			result = 0;
			if (value == null || value is DBNull)
				return false;
			if (value is bool b)
			{
				result = b ? 1 : 0;
				return !strict;
			}
			return C1.Win.Document.Utils.TryObjectAsDouble(value, Culture, out result);
		}

		public string ValueToString(object value)
		{
			return ScriptEngineContext.ValueToString(value, Culture);
		}

		public string ValueToStringCheckNull(object value)
		{
			return value == null || value is DBNull ? C1.Win.Document.Strings.Null : ValueToString(value);
		}

		#endregion

		#region Names

		CultureInfo IScriptContext.Culture => Culture;

		bool IScriptContext.TryGetValue(string name, out object value)
		{
			if (ExtraContext != null && ExtraContext.TryGetValue(name, out value))
				return true;
			switch (name.ToLowerInvariant())
			{
				case "page":
					value = (double)PageNumber();
					return true;
				case "pages":
					value = (double)PageCount();
					return true;
				case "report":
					value = report;
					return true;
				case "parameters":
					value = report.Parameters;
					return true;
			}
			for (DataScope s = dataScope; s != null; s = s.Parent)
			{
				DataHandler h = s.DataHandler;
				if (h != null && h.TryGetValue(name, out value))
					return true;
			}
			FieldBase f = report.Fields.FindByName(name);
			if (f != null)
			{
				value = f;
				return true;
			}
			int si = report.Sections.IndexByName(name);
			if (si >= 0)
			{
				value = report.Sections[si];
				return true;
			}
			Parameter p = report.Parameters.FindByName(name);
			if (p != null)
			{
				value = p.Value;
				return true;
			}
			object scriptObject = report.FindScriptObject(name);
			if (scriptObject != null)
			{
				value = scriptObject;
				return true;
			}
			value = null;
			return false;
		}

		bool IScriptContext.TrySetValue(string name, object value)
		{
			Parameter p = report.Parameters.FindByName(name);
			if (p != null)
			{
				p.Value = value;
				return true;
			}
			return false;
		}

		private int PageNumber()
		{
			if (currentSecondPass != null)
			{
				C1Page page = currentSecondPass.Fragment?.Page;
				if (page != null)
					return page.PageNo;
			}
			return report.RootReport.Page;
		}

		private int PageCount()
		{
			List<C1Page> pages = report.PageList;
			int count = pages == null ? 0 : pages.Count;
			if (currentSecondPass != null || SecondPass)
				return Math.Max(count, 1);
			return Math.Max(count + 1, report.RootReport.Page);
		}

		/// <summary>
		/// The aggregate functions: they evaluate their argument for every record of the current scope.
		/// </summary>
		bool IScriptContext.TryCall(ScriptRuntime runtime, string name, Expression[] args, out object result)
		{
			string fn = name.ToLowerInvariant();
			switch (fn)
			{
				case "sum":
				case "avg":
				case "average":
				case "count":
				case "countdistinct":
				case "min":
				case "max":
				case "first":
				case "last":
				case "stdev":
				case "var":
					break;
				default:
					result = null;
					return false;
			}
			DataHandler h = dataScope?.DataHandler ?? report.ActiveDataHandler;
			var values = new List<object>();
			if (h != null && !h.Empty && args.Length > 0)
			{
				using (new DataHandlerScope(h))
				{
					for (h.MoveFirst(); !h.EOF(); h.MoveNext())
					{
						object v = args[0].Eval(runtime);
						if (v != null && !(v is DBNull))
							values.Add(v);
					}
				}
			}
			result = Aggregate(fn, values, runtime.Culture);
			return true;
		}

		private static object Aggregate(string fn, List<object> values, CultureInfo culture)
		{
			switch (fn)
			{
				case "count":
					return (double)values.Count;
				case "countdistinct":
					var set = new HashSet<string>();
					foreach (object v in values)
						set.Add(ScriptRuntime.ToText(v, culture));
					return (double)set.Count;
				case "first":
					return values.Count > 0 ? values[0] : null;
				case "last":
					return values.Count > 0 ? values[values.Count - 1] : null;
				case "min":
				case "max":
					object best = null;
					foreach (object v in values)
						if (best == null || (ScriptRuntime.Compare(v, best, culture) < 0) == (fn == "min"))
							best = v;
					return best;
			}
			if (values.Count == 0)
				return null;
			double sum = 0, sumSq = 0;
			foreach (object v in values)
			{
				double d = ScriptRuntime.ToDouble(v, culture);
				sum += d;
				sumSq += d * d;
			}
			int n = values.Count;
			switch (fn)
			{
				case "sum":
					return sum;
				case "avg":
				case "average":
					return sum / n;
				default:
					if (n < 2)
						return null;
					double variance = (sumSq - sum * sum / n) / (n - 1);
					return fn == "var" ? variance : Math.Sqrt(Math.Max(0, variance));
			}
		}

		#endregion
	}

	/// <summary>
	/// Makes a data scope current until disposed.
	/// </summary>
	internal sealed class ScopeRestorer : IDisposable
	{
		private readonly ScriptExecutor executor;
		private readonly DataScope saved;

		public ScopeRestorer(ScriptExecutor executor, DataScope scope)
		{
			this.executor = executor;
			saved = executor.SetDataScope(scope);
		}

		public void Dispose()
		{
			executor.SetDataScope(saved);
		}
	}

	/// <summary>
	/// Helpers on script text.
	/// </summary>
	internal static class StringParser
	{
		/// <summary>
		/// True when the text uses the identifier as a name (whole word, or in brackets), outside string literals.
		/// </summary>
		public static bool ContainsIdent(string text, string ident)
		{
			if (string.IsNullOrEmpty(text) || string.IsNullOrEmpty(ident))
				return false;
			bool inString = false;
			for (int i = 0; i < text.Length; i++)
			{
				char c = text[i];
				if (c == '"')
				{
					inString = !inString;
					continue;
				}
				if (inString || string.Compare(text, i, ident, 0, ident.Length, StringComparison.OrdinalIgnoreCase) != 0)
					continue;
				bool startOk = i == 0 || !(char.IsLetterOrDigit(text[i - 1]) || text[i - 1] == '_');
				int end = i + ident.Length;
				bool endOk = end >= text.Length || !(char.IsLetterOrDigit(text[end]) || text[end] == '_');
				if (startOk && endOk)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Puts a name in brackets when it is not a plain identifier.
		/// </summary>
		public static string Bracket(string name)
		{
			if (string.IsNullOrEmpty(name))
				return name;
			foreach (char c in name)
				if (!(char.IsLetterOrDigit(c) || c == '_'))
					return "[" + name + "]";
			return char.IsDigit(name[0]) ? "[" + name + "]" : name;
		}
	}
}
