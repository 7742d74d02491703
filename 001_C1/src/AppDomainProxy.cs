using System;
using System.CodeDom.Compiler;
using System.CodeDom;
using System.Reflection;
using System.Collections;
using System.Collections.Generic;
using C1.Win.C1Chart;

/// <summary>
/// Compiles and executes user function expressions.
/// </summary>
internal class FunctionCompiler: MarshalByRefObject
{
	/// <summary>
	/// flag used to specify persistence should be used instead of serialization
	/// </summary>
	private bool bPersistInSandbox = false;

	/// <summary>
	/// dictionary used to store compiled expressions whenever bPersistInSandbox is true
	/// </summary>
	private System.Collections.Generic.Dictionary<string, object> dictCompiledExpressions;

	public FunctionCompiler()
	{
		this.init();
	}

	/// <summary>
	/// Both providers are made lazily, so the one for a language is created only when that language
	/// is first compiled.
	/// </summary>
	private CodeDomProvider _cp;
	/// <summary>
	/// CodeDomProvider instance that will default to CSharpCodeProvider.
	/// </summary>
	private CodeDomProvider CodeProvider
	{
		get
		{
			if (_cp == null)
				_cp = new Microsoft.CSharp.CSharpCodeProvider();
			return _cp;
		}
	}

	/// <summary>
	/// VB.NET compiler
	/// </summary>
	private CodeDomProvider _cpVB;
	
	/// <summary>
	/// VB.NET CodeDomProvider
	/// </summary>
	private CodeDomProvider VBCodeProvider
	{	get	{ if (_cpVB == null) _cpVB = new Microsoft.VisualBasic.VBCodeProvider(); return _cpVB;} }

	/// <summary>
	/// When set, compiled objects stay inside this domain and callers get a string key instead. The
	/// proxy turns this on.
	/// </summary>
	public bool HandleMode
	{
		get { return bPersistInSandbox; }
		set { bPersistInSandbox = value; }
	}

	/// <summary>
	/// Simple helper to set up the basic code needed for expression compilation. 
	/// </summary>
	private void init()
	{
		// The skeleton is namespace UserFunction, public class Calculator and public double
		// Calculate(). It is shared by every compile, and only its parameter and body change.
		_ccu.Namespaces.Add(_cns);
		_cns.Imports.Add(new CodeNamespaceImport("System"));
		_cns.Types.Add(_cls);
		_cm.ReturnType = new CodeTypeReference(typeof(double));
		_cls.TypeAttributes = System.Reflection.TypeAttributes.Public;
		_cls.Members.Add(_cm);
		_cm.Attributes = MemberAttributes.Public;
		_cm.Name = "Calculate";
	}
	
	private CodeCompileUnit _ccu = new CodeCompileUnit();

	private CodeNamespace _cns = new CodeNamespace("UserFunction");

	private CodeMemberMethod _cm= new CodeMemberMethod();

	private CodeTypeDeclaration _cls = new CodeTypeDeclaration("Calculator");

	private CompilerResults _cr;

	/// <summary>
	/// Executes the compiled expression.
	/// </summary>
	/// <param name="o">
	/// Compiled expression</param>
	/// <param name="d">Double value that is an ordinate for plotting</param>
	/// <returns>
	/// Double value that is a result of executing the compiled expression.
	/// </returns>
	public double Calculate(object o, double d)
	{
		double dv = double.NaN;
		string se = o as string;
		// A string is treated as a key only once the dictionary exists. An unknown key returns NaN
		// rather than throwing.
		if (se != null && dictCompiledExpressions != null)
		{
			if (dictCompiledExpressions.ContainsKey(se))
				o = dictCompiledExpressions[se];
			else
				return dv;	// not found
		}
		// first try as ISimpleFunction object
		ISimpleFunction sf = o as ISimpleFunction;
		if (sf != null)
		{
			dv = sf.Calculate(d);
		}
		else
		{
			// A compiled object that does not implement ISimpleFunction is called by reflection
			// through its public Calculate method. Without one, the result stays NaN.
			MethodInfo m = o.GetType().GetMethod("Calculate");
			if (m != null)
			{
				object[] args = new object[]{d};
				dv = (double)m.Invoke(o,args);
			}
		}
		return dv;
	}

