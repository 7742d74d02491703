/*
 * Gives a description attribute that looks up its text in LocalizationManager by key on first
 * read, keeping the constructor's text when no entry exists.
 */
using System;
using System.ComponentModel;

[AttributeUsage(AttributeTargets.All)]
internal class LocalizedDescriptionAttribute : DescriptionAttribute
{
	private string resourceKey;

	public LocalizedDescriptionAttribute(string key)
	{
		this.resourceKey = key;
		DescriptionValue = key;
	}

	public LocalizedDescriptionAttribute(string key, string description)
	{
		this.resourceKey = key;
		DescriptionValue = description;
	}

	public override string Description
	{
		get
		{
			if (this.resourceKey != null)
			{
				string text = LocalizationManager.GetDescription(this.resourceKey);
				if (text != null)
				{
					DescriptionValue = text;
				}
				// Clearing the key makes the lookup run only once, so later reads return the
				// stored DescriptionValue.
				this.resourceKey = null;
			}
			return base.Description;
		}
	}
}
