using C1.Win.FlexReport;

internal class SectionFieldList : FieldCollectionBase
{
	Section section;
	internal SectionFieldList(Section section)
	{
		this.section = section;
	}

	/// <summary>
	/// Stamps the field with this section's type, which IsOwnField later compares against.
	/// </summary>
	internal override void InsertItem(FieldBase field)
	{
		base.InsertItem(field);
		// Set the container type
		field._section = this.section.Type;
	}

	internal override bool IsOwnField(FieldBase field)
	{
		return field.Section == this.section.Type;
	}

	/// <summary>
	/// Report object.
	/// </summary>
	public override BraneLia Report
	{
		get
		{
			if (this.section != null)
				return this.section.ParentReport;
			else
				return null;
		}
	}
}
