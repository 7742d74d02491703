using System;
using System.Collections;

/// <summary>
/// Helper class for serialization of a table.
/// </summary>
internal class LocalizedString : IComparable
{
	public LocalizedString()
	{ }
	public LocalizedString(string name, string value)
	{
		Key = name;
		Text = value;
	}
	/// <summary>
	/// Gets or sets the name acting as the key in the table.
	/// </summary>
	public string Key { get { return key; } set { key = value; } }
	private string key;

	/// <summary>
	/// Gets or sets a string which acts as the value in the table.
	/// </summary>
	public string Text { get { return text; } set { text = value; } }
	private string text;

	/// <summary>
	/// Converts a Hashtable to a array of LocalizedString object.
	/// </summary>
	public static LocalizedString[] ParseStrings(Hashtable hash)
	{
		// Every key must be a string, or the foreach cast throws.
		LocalizedString[] strings = new LocalizedString[hash.Count];
		int index = 0;
		foreach (string key in hash.Keys)
		{
			string text = hash[key] as string;
			// Values that are null or not strings, such as those set to null by ClearHash, are
			// saved as empty text.
			if (text == null) text = "";
			LocalizedString item = new LocalizedString(key, text);
			strings[index++] = item;
		}
		// Sorted by Key so the saved file is stable regardless of Hashtable order.
		Array.Sort(strings);
		return strings;
	}
	/// <summary>
	/// Converts a array of LocalizedString to a Hashtable object.
	/// </summary>
	public static Hashtable ToHashtable(LocalizedString[] strings)
	{
		Hashtable hash = null;
		// Returns null, not an empty table, for a null or empty array; callers must allow for
		// that.
		if (strings != null && strings.Length > 0)
		{
			hash = new Hashtable();
			foreach (LocalizedString item in strings)
			{
				// The first entry wins for duplicate keys instead of Add throwing.
				if (!hash.ContainsKey(item.Key))
				{
					hash.Add(item.Key, item.Text);
				}
			}
		}

		return hash;
	}

	#region IComparable Members

	public int CompareTo(object obj)
	{
		// Ordinal culture rules are not used; this is a culture-sensitive comparison of Key.
		return string.Compare(this.Key, ((LocalizedString)obj).Key);
	}

	#endregion
}
