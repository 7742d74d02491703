/*
 * Gives a category attribute whose name comes from LocalizationManager, keeping the given category
 * text when no entry exists.
 */
using System;
using System.ComponentModel;

[AttributeUsage(AttributeTargets.All)]
internal class LocalizedCategoryAttribute : CategoryAttribute
{
	public LocalizedCategoryAttribute(string category)
		: base(category)
	{
	}

	protected override string GetLocalizedString(string value)
	{
		string text = LocalizationManager.GetCategory(value);
		// A null lookup means no entry.
		if (text == null)
		{
			return value;
		}
		return text;
	}
}
