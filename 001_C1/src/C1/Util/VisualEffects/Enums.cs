namespace C1.Util.VisualEffects
{
	/// <summary>
	/// Specifies the shape of the light of a visual effect.
	/// </summary>
	public enum LightShape
	{
		Rectangle,
		Ellipse,
		Edge,
	}

	/// <summary>
	/// Specifies how the light of a visual effect fades.
	/// </summary>
	public enum LightGradient
	{
		Triangle,
		SigmeBell,
	}
}
