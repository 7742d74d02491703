/*
 * Describes one outline entry by name, parent name and caption.
 */
using C1.Win.FlexReport;

internal class NestedElement
{
    public string Name;
    public string ParentName;
    public string Caption;
    /// <summary>
    /// A null tag counts as no caption, so the result is then null unless parentName is set.
    /// </summary>
    public static NestedElement Create(ScriptStringValue tag, string name, string parentName)
    {
        string text = null;
        if (tag != null)
            text = tag.Value;

        // If nothing needed then don't create it at all.
        if (text == null && string.IsNullOrEmpty(parentName))
            return null;

        return new NestedElement
        {
            Name = name,
            Caption = text,
            ParentName = parentName
        };
    }
}
