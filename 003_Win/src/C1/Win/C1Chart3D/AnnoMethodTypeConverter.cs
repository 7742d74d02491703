using System.ComponentModel;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Modifies the list of values shown inside combo.
	/// </summary>
	/// <remarks>
	/// Shows only values and value labels for the z-axis and all values for other axes.
	/// </remarks>
	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public class AnnoMethodTypeConverter : EnumConverter
	{
		/// <summary>
		/// Initializes a new instance of class.
		/// </summary>
		public AnnoMethodTypeConverter()
			: base(typeof(AnnotationMethodEnum))
		{}

		/// <summary>
		/// Overrides <see cref="TypeConverter.GetStandardValues">GetStandardValues</see>.
		/// </summary>
		/// <param name="context">A formatter context. This object can be used to get additional information about the environment this converter is being invoked from.  This may be null, so you should always check.  Also, properties on the context object may also return null.</param>
		/// <returns></returns>
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			// Without a context, or for a non-Z axis, every enum value is offered.
			if (context != null && (context.Instance is Chart3DAxis) && ((Chart3DAxis)context.Instance).AxisType == AxisTypeEnum.AxisZ)
			{
				// The z-axis combo lists only Values and ValueLabels; other AnnotationMethodEnum
				// members are hidden for it.
				return new StandardValuesCollection(
					new AnnotationMethodEnum[]{AnnotationMethodEnum.Values, AnnotationMethodEnum.ValueLabels});
			}
			else
			{
				return base.GetStandardValues(context);
			}
		}
	}
}
