/*
 * Carries an input value and a result for a function calculation; handlers read Parameter and may
 * replace Result, the only settable member.
 */
using System;

namespace C1.Win.C1Chart
{
	#region CalculateFunctionEventArgs
  public class CalculateFunctionEventArgs : EventArgs
  {
    double parameter, result;

    internal CalculateFunctionEventArgs(double _parameter, double _result)
    { parameter = _parameter; result = _result; }

    public double Parameter { get { return parameter; } }
    public double Result { get { return result; } set { result = value; } }
  }
	#endregion
}
