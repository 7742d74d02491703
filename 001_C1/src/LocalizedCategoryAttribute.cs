using System;
using System.ComponentModel;

/// <summary>
/// Specifies the localization key for a decleared property category.
/// </summary>
[AttributeUsage(AttributeTargets.All)]
internal class LocalizedCategoryAttribute : CategoryAttribute
{
	/// <summary>
	/// Specifies the localization key for a decleared property category.
	/// </summary>
	/// <param name="category">Specifies the localization key of the category name.</param>
	public LocalizedCategoryAttribute(string category)
		: base(category)
	{ }

	/// <summary>
	/// Gets the localized string by the localization category name.
	/// </summary>
	protected override string GetLocalizedString(string category)
	{
		// CategoryAttribute calls this once and caches the result, so a later translation change
		// is not picked up.
		string localCategory = LocalizationManager.GetCategory(category);
		// An unknown category keeps its key as the shown name.
		return localCategory == null ? category : localCategory;
	}
}
