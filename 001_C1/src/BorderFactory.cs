using System.Drawing;
using C1.Util.Styles.Borders;

/// <summary>
/// Creates the border objects stored in a style's Border attribute. A style's border is never
/// changed in place where it may be shared: a changed copy is made instead.
/// </summary>
internal static class BorderFactory
{
	/// <summary>
	/// A border of the given line style, colour and uniform width.
	/// </summary>
	internal static Border2 Create(BorderStyleEnum style, Color color, int thickness)
	{
		Border2 border = new Border2(style, color, thickness);
		border.Thickness = thickness;
		return border;
	}

	/// <summary>
	/// A border of the given line style, colour and width, with rounded corners.
	/// </summary>
	internal static Border2 Create(BorderStyleEnum style, Color color, int thickness,
		int topLeft, int topRight, int bottomRight, int bottomLeft)
	{
		Border2 border = Create(style, color, thickness);
		border.TopLeftRadius = topLeft;
		border.TopRightRadius = topRight;
		border.BottomRightRadius = bottomRight;
		border.BottomLeftRadius = bottomLeft;
		return border;
	}

	/// <summary>
	/// A copy of source with another line style. A source without width gets a width of one, so
	/// the new style shows.
	/// </summary>
	internal static Border2 Create(BorderStyleEnum style, Border2 source)
	{
		if (source == null)
			return Create(style, Color.Transparent, 1);
		int thickness = source.Thickness;
		if (thickness <= 0 && style != BorderStyleEnum.None)
			thickness = 1;
		return Create(style, source.Color, thickness,
			source.TopLeftRadius, source.TopRightRadius, source.BottomRightRadius, source.BottomLeftRadius);
	}
}
