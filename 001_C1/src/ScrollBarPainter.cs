/*
 * Draws scroll bar parts (arrow buttons, thumbs, grips and tracks) through ScrollBarRenderer,
 * picking the horizontal or vertical variant from the orientation. Each method first converts the
 * button style with ToState, and the class keeps no state of its own, so calls can come in any
 * order.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

/// <summary>
/// Draws the parts of the axis scroll bars with the scroll bar of the current visual style.
/// </summary>
internal class ScrollBarPainter
{
	/// <summary>
	/// Only Hot and Pressed have their own entries; every other style value falls back to Normal.
	/// </summary>
	private static ScrollBarState ToState(ButtonVisualStyle style)
	{
		switch (style)
		{
			case ButtonVisualStyle.Hot: return ScrollBarState.Hot;
			case ButtonVisualStyle.Pressed: return ScrollBarState.Pressed;
			default: return ScrollBarState.Normal;
		}
	}

	/// <summary>
	/// Draws an arrow button; increase points right or down.
	/// </summary>
	internal void DrawArrowButton(Graphics g, Rectangle r, Orientation orientation, ButtonVisualStyle style, bool increase)
	{
		ScrollBarArrowButtonState state;
		ScrollBarState s = ToState(style);
		// Direction comes from orientation and increase, and the variant from s. Horizontal gives
		// Right or Left, vertical gives Down or Up, so Horizontal with increase and Pressed gives
		// RightPressed.
		if (orientation == Orientation.Horizontal)
			state = increase ? (s == ScrollBarState.Hot ? ScrollBarArrowButtonState.RightHot : s == ScrollBarState.Pressed ? ScrollBarArrowButtonState.RightPressed : ScrollBarArrowButtonState.RightNormal)
				: (s == ScrollBarState.Hot ? ScrollBarArrowButtonState.LeftHot : s == ScrollBarState.Pressed ? ScrollBarArrowButtonState.LeftPressed : ScrollBarArrowButtonState.LeftNormal);
		else
			state = increase ? (s == ScrollBarState.Hot ? ScrollBarArrowButtonState.DownHot : s == ScrollBarState.Pressed ? ScrollBarArrowButtonState.DownPressed : ScrollBarArrowButtonState.DownNormal)
				: (s == ScrollBarState.Hot ? ScrollBarArrowButtonState.UpHot : s == ScrollBarState.Pressed ? ScrollBarArrowButtonState.UpPressed : ScrollBarArrowButtonState.UpNormal);
		// ScrollBarRenderer.IsSupported is not checked here, so callers need visual styles
		// enabled.
		ScrollBarRenderer.DrawArrowButton(g, r, state);
	}

	/// <summary>
	/// Thumb and grip use the same mapping, so passing both the same style gives matching states.
	/// </summary>
	internal void DrawThumb(Graphics g, Rectangle r, Orientation orientation, ButtonVisualStyle style)
	{
		if (orientation == Orientation.Horizontal)
			ScrollBarRenderer.DrawHorizontalThumb(g, r, ToState(style));
		else
			ScrollBarRenderer.DrawVerticalThumb(g, r, ToState(style));
	}

	internal void DrawThumbGrip(Graphics g, Rectangle r, Orientation orientation, ButtonVisualStyle style)
	{
		if (orientation == Orientation.Horizontal)
			ScrollBarRenderer.DrawHorizontalThumbGrip(g, r, ToState(style));
		else
			ScrollBarRenderer.DrawVerticalThumbGrip(g, r, ToState(style));
	}

	/// <summary>
	/// Draws the track; upper selects the track before the thumb.
	/// </summary>
	internal void DrawTrack(Graphics g, Rectangle r, Orientation orientation, ButtonVisualStyle style, bool upper)
	{
		if (orientation == Orientation.Horizontal)
		{
			// With upper set, the horizontal track is the left part and the vertical track is the
			// upper part.
			if (upper)
				ScrollBarRenderer.DrawLeftHorizontalTrack(g, r, ToState(style));
			else
				ScrollBarRenderer.DrawRightHorizontalTrack(g, r, ToState(style));
		}
		else if (upper)
			ScrollBarRenderer.DrawUpperVerticalTrack(g, r, ToState(style));
		else
			ScrollBarRenderer.DrawLowerVerticalTrack(g, r, ToState(style));
	}
}