	/// <summary>
	/// Executes the compiled expression.
	/// </summary>
	/// <param name="o">
	/// Compiled expression</param>
	/// <param name="d">Double values that are ordinates for plotting</param>
	/// <returns>
	/// Double values that are results of executing the compiled expression.
	/// </returns>
	public double[] Calculate(object o, double[] d)
	{
		double[] dv = null;
		// A null or empty input array gives null, not an empty array.
		if (d == null || d.Length == 0)
			return dv;
		string se = o as string;
		if (se != null && dictCompiledExpressions != null)
		{
			if (dictCompiledExpressions.ContainsKey(se))
				o = dictCompiledExpressions[se];
			else
				return dv;	// not found
		}
		// first try as ISimpleFunction object
		ISimpleFunction sf = o as ISimpleFunction;
		dv = new double[d.Length];
		if (sf != null)
		{
			for (int i = 0; i < d.Length; i++ )
				dv[i] = sf.Calculate(d[i]);
		}
		else
		{
			// If no Calculate method is found, the result array keeps its default zeros rather
			// than NaN.
			MethodInfo m = o.GetType().GetMethod("Calculate");
			if (m != null)
			{
				// A single argument array is reused for every Invoke call to avoid allocating one
				// per point.
				object[] args = new object[1];
				for (int i = 0; i < d.Length; i++)
				{
					args[0] = d[i];
					dv[i] = (double)m.Invoke(o, args);
				}
			}
		}
		return dv;
	}
	
	/// <summary>
	/// Compiles the expression.
	/// </summary>
	/// <param name="iCodeLanguage">Expression language</param>
	/// <param name="iCodeType">Type of expression</param>
	/// <param name="st">String that contains expression</param>
	/// <param name="r">Formal expression parameter.</param>
	/// <param name="le">List that receives the compilation errors.</param>
	/// <returns>
	/// An instance of an already compiled expression that can be used(executed) later.
	/// </returns>
	public object CompileById(int iCodeLanguage,int iCodeType, string st, string r, System.Collections.ArrayList le, string fun_k, bool bExistingInterface)
	{
		// Enums cross the domain boundary as ints and are turned back into enums here.
		return this.CompileFunction((FunctionCodeLanguageEnum)Enum.ToObject(typeof(FunctionCodeLanguageEnum), iCodeLanguage), (FunctionCodeTypeEnum)Enum.ToObject(typeof(FunctionCodeTypeEnum), iCodeType), st, r, le, fun_k, bExistingInterface);
	}

	public object CompileFunction(FunctionCodeLanguageEnum iCodeLanguage, FunctionCodeTypeEnum iCodeType, string st, string r, System.Collections.ArrayList le, string fun_k, bool bExistingInterface)
	{
		// Create a provider for selected .NET language 
		CodeDomProvider p = (iCodeLanguage == FunctionCodeLanguageEnum.CSharp)?this.CodeProvider:this.VBCodeProvider;

		// System.Object is default base type, must be removed. 
		_cls.BaseTypes.Clear();
		if (!bExistingInterface)
		{
			if (iCodeLanguage == FunctionCodeLanguageEnum.CSharp)
				_cls.BaseTypes.Add(typeof(ISimpleFunction));
			else
			{
				// For Visual Basic, object is listed first so that ISimpleFunction is emitted as
				// an implemented interface rather than as a base class.
				_cls.BaseTypes.Add(typeof(object));
				_cls.BaseTypes.Add(typeof(ISimpleFunction));
			}
		}

		CodeCompileUnit cu = _ccu;
		switch (iCodeType)
		{
			case FunctionCodeTypeEnum.Formula: // simple expression string only - build around into unit, class and method
			case FunctionCodeTypeEnum.Method:
				_cm.Statements.Clear();
				_cm.Parameters.Clear();
				_cm.Parameters.Add(new CodeParameterDeclarationExpression(typeof(double),r));
				_cm.ImplementationTypes.Clear();

				string se;
				if (iCodeLanguage == FunctionCodeLanguageEnum.CSharp)
				{
					// In C#, an expression becomes "return <expr>;". Method code is used as the
					// full body.
					se = iCodeType == FunctionCodeTypeEnum.Formula? "return "+ st + ";": st;
				}
				else
				{
					if (!bExistingInterface)
						_cm.ImplementationTypes.Add(typeof(ISimpleFunction));
					se = iCodeType == FunctionCodeTypeEnum.Formula? "return "+ st: st;
				}
				_cm.Statements.Add(new CodeExpressionStatement(new CodeSnippetExpression(se)));
				break;
			case FunctionCodeTypeEnum.Unit: // complete compilation unit
				if (iCodeLanguage == FunctionCodeLanguageEnum.CSharp)
				{
					if (bExistingInterface)
						cu = new CodeSnippetCompileUnit("namespace UserFunction{ public interface ISimpleFunction{double Calculate( double x);}}" + st);
					else
						cu = new CodeSnippetCompileUnit("using C1.Win.C1Chart;\n" + st);
				}
				else
				{
					if (bExistingInterface)
						cu = new CodeSnippetCompileUnit("Namespace UserFunction\nInterface ISimpleFunction\nFunction Calculate(x as double) as double\nEnd Interface\nEnd Namespace\n" + st);
					else
						cu = new CodeSnippetCompileUnit("imports C1.Win.C1Chart\n" + st);
				}
				break;
		}

