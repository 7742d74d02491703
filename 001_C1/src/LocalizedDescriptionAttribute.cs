using System;
using System.ComponentModel;
using System.Windows.Forms;

/// <summary>
/// Specifies the localization key for a public property or event.
/// </summary>
[AttributeUsage(AttributeTargets.All)]
internal class LocalizedDescriptionAttribute : DescriptionAttribute
{
	private string _resourceKey;

	/// <summary>
	/// Specifies the localized string for a public property or event.
	/// </summary>
	/// <param name="uniqueKey">The localization key of the description.</param>
	/// <param name="defaultStr">The default vlaue to use</param>
	public LocalizedDescriptionAttribute(string uniqueKey, string defaultStr) : base()
	{
		_resourceKey = uniqueKey;
		DescriptionValue = defaultStr;
	}

	/// <summary>
	/// Specifies the localization key for a public property or event.
	/// </summary>
	/// <param name="uniqueKey">The localization key of the description.</param>
	public LocalizedDescriptionAttribute(string uniqueKey)
		: base()
	{
		_resourceKey = uniqueKey;
		// With no default text, the key itself is shown until a translation is found.
		DescriptionValue = uniqueKey;
	}

	/// <summary>
	/// Gets the localized string by the localization key.
	/// </summary>
	public override string Description
	{
		get
		{
			// The lookup runs once; the key is then cleared so later reads return the cached text,
			// even if the translation changes afterwards.
			if (_resourceKey != null)
			{
				string description = LocalizationManager.GetDescription(_resourceKey);
				// When no description is found, the default text given at construction stays.
				if (description != null)
					DescriptionValue = description;
				_resourceKey = null;
			}
			return base.Description;
		}
	}
}
