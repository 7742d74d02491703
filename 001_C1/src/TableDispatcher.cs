using System.Collections;

internal partial class TableDispatcher
{
	/// <summary>
	/// Fills the description, category, string and control tables with the translations built
	/// in for the culture (or list) of the given name. This build has no translations built in,
	/// so the tables stay as they are and the texts keep their own (English) wording; the user's
	/// translations come in through LocalizationManager's Load methods.
	/// </summary>
	internal static void LoadTables(Hashtable descriptions, Hashtable categories, Hashtable strings, Hashtable controls, string name)
	{
		ready = true;
	}
}