		System.CodeDom.Compiler.CompilerParameters cpa;
		if (bExistingInterface)
			cpa = new System.CodeDom.Compiler.CompilerParameters(new string[] { "mscorlib.dll" });
		else
			cpa = new System.CodeDom.Compiler.CompilerParameters(new string[] { "mscorlib.dll", System.Reflection.Assembly.GetExecutingAssembly().Location });
		// The assembly is loaded into the current domain, which is the sandbox domain when called
		// through the proxy.
		cpa.GenerateInMemory = true; // we will run it, get return value and assembly out..
		
		_cr = null;
		try
		{
			if (p != null)
			{
				_cr = p.CompileAssemblyFromDom(cpa,cu);
			}
		}
		catch
		{
			return null;
		}
		
		if (_cr == null) // some underlying problem - .NET executable not found..
		{
			return null;
		}

		if (_cr.Errors.Count > 0) // compile error, copy information to the error list 
		{
			int n = _cr.Errors.Count;
			if (le != null)
			{
				for (int i=0; i < n; i++)
				{
					// Each error is prefixed with fun_k, for example "X: ", so callers can tell
					// which formula failed.
					le.Add(string.Format("{0} {1}",fun_k, _cr.Errors[i].ErrorText));
				}
			}
			return null;
		}

		// Unit code must declare UserFunction.Calculator itself, or CreateInstance finds no type
		// and null is returned.
		System.Object o = _cr.CompiledAssembly.CreateInstance("UserFunction.Calculator");
		if (bPersistInSandbox && o != null)
		{
			if (dictCompiledExpressions == null)
				dictCompiledExpressions = new Dictionary<string, object>();

			// create a unique key
			string sKey = System.Guid.NewGuid().ToString();
			dictCompiledExpressions.Add(sKey, o);

			o = sKey;   // don't bother returning the entire object, since we'll already have it stored in the dictionary
		}
		return o;
	}

	/// <summary>
	/// Gets the error messages of the last compilation.
	/// </summary>
	public string[] Errors
	{
		get
		{
			// This reads the results of the last compile; none if nothing was compiled or the
			// last compile threw.
			int n = _cr == null ? 0 : _cr.Errors.Count;
			string[] sa = new string[n];
			for (int i=0; i<n; i++)
			{
				sa[i] = _cr.Errors[i].ErrorText;
			}
			return sa;
		}
	}
}


/// <summary>
/// Represents a FunctionCompiler living in another AppDomain.
/// The actual object is accessed through the 'Processor' member.
/// 
/// All arguments and returned types of public methods must be serializable.
/// Arrays, strings, numbers and dates can pass through the boudaries of the AppDomain.
/// </summary>
internal class FunctionCompilerProxy : AppDomainProxy<FunctionCompiler>
{
	public FunctionCompilerProxy()
		: base(null, true)
	{
		if (Processor != null)
		{
			// Keeps compiled objects inside the sandbox and passes only string keys across the
			// boundary, so no user-compiled type has to be marshalled.
			Processor.HandleMode = true;
		}
	}
	public FunctionCompilerProxy(bool privateDomain)
		: base(null, privateDomain)
	{
		if (Processor != null)
		{
			Processor.HandleMode = true;
		}
	}
	// arguments and return values must be serializable
	// use arrays, numbers, strings, datetimes..
	public object CompileInProxy(FunctionCodeLanguageEnum iCodeLanguage,FunctionCodeTypeEnum iCodeType, string st, string r, System.Collections.ArrayList le, string fun_k, bool bExistingInterface)
	{
		if (Processor != null)
		{
			int iCL = (int)iCodeLanguage;
			int iCT = (int)iCodeType;
			object o = Processor.CompileById(iCL, iCT, st, r, le, fun_k, bExistingInterface);
			// le reached the other domain as a copy: the errors are read back from there
			if (o == null && le != null)
				foreach (string error in CompileErrors)
					le.Add(string.Format("{0} {1}", fun_k, error));
			return o;
		}
		return null;
	}

	/// <summary>
	/// Read compilation error messages, if get null, the compilation was successful
	/// </summary>
	public string[] CompileErrors
	{
		get
		{
			if (Processor == null)
				return null;

			return Processor.Errors;
		}
	}

	public double Calculate(object o, double d)
	{
		// Unlike the other members, this does not check Processor for null.
		return Processor.Calculate(o,d);	// delegate
	}

	public double[] Calculate(object o, double[] d)
	{
		return Processor.Calculate(o,d);	// delegate
	}
}
