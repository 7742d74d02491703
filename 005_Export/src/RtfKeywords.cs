/// <summary>RTF control words of table cells: merging, borders and padding units.</summary>
internal static class U
{
	internal const string clmgf = "clmgf";
	internal const string clmrg = "clmrg";
	internal const string clvmgf = "clvmgf";
	internal const string clvmrg = "clvmrg";
	internal const string clbrdrt = "clbrdrt";
	internal const string clbrdrl = "clbrdrl";
	internal const string clbrdrb = "clbrdrb";
	internal const string clbrdrr = "clbrdrr";
	internal const string brdrnone = "brdrnone";
	internal const string clpadfl = "clpadfl";
}
