using System;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Types of report sections. The report holds the five fixed sections first, then a header and a footer for each
	/// group, in group order.
	/// </summary>
	public enum SectionTypeEnum
	{
		Undefined = -1,
		Detail = 0,
		Header = 1,
		Footer = 2,
		PageHeader = 3,
		PageFooter = 4,
		GroupHeader1 = 5,
		GroupFooter1 = 6,
		GroupHeader2 = 7,
		GroupFooter2 = 8,
		GroupHeader3 = 9,
		GroupFooter3 = 10,
		GroupHeader4 = 11,
		GroupFooter4 = 12,
		GroupHeader5 = 13,
		GroupFooter5 = 14,
		GroupHeader6 = 15,
		GroupFooter6 = 16,
		GroupHeader7 = 17,
		GroupFooter7 = 18,
		GroupHeader8 = 19,
		GroupFooter8 = 20,
		GroupHeader9 = 21,
		GroupFooter9 = 22,
	}

	/// <summary>
	/// Page or column breaks before and/or after an object. Bit 1 is before, bit 2 after, bit 4 makes the break a page
	/// break rather than a column break.
	/// </summary>
	[Flags]
	public enum ForcePageBreakEnum
	{
		None = 0,
		Before = 1,
		After = 2,
		BeforeAndAfter = Before | After,
		PageBefore = Before | 4,
		PageAfter = After | 4,
		PageBeforeAndAfter = Before | After | 4,
	}

	/// <summary>
	/// How an object behaves when it does not fit in the space left on a page.
	/// </summary>
	public enum SplitBehavior
	{
		/// <summary>The object is never split.</summary>
		Never = 0,
		/// <summary>The object is moved to the next page when it fits there, and split otherwise.</summary>
		KeepTogether = 1,
		/// <summary>The object is split whenever it does not fit.</summary>
		SplitIfNeeded = 2,
	}

	/// <summary>
	/// How the size of an object follows its content.
	/// </summary>
	[Flags]
	public enum AutoSizeBehavior
	{
		None = 0,
		CanGrow = 1,
		CanShrink = 2,
		GrowAndShrink = CanGrow | CanShrink,
	}

	/// <summary>
	/// Alignment of text in a field.
	/// </summary>
	public enum FieldAlignEnum
	{
		LeftTop,
		LeftMiddle,
		LeftBottom,
		CenterTop,
		CenterMiddle,
		CenterBottom,
		RightTop,
		RightMiddle,
		RightBottom,
		General,
		JustTop,
		JustMiddle,
		JustBottom,
	}

	/// <summary>
	/// Alignment of a picture in its box.
	/// </summary>
	public enum PictureAlignEnum
	{
		LeftTop,
		LeftMiddle,
		LeftBottom,
		CenterTop,
		CenterMiddle,
		CenterBottom,
		RightTop,
		RightMiddle,
		RightBottom,
	}

	/// <summary>
	/// How a picture is sized in its box.
	/// </summary>
	public enum PictureScaleEnum
	{
		Clip,
		Stretch,
		Scale,
		Tile,
		Hide,
	}

	/// <summary>
	/// On which pages a picture is shown.
	/// </summary>
	public enum PictureShowEnum
	{
		AllPages,
		FirstPage,
		AllButFirstPage,
		NoPages,
	}

	/// <summary>
	/// Alignment of a barcode in its box, one axis at a time.
	/// </summary>
	public enum BarcodeAlign
	{
		Left,
		Center,
		Right,
		Top,
		Middle,
		Bottom,
	}

	/// <summary>
	/// On which pages the page header or footer is printed.
	/// </summary>
	public enum HdrFtrEnum
	{
		AllPages,
		NotWithReportHdr,
		NotWithReportFtr,
		NotWithReportHdrFtr,
	}

	/// <summary>
	/// How sections are laid out in columns.
	/// </summary>
	public enum ColumnLayoutEnum
	{
		/// <summary>Columns are filled down, then across.</summary>
		Down = 0,
		AcrossVertical = Down,
		/// <summary>Sections are placed across the columns, row by row.</summary>
		Across = 1,
		/// <summary>Like Across, for labels.</summary>
		Labels = 2,
	}

	/// <summary>
	/// How a rendered band is placed: across the full width, or in columns filled down or across.
	/// </summary>
	public enum ColumnLayoutMode
	{
		None = 0,
		Full = None,
		Down = 1,
		AcrossVertical = Down,
		Across = 2,
		AcrossHorizontal = Across,
	}

	/// <summary>
	/// Kind of a pending break in the layout: none, a new column or a new page.
	/// </summary>
	public enum DrawMode
	{
		None,
		Column,
		Page,
	}

	/// <summary>
	/// How fields in a growing or shrinking section move each other.
	/// </summary>
	public enum GrowShrinkModeEnum
	{
		/// <summary>A field pushes every field below (or right of) it.</summary>
		C1Report,
		/// <summary>A field pushes only the fields it overlaps.</summary>
		PerceptiveMode,
	}

	/// <summary>
	/// Sort order of the records of a group.
	/// </summary>
	public enum SortEnum
	{
		NoSort = 0,
		None = NoSort,
		Ascending = 1,
		Descending = 2,
	}

	/// <summary>
	/// Direction of a sort definition.
	/// </summary>
	public enum SortDirection
	{
		Ascending,
		Descending,
	}

	/// <summary>
	/// How a group is kept on one page.
	/// </summary>
	public enum KeepTogetherEnum
	{
		KeepNothing,
		KeepWholeGroup,
		KeepFirstDetail,
	}

	/// <summary>
	/// On which pages a watermark is shown.
	/// </summary>
	public enum WatermarkVisibility
	{
		AllPages,
		FirstPage,
		AllButFirstPage,
		Hide,
		Hidden = Hide,
	}

	/// <summary>
	/// The check box a field shows in place of its value.
	/// </summary>
	public enum CheckBoxEnum
	{
		NoCheckBox,
		CheckBox,
		RadioButton,
		CrossBox,
	}

	/// <summary>
	/// How a check box field draws its mark.
	/// </summary>
	public enum CheckMarkStyle
	{
		Standard,
		CheckBox,
		CrossBox,
		RadioButton,
		CustomSymbol,
		CustomImage,
	}

	/// <summary>
	/// Orientation of the page.
	/// </summary>
	public enum OrientationEnum
	{
		Auto,
		Portrait,
		Landscape,
	}

	/// <summary>
	/// How a field follows the bottom of its section when the section grows.
	/// </summary>
	public enum AnchorEnum
	{
		Top,
		Bottom,
		TopAndBottom,
	}

	/// <summary>
	/// Direction of text in a legacy field.
	/// </summary>
	public enum TextDirectionEnum
	{
		Normal,
		Up,
		Down,
	}

	/// <summary>
	/// How a field accumulates its value over records.
	/// </summary>
	public enum RunningSumEnum
	{
		NoRunningSum,
		SumOverGroup,
		SumOverAll,
	}

	/// <summary>
	/// Style of a legacy field border.
	/// </summary>
	public enum BorderStyleEnum
	{
		None,
		Solid,
		Dash,
		Dot,
		DashDot,
		DashDotDot,
	}

	/// <summary>
	/// What a field renders.
	/// </summary>
	public enum RenderMode
	{
		None,
		Text,
		Rtf,
		Image,
		BarCode,
		CheckBox,
		Shape,
		Subreport,
		Duplicate,
	}
}
