/*
 * Holds the report engine's user-facing message texts as constants, plus two attributes that label
 * members in a property grid. Most messages are format strings whose {0}, {1} placeholders are
 * filled by the caller in that order; some constants reuse the text of C1.Win.Document.Strings, so
 * both namespaces show identical wording.
 */
using System;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Messages of the report engine.
	/// </summary>
	internal static class Strings
	{
		public const string Busy = "The report is busy.";
		public const string ChartFieldExceptionAlarmZonesUniqueName = "Alarm zone names must be unique.";
		public const string ChartFieldExceptionItemNotBelong = "The {0} does not belong to this chart.";
		/// <summary>
		/// Takes two arguments: the data source name first, then the error text.
		/// </summary>
		public const string DataSourceCanNotOpen = "Cannot open the data source \"{0}\": {1}";
		public const string DataSourceGroupingError = "Cannot group the data: {0}";
		public const string DataSourceNotFound = "The data source \"{0}\" was not found.";
		public const string ExceptionWhileBuildingListOfAllowedValues = "Cannot build the list of allowed values: {0}";
		public const string FailedToCreateCustomField = "Cannot create the custom field \"{0}\" from \"{1}\": {2}";
		public const string FailedToLoadCustomFieldAssembly = "Cannot load the custom field assembly \"{0}\".";
		public const string InvalidColumnCount = "The number of columns must be at least 1.";
		public const string InvalidReportDefinition = "The report definition is not valid.";
		public const string InvalidReportParameters = "The report parameters are not valid.";
		/// <summary>
		/// Being a const, this copies the C1.Win.Document.Strings value into every caller when
		/// compiled, so changing that source means recompiling this code too.
		/// </summary>
		public const string InvalidString = C1.Win.Document.Strings.InvalidString;
		public const string InvalidValue = "The value \"{0}\" is not a valid {1}.";
		public const string InvalidValueForReportParameter = "The value {0} is not allowed for the report parameter.";
		public const string ItemAlreadyHasOwner = C1.Win.Document.Strings.ItemAlreadyHasOwner;
		public const string ItemNotFound = "The item \"{0}\" was not found.";
		public const string LabelOffsetCannotBeNegative = "The label offset cannot be negative.";
		public const string MarginsCannotBeNegative = "The margins cannot be negative.";
		public const string NameAlreadyExists = C1.Win.Document.Strings.NameAlreadyExists;
		public const string NameCantBeNullOrEmpty = C1.Win.Document.Strings.NameCantBeNullOrEmpty;
		public const string NoReportDefinitions = "The document \"{0}\" holds no report definitions.";
		/// <summary>
		/// Same text that ScriptExecutor.ValueToStringCheckNull shows for null and DBNull values.
		/// </summary>
		public const string Null = C1.Win.Document.Strings.Null;
		public const string ParagraphItemAlreadyHasParentParagraphField = "The paragraph item already belongs to a paragraph field.";
		public const string ParameterCanNotBeEmpty = C1.Win.Document.Strings.ParameterCanNotBeEmpty;
		public const string ParameterCanNotBeNull = C1.Win.Document.Strings.ParameterCanNotBeNull;
		public const string ReportLinkTagetUrlToStringFmt = "URL: {0}";
		public const string ReportNotFound = "The report \"{0}\" was not found in \"{1}\".";
		public const string SectionHeightCanNotBeSet = "The height of a section with more than one sub-section cannot be set.";
		public const string SubSectionAlreadyHasParentSection = "The sub-section already belongs to a section.";
		public const string SubSectionCollectionCanNotBeEmpty = "A section must have at least one sub-section.";
		public const string SubSectionRenderHeightNotCalculated = "The render height of the sub-section \"{0}\" has not been calculated.";
		public const string SubreportParameterNotFound = "The report \"{0}\" has no parameter \"{1}\".";
		/// <summary>
		/// A single placeholder, filled with the unsupported type.
		/// </summary>
		public const string UnsupportedFieldType = "Unsupported field type: {0}";

		/// <summary>
		/// Returned by Watermark.ToString when the watermark has neither a serializable picture nor
		/// text.
		/// </summary>
		public static string GetNoneInBrackets()
		{
			return "(none)";
		}
	}

	/// <summary>
	/// Description shown for a member in a property grid.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class C1DescriptionAttribute : System.ComponentModel.DescriptionAttribute
	{
		/// <summary>
		/// The key argument is not used; only the description reaches the base attribute, so the
		/// grid shows the given English text.
		/// </summary>
		public C1DescriptionAttribute(string key, string description)
			: base(description)
		{
		}
	}

	/// <summary>
	/// Category of a member in a property grid.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class C1CategoryAttribute : System.ComponentModel.CategoryAttribute
	{
		/// <summary>
		/// The category name is passed through unchanged, so members with the same string are
		/// grouped together in the grid.
		/// </summary>
		public C1CategoryAttribute(string category)
			: base(category)
		{
		}
	}
}
