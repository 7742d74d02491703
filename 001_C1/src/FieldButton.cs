using System;
using System.Windows.Forms;

/// <summary>
/// 用于代码设计适应的自定义下拉列表。
/// </summary>
internal class FieldButton : FieldSelectorBase
{
	public FieldButton()
	{
	}
	/// <summary>
	/// Copies the inner button's text before painting so the displayed text follows the current
	/// selection.
	/// </summary>
	protected override void OnPaint(PaintEventArgs e)
	{
		this.Text = Convert.ToString(SelectedValue);
		base.OnPaint(e);
	}

	/// <summary>
	/// Indicates the currently selected item.
	/// </summary>
	public string FieldName
	{
		// Returns the inner button's text, which may be the "none" entry rather than a field name.
		get
		{
			return Convert.ToString(SelectedValue);
		}
	}
}
