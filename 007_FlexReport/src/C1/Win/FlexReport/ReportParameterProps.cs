using System;
using System.Linq;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using System.ComponentModel;
using System.Globalization;
using C1.Win.FlexReport.ScriptEngine;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Holds either a constant or an expression. For an expression, Value is computed lazily:
	/// isValueValid false means the next read calls Evaluate.
	/// </summary>
	public abstract class ScriptValue<T> : IC1Serializable, IScriptValue, IValueSource
	{

		IScriptOwner host;

		// IsExpression
		bool isExpression;

		// Value is up to date, Evaluate() is required before returning Value otherwise
		bool isValueValid;

		// Expression
		string expression;

		// Parsed expression
		ExpressionInfo expressionInfo;

		// Expression returns error
		bool hasError;

		// Current value
		internal T currentValue;

		internal const string ExpressionKey = "Expression";
		internal const string ValueKey = "Value";

		internal static string ExpressionPrefix = "=";

		internal static string LiteralPrefix = "'";

		internal abstract string FormatValue(T value);
		internal virtual T ConvertValue(object value)
		{
			return (T)value;
		}

		internal abstract bool IsDifferentFrom(T value);

		internal abstract void WriteValue(C1.Win.Document.Serialization.C1WriterBase writer);

		internal abstract T ReadValue(C1.Win.Document.Serialization.C1ReaderBase reader);

		internal ScriptValue()
		{
			this.isExpression = false;
			this.isValueValid = true;
			this.currentValue = default(T);
		}

		private void OnChanged()
		{
			if (this.host != null)
			{
				this.host.NotifyChanged(this);
			}
		}

		internal bool DependsOn(ReportParameter parameter)
		{
			// Literal values never depend on a parameter.
			return this.isExpression && StringParser.ContainsIdent(this.expression, parameter.Name);
		}

		internal void Invalidate()
		{
			this.MarkStale();
			this.expressionInfo = null;
			this.hasError = false;
		}

		/// <summary>
		/// Literal values are left untouched. Two-pass expressions also lose their parsed form, so
		/// they are parsed again.
		/// </summary>
		internal void MarkStale()
		{
			if (this.isExpression)
			{
				this.isValueValid = false;
				this.currentValue = default(T);
				if (this.DependsOnTwoPass)
				{
					this.expressionInfo = null;
				}
			}
		}

		internal void Reset()
		{
			this.expression = null;
			this.expressionInfo = null;
			this.hasError = false;
			this.isExpression = false;
			this.isValueValid = true;
			this.currentValue = default(T);
		}

		/// <summary>
		/// Compared with Equals, which this class does not override. Only the same instance counts
		/// as equal.
		/// </summary>
		internal bool TryAssign(ScriptValue<T> source)
		{
			if (source == null)
			{
				throw new ArgumentException();
			}
			if (this.Equals(source))
			{
				return false;
			}
			this.AssignFrom(source);
			return true;
		}

		internal void Evaluate()
		{
			// No host or no expression gives default(T), still marked valid.
			if (this.host == null || string.IsNullOrEmpty(this.expression))
			{
				this.currentValue = default(T);
			}
			else if (this.hasError)
			{
				this.currentValue = default(T);
			}
			else
			{
				// Two-pass expressions are parsed again on every evaluation.
				if (this.expressionInfo == null || this.expressionInfo.DependOnTwoPassIdentifiers)
				{
					this.expressionInfo = this.host.ScriptContext.Parse(this.expression);
					if (this.expressionInfo == null)
					{
						// The error is remembered. Later evaluations return default(T) without
						// parsing until Invalidate or a new Expression clears it.
						this.hasError = true;
						this.currentValue = default(T);
						this.isValueValid = true;
						return;
					}
				}
				object result;
				this.host.ScriptContext.Evaluate(this.expressionInfo.Expression, default(T), out result);
				// If ConvertValue throws, isValueValid stays false, so the next read tries again.
				this.currentValue = this.ConvertValue(result);
			}
			this.isValueValid = true;
		}

		internal IScriptOwner Host
		{
			get
			{
				return this.host;
			}
			set
			{
				this.host = value;
			}
		}

		internal bool DependsOnTwoPass
		{
			get
			{
				return this.expressionInfo != null && this.expressionInfo.DependOnTwoPassIdentifiers;
			}
		}

		/// <summary>
		/// Only meaningful after a successful parse; it is null before the first Evaluate.
		/// </summary>
		internal Expression ParsedExpression
		{
			get
			{
				return this.expressionInfo.Expression;
			}
		}

		/// <summary>
		/// Decides if property should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerialize(T defValue)
		{
			// A constant is written only when it differs from the default. An expression is
			// written only when its text is not empty.
			if (!this.isExpression)
			{
				return this.IsDifferentFrom(defValue);
			}
			return !string.IsNullOrEmpty(this.expression);
		}

		/// <summary>
		/// Makes this object a copy of the given object.
		/// </summary>
		public void AssignFrom(ScriptValue<T> source)
		{
			// The cached result and error state are copied, but the parsed form is not, so the
			// copy parses again under its own host. The host is not copied.
			this.isExpression = source.isExpression;
			this.isValueValid = source.isValueValid;
			this.expression = source.expression;
			this.hasError = source.hasError;
			this.currentValue = source.currentValue;
			this.expressionInfo = null;
		}

		/// <summary>
		/// Converts this value to a string.
		/// </summary>
		/// <returns>String representation of this value.</returns>
		public override string ToString()
		{
			if (!this.isExpression)
			{
				return this.FormatValue(this.currentValue);
			}
			// Example: the expression "Sum(x)" is shown as "=Sum(x)".
			return ScriptValue<T>.ExpressionPrefix + this.expression;
		}

		/// <summary>
		/// Gets or sets a value indicating whether this value is calculated based on an expression or is constant.
		/// </summary>
		public bool IsExpression
		{
			get
			{
				return this.isExpression;
			}
			set
			{
				if (this.isExpression == value)
				{
					return;
				}
				this.isExpression = value;
				// Switching to expression mode discards the constant. Switching back keeps the
				// current value.
				if (this.isExpression)
				{
					this.currentValue = default(T);
					this.isValueValid = false;
				}
				this.OnChanged();
			}
		}

		/// <summary>
		/// Gets or sets an expression for calculating the value.
		/// </summary>
		public string Expression
		{
			get
			{
				return this.expression;
			}
			// Setting any text, even null or empty, switches to expression mode. The error flag is
			// cleared so a corrected expression is tried again.
			set
			{
				if (this.isExpression && this.expression == value)
				{
					return;
				}
				this.expression = value;
				this.expressionInfo = null;
				this.hasError = false;
				this.isValueValid = false;
				this.isExpression = true;
				this.currentValue = default(T);
				this.OnChanged();
			}
		}

		/// <summary>
		/// Gets or sets the value. If <see cref="IsExpression" /> is True, the Value
		/// is obtained by evaluating the <see cref="Expression" />.
		/// </summary>
		public T Value
		{
			get
			{
				if (!this.isValueValid)
				{
					this.Evaluate();
				}
				return this.currentValue;
			}
			set
			{
				// An equal constant is skipped only in constant mode. In expression mode, any
				// assignment turns the value into a constant.
				if (!this.isExpression && C1.Win.Document.Utils.AreObjectsEqual(this.currentValue, value))
				{
					return;
				}
				this.isValueValid = true;
				this.isExpression = false;
				this.currentValue = value;
				this.OnChanged();
			}
		}

		/// <summary>
		/// Gets the string representation of the <see cref="Value" />.
		/// </summary>
		/// <returns>String representation of this parameter value.</returns>
		public string ValueAsString
		{
			get
			{
				return this.FormatValue(this.Value);
			}
		}

		/// <summary>
		/// Converts this value to a string.
		/// </summary>
		/// <param name="value">Value to convert.</param>
		/// <returns>String representation of this value.</returns>
		public static implicit operator string(ScriptValue<T> value)
		{
			return value.ToString();
		}

		void IC1Serializable.Serialize(C1WriterBase s)
		{
			// Only one property is ever written: Expression for expressions, otherwise the
			// subclass's Value entry.
			if (this.isExpression)
			{
				s.WriteString(ScriptValue<T>.ExpressionKey, this.expression);
				return;
			}
			this.WriteValue(s);
		}

		void IC1Serializable.Deserialize(C1ReaderBase r)
		{
			// An empty property list leaves the current state unchanged.
			if (!r.ReadProp())
			{
				return;
			}
			// Any property other than Expression is read as the constant value.
			if (r.PropName == ScriptValue<T>.ExpressionKey)
			{
				this.expression = r.ReadString();
				this.isExpression = true;
				this.isValueValid = false;
				this.currentValue = default(T);
			}
			else
			{
				this.currentValue = this.ReadValue(r);
				this.isExpression = false;
				this.isValueValid = true;
				this.expression = null;
			}
			this.expressionInfo = null;
			this.hasError = false;
		}

		void IC1Serializable.ReadProp(C1ReaderBase r)
		{
		}

		void IScriptValue.SetValue(object value, ScriptEngine.ScriptEngine engine)
		{
			string text = value as string;
			// Only the "=" prefix is examined. Example: "=1+2" sets Expression to "1+2". Other
			// input goes through ConvertValue.
			if (!string.IsNullOrEmpty(text) && text.StartsWith(ScriptValue<T>.ExpressionPrefix))
			{
				this.Expression = text.Substring(1);
				return;
			}
			T t = this.ConvertValue(value);
			this.Value = t;
		}

		object IValueSource.GetValue()
		{
			return this.Value;
		}

	} //end: class ScriptValue<T> 

	public class ScriptStringValue : ScriptValue<string>
	{
		internal override string FormatValue(string value)
		{
			if (string.IsNullOrEmpty(value))
			{
				return value;
			}
			// A constant that starts with "=" gets the "'" prefix, so it is not read back as an
			// expression. Example: "=A" becomes "'=A".
			if (value.StartsWith(ScriptValue<string>.ExpressionPrefix))
			{
				return ScriptValue<string>.LiteralPrefix + value;
			}
			return value;
		}

		internal override string ConvertValue(object value)
		{
			if (value != null)
				return value.ToString();
			else
				return null;
		}

		internal override bool IsDifferentFrom(string value)
		{
			// Null and empty count as the same value, so an empty string is not serialized against
			// a null default.
			if (string.IsNullOrEmpty(value))
			{
				return !string.IsNullOrEmpty(this.currentValue);
			}
			return this.currentValue != value;
		}

		internal override void WriteValue(C1.Win.Document.Serialization.C1WriterBase writer)
		{
			writer.WriteString(ScriptValue<string>.ValueKey, this.currentValue);
		}

		internal override string ReadValue(C1.Win.Document.Serialization.C1ReaderBase reader)
		{
			return reader.ReadString();
		}

		/// <summary>
		/// Converts the specified value to a <see cref="ScriptStringValue" />.
		/// If value starts with '=', the <see cref="ScriptValue{T}.IsExpression" />
		/// property is set to True, and the Expression is set to the part of the value
		/// following the '='. If value starts with an apostrophe followed by '=', the Value
		/// is set to the part following the apostrophe. Otherwise, the Value is set to the specified value.
		/// </summary>
		public static implicit operator ScriptStringValue(string value)
		{
			// Null or empty gives a constant null value.
			if (string.IsNullOrEmpty(value))
			{
				return new ScriptStringValue();
			}
			if (value.StartsWith(ScriptValue<string>.ExpressionPrefix))
			{
				return new ScriptStringValue
				{
					Expression = value.Substring(1)
				};
			}
			// Strips only the apostrophe. Example: "'=A" gives the constant "=A". Other strings
			// that start with "'" keep it.
			if (value.StartsWith(ScriptValue<string>.LiteralPrefix + ScriptValue<string>.ExpressionPrefix))
			{
				return new ScriptStringValue
				{
					Value = value.Substring(1)
				};
			}
			return new ScriptStringValue
			{
				Value = value
			};
		}
	}

	public class ScriptObjectValue : ScriptValue<object>
	{
		internal override string FormatValue(object value)
		{
			if (value != null)
			{
				// Invariant culture keeps the text independent of the machine's locale.
				return ScriptEngineContext.ValueToString(value, CultureInfo.InvariantCulture);
			}
			return null;
		}

		internal override object ConvertValue(object value)
		{
			return value;
		}

		internal override bool IsDifferentFrom(object value)
		{
			return !C1.Win.Document.Utils.AreObjectsEqual(this.currentValue, value);
		}

		internal override void WriteValue(C1.Win.Document.Serialization.C1WriterBase writer)
		{
			writer.WriteObject(ScriptValue<object>.ValueKey, this.currentValue, false, true, false);
		}

		internal override object ReadValue(C1.Win.Document.Serialization.C1ReaderBase reader)
		{
			return reader.ReadObject(null, null);
		}

		/// <summary>
		/// Converts the specified value to a <see cref="ScriptObjectValue" />.
		/// If value starts with '=', the <see cref="ScriptValue{T}.IsExpression" />
		/// property is set to True, and the Expression is set to the part of the value
		/// following the '='. If value starts with an apostrophe followed by '=', the Value
		/// is set to the part following the apostrophe. Otherwise, the Value is set to the specified value.
		/// </summary>
		public static implicit operator ScriptObjectValue(string value)
		{
			if (string.IsNullOrEmpty(value))
			{
				return new ScriptObjectValue();
			}
			if (value.StartsWith(ScriptValue<object>.ExpressionPrefix))
			{
				return new ScriptObjectValue
				{
					Expression = value.Substring(1)
				};
			}
			if (value.StartsWith(ScriptValue<object>.LiteralPrefix + ScriptValue<object>.ExpressionPrefix))
			{
				return new ScriptObjectValue
				{
					Value = value.Substring(1)
				};
			}
			return new ScriptObjectValue
			{
				Value = value
			};
		}
	}

	public class ScriptEnumValue<T> : ScriptValue<T> where T : struct
	{
		internal override string FormatValue(T value)
		{
			return value.ToString();
		}

		internal override T ConvertValue(object value)
		{
			if (value is T)
			{
				return (T)value;
			}
			var s = value as string;
			if (s != null)
			{
				T t;
				// String input is matched without regard to case.
				if (Enum.TryParse(s, true, out t))
				{
					return t;
				}
				throw new Exception(string.Format(C1.Win.Document.Strings.InvalidString, s, typeof(T)));
			}
			double num;
			if (C1.Win.Document.Utils.TryAsNumber(value, out num))
			{
				// Numbers are truncated before the lookup. Example: 2.7 is tried as 2. The result
				// must be a defined member, so combined flag values are rejected.
				var index = (int)num;
				if (Enum.IsDefined(typeof(T), index))
				{
					return (T)Enum.ToObject(typeof(T), index);
				}
			}
			throw new Exception(string.Format(Strings.InvalidValue, C1.Win.Document.Utils.ValueToString(value), typeof(T)));
		}

		internal override bool IsDifferentFrom(T value)
		{
			return !this.currentValue.Equals(value);
		}

		internal override void WriteValue(C1.Win.Document.Serialization.C1WriterBase writer)
		{
			writer.WriteObject(ScriptValue<T>.ValueKey, this.currentValue, false, true, false);
		}

		internal override T ReadValue(C1.Win.Document.Serialization.C1ReaderBase reader)
		{
			return (T)reader.ReadObject(null, null);
		}

		/// <summary>
		/// Converts the specified value to a <see cref="ScriptEnumValue{T}" />.
		/// If value starts with '=', the <see cref="ScriptValue{T}.IsExpression" />
		/// property is set to True, and the Expression is set to the part of the value
		/// following the '='. Otherwise, the Value is set to the enum value parsed from the specified value.
		/// </summary>
		public static implicit operator ScriptEnumValue<T>(string value)
		{
			// Unlike the string and object variants, null or empty text throws.
			if (string.IsNullOrEmpty(value))
			{
				throw new Exception(string.Format(C1.Win.Document.Strings.InvalidString, value, typeof(T)));
			}
			if (value.StartsWith(ScriptValue<T>.ExpressionPrefix))
			{
				return new ScriptEnumValue<T>
				{
					Expression = value.Substring(1)
				};
			}
			T result;
			// This parse is case-sensitive, unlike ConvertValue. Enum.TryParse also accepts
			// numeric text.
			if (Enum.TryParse(value, out result))
			{
				return new ScriptEnumValue<T>
				{
					Value = result
				};
			}
			throw new Exception(string.Format(C1.Win.Document.Strings.InvalidString, value, typeof(T)));
		}

		/// <summary>
		/// Converts the specified value to a <see cref="ScriptEnumValue{T}" />.
		/// The Value property of the returned object is set to the specified value.
		/// </summary>
		public static implicit operator ScriptEnumValue<T>(T value)
		{
			return new ScriptEnumValue<T>
			{
				Value = value
			};
		}
	}
}
