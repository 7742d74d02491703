using System.Xml.Serialization;

/// <summary>
/// Helper class for serialization of a Dictionary class.
/// NVR: Name-Value Representation.
/// </summary>
internal class LocalizationData
{
	public LocalizationData(){}
	/// <summary>
	/// Gets or sets the name value representation array for the Descriptions resource item.
	/// </summary>
	public LocalizedString[] Descriptions{get{return desc;} set{desc = value;}}

	/// <summary>
	/// Gets or sets the name value representation array for the Categories resource item.
	/// </summary>
	public LocalizedString[] Categories{get{return cate;} set{cate = value;}}

	/// <summary>
	/// Gets or sets the name value representation array for the Strings resource item.
	/// </summary>
	public LocalizedString[] Strings{get{return str;} set{str = value;}}

	/// <summary>
	/// Gets or sets the name value representation array for the Forms resource item.
	/// </summary>
	public FormEntry[] Forms{get{return forms;} set{forms = value;}}
	/// <summary>
	/// Any of these arrays may be null after deserialisation when its element is missing from the
	/// XML.
	/// </summary>
	private LocalizedString[] desc, cate, str;
	private FormEntry[] forms;
}
