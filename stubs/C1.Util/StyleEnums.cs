// Stand-in for the outside C1.Util.Styles enums used by the chart style engine (001_C1, 003_Win).
using System.Drawing.Drawing2D;

namespace C1.Util.Styles
{
	/// <summary>Names of the attributes a style holds; the style engine keys its attribute table by these names.</summary>
	public enum StyleAttributesEnum
	{
		BackColor,
		ForeColor,
		Opaque,
		Font,
		Trimming,
		Wrap,
		VerticalText,
		Margins,
		Padding,
		Border,
		AlignHorz,
		AlignVert,
		AlignImage,
		Spacing,
		Rotation,
		BackColor2,
		GradientStyle,
		HatchStyle,
	}

	/// <summary>Horizontal alignment of a style's content.</summary>
	public enum AlignHorzEnum
	{
		Near,
		Center,
		Far,
		Justify,
		General,
		AutoCenter,
	}

	/// <summary>Vertical alignment of a style's content.</summary>
	public enum AlignVertEnum
	{
		Top,
		Center,
		Bottom,
	}

	/// <summary>Placement of a style's image relative to its text.</summary>
	public enum AlignImageEnum
	{
		Left,
		Right,
		Top,
		Bottom,
		Center,
		Scale,
		Stretch,
		Tile,
		Hide,
	}

	/// <summary>Rotation of a style's content.</summary>
	public enum RotationEnum
	{
		Rotate0,
		Rotate90,
		Rotate180,
		Rotate270,
	}

	/// <summary>Gradient filling of a style's background.</summary>
	public enum GradientStyleEnum
	{
		None,
		Horizontal,
		Vertical,
		Diagonal,
		DiagonalBack,
		Radial,
		FromCenter,
		HorizontalCenter,
		VerticalCenter,
		DiagonalCenter,
		DiagonalBackCenter,
	}

	/// <summary>Hatch filling of a style's background; the values other than None are those of <see cref="HatchStyle"/>.</summary>
	public enum HatchStyleEnum
	{
		None = -1,
		Horizontal = HatchStyle.Horizontal,
		Vertical = HatchStyle.Vertical,
		ForwardDiagonal = HatchStyle.ForwardDiagonal,
		BackwardDiagonal = HatchStyle.BackwardDiagonal,
		Cross = HatchStyle.Cross,
		DiagonalCross = HatchStyle.DiagonalCross,
		Percent05 = HatchStyle.Percent05,
		Percent10 = HatchStyle.Percent10,
		Percent20 = HatchStyle.Percent20,
		Percent25 = HatchStyle.Percent25,
		Percent30 = HatchStyle.Percent30,
		Percent40 = HatchStyle.Percent40,
		Percent50 = HatchStyle.Percent50,
		Percent60 = HatchStyle.Percent60,
		Percent70 = HatchStyle.Percent70,
		Percent75 = HatchStyle.Percent75,
		Percent80 = HatchStyle.Percent80,
		Percent90 = HatchStyle.Percent90,
		LightDownwardDiagonal = HatchStyle.LightDownwardDiagonal,
		LightUpwardDiagonal = HatchStyle.LightUpwardDiagonal,
		DarkDownwardDiagonal = HatchStyle.DarkDownwardDiagonal,
		DarkUpwardDiagonal = HatchStyle.DarkUpwardDiagonal,
		WideDownwardDiagonal = HatchStyle.WideDownwardDiagonal,
		WideUpwardDiagonal = HatchStyle.WideUpwardDiagonal,
		LightVertical = HatchStyle.LightVertical,
		LightHorizontal = HatchStyle.LightHorizontal,
		NarrowVertical = HatchStyle.NarrowVertical,
		NarrowHorizontal = HatchStyle.NarrowHorizontal,
		DarkVertical = HatchStyle.DarkVertical,
		DarkHorizontal = HatchStyle.DarkHorizontal,
		DashedDownwardDiagonal = HatchStyle.DashedDownwardDiagonal,
		DashedUpwardDiagonal = HatchStyle.DashedUpwardDiagonal,
		DashedHorizontal = HatchStyle.DashedHorizontal,
		DashedVertical = HatchStyle.DashedVertical,
		SmallConfetti = HatchStyle.SmallConfetti,
		LargeConfetti = HatchStyle.LargeConfetti,
		ZigZag = HatchStyle.ZigZag,
		Wave = HatchStyle.Wave,
		DiagonalBrick = HatchStyle.DiagonalBrick,
		HorizontalBrick = HatchStyle.HorizontalBrick,
		Weave = HatchStyle.Weave,
		Plaid = HatchStyle.Plaid,
		Divot = HatchStyle.Divot,
		DottedGrid = HatchStyle.DottedGrid,
		DottedDiamond = HatchStyle.DottedDiamond,
		Shingle = HatchStyle.Shingle,
		Trellis = HatchStyle.Trellis,
		Sphere = HatchStyle.Sphere,
		SmallGrid = HatchStyle.SmallGrid,
		SmallCheckerBoard = HatchStyle.SmallCheckerBoard,
		LargeCheckerBoard = HatchStyle.LargeCheckerBoard,
		OutlinedDiamond = HatchStyle.OutlinedDiamond,
		SolidDiamond = HatchStyle.SolidDiamond,
	}
}

namespace C1.Util.Styles.Borders
{
	/// <summary>Line style of a style's border.</summary>
	public enum BorderStyleEnum
	{
		None,
		Solid,
		MediumSolid,
		ThickSolid,
		Opaque,
	}
}

namespace C1.Util.Win
{
	/// <summary>A stream that wraps a native stream interface.</summary>
	public interface IStreamWrapper
	{
	}
}
