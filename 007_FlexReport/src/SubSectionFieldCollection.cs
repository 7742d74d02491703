using C1.Win.FlexReport;

/// <summary>
/// Represents the collection of fields of a single sub-section.
/// </summary>
internal class SubSectionFieldCollection : FieldCollectionBase
{
    private SubSection owner;

    internal SubSectionFieldCollection(SubSection owner)
    {
        this.owner = owner;
    }

    internal override void InsertItem(FieldBase item)
    {
        base.InsertItem(item);
        // Stamps the field with the owner's section type and current index. The owner must already
        // be in a section.
        item._section = owner.ParentSection.Type;
        item._subSectionIndex = owner.Index;
    }

    internal override bool IsOwnField(FieldBase item)
    {
        // Ownership is decided by section type and index, not by reference.
        return item.Section == owner.ParentSection.Type && item.SubSectionIndex == owner.Index;
    }

    /// <summary>
    /// Returns parent report object.
    /// </summary>
    public override BraneLia Report
    {
        get
        {
            if (owner != null)
                return owner.ParentReport;
            return null;
        }
    }
}
