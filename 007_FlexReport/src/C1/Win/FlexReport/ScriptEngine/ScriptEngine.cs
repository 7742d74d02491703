/*
 * Implements a small VBScript-style language for report scripts. ScriptParser turns text into
 * tokens and then into a tree of Expression nodes or Statement blocks. ScriptEngine keeps the
 * global variables and the Sub and Function definitions, which stay alive across calls until
 * Reset. Each Evaluate or Execute builds a fresh ScriptRuntime that walks the tree and resolves
 * names through local frames, the engine's globals, the report's IScriptContext, user procedures
 * and the built-in ScriptFunctions. Members of .NET objects are reached by reflection. Numbers are
 * carried as double, and the static helpers of ScriptRuntime decide how text, booleans, dates and
 * nulls mix.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Text;

namespace C1.Win.FlexReport.ScriptEngine
{
	/// <summary>
	/// Error in the syntax or the run of a report script.
	/// </summary>
	public class ScriptException : Exception
	{
		public ScriptException(string message) : base(message) { }
		public ScriptException(string message, Exception inner) : base(message, inner) { }
	}

	/// <summary>
	/// What the engine asks the report while it runs a script: the values of names (data fields, report objects,
	/// variables), assignments to them, and the functions that need the report's data (aggregates, page numbers).
	/// </summary>
	internal interface IScriptContext
	{
		CultureInfo Culture { get; }
		bool TryGetValue(string name, out object value);
		bool TrySetValue(string name, object value);
		/// <summary>
		/// Receives the argument expressions unevaluated, together with the runtime, so the context
		/// can evaluate them itself (for example once per record) instead of getting a single
		/// value; ScriptRuntime.Call tries this only after user procedures.
		/// </summary>
		bool TryCall(ScriptRuntime runtime, string name, Expression[] args, out object result);
	}

	/// <summary>
	/// A parsed expression.
	/// </summary>
	public abstract class Expression
	{
		/// <summary>
		/// Computes the node's value against the runtime's variables and context; every evaluation
		/// re-reads names, so the same tree can be evaluated many times with different data.
		/// </summary>
		internal abstract object Eval(ScriptRuntime rt);

		/// <summary>
		/// Calls <paramref name="visit"/> for this node and every node below it.
		/// </summary>
		internal virtual void Walk(Action<Expression> visit)
		{
			// Leaf nodes only visit themselves; composite nodes override this to visit their
			// children after themselves, so a caller can scan a whole tree (for example for names
			// that need a second pass).
			visit(this);
		}
	}

	internal sealed class LiteralExpr : Expression
	{
		public readonly object Value;
		public LiteralExpr(object value) { Value = value; }
		internal override object Eval(ScriptRuntime rt) => Value;
	}

	internal sealed class NameExpr : Expression
	{
		public readonly string Name;
		public NameExpr(string name) { Name = name; }
		/// <summary>
		/// Defers to ScriptRuntime.GetName, which throws a ScriptException when the name resolves
		/// nowhere.
		/// </summary>
		internal override object Eval(ScriptRuntime rt) => rt.GetName(Name);
	}

	internal sealed class MemberExpr : Expression
	{
		public readonly Expression Target;
		public readonly string Name;
		public MemberExpr(Expression target, string name) { Target = target; Name = name; }
		/// <summary>
		/// The target is evaluated first; GetMember throws "Object required" when it yields null.
		/// </summary>
		internal override object Eval(ScriptRuntime rt) => ScriptRuntime.GetMember(Target.Eval(rt), Name, null);
		internal override void Walk(Action<Expression> visit) { visit(this); Target.Walk(visit); }
	}

	internal sealed class CallExpr : Expression
	{
		public readonly Expression Target;
		public readonly string Name;
		public readonly Expression[] Args;
		public CallExpr(Expression target, string name, Expression[] args) { Target = target; Name = name; Args = args; }

		internal override object Eval(ScriptRuntime rt)
		{
			// A bare call passes the argument expressions unevaluated, because ScriptRuntime.Call
			// may hand them to a user procedure or to the report context before any evaluation
			// takes place.
			if (Target == null)
				return rt.Call(Name, Args);
			// With a target (a.b(x) or an indexing such as f(1)(2) where Name is null) the target
			// is evaluated before the arguments, left to right.
			object target = Target.Eval(rt);
			object[] values = new object[Args.Length];
			for (int i = 0; i < Args.Length; i++)
				values[i] = Args[i].Eval(rt);
			return ScriptRuntime.GetMember(target, Name, values);
		}

		internal override void Walk(Action<Expression> visit)
		{
			visit(this);
			Target?.Walk(visit);
			foreach (Expression a in Args)
				a.Walk(visit);
		}
	}

	internal sealed class UnaryExpr : Expression
	{
		public readonly string Op;
		public readonly Expression Operand;
		public UnaryExpr(string op, Expression operand) { Op = op; Operand = operand; }

		internal override object Eval(ScriptRuntime rt)
		{
			object v = Operand.Eval(rt);
			// Null propagates: -Null, +Null and Not Null all give null.
			if (v == null)
				return null;
			switch (Op)
			{
				// Negation is done as 0 - v through Arith, so a string such as "3" gives -3 as a
				// double and non-numeric text throws a type mismatch.
				case "-": return ScriptRuntime.Arith("-", 0d, v, rt.Culture);
				case "+": return v;
				// Not is logical on a boolean and bitwise on anything else, returning a long: Not
				// 0 gives -1, Not 5 gives -6.
				default: return v is bool b ? !b : ~ScriptRuntime.ToLong(v, rt.Culture);
			}
		}

		internal override void Walk(Action<Expression> visit) { visit(this); Operand.Walk(visit); }
	}

	internal sealed class BinaryExpr : Expression
	{
		public readonly string Op;
		public readonly Expression Left, Right;
		public BinaryExpr(string op, Expression left, Expression right) { Op = op; Left = left; Right = right; }

		internal override object Eval(ScriptRuntime rt)
		{
			object a = Left.Eval(rt);
			// And/Or short-circuit on booleans.
			if (Op == "and" && a is bool ba && !ba)
				return false;
			if (Op == "or" && a is bool bo && bo)
				return true;
			object b = Right.Eval(rt);
			return ScriptRuntime.Binary(Op, a, b, rt.Culture);
		}

		internal override void Walk(Action<Expression> visit) { visit(this); Left.Walk(visit); Right.Walk(visit); }
	}

	#region Statements

	internal abstract class Statement
	{
		internal abstract void Run(ScriptRuntime rt);
	}

	internal sealed class Block : Statement
	{
		public readonly List<Statement> Items = new List<Statement>();

		internal override void Run(ScriptRuntime rt)
		{
			foreach (Statement s in Items)
			{
				s.Run(rt);
				// Any pending Exit stops the block at once; the enclosing loop or Invoke decides
				// whether to clear it.
				if (rt.Exit != null)
					return;
			}
		}
	}

	internal sealed class ExprStatement : Statement
	{
		public readonly Expression Expr;
		public ExprStatement(Expression e) { Expr = e; }
		internal override void Run(ScriptRuntime rt) => Expr.Eval(rt);
	}

	internal sealed class AssignStatement : Statement
	{
		public readonly Expression Target;
		public readonly Expression Value;
		public AssignStatement(Expression target, Expression value) { Target = target; Value = value; }

		internal override void Run(ScriptRuntime rt)
		{
			// The value is evaluated before the target object, so side effects in the right-hand
			// side happen first.
			object v = Value.Eval(rt);
			switch (Target)
			{
				case NameExpr n:
					rt.SetName(n.Name, v);
					break;
				case MemberExpr m:
					ScriptRuntime.SetMember(m.Target.Eval(rt), m.Name, v, rt);
					break;
				// An assignment such as obj.Prop(1) = v sets the member named Prop; the parsed
				// arguments are not used.
				case CallExpr c when c.Target != null:
					ScriptRuntime.SetMember(c.Target.Eval(rt), c.Name, v, rt);
					break;
				default:
					throw new ScriptException("Invalid assignment target.");
			}
		}
	}

	internal sealed class DimStatement : Statement
	{
		public readonly List<string> Names = new List<string>();
		internal override void Run(ScriptRuntime rt)
		{
			// Declare leaves an existing variable untouched, so running a Dim twice does not reset
			// its value.
			foreach (string n in Names)
				rt.Declare(n);
		}
	}

	internal sealed class IfStatement : Statement
	{
		public readonly List<KeyValuePair<Expression, Block>> Branches = new List<KeyValuePair<Expression, Block>>();
		public Block Else;

		internal override void Run(ScriptRuntime rt)
		{
			foreach (var b in Branches)
			{
				// Branches are tested in order and only the first one whose condition is true
				// runs; a null condition counts as false.
				if (ScriptRuntime.ToBool(b.Key.Eval(rt), rt.Culture))
				{
					b.Value.Run(rt);
					return;
				}
			}
			Else?.Run(rt);
		}
	}

	internal sealed class ForStatement : Statement
	{
		public string Var;
		public Expression From, To, Step;
		public Block Body;

		internal override void Run(ScriptRuntime rt)
		{
			// From, To and Step are evaluated once, before the first pass; a missing Step means 1,
			// and a negative Step counts down (For i = 3 To 1 Step -1 gives 3, 2, 1).
			double from = ScriptRuntime.ToDouble(From.Eval(rt), rt.Culture);
			double to = ScriptRuntime.ToDouble(To.Eval(rt), rt.Culture);
			double step = Step == null ? 1 : ScriptRuntime.ToDouble(Step.Eval(rt), rt.Culture);
			for (double i = from; step >= 0 ? i <= to : i >= to; i += step)
			{
				rt.SetName(Var, i);
				Body.Run(rt);
				// Exit For is consumed here; any other Exit (Do, Sub, Function) is left set so
				// outer statements stop too.
				if (rt.Exit == "for")
				{
					rt.Exit = null;
					break;
				}
				if (rt.Exit != null)
					return;
				// The counter is read back from the variable, so a body that assigns the loop
				// variable changes where the loop goes next: setting i = 10 in For i = 1 To 5 ends
				// the loop after that pass.
				i = ScriptRuntime.ToDouble(rt.GetName(Var), rt.Culture);
			}
		}
	}

	internal sealed class WhileStatement : Statement
	{
		public Expression Condition;
		public bool Until;
		public bool TestAfter;
		public Block Body;

		internal override void Run(ScriptRuntime rt)
		{
			// The loop stops silently after ten million passes even if its condition still holds.
			for (int guard = 0; guard < 10000000; guard++)
			{
				// The loop leaves when the condition equals Until: a While loop (Until false)
				// leaves on a false condition, an Until loop leaves on a true one; with no
				// condition it runs until Exit Do or the pass limit.
				if (!TestAfter && Condition != null && ScriptRuntime.ToBool(Condition.Eval(rt), rt.Culture) == Until)
					break;
				Body.Run(rt);
				if (rt.Exit == "do")
				{
					rt.Exit = null;
					break;
				}
				if (rt.Exit != null)
					return;
				// Post-test form (Loop While or Loop Until): the body has already run once before
				// this first check.
				if (TestAfter && Condition != null && ScriptRuntime.ToBool(Condition.Eval(rt), rt.Culture) == Until)
					break;
			}
		}
	}

	internal sealed class SelectStatement : Statement
	{
		public Expression Value;
		public readonly List<KeyValuePair<List<Expression>, Block>> Cases = new List<KeyValuePair<List<Expression>, Block>>();
		public Block Else;

		internal override void Run(ScriptRuntime rt)
		{
			// The selector is evaluated once; case values are evaluated in order only until a
			// match, using Compare, so Case 1 matches the text "1".
			object v = Value.Eval(rt);
			foreach (var c in Cases)
				foreach (Expression e in c.Key)
					if (ScriptRuntime.Compare(v, e.Eval(rt), rt.Culture) == 0)
					{
						c.Value.Run(rt);
						return;
					}
			Else?.Run(rt);
		}
	}

	internal sealed class ExitStatement : Statement
	{
		public string What;
		/// <summary>
		/// What holds the lowercase word after Exit ("for", "do", "sub", "function"); loops and
		/// Invoke compare against it.
		/// </summary>
		internal override void Run(ScriptRuntime rt) => rt.Exit = What;
	}

	/// <summary>
	/// A Sub or Function of the global scripts.
	/// </summary>
	internal sealed class Procedure : Statement
	{
		public string Name;
		public bool IsFunction;
		public List<string> Params = new List<string>();
		public Block Body;

		/// <summary>
		/// Running the statement only registers the procedure with the engine, replacing any
		/// earlier one of the same name; its body runs later through ScriptRuntime.Invoke.
		/// </summary>
		internal override void Run(ScriptRuntime rt) => rt.Engine.Define(this);
	}

	#endregion

	/// <summary>
	/// State of one run of a script: the engine, the report context and the local variables of the procedure
	/// being run.
	/// </summary>
	internal sealed class ScriptRuntime
	{
		/// <summary>
		/// One dictionary per active procedure call; only the top frame is searched, so a procedure
		/// never sees the locals of the procedure that called it.
		/// </summary>
		private readonly Stack<Dictionary<string, object>> frames = new Stack<Dictionary<string, object>>();

		public ScriptRuntime(ScriptEngine engine, IScriptContext context)
		{
			Engine = engine;
			Context = context;
		}

		public ScriptEngine Engine { get; }
		public IScriptContext Context { get; }
		/// <summary>
		/// Falls back to the current culture when there is no context; the culture drives
		/// text-to-number parsing and number formatting.
		/// </summary>
		public CultureInfo Culture => Context?.Culture ?? CultureInfo.CurrentCulture;
		/// <summary>Set by an Exit statement until the loop or procedure it leaves ends.</summary>
		public string Exit;

		public void Declare(string name)
		{
			// Outside any procedure a Dim declares a global that survives until
			// ScriptEngine.Reset.
			var vars = frames.Count > 0 ? frames.Peek() : Engine.Globals;
			if (!vars.ContainsKey(name))
				vars[name] = null;
		}

		/// <summary>
		/// Resolution order: current locals, engine globals, the report context, a user procedure
		/// without parameters (which is called), a built-in constant, a built-in function called
		/// with no arguments; otherwise a ScriptException.
		/// </summary>
		public object GetName(string name)
		{
			if (frames.Count > 0 && frames.Peek().TryGetValue(name, out object v))
				return v;
			if (Engine.Globals.TryGetValue(name, out v))
				return v;
			if (Context != null && Context.TryGetValue(name, out v))
				return v;
			if (Engine.TryGetProcedure(name, out Procedure p) && p.Params.Count == 0)
				return Invoke(p, new Expression[0]);
			if (ScriptFunctions.TryGetConstant(name, out v))
				return v;
			if (ScriptFunctions.IsFunction(name))
				return ScriptFunctions.Call(name, new object[0], Culture);
			throw new ScriptException("Unknown name: " + name);
		}

		/// <summary>
		/// Assignment updates an existing local, then an existing global, then lets the context
		/// accept the name; an unknown name becomes a new local inside a procedure or a new global
		/// outside one.
		/// </summary>
		public void SetName(string name, object value)
		{
			if (frames.Count > 0)
			{
				var locals = frames.Peek();
				if (locals.ContainsKey(name))
				{
					locals[name] = value;
					return;
				}
			}
			if (Engine.Globals.ContainsKey(name))
			{
				Engine.Globals[name] = value;
				return;
			}
			if (Context != null && Context.TrySetValue(name, value))
				return;
			(frames.Count > 0 ? frames.Peek() : Engine.Globals)[name] = value;
		}

		/// <summary>
		/// User procedures take precedence over context functions, which take precedence over
		/// built-ins; arguments are evaluated only once these first two have declined.
		/// </summary>
		public object Call(string name, Expression[] args)
		{
			if (Engine.TryGetProcedure(name, out Procedure p))
				return Invoke(p, args);
			if (Context != null && Context.TryCall(this, name, args, out object result))
				return result;
			object[] values = new object[args.Length];
			for (int i = 0; i < args.Length; i++)
				values[i] = args[i].Eval(this);
			if (ScriptFunctions.IsFunction(name))
				return ScriptFunctions.Call(name, values, Culture);
			// An object (a report object or a collection) indexed by the arguments.
			object target = GetName(name);
			return GetMember(target, null, values);
		}

		private object Invoke(Procedure p, Expression[] args)
		{
			// Arguments are evaluated while the caller's frame is still on top, so they see the
			// caller's locals; missing arguments are null and extra ones are never evaluated.
			var locals = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
			for (int i = 0; i < p.Params.Count; i++)
				locals[p.Params[i]] = i < args.Length ? args[i].Eval(this) : null;
			if (p.IsFunction)
				locals[p.Name] = null;
			frames.Push(locals);
			try
			{
				p.Body.Run(this);
				// Clears Exit Sub or Exit Function (and any stray Exit) so the caller carries on;
				// the frame is popped even when the body throws.
				Exit = null;
				return p.IsFunction ? locals[p.Name] : null;
			}
			finally
			{
				frames.Pop();
			}
		}

		#region Values

		public static bool IsNumber(object v)
		{
			return v is double || v is int || v is long || v is decimal || v is float || v is short || v is byte || v is uint || v is ulong || v is ushort || v is sbyte;
		}

		public static double ToDouble(object v, CultureInfo culture)
		{
			switch (v)
			{
				case null: return 0;
				// True converts to -1 and False to 0.
				case bool b: return b ? -1 : 0;
				case DateTime d: return d.ToOADate();
				case string s:
					// Text is parsed in the script culture with thousands separators allowed, then
					// in the invariant culture; "1,5" under a comma-decimal culture gives 1.5.
					if (double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, culture, out double r))
						return r;
					if (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out r))
						return r;
					throw new ScriptException("Type mismatch: \"" + s + "\" is not a number.");
				case IConvertible c: return c.ToDouble(CultureInfo.InvariantCulture);
			}
			throw new ScriptException("Type mismatch: " + v.GetType().Name + " is not a number.");
		}

		/// <summary>
		/// Rounds half to even before truncating to long: 2.5 gives 2, 3.5 gives 4.
		/// </summary>
		public static long ToLong(object v, CultureInfo culture) => (long)Math.Round(ToDouble(v, culture), MidpointRounding.ToEven);

		public static bool ToBool(object v, CultureInfo culture)
		{
			switch (v)
			{
				case null: return false;
				case bool b: return b;
				// Text "True" or "False" (any case) converts directly; other text must parse as a
				// number, and any non-zero number is true.
				case string s when bool.TryParse(s, out bool r): return r;
			}
			return ToDouble(v, culture) != 0;
		}

		public static string ToText(object v, CultureInfo culture)
		{
			switch (v)
			{
				case null: return string.Empty;
				case bool b: return b ? "True" : "False";
				// Doubles use 15 significant digits, so 0.1 + 0.2 prints as 0.3 rather than its
				// full binary expansion.
				case double d: return d.ToString("G15", culture);
				case IFormattable f: return f.ToString(null, culture);
			}
			return v.ToString();
		}

		/// <summary>
		/// Compares two values: numbers as numbers, dates as dates, anything else as text. Null sorts first.
		/// </summary>
		public static int Compare(object a, object b, CultureInfo culture)
		{
			// Null and DBNull are equal to each other and sort before any other value.
			if (a == null || a is DBNull)
				return b == null || b is DBNull ? 0 : -1;
			if (b == null || b is DBNull)
				return 1;
			if (a is DateTime da && b is DateTime db)
				return da.CompareTo(db);
			// Booleans compare as numbers (True as -1), so True < False.
			bool na = IsNumber(a) || a is bool, nb = IsNumber(b) || b is bool;
			if (na && nb)
				return ToDouble(a, culture).CompareTo(ToDouble(b, culture));
			// A number against text compares numerically only when the text parses: Compare(10,
			// "9") is 1; two texts compare ordinally, so "10" sorts before "9".
			if (na && b is string sb && double.TryParse(sb, NumberStyles.Float, culture, out double db2))
				return ToDouble(a, culture).CompareTo(db2);
			if (nb && a is string sa && double.TryParse(sa, NumberStyles.Float, culture, out double da2))
				return da2.CompareTo(ToDouble(b, culture));
			return string.Compare(ToText(a, culture), ToText(b, culture), StringComparison.Ordinal);
		}

		public static object Arith(string op, object a, object b, CultureInfo culture)
		{
			// DateTime plus or minus a number shifts by that many days (fractions allowed); any
			// other operator with a date and a number gives null.
			if (a is DateTime dt && IsNumber(b))
			{
				double days = ToDouble(b, culture);
				return op == "+" ? dt.AddDays(days) : op == "-" ? dt.AddDays(-days) : null;
			}
			if (a is DateTime d1 && b is DateTime d2 && op == "-")
				return (d1 - d2).TotalDays;
			double x = ToDouble(a, culture), y = ToDouble(b, culture);
			switch (op)
			{
				case "+": return x + y;
				case "-": return x - y;
				case "*": return x * y;
				case "/":
					if (y == 0)
						throw new ScriptException("Division by zero.");
					return x / y;
				case "\\":
					if (Math.Round(y) == 0)
						throw new ScriptException("Division by zero.");
					// Integer division rounds both operands half to even before dividing and then
					// truncates: 7.6 \ 2 gives 8 / 2 = 4, and 7 \ 2 gives 3.
					return (double)(long)(Math.Round(x) / Math.Round(y));
				case "mod":
					if (Math.Round(y) == 0)
						throw new ScriptException("Division by zero.");
					// Mod rounds both operands half to even first: 7 mod 2.5 uses 7 mod 2 and
					// gives 1.
					return (double)((long)Math.Round(x) % (long)Math.Round(y));
				case "^": return Math.Pow(x, y);
			}
			throw new ScriptException("Unknown operator " + op);
		}

		public static object Binary(string op, object a, object b, CultureInfo culture)
		{
			if (a is DBNull) a = null;
			if (b is DBNull) b = null;
			switch (op)
			{
				case "&":
					return ToText(a, culture) + ToText(b, culture);
				case "+":
					// Plus concatenates two strings, concatenates when either side is text that is
					// not a number ("a" + 2 gives "a2"), adds numeric text ("1" + 2 gives 3), and
					// with a null side gives null unless the other side is text.
					if (a is string && b is string)
						return (string)a + (string)b;
					if (a == null || b == null)
						return a is string || b is string ? ToText(a, culture) + ToText(b, culture) : null;
					if ((a is string && !double.TryParse((string)a, NumberStyles.Float, culture, out _)) || (b is string && !double.TryParse((string)b, NumberStyles.Float, culture, out _)))
						return ToText(a, culture) + ToText(b, culture);
					return Arith(op, a, b, culture);
				case "-":
				case "*":
				case "/":
				case "\\":
				case "mod":
				case "^":
					// Null on either side of an arithmetic operator makes the result null instead
					// of throwing.
					if (a == null || b == null)
						return null;
					return Arith(op, a, b, culture);
				case "=": return Compare(a, b, culture) == 0;
				case "<>": return Compare(a, b, culture) != 0;
				case "<": return Compare(a, b, culture) < 0;
				case ">": return Compare(a, b, culture) > 0;
				case "<=": return Compare(a, b, culture) <= 0;
				case ">=": return Compare(a, b, culture) >= 0;
				// Is compares references, so it is true for the same object or for two nulls (for
				// example x Is Nothing).
				case "is": return ReferenceEquals(a, b);
				case "and":
					// And and Or are logical when either side is a bool and bitwise otherwise: 6
					// And 3 gives 2, 6 Or 3 gives 7, returned as double.
					if (a is bool || b is bool) return ToBool(a, culture) && ToBool(b, culture);
					return (double)(ToLong(a, culture) & ToLong(b, culture));
				case "or":
					if (a is bool || b is bool) return ToBool(a, culture) || ToBool(b, culture);
					return (double)(ToLong(a, culture) | ToLong(b, culture));
				case "xor":
					// Xor is always logical; numbers are first turned into booleans (non-zero is
					// true).
					return ToBool(a, culture) ^ ToBool(b, culture);
			}
			throw new ScriptException("Unknown operator " + op);
		}

		#endregion

		#region Members of objects

		private const BindingFlags MemberFlags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;

		/// <summary>
		/// Reads a property or field of an object, calls one of its methods, or indexes it (when
		/// <paramref name="name"/> is null). A value object with a Value is read through it.
		/// </summary>
		public static object GetMember(object target, string name, object[] args)
		{
			// Also throws for a null result of an earlier member, so a.b.c with a null b fails
			// here with the name of c.
			if (target == null)
				throw new ScriptException("Object required: " + name);
			Type t = target.GetType();
			if (name == null)
			{
				// A list indexed by one number uses that number truncated to int: index 1.9 reads
				// element 1.
				if (target is IList list && args.Length == 1 && IsNumber(args[0]))
					return list[(int)ToDouble(args[0], CultureInfo.InvariantCulture)];
				PropertyInfo indexer = FindIndexer(t, args);
				if (indexer != null)
					return Unwrap(indexer.GetValue(target, Convert(args, indexer.GetIndexParameters())));
				throw new ScriptException(t.Name + " cannot be indexed.");
			}
			if (args == null || args.Length == 0)
			{
				// Only a property without index parameters is matched here, so an indexed property
				// falls through to method and indexing lookup.
				PropertyInfo p = t.GetProperty(name, MemberFlags, null, null, Type.EmptyTypes, null);
				if (p != null)
					return Unwrap(p.GetValue(target, null));
				System.Reflection.FieldInfo f = t.GetField(name, MemberFlags);
				if (f != null)
					return Unwrap(f.GetValue(target));
			}
			// The first public instance method whose name matches case-insensitively and whose
			// parameter count equals the argument count is called; overloads with the same count
			// are not told apart by type.
			foreach (MethodInfo m in t.GetMethods(MemberFlags))
			{
				if (!string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase))
					continue;
				ParameterInfo[] ps = m.GetParameters();
				if (ps.Length != (args?.Length ?? 0))
					continue;
				return Unwrap(m.Invoke(target, Convert(args ?? new object[0], ps)));
			}
			// With arguments but no matching method, the member is read without arguments and its
			// value is indexed: obj.Items(0) reads Items, then takes element 0.
			if (args != null && args.Length > 0)
			{
				object member = GetMember(target, name, null);
				return GetMember(member, null, args);
			}
			throw new ScriptException(t.Name + " has no member " + name + ".");
		}

		/// <summary>
		/// A script value (an expression-or-constant property) reads as its value.
		/// </summary>
		private static object Unwrap(object v)
		{
			// Every value read through GetMember passes through here, so a script sees the current
			// value of an expression-or-constant property instead of the holder object.
			return v is IValueSource vs ? vs.GetValue() : v;
		}

		private static PropertyInfo FindIndexer(Type t, object[] args)
		{
			foreach (PropertyInfo p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance))
			{
				ParameterInfo[] ps = p.GetIndexParameters();
				if (ps.Length != args.Length)
					continue;
				bool ok = true;
				for (int i = 0; i < ps.Length && ok; i++)
					ok = ps[i].ParameterType == typeof(string) ? args[i] is string : IsNumber(args[i]) || !(args[i] is string);
				if (ok)
					return p;
			}
			return null;
		}

		private static object[] Convert(object[] args, ParameterInfo[] ps)
		{
			var result = new object[ps.Length];
			for (int i = 0; i < ps.Length; i++)
				result[i] = ConvertTo(args[i], ps[i].ParameterType);
			return result;
		}

		public static object ConvertTo(object value, Type type)
		{
			// Null becomes the default of a value type (0, false, an empty struct) and stays null
			// for a reference type.
			if (value == null)
				return type.IsValueType ? Activator.CreateInstance(type) : null;
			if (type.IsInstanceOfType(value))
				return value;
			Type u = Nullable.GetUnderlyingType(type) ?? type;
			if (u.IsEnum)
				return value is string s ? Enum.Parse(u, s, true) : Enum.ToObject(u, System.Convert.ToInt64(value, CultureInfo.InvariantCulture));
			if (u == typeof(System.Drawing.Color) && IsNumber(value))
				return System.Drawing.ColorTranslator.FromOle((int)System.Convert.ToInt64(value, CultureInfo.InvariantCulture));
			if (u == typeof(System.Drawing.Color) && value is string cs)
				return System.Drawing.ColorTranslator.FromHtml(cs);
			// An implicit conversion operator on the target type that takes exactly the source
			// type is used when present.
			MethodInfo op = u.GetMethod("op_Implicit", new[] { value.GetType() });
			if (op != null)
				return op.Invoke(null, new[] { value });
			if (value is IConvertible && typeof(IConvertible).IsAssignableFrom(u))
				return System.Convert.ChangeType(value, u, CultureInfo.InvariantCulture);
			// When nothing fits, the value is returned unconverted and the reflection call that
			// receives it reports the mismatch.
			return value;
		}

		/// <summary>
		/// Sets a property or field of an object. A script value property takes the value (or the expression when
		/// it starts with "=").
		/// </summary>
		public static void SetMember(object target, string name, object value, ScriptRuntime rt)
		{
			if (target == null)
				throw new ScriptException("Object required: " + name);
			Type t = target.GetType();
			PropertyInfo p = t.GetProperty(name, MemberFlags, null, null, Type.EmptyTypes, null);
			if (p != null)
			{
				// An expression-or-constant property is not replaced: its existing holder receives
				// the value through SetValue, together with the engine so a leading "=" can be
				// parsed as an expression.
				if (typeof(IScriptValue).IsAssignableFrom(p.PropertyType) && p.GetValue(target, null) is IScriptValue sv)
				{
					sv.SetValue(value, rt.Engine);
					return;
				}
				if (!p.CanWrite)
					throw new ScriptException(t.Name + "." + name + " is read-only.");
				p.SetValue(target, ConvertTo(value, p.PropertyType), null);
				return;
			}
			System.Reflection.FieldInfo f = t.GetField(name, MemberFlags);
			if (f != null)
			{
				f.SetValue(target, ConvertTo(value, f.FieldType));
				return;
			}
			throw new ScriptException(t.Name + " has no member " + name + ".");
		}

		#endregion
	}

	/// <summary>
	/// A VBScript-style script engine: parses expressions and statements (assignments, If, For, Do, Select Case,
	/// Dim, Sub and Function), keeps the global variables and procedures of a report, and evaluates them against
	/// the names the report supplies.
	/// </summary>
	public class ScriptEngine
	{
		/// <summary>
		/// Both dictionaries ignore case, matching the case-insensitive names of the language.
		/// </summary>
		internal readonly Dictionary<string, object> Globals = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		private readonly Dictionary<string, Procedure> procedures = new Dictionary<string, Procedure>(StringComparer.OrdinalIgnoreCase);

		/// <summary>
		/// Forgets the variables and procedures of the last run.
		/// </summary>
		public void Reset()
		{
			Globals.Clear();
			procedures.Clear();
		}

		/// <summary>
		/// Compares two values the way the script's comparison operators do.
		/// </summary>
		public int Compare(object a, object b)
		{
			// Uses the current culture, whereas script evaluation uses the context's culture, so
			// text that holds a number may compare differently here.
			return ScriptRuntime.Compare(a, b, CultureInfo.CurrentCulture);
		}

		internal void Define(Procedure p)
		{
			procedures[p.Name] = p;
		}

		internal bool TryGetProcedure(string name, out Procedure p)
		{
			return procedures.TryGetValue(name, out p);
		}

		/// <summary>
		/// The names of the Subs defined by the global scripts.
		/// </summary>
		public string[] GetSubs(bool userOnly)
		{
			var list = new List<string>();
			// Dictionary order is used, so the names come out in no defined order.
			foreach (Procedure p in procedures.Values)
				if (!p.IsFunction)
					list.Add(p.Name);
			return list.ToArray();
		}

		/// <summary>
		/// The names of the Functions defined by the global scripts.
		/// </summary>
		public string[] GetFunctions(bool userOnly)
		{
			var list = new List<string>();
			foreach (Procedure p in procedures.Values)
				if (p.IsFunction)
					list.Add(p.Name);
			return list.ToArray();
		}

		internal Expression ParseExpression(string text)
		{
			// Each call builds a new parser, so parsing keeps no state between texts; syntax
			// errors come out as ScriptException.
			return new ScriptParser(text).ParseWholeExpression();
		}

		internal Block ParseStatements(string text)
		{
			return new ScriptParser(text).ParseProgram();
		}

		internal object Evaluate(Expression expression, IScriptContext context)
		{
			// A new runtime per call means frames and Exit start empty each time, while Globals
			// and procedures are shared with every other run of this engine.
			return expression.Eval(new ScriptRuntime(this, context));
		}

		internal void Execute(Block block, IScriptContext context)
		{
			// Procedure statements in the block register their Subs and Functions here, so a
			// global script must be executed before expressions can call them.
			block.Run(new ScriptRuntime(this, context));
		}
	}

	/// <summary>
	/// Splits script text into tokens and builds expressions and statements from them.
	/// </summary>
	internal sealed class ScriptParser
	{
		private enum Kind { Name, Number, String, Date, Op, NewLine, End }

		private struct Token
		{
			public Kind Kind;
			public string Text;
			public object Value;
			public override string ToString() => Text;
		}

		private readonly List<Token> tokens = new List<Token>();
		private int pos;

		public ScriptParser(string text)
		{
			// The whole text is tokenized up front; a tokenizing error such as an unterminated
			// string surfaces from the constructor.
			Tokenize(text ?? string.Empty);
		}

		#region Tokens

		private void Tokenize(string s)
		{
			int i = 0;
			while (i < s.Length)
			{
				char c = s[i];
				// An apostrophe starts a comment up to the newline, which is left for the next
				// pass to turn into a NewLine token.
				if (c == '\'' )
				{
					while (i < s.Length && s[i] != '\n')
						i++;
					continue;
				}
				// A colon separates statements just as a line break does; "\r\n" yields two
				// NewLine tokens, which the parser skips alike.
				if (c == '\r' || c == '\n' || c == ':')
				{
					Add(Kind.NewLine, "\n");
					i++;
					continue;
				}
				if (char.IsWhiteSpace(c))
				{
					i++;
					continue;
				}
				// An underscore standing alone between whitespace (or at the very start or end of
				// the text) joins the next line, and no NewLine token is produced for the break.
				if (c == '_' && (i + 1 >= s.Length || char.IsWhiteSpace(s[i + 1])) && (i == 0 || char.IsWhiteSpace(s[i - 1])))
				{
					// Line continuation: skip to the next line.
					i++;
					while (i < s.Length && s[i] != '\n')
						i++;
					i++;
					continue;
				}
				if (c == '"')
				{
					var sb = new StringBuilder();
					i++;
					while (true)
					{
						if (i >= s.Length)
							throw new ScriptException("Unterminated string.");
						if (s[i] == '"')
						{
							// A doubled quote inside a string is one literal quote: "say ""hi"""
							// gives say "hi".
							if (i + 1 < s.Length && s[i + 1] == '"')
							{
								sb.Append('"');
								i += 2;
								continue;
							}
							i++;
							break;
						}
						sb.Append(s[i++]);
					}
					tokens.Add(new Token { Kind = Kind.String, Text = sb.ToString(), Value = sb.ToString() });
					continue;
				}
				if (c == '#')
				{
					int j = s.IndexOf('#', i + 1);
					if (j < 0)
						throw new ScriptException("Unterminated date.");
					string d = s.Substring(i + 1, j - i - 1);
					// Dates between # signs are parsed in the invariant culture, so #2020-01-31#
					// is read the same way whatever the report culture.
					if (!DateTime.TryParse(d, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime dt))
						throw new ScriptException("Invalid date: " + d);
					tokens.Add(new Token { Kind = Kind.Date, Text = d, Value = dt });
					i = j + 1;
					continue;
				}
				// Brackets allow names with spaces or other characters, e.g. [Order Date]; the
				// brackets are not part of the name.
				if (c == '[')
				{
					int j = s.IndexOf(']', i + 1);
					if (j < 0)
						throw new ScriptException("Unterminated name.");
					Add(Kind.Name, s.Substring(i + 1, j - i - 1));
					i = j + 1;
					continue;
				}
				// A number may start with a dot (.5 is 0.5) and may carry an exponent such as
				// 1e-3; all number literals become double.
				if (char.IsDigit(c) || (c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1])))
				{
					int j = i;
					while (j < s.Length && (char.IsDigit(s[j]) || s[j] == '.'))
						j++;
					if (j < s.Length && (s[j] == 'e' || s[j] == 'E') && j + 1 < s.Length && (char.IsDigit(s[j + 1]) || s[j + 1] == '-' || s[j + 1] == '+'))
					{
						j += 2;
						while (j < s.Length && char.IsDigit(s[j]))
							j++;
					}
					string n = s.Substring(i, j - i);
					tokens.Add(new Token { Kind = Kind.Number, Text = n, Value = double.Parse(n, CultureInfo.InvariantCulture) });
					i = j;
					continue;
				}
				// &H followed by hex digits is a hexadecimal literal: &HFF gives 255.0.
				if (c == '&' && i + 1 < s.Length && (s[i + 1] == 'H' || s[i + 1] == 'h'))
				{
					int j = i + 2;
					while (j < s.Length && Uri.IsHexDigit(s[j]))
						j++;
					string h = s.Substring(i + 2, j - i - 2);
					tokens.Add(new Token { Kind = Kind.Number, Text = h, Value = (double)Convert.ToInt64(h, 16) });
					i = j;
					continue;
				}
				if (char.IsLetter(c) || c == '_')
				{
					int j = i;
					while (j < s.Length && (char.IsLetterOrDigit(s[j]) || s[j] == '_'))
						j++;
					string name = s.Substring(i, j - i);
					// Rem starts a comment like an apostrophe does, matched as a whole word in any
					// case.
					if (string.Equals(name, "rem", StringComparison.OrdinalIgnoreCase))
					{
						while (j < s.Length && s[j] != '\n')
							j++;
					}
					else
					{
						Add(Kind.Name, name);
					}
					i = j;
					continue;
				}
				// Two-character operators are checked before single ones so "<=" is not split into
				// "<" and "=".
				string two = i + 1 < s.Length ? s.Substring(i, 2) : null;
				if (two == "<>" || two == "<=" || two == ">=")
				{
					Add(Kind.Op, two);
					i += 2;
					continue;
				}
				if ("+-*/\\^&=<>(),.!".IndexOf(c) >= 0)
				{
					Add(Kind.Op, c.ToString());
					i++;
					continue;
				}
				throw new ScriptException("Unexpected character '" + c + "'.");
			}
			// The End token is always last, so Peek never reads past the list while parsing stops
			// at End.
			Add(Kind.End, string.Empty);
		}

		private void Add(Kind kind, string text)
		{
			tokens.Add(new Token { Kind = kind, Text = text });
		}

		private Token Peek => tokens[pos];

		private Token Next() => tokens[pos++];

		private bool IsOp(string op) => Peek.Kind == Kind.Op && Peek.Text == op;

		private bool IsWord(string word) => Peek.Kind == Kind.Name && string.Equals(Peek.Text, word, StringComparison.OrdinalIgnoreCase);

		private bool IsWordAt(int offset, string word)
		{
			int p = pos + offset;
			return p < tokens.Count && tokens[p].Kind == Kind.Name && string.Equals(tokens[p].Text, word, StringComparison.OrdinalIgnoreCase);
		}

		private void Expect(string op)
		{
			if (!IsOp(op))
				throw new ScriptException("Expected '" + op + "' but found '" + Peek.Text + "'.");
			pos++;
		}

		private void ExpectWord(string word)
		{
			if (!IsWord(word))
				throw new ScriptException("Expected '" + word + "' but found '" + Peek.Text + "'.");
			pos++;
		}

		private string ExpectName()
		{
			if (Peek.Kind != Kind.Name)
				throw new ScriptException("Expected a name but found '" + Peek.Text + "'.");
			return Next().Text;
		}

		#endregion

		#region Expressions

		/// <summary>
		/// Newlines around the expression are allowed, but any other trailing token is an error, so
		/// "1 2" fails instead of yielding 1.
		/// </summary>
		public Expression ParseWholeExpression()
		{
			while (Peek.Kind == Kind.NewLine)
				pos++;
			Expression e = ParseExpression();
			while (Peek.Kind == Kind.NewLine)
				pos++;
			if (Peek.Kind != Kind.End)
				throw new ScriptException("Unexpected '" + Peek.Text + "' after the expression.");
			return e;
		}

		/// <summary>
		/// Precedence from loosest to tightest: Xor, Or, And, Not, comparisons and Is, &amp;, + and
		/// -, Mod, \, * and /, unary sign, ^, then member access and calls.
		/// </summary>
		private Expression ParseExpression() => ParseXor();

		private Expression ParseXor()
		{
			Expression e = ParseOr();
			// Eqv builds the same node as Xor.
			while (IsWord("xor") || IsWord("eqv"))
			{
				pos++;
				e = new BinaryExpr("xor", e, ParseOr());
			}
			return e;
		}

		private Expression ParseOr()
		{
			Expression e = ParseAnd();
			// OrElse and AndAlso parse to the same nodes as Or and And, so they short-circuit only
			// when the left side is a bool.
			while (IsWord("or") || IsWord("orelse"))
			{
				pos++;
				e = new BinaryExpr("or", e, ParseAnd());
			}
			return e;
		}

		private Expression ParseAnd()
		{
			Expression e = ParseNot();
			while (IsWord("and") || IsWord("andalso"))
			{
				pos++;
				e = new BinaryExpr("and", e, ParseNot());
			}
			return e;
		}

		private Expression ParseNot()
		{
			if (IsWord("not"))
			{
				pos++;
				return new UnaryExpr("not", ParseNot());
			}
			return ParseCompare();
		}

		private Expression ParseCompare()
		{
			Expression e = ParseConcat();
			while (true)
			{
				// Comparisons are left-associative: a < b < c compares the boolean result of a < b
				// with c.
				if (Peek.Kind == Kind.Op && (Peek.Text == "=" || Peek.Text == "<>" || Peek.Text == "<" || Peek.Text == ">" || Peek.Text == "<=" || Peek.Text == ">="))
				{
					string op = Next().Text;
					e = new BinaryExpr(op, e, ParseConcat());
				}
				else if (IsWord("is"))
				{
					pos++;
					e = new BinaryExpr("is", e, ParseConcat());
				}
				else
				{
					return e;
				}
			}
		}

		private Expression ParseConcat()
		{
			Expression e = ParseAdd();
			// Concatenation binds looser than arithmetic: 1 + 2 * 3 & "x" gives 7 & "x", which is
			// "7x".
			while (IsOp("&"))
			{
				pos++;
				e = new BinaryExpr("&", e, ParseAdd());
			}
			return e;
		}

		private Expression ParseAdd()
		{
			Expression e = ParseMod();
			while (IsOp("+") || IsOp("-"))
			{
				string op = Next().Text;
				e = new BinaryExpr(op, e, ParseMod());
			}
			return e;
		}

		private Expression ParseMod()
		{
			Expression e = ParseIntDiv();
			while (IsWord("mod"))
			{
				pos++;
				e = new BinaryExpr("mod", e, ParseIntDiv());
			}
			return e;
		}

		private Expression ParseIntDiv()
		{
			Expression e = ParseMul();
			while (IsOp("\\"))
			{
				pos++;
				e = new BinaryExpr("\\", e, ParseMul());
			}
			return e;
		}

		private Expression ParseMul()
		{
			Expression e = ParseUnary();
			while (IsOp("*") || IsOp("/"))
			{
				string op = Next().Text;
				e = new BinaryExpr(op, e, ParseUnary());
			}
			return e;
		}

		private Expression ParseUnary()
		{
			// The sign binds looser than ^, so -2 ^ 2 parses as -(2 ^ 2) and gives -4.
			if (IsOp("-") || IsOp("+"))
			{
				string op = Next().Text;
				return new UnaryExpr(op, ParseUnary());
			}
			return ParsePower();
		}

		private Expression ParsePower()
		{
			Expression e = ParsePostfix();
			while (IsOp("^"))
			{
				pos++;
				e = new BinaryExpr("^", e, ParsePostfix());
			}
			return e;
		}

		private Expression ParsePostfix()
		{
			Expression e = ParsePrimary();
			while (true)
			{
				// The bang operator is read like a dot, so Fields!Name and Fields.Name build the
				// same MemberExpr.
				if (IsOp(".") || IsOp("!"))
				{
					pos++;
					string name = ExpectName();
					if (IsOp("("))
						e = new CallExpr(e, name, ParseArgs());
					else
						e = new MemberExpr(e, name);
				}
				else if (IsOp("(") && !(e is NameExpr))
				{
					// A parenthesis after a member, call, literal or parenthesised expression
					// indexes its result, as in a.b(1)(2).
					e = new CallExpr(e, null, ParseArgs());
				}
				else
				{
					return e;
				}
			}
		}

		private Expression[] ParseArgs()
		{
			Expect("(");
			var args = new List<Expression>();
			if (!IsOp(")"))
			{
				do
				{
					// "*" alone stands for "all records" in Count(*).
					if (IsOp("*") && (tokens[pos + 1].Text == ")"))
					{
						// The star is replaced by the constant 1, so Count(*) receives a non-null
						// argument for every record.
						pos++;
						args.Add(new LiteralExpr(1d));
					}
					else
					{
						args.Add(ParseExpression());
					}
				}
				while (IsOp(",") && pos++ >= 0);
			}
			Expect(")");
			return args.ToArray();
		}

		private Expression ParsePrimary()
		{
			Token t = Peek;
			switch (t.Kind)
			{
				case Kind.Number:
				case Kind.String:
				case Kind.Date:
					pos++;
					return new LiteralExpr(t.Value);
				case Kind.Op when t.Text == "(":
					pos++;
					Expression e = ParseExpression();
					Expect(")");
					return e;
				case Kind.Name:
					pos++;
					switch (t.Text.ToLowerInvariant())
					{
						case "true": return new LiteralExpr(true);
						case "false": return new LiteralExpr(false);
						case "nothing":
						case "null":
						case "empty": return new LiteralExpr(null);
					}
					if (IsOp("("))
						return new CallExpr(null, t.Text, ParseArgs());
					return new NameExpr(t.Text);
			}
			throw new ScriptException("Unexpected '" + t.Text + "'.");
		}

		#endregion

		#region Statements

		public Block ParseProgram()
		{
			Block b = ParseBlock(null);
			if (Peek.Kind != Kind.End)
				throw new ScriptException("Unexpected '" + Peek.Text + "'.");
			return b;
		}

		/// <summary>
		/// Parses statements up to one of the given closing words (not consumed) or the end.
		/// </summary>
		private Block ParseBlock(string[] enders)
		{
			// Ending words are only looked at, not consumed; each caller consumes its own closing
			// words.
			var block = new Block();
			while (true)
			{
				while (Peek.Kind == Kind.NewLine)
					pos++;
				if (Peek.Kind == Kind.End)
					return block;
				if (enders != null)
					foreach (string end in enders)
					{
						// A two-word ender such as "end if" matches only when the next tokens are
						// exactly those words.
						string[] words = end.Split(' ');
						bool match = true;
						for (int i = 0; i < words.Length && match; i++)
							match = IsWordAt(i, words[i]);
						if (match)
							return block;
					}
				block.Items.Add(ParseStatement());
			}
		}

		private void EndOfStatement()
		{
			if (Peek.Kind != Kind.NewLine && Peek.Kind != Kind.End)
				throw new ScriptException("Unexpected '" + Peek.Text + "'.");
		}

		private Statement ParseStatement()
		{
			if (IsWord("dim") || IsWord("redim") || IsWord("private") || IsWord("public") || IsWord("const"))
			{
				// Dim, ReDim, Private, Public and Const all declare variables; followed by Sub or
				// Function they are only modifiers of a procedure.
				bool isConst = IsWord("const");
				pos++;
				if (IsWord("sub") || IsWord("function"))
					return ParseProcedure();
				var dim = new DimStatement();
				var block = new Block();
				block.Items.Add(dim);
				do
				{
					string name = ExpectName();
					dim.Names.Add(name);
					// Array bounds and "As Type" are parsed and discarded; every variable is
					// untyped.
					if (IsOp("("))
						ParseArgs();
					if (IsWord("as"))
					{
						pos++;
						ExpectName();
					}
					if (IsOp("="))
					{
						pos++;
						// An initializer becomes an assignment that runs right after the
						// declaration, inside the same block.
						block.Items.Add(new AssignStatement(new NameExpr(name), ParseExpression()));
					}
				}
				while (IsOp(",") && pos++ >= 0);
				EndOfStatement();
				// A plain Dim returns just the declaration; with initializers or Const the
				// declaration and assignments come back as one block.
				return isConst || block.Items.Count > 1 ? block : dim;
			}
			if (IsWord("sub") || IsWord("function"))
				return ParseProcedure();
			if (IsWord("if"))
				return ParseIf();
			if (IsWord("for"))
				return ParseFor();
			if (IsWord("do") || IsWord("while"))
				return ParseLoop();
			if (IsWord("select"))
				return ParseSelect();
			if (IsWord("exit"))
			{
				pos++;
				string what = ExpectName().ToLowerInvariant();
				EndOfStatement();
				return new ExitStatement { What = what };
			}
			// Call, Set and Let are accepted and skipped; the rest of the statement is parsed the
			// same way without them.
			if (IsWord("call"))
				pos++;
			if (IsWord("set") || IsWord("let"))
				pos++;
			Expression target = ParsePostfix();
			if (IsOp("="))
			{
				pos++;
				Expression value = ParseExpression();
				EndOfStatement();
				return new AssignStatement(target, value);
			}
			// A call without parentheses: Name arg1, arg2
			if (target is NameExpr n && Peek.Kind != Kind.NewLine && Peek.Kind != Kind.End && !IsWord("else") && !IsWord("end"))
			{
				var args = new List<Expression>();
				do
					args.Add(ParseExpression());
				while (IsOp(",") && pos++ >= 0);
				target = new CallExpr(null, n.Name, args.ToArray());
			}
			else if (target is NameExpr n2)
			{
				// A bare name on its own line is a call with no arguments, so it runs the Sub or
				// function of that name.
				target = new CallExpr(null, n2.Name, new Expression[0]);
			}
			return new ExprStatement(target);
		}

		private Statement ParseProcedure()
		{
			bool isFunction = IsWord("function");
			pos++;
			var p = new Procedure { Name = ExpectName(), IsFunction = isFunction };
			if (IsOp("("))
			{
				pos++;
				while (!IsOp(")"))
				{
					// ByVal, ByRef and Optional are skipped; every argument is passed as an
					// evaluated value and a missing one arrives as null.
					if (IsWord("byval") || IsWord("byref") || IsWord("optional"))
						pos++;
					p.Params.Add(ExpectName());
					if (IsWord("as"))
					{
						pos++;
						ExpectName();
					}
					if (IsOp(","))
						pos++;
				}
				Expect(")");
			}
			if (IsWord("as"))
			{
				pos++;
				ExpectName();
			}
			p.Body = ParseBlock(new[] { isFunction ? "end function" : "end sub" });
			// Skips the two words of "End Sub" or "End Function" that ParseBlock stopped at.
			pos += 2;
			return p;
		}

		private Statement ParseIf()
		{
			pos++;
			var st = new IfStatement();
			Expression cond = ParseExpression();
			ExpectWord("then");
			// Anything after Then on the same line makes a single-line If, which takes exactly one
			// statement for Then and one for Else.
			if (Peek.Kind != Kind.NewLine && Peek.Kind != Kind.End)
			{
				// Single-line If: statements up to Else or the end of the line.
				var thenBlock = new Block();
				thenBlock.Items.Add(ParseStatement());
				st.Branches.Add(new KeyValuePair<Expression, Block>(cond, thenBlock));
				if (IsWord("else"))
				{
					pos++;
					st.Else = new Block();
					st.Else.Items.Add(ParseStatement());
				}
				// A trailing End If after a single-line If is accepted and consumed.
				if (IsWord("end") && IsWordAt(1, "if"))
					pos += 2;
				return st;
			}
			Block body = ParseBlock(new[] { "elseif", "else", "end if" });
			st.Branches.Add(new KeyValuePair<Expression, Block>(cond, body));
			while (true)
			{
				if (IsWord("elseif"))
				{
					pos++;
					Expression c = ParseExpression();
					ExpectWord("then");
					st.Branches.Add(new KeyValuePair<Expression, Block>(c, ParseBlock(new[] { "elseif", "else", "end if" })));
				}
				else if (IsWord("else"))
				{
					pos++;
					// "Else If" on one line is treated like ElseIf and adds another branch.
					if (IsWord("if"))
					{
						pos++;
						Expression c = ParseExpression();
						ExpectWord("then");
						st.Branches.Add(new KeyValuePair<Expression, Block>(c, ParseBlock(new[] { "elseif", "else", "end if" })));
						continue;
					}
					st.Else = ParseBlock(new[] { "end if" });
				}
				else
				{
					ExpectWord("end");
					ExpectWord("if");
					return st;
				}
			}
		}

		private Statement ParseFor()
		{
			pos++;
			var st = new ForStatement { Var = ExpectName() };
			Expect("=");
			st.From = ParseExpression();
			ExpectWord("to");
			st.To = ParseExpression();
			if (IsWord("step"))
			{
				pos++;
				st.Step = ParseExpression();
			}
			st.Body = ParseBlock(new[] { "next" });
			ExpectWord("next");
			// An optional counter name after Next is skipped without checking it matches the loop
			// variable.
			if (Peek.Kind == Kind.Name)
				pos++;
			return st;
		}

		private Statement ParseLoop()
		{
			var st = new WhileStatement();
			if (IsWord("while"))
			{
				pos++;
				st.Condition = ParseExpression();
				st.Body = ParseBlock(new[] { "wend", "end while" });
				// While loops end with either Wend or End While.
				if (IsWord("wend"))
					pos++;
				else
					pos += 2;
				return st;
			}
			pos++;
			if (IsWord("while") || IsWord("until"))
			{
				st.Until = IsWord("until");
				pos++;
				st.Condition = ParseExpression();
			}
			st.Body = ParseBlock(new[] { "loop" });
			ExpectWord("loop");
			// A condition after Loop is taken only when Do had none; it makes the loop test after
			// each pass, so the body runs at least once.
			if (st.Condition == null && (IsWord("while") || IsWord("until")))
			{
				st.Until = IsWord("until");
				pos++;
				st.Condition = ParseExpression();
				st.TestAfter = true;
			}
			return st;
		}

		private Statement ParseSelect()
		{
			pos++;
			ExpectWord("case");
			var st = new SelectStatement { Value = ParseExpression() };
			while (true)
			{
				while (Peek.Kind == Kind.NewLine)
					pos++;
				if (IsWord("end"))
				{
					pos++;
					ExpectWord("select");
					return st;
				}
				ExpectWord("case");
				// Case Else sets the fallback block; cases listed after it are still parsed and
				// tried first at run time.
				if (IsWord("else"))
				{
					pos++;
					st.Else = ParseBlock(new[] { "case", "end select" });
					continue;
				}
				var values = new List<Expression>();
				// A case line may list several values separated by commas; any one equal to the
				// selector selects the block.
				do
					values.Add(ParseExpression());
				while (IsOp(",") && pos++ >= 0);
				st.Cases.Add(new KeyValuePair<List<Expression>, Block>(values, ParseBlock(new[] { "case", "end select" })));
			}
		}

		#endregion
	}
}
