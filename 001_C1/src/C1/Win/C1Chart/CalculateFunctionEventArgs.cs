using System;

namespace C1.Win.C1Chart
{
	#region CalculateFunctionEventArgs
  /// <summary>
  /// Carries a function parameter to a handler, which may overwrite Result with the computed value.
  /// </summary>
  public class CalculateFunctionEventArgs : EventArgs
  {
    double t, r;

    internal CalculateFunctionEventArgs(double _t, double _r)
    { t = _t; r = _r; }

    public double Parameter { get { return t; } }
    public double Result { get { return r; } set { r = value; } }
  }
	#endregion
}
