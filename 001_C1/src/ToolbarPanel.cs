using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// A row of buttons that the chart's design-time interface draws on the chart.
/// </summary>
internal class ToolbarPanel
{
	readonly List<ToolbarButton> _buttons = new List<ToolbarButton>();
	Rectangle _bounds;

	/// <summary>The buttons, in the order shown.</summary>
	internal List<ToolbarButton> Buttons
	{
		get { return _buttons; }
	}

	/// <summary>Where the toolbar is, in chart pixels.</summary>
	internal Rectangle Bounds
	{
		get { return _bounds; }
		set { _bounds = value; }
	}

	/// <summary>The tool tip of the button at the point, or an empty string.</summary>
	internal string GetToolTipText(int x, int y)
	{
		foreach (ToolbarButton button in _buttons)
		{
			if (button.ButtonBounds.Contains(x, y))
				return button.ToolTip != null ? button.ToolTip : "";
		}
		return "";
	}
}
