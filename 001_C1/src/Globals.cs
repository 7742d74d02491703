/// <summary>
/// State shared by the chart's design-time editors.
/// </summary>
internal static class Globals
{
	/// <summary>Set while the fill picker of a fill swatch is open.</summary>
	internal static bool DisplayingCSS;
}

/// <summary>
/// Pictures of the chart's editors. No arrow pictures ship with the chart, so the collapse
/// panel shows its text arrows.
/// </summary>
internal static class FillImages
{
	internal static System.Drawing.Image[] ArrowImageList
	{
		get { return null; }
	}
}
