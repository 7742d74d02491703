using System.Xml.Serialization;
using System.Collections;

/// <summary>
/// Helper class for serialization of a NVR array.
/// NVR: Name-Value Representation.
/// </summary>
internal class FormEntry
{
	public FormEntry()
	{ }
	public FormEntry(string name, LocalizedString[] value)
	{
		FormName = name;
		Entries = value;
	}
	/// <summary>
	/// Gets or sets the name for the NV item. The name is a string object which acts as the key in a hashtable.
	/// </summary>
	public string FormName { get { return formName; } set { formName = value; } }
	private string formName;
	/// <summary>
	/// Gets or sets the value for the NV item. The value is a Hasetable object which is acts as the value in a hashtable.
	/// </summary>
	public LocalizedString[] Entries { get { return entries; } set { entries = value; } }
	private LocalizedString[] entries;

	/// <summary>
	/// Turns a form-name to Hashtable map into entries. Every value must be a Hashtable, or
	/// ParseStrings gets null and throws.
	/// </summary>
	public static FormEntry[] ParseForms(Hashtable hash)
	{
		FormEntry[] forms = new FormEntry[hash.Count];
		int index = 0;
		// Hashtable key order is not defined, so the form order in the saved XML can vary between
		// runs.
		foreach (string name in hash.Keys)
		{
			LocalizedString[] items = LocalizedString.ParseStrings(hash[name] as Hashtable);
			FormEntry item = new FormEntry(name, items);
			forms[index++] = item;
		}

		return forms;
	}
	/// <summary>
	/// Throws on a null array or on a repeated FormName, which Hashtable.Add rejects.
	/// </summary>
	public static Hashtable BuildTable(FormEntry[] forms)
	{
		Hashtable hash = new Hashtable();
		foreach (FormEntry item in forms)
		{
			// A form with no entries is stored with a null table, not an empty one.
			hash.Add(item.FormName, LocalizedString.ToHashtable(item.Entries));
		}
		return hash;
	}
}
