using System;
using C1.Win.C1ChartBase;

/// <summary>
/// Carries the style that changed and optional text, data and context taken from the underlying
/// MessageEventArgs.
/// </summary>
internal class StyleChangeEventArgs : EventArgs
{
	public readonly baseChartStyle Style;
	/// <summary>
	/// Text defaults to the empty string rather than null when the constructor is given only a
	/// style.
	/// </summary>
	public readonly string Text = "";
	public readonly object Data;
	public readonly object Context;

	public StyleChangeEventArgs(baseChartStyle style)
	{
		this.Style = style;
	}
	public StyleChangeEventArgs(baseChartStyle style, string text)
	{
		this.Style = style;
		this.Text = text;
	}
	public StyleChangeEventArgs(baseChartStyle style, MessageEventArgs args)
	{
		this.Style = style;
		this.Text = args.Message;
		this.Data = args.Context;
		this.Context = args.State;
	}
}
