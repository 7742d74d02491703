using System;
using System.Collections.Generic;
using System.Globalization;
using C1.Win.Document;

namespace C1.Win.FlexReport.ScriptEngine
{
	/// <summary>
	/// A parsed expression and whether it needs a second pass (it reads the page count, known only when all pages
	/// exist).
	/// </summary>
	public class ExpressionInfo
	{
		internal ExpressionInfo(Expression expression, bool dependOnTwoPassIdentifiers)
		{
			Expression = expression;
			DependOnTwoPassIdentifiers = dependOnTwoPassIdentifiers;
		}

		public Expression Expression { get; }
		public bool DependOnTwoPassIdentifiers { get; }
	}

	/// <summary>
	/// A script text with the name it is reported under, and whether it is the global script (whose Subs and
	/// Functions stay defined for the run).
	/// </summary>
	public class Script
	{
		public Script(string text, string name, bool isGlobal)
		{
			Text = text;
			Name = name;
			IsGlobal = isGlobal;
		}

		public string Text { get; }
		public string Name { get; }
		public bool IsGlobal { get; }
	}

	/// <summary>
	/// Where a second-pass expression is shown: its fragment (whose page gives the page number) and the group it
	/// belongs to.
	/// </summary>
	public class CalculationContext
	{
		internal CalculationContext(RenderFragment fragment, DocumentContext group)
		{
			Fragment = fragment;
			Group = group;
		}

		public RenderFragment Fragment { get; }
		internal DocumentContext Group { get; }
	}

	/// <summary>
	/// A value that can be set from a script: a constant, or an expression when the text starts with "=".
	/// </summary>
	public interface IScriptValue
	{
		void SetValue(object value, ScriptEngine engine);
	}

	/// <summary>
	/// Something that gives a value to a script.
	/// </summary>
	public interface IValueSource
	{
		object GetValue();
	}

	/// <summary>
	/// Extra names a caller supplies to an expression evaluated through <see cref="BraneLia.Evaluate(string, IReportScriptContext)"/>.
	/// </summary>
	public interface IReportScriptContext
	{
		bool TryGetValue(string name, out object value);
	}

	/// <summary>
	/// The script context of a report: parses and evaluates expressions with the report's names.
	/// </summary>
	public abstract class ReportScriptContextBase
	{
		public abstract ScriptEngine ScriptEngine { get; }

		public abstract BraneLia Report { get; }

		/// <summary>
		/// Parses an expression; null when its syntax is wrong.
		/// </summary>
		public abstract ExpressionInfo Parse(string expression);

		/// <summary>
		/// Evaluates a parsed expression; false (and <paramref name="result"/> set to the default) when it fails.
		/// </summary>
		public abstract bool Evaluate(Expression expression, object defaultValue, out object result);
	}

	/// <summary>
	/// Conversion of script values to text.
	/// </summary>
	public static class ScriptEngineContext
	{
		public static string ValueToString(object value, CultureInfo culture)
		{
			return ValueToString(value, culture, null);
		}

		public static string ValueToString(object value, CultureInfo culture, string format)
		{
			if (value == null || value is DBNull)
				return string.Empty;
			if (format != null && value is IFormattable f)
				return f.ToString(format, culture);
			return ScriptRuntime.ToText(value, culture ?? CultureInfo.CurrentCulture);
		}
	}

	/// <summary>
	/// Evaluates expressions and runs statements of a report with the extra names of a caller's context.
	/// </summary>
	public class ReportScriptEngine
	{
		private readonly ScriptExecutor executor;
		private readonly IReportScriptContext context;

		public ReportScriptEngine(ScriptExecutor executor, IReportScriptContext context)
		{
			this.executor = executor;
			this.context = context;
		}

		public bool Evaluate(string expression, string name, out object result)
		{
			executor.ExtraContext = context;
			try
			{
				return executor.Evaluate(expression, name, out result);
			}
			finally
			{
				executor.ExtraContext = null;
			}
		}

		public void Execute(string statement, string name, bool reportErrors)
		{
			executor.ExtraContext = context;
			try
			{
				executor.Execute(statement, name, reportErrors);
			}
			finally
			{
				executor.ExtraContext = null;
			}
		}
	}
}
