// Value types of the document model. Where a type is written as a number, its values are the
// numbers of that format: RTF control word parameters, shape properties of the Office drawing
// format. The letter names stay declared beside the readable names of the same values; the code
// uses the readable name wherever a value has one.

internal enum TokenKind
{
	None, ControlWord, Integer, Text, Group, IgnorableGroup, LineBreak, Separator
}

internal enum ElementCategory
{
	Default2, Rectangle
}

/// <summary>Paragraph and level alignment; the values are RTF \leveljc numbers.</summary>
internal enum Alignment
{
	Default2 = -1, None2 = 0, Center2 = 1, Right2 = 2, Justified = 3
}

/// <summary>Border line style; Nil (a) is unset, None (aa) is an explicit "none".</summary>
internal enum BorderStyle
{
	a, b, c, d, e, f, g, h, i, j, k, l, m, n, o, p, q, r, s, t, u, v, w, x, y, z, aa,
	SingleHeavy,
	Nil = a, BorderStyle = a, Single = b, DoubleThick = c, ThickThin = c, Shadowed = d, ThickThinSmall = d,
	Dotted = e, Dashed = f, DashSmallGap = g, DashedSmall = g, Hairline = h, Double = i,
	DotDash = j, DashDotDashed = j, DotDotDash = k, DashDotDotted = k, Triple = l,
	ThickThinSmallGap = m, ThinThickSmallGap = n, ThinThickThinSmallGap = o,
	ThickThinMediumGap = p, ThinThickMediumGap = q, ThinThickThinMediumGap = r,
	ThickThinLargeGap = s, ThinThickLargeGap = t, ThinThickThinLargeGap = u,
	Wavy = v, DoubleWavy = w, Striped = x, DashDotStroked = x, Emboss = y, Engrave = z,
	None = aa, None2 = aa
}

internal enum UnderlineStyle
{
	a, b, c, d, e, f, g, h, i, j, l = 11, m, n, o, p, q, r, s, t,
	None = a, Single = b, Word = c, Double = d, Dotted = e, DotHeavy = f, Hidden = g, ThickSingle = h,
	Dash = i, DashHeavy = j, DotDash = l, DotDashHeavy = m, DotDotDash = n, DotDotDashHeavy = o,
	Wave = p, WaveHeavy = q, WaveDouble = r, DashLong = s, DashLongHeavy = t
}

/// <summary>List level number format; the values are RTF \levelnfc numbers where RTF has one.</summary>
internal enum NumberFormat2
{
	a = 0, b = 1, c = 2, d = 3, e = 4, f = 5, g = 6, h = 7, i = 18, j = 20, k = 22, l = 23, p = 255,
	Decimal = a, UpperRoman = b, RomanUpper = b, LowerRoman = c, RomanLower = c,
	UpperLetter = d, AlphabeticUpper = d, LowerLetter = e, AlphabeticLower = e,
	Ordinal = f, CardinalText = g, OrdinalText = h,
	KanjiNumberingWithoutTenthousands = 10, Kanji = 11, AiueoHalfWidth = 12, IrohaHalfWidth = 13,
	EncloseCircle = i, AiueoFullWidth = j, IrohaFullWidth = 21, DecimalZero = k, Bullet = l,
	DecimalZero3 = 62, DecimalZero4 = 63, DecimalZero5 = 64,
	// Kinds of the list API with no RTF number of their own.
	Outline = 250, Formula = 251, SquareBullet = 252, DiamondBullet = 253, BulletHollow = 254,
	None = p
}

/// <summary>Text flow of a shape (the txflTextFlow numbers) and of a table cell.</summary>
internal enum RtfTextDirection
{
	a, b, c,
	Horizontal = a, LeftToRight = a, LeftToRightTopToBottom = a,
	Vertical = b, TopToBottom = b, TopToBottomRightToLeft = b,
	Vertical270 = c, BottomToTop = c, BottomToTopLeftToRight = c,
	VerticalFarEast = 5
}

/// <summary>Layering of a shape against the text (RTF dhgt).</summary>
internal enum DashStyle3
{
	Default, Solid, d, Fixed
}

/// <summary>How text wraps around a floating shape (the WrapText shape property).</summary>
internal enum WrapType2
{
	a, b, c, d,
	Inline = a, Square = b, Tight = c, Through = d, None, Behind
}

/// <summary>Wrapping of a drawing group; the values are RTF \shpwr numbers.</summary>
internal enum WrapType
{
	Square = 2, Through = 5
}

internal enum RelativePosition
{
	a, b, c, d,
	Margin = a, Page = b, Paragraph = c, Column = d
}

internal enum RtfPatternType
{
	Automatic, Solid, Background,
	Percent2_5, Percent5, Percent7_5, Percent10, Percent12_5, Percent15, Percent17_5, Percent20,
	Percent22_5, Percent25, Percent27_5, Percent30, Percent32_5, Percent35, Percent37_5, Percent40,
	Percent42_5, Percent45, Percent47_5, Percent50, Percent52_5, Percent55, Percent57_5, Percent60,
	Percent62_5, Percent65, Percent67_5, Percent70, Percent72_5, Percent75, Percent77_5, Percent80,
	Percent82_5, Percent85, Percent87_5, Percent90, Percent92_5, Percent95, Percent97_5,
	DarkHorizontal, DarkVertical, DarkForwardDiagonal, DarkBackwardDiagonal, DarkCross, DarkDiagonalCross,
	Horizontal, Vertical, ForwardDiagonal, BackwardDiagonal, Cross, DiagonalCross
}

/// <summary>Line dash of a shape; the values are the lineDashing shape property numbers.</summary>
internal enum DashStyle2
{
	a, b, c, d, e, f, g, h, i, j, k,
	Solid = a, Dash = b, Dot = c, DashDot = d, DashDotDot = e, Dot_Thin = f, Dash_Med = g,
	LongDash_Bold = h, DashDot_Thin = i, LongDashDot_Bold = j, LongDashDotDot_Bold = k
}

/// <summary>Compound line of a shape outline (the lineStyle shape property numbers).</summary>
internal enum CompoundBorderType
{
	a, b, c, d, e,
	Single = a, Double = b, ThickThin = c, ThinThick = d, Triple = e
}

/// <summary>Where a field stands while it is read, and which part of it a run writes.</summary>
internal enum FieldCharKind
{
	a, b, c, d, Text, Whole,
	Begin = a, Instruction = b, Separate = c, End = d
}

internal enum CellMergeType
{
	None, HorizontalFirst, VerticalFirst, BothFirst, HorizontalMerged, VerticalMerged, BothMerged,
	HorizontalStart = HorizontalFirst, VerticalStart = VerticalFirst, BothStart = BothFirst,
	HorizontallyMerged = HorizontalMerged, VerticallyMerged = VerticalMerged,
	VerticalContinue = VerticalMerged, BothContinue = BothMerged
}

[System.Flags]
internal enum StyleFlags
{
	c = 1, d = 2, g = 4
}

/// <summary>How a section starts (RTF \sbk*); Default is a section that starts no new page.</summary>
internal enum RtfBorderSide
{
	a, b, c, d,
	Page = a, OddPage = b, EvenPage = c, Continuous = d, Default = d, All = a
}

internal enum LinkMode
{
	a, b
}

/// <summary>What follows a list number (RTF \levelfollow).</summary>
internal enum FollowCharacter
{
	Tab = 0, Space = 1
}

internal enum ImageSizeMode
{
	Normal, Zoom, Crop
}

internal enum DocumentFileType
{
	Rtf, Docx, Text2
}
