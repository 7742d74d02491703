/// <summary>
/// Editor for the gradient style of a plot area.
/// </summary>
internal class GradientStyleEditor : GradientStyleEditorBase
{
}

/// <summary>
/// Editor for the hatch style of a plot area.
/// </summary>
internal class HatchStyleEditor2 : HatchStyleEditor
{
}
