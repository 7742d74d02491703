/*
 * Button that shows a compass direction in its text and edits it through a CompassEditorForm
 * opened on click, reading the chosen direction back once the form closes.
 */
using System;
using System.ComponentModel;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

internal class CompassEditorButton : FillSwatchBase
{
	private CompassEnum _value = CompassEnum.East;

	private bool _showStyle;

	public bool ShowDirectionButtons
	{
		set
		{
			_showStyle = value;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public CompassEnum Direction
	{
		get
		{
			return _value;
		}
		set
		{
			_value = value;
			// Each assignment rebuilds the caption from the localized prefix plus the enum name.
			Text = LocalizationManager.GetString("Position: ") + _value.ToString();
			Invalidate();
		}
	}


	/// <summary>
	/// Raises the Click event.
	/// </summary>
	protected override void OnClick(EventArgs e)
	{
		CompassEditorForm compassForm = new CompassEditorForm(this);
		
		compassForm.Direction = Direction;
		compassForm.ShowDirectionButtons = _showStyle;
		// Returns only after the form hides, because WaitForClose defaults to true, so the next
		// line reads the user's choice.
		compassForm.ShowCustomTitleBar();

		Direction = compassForm.Direction;

		base.OnClick(e);
	}
}
