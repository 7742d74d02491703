namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// Specifies the side of the chart an element attaches to.
	/// </summary>
	public enum CompassEnum
	{
		North,
		South,
		East,
		West,
	}

	/// <summary>
	/// Specifies the format of an axis annotation.
	/// </summary>
	public enum AnnotationFormatEnum
	{
		NumericGeneral,
		NumericCurrency,
		NumericExponential,
		NumericPercentage,
		NumericRoundtrip,
		NumericHexadecimal,
		NumericManual,
		DateGeneral,
		DateShort,
		DateLong,
		DateFull,
		DateFullShortTime,
		DateGeneralShortTime,
		DateShortTime,
		DateLongTime,
		DateMonth,
		DateYear,
		DateRFC1123,
		DateSortable,
		DateUniversalSortable,
		DateUniversal,
		DateManual,
	}

	/// <summary>
	/// Specifies the line style of an element's border. The values match those of the style
	/// engine.
	/// </summary>
	public enum BorderStyleEnum
	{
		Invalid = -1,
		None = C1.Util.Styles.Borders.BorderStyleEnum.None,
		Solid = C1.Util.Styles.Borders.BorderStyleEnum.Solid,
		MediumSolid = C1.Util.Styles.Borders.BorderStyleEnum.MediumSolid,
		ThickSolid = C1.Util.Styles.Borders.BorderStyleEnum.ThickSolid,
		Opaque = C1.Util.Styles.Borders.BorderStyleEnum.Opaque,
	}

	/// <summary>
	/// Specifies how a type is written when an object is serialized.
	/// </summary>
	public enum TypeSerialization
	{
		None,
		FullName,
		AssemblyQualifiedName,
		Custom,
	}

	/// <summary>
	/// Specifies how the legend entries are laid out.
	/// </summary>
	public enum LegendOrientation
	{
		Auto,
		Vertical,
		Horizontal,
		VerticalFlow,
		HorizontalFlow,
	}
}
