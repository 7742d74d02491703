/// <summary>
/// StyleRenderer subclass adding no behavior; InitializeStyles just defers to base.
/// </summary>
internal class StyleSheet : StyleRenderer
{
	public override void InitializeStyles()
	{
		base.InitializeStyles();
	}

	public StyleSheet()
		: base()
	{
	}
}
