using C1.Win.FlexReport;

internal class SectionFieldList : FieldCollectionBase
{
	Section section;
	internal SectionFieldList(Section section)
	{
		this.section = section;
	}

	/// <summary>
	/// Stamps the field with this section's type, which Matches later compares against.
	/// </summary>
	internal override void AddField(FieldBase field)
	{
		base.AddField(field);
		// Set the container type
		field._section = this.section.Type;
	}

	internal override bool Matches(FieldBase field)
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
