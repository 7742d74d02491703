/*
 * Resolves display text for property-grid descriptions, categories, general strings and whole
 * forms from two layers: per-culture tables filled once by LoadDictionary, and an optional
 * override set in _hashGlobal that the Load methods read from XML and Reset clears. The Get
 * methods look up the built-in text, then use it (or the key) as the key into the matching
 * override block. ApplyLocalization and its variants walk a control tree and the container's
 * components, rewriting Text, tool tips, column headers, dialog titles and string list items
 * through ResolveText. The Save methods write the override set, or a template built from the
 * culture tables, back out as LocalizationData XML.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

/// <summary>
/// Provides the localization support using localization key.
/// </summary>
internal partial class LocalizationManager
{
	private const string DescriptionsBlock = "Descriptions";
	private const string StringsBlock = "Strings";
	private const string CategoriesBlock = "Categories";
	private const string FormsBlock = "Forms";
	/// <summary>
	/// Reserved key under which ExamineFormResource temporarily stores a form's override table
	/// inside a control table, where ResolveText finds it.
	/// </summary>
	private const string specialFormName = "thisFormName";

	/// <summary>
	/// Culture tables keyed by localization key, all four filled together by LoadDictionary on
	/// first use; _hashControls maps a control name to a nested table of text to translation.
	/// </summary>
	private static Hashtable _hashDescription;
	private static Hashtable _hashCategory;
	private static Hashtable _hashStrings;
	private static Hashtable _hashControls;

	/***************************************
	**Helpers*************************************
	****************************************/

	private static void LogException(Exception x, string s)
	{
		string logStr = "###" + s + "\n" +
				   "######::" + (x.InnerException != null ? x.InnerException.Message : x.Message) + "\n";
	}
	internal static void Reset()
	{
		// Only the override set is dropped; the culture tables stay loaded, so lookups fall back
		// to them.
		_hashGlobal = null;
	}

	/***************************************
	**Save/Load Localization******************
	****************************************/

	/// <summary>
	/// Saves the current localization table to a file as UTF-8 encoding XML format.
	/// </summary>
	internal static bool SaveToFile(string fileName)
	{
		bool ret = false;
		Stream stream = null;
		try
		{
			// FileMode.Create truncates an existing file.
			stream = new FileStream(fileName, FileMode.Create, FileAccess.Write);
			ret = SaveToStream(stream);
		}
		catch (Exception x)
		{
			LogException(x, "Failed SaveLocalizations creating FileStream");
			ret = false;
		}

		// Closed whether or not saving succeeded.
		if (stream != null) stream.Close();

		return ret;
	}
	internal static bool SaveToBytes(out byte[] content)
	{
		bool ret = false;
		content = null;
		Stream stream = null;
		try
		{
			MemoryStream ms = new MemoryStream();
			stream = ms;

			SaveToStream(stream);

			// SaveToStream leaves the stream open, so the memory stream can be rewound and copied
			// into a byte array of its full length.
			byte[] buff = new byte[ms.Length];
			ms.Seek(0, SeekOrigin.Begin);
			ms.Read(buff, 0, buff.Length);
			content = buff;
			ret = true;
		}
		catch (Exception x)
		{
			LogException(x, "Failed SaveLocalizations to byte array");
		}

		if (stream != null) stream.Close();

		return ret;
	}
	/// <summary>
	/// Saves the current localization table to a stream as UTF-8 encoding XML format.
	/// </summary>
	internal static bool SaveToStream(Stream stream)
	{
		bool retV = false;
		if (stream == null) return false;

		StreamWriter writer = null;
		try
		{
			// The writer is only flushed, never disposed, because disposing it would close the
			// caller's stream.
			writer = new StreamWriter(stream, System.Text.Encoding.UTF8);
			retV = SaveLocalizationsInternal(writer);
		}
		catch { }

		if (writer != null)
		{
			writer.Flush();
			writer = null;
		}

		return retV;
	}
	/// <summary>
	/// Saves the current localization table to a stream as UTF-8 encoding XML format.
	/// </summary>
	private static bool SaveLocalizationsInternal(StreamWriter writer)
	{
		LocalizationData dic = new LocalizationData();
		// This is either the loaded override set or a table built from the culture tables; each
		// block name picks the LocalizationData property it goes to, and ParseStrings sorts
		// entries by key.
		Dictionary<string, Hashtable> hashTable = GetHashTable();

		foreach (KeyValuePair<string, Hashtable> kv in hashTable)
		{
			Hashtable hash = (Hashtable)kv.Value;

			// Forms holds nested tables of form name to text table, so it goes through FormEntry
			// rather than a flat string array.
			if (kv.Key == FormsBlock)
			{
				dic.Forms = FormEntry.ParseForms(hash);
			}
			else
			{
				LocalizedString[] ss = LocalizedString.ParseStrings(hash);
				switch (kv.Key)
				{
					case DescriptionsBlock:
						dic.Descriptions = ss;
						break;
					case CategoriesBlock:
						dic.Categories = ss;
						break;
					case StringsBlock:
						dic.Strings = ss;
						break;
				}
			}
		}

		XmlSerializer xs = new XmlSerializer(typeof(LocalizationData));
		xs.Serialize(writer, dic);
		writer.Flush();

		return true;
	}

	/// <summary>
	/// Loads a XML format localization resource and apply it to the current localization.
	/// </summary>
	internal static bool LoadFromFile(string fileName)
	{
		// A null name means switching back to the culture tables, and this counts as success.
		if (fileName == null)
		{
			Reset();
			return true;
		}

		bool retV = false;
		try
		{
			using (System.IO.FileStream fs = new FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read))
			{
				return LoadFromStream(fs);
			}
		}
		catch { }

		return retV;
	}
	internal static bool LoadFromBytes(byte[] stream)
	{
		if (stream == null)
		{
			Reset();
			return true;
		}

		bool ret = false;
		Stream st = null;
		try
		{
			MemoryStream ms = new MemoryStream(stream);
			st = ms;

			ms.Seek(0, SeekOrigin.Begin);
			ret = LoadFromStream(ms);
		}
		catch (Exception x)
		{
			LogException(x, "Failed LoadLocalizations from byte array");
			ret = false;
		}

		if (st != null) st.Close();

		return ret;
	}
	/// <summary>
	/// Loads a XML format localization resource and apply it to the current localization.
	/// </summary>
	internal static bool LoadFromStream(Stream stream)
	{
		if (stream == null)
		{
			Reset();
			return true;
		}
		bool retV = false;

		try
		{
			// Encoding is detected from a byte-order mark when there is one, which matches the
			// UTF-8 output of SaveToStream.
			StreamReader reader = new StreamReader(stream, true);
			retV = LoadLocalizationsInternal(reader);
		}
		catch { }

		return retV;
	}
	/// <summary>
	/// Loads a XML format localization resource and apply it to the current localization.
	/// </summary>
	private static bool LoadLocalizationsInternal(StreamReader reader)
	{
		bool retV = false;
		LocalizationData dic = null;

		try
		{
			XmlSerializer s = new XmlSerializer(typeof(LocalizationData));
			XmlReaderSettings settings = new XmlReaderSettings();
			// A document containing a DTD makes Deserialize throw, which is caught below as a
			// false result; with no resolver, no external resources are fetched.
			settings.DtdProcessing = DtdProcessing.Prohibit;
			settings.XmlResolver = null;
			dic = s.Deserialize(XmlReader.Create(reader, settings)) as LocalizationData;

			if (dic != null)
			{
				// This is built first, so a null Forms array throws before _hashGlobal is replaced
				// and the previous override set stays in place.
				Hashtable forms = FormEntry.BuildTable(dic.Forms);
				_hashGlobal = new Dictionary<string, Hashtable>();
				// A block with no entries becomes null because ToHashtable returns null for empty
				// arrays; LookupTranslation treats a null block as having no override.
				_hashGlobal.Add(DescriptionsBlock,
					LocalizedString.ToHashtable(dic.Descriptions));
				_hashGlobal.Add(StringsBlock,
					LocalizedString.ToHashtable(dic.Strings));
				_hashGlobal.Add(CategoriesBlock,
					LocalizedString.ToHashtable(dic.Categories));
				_hashGlobal.Add(FormsBlock,
					forms);

				retV = true;
			}
		}
		catch { }
		return retV;
	}

	private static Dictionary<string, Hashtable> _hashGlobal;
	/// <summary>
	/// Blanks every value while keeping the keys, which turns a table into a translation template;
	/// for a value that is a nested Hashtable, the nested values are blanked instead. Keys are
	/// copied to arrays first because writing through the indexer while enumerating Keys would
	/// invalidate the enumerator.
	/// </summary>
	private static void ClearHash(Hashtable hash)
	{
		if (hash != null)
		{
			if (hash.Count > 0)
			{
				string[] keys = new string[hash.Count];
				hash.Keys.CopyTo(keys, 0);
				foreach (string k in keys)
				{
					object obj = hash[k];

					if (obj is string)
					{
						hash[k] = null;
						continue;
					}
					if (obj is Hashtable)
					{
						Hashtable ihash = obj as Hashtable;
						string[] innerKeys = new string[ihash.Count];
						ihash.Keys.CopyTo(innerKeys, 0);
						foreach (string innerKey in innerKeys)
						{
							ihash[innerKey] = null;
						}
					}
				}
			}
		}
	}
	/// <summary>
	/// Gets the current localization Hashtable.
	/// </summary>
	private static Dictionary<string, Hashtable> GetHashTable()
	{
		Dictionary<string, Hashtable> ret = null;
		if (_hashGlobal == null)
		{
			ret = new Dictionary<string, Hashtable>();

			if (_hashDescription == null)
			{
				LoadDictionary();
			}

			Hashtable hashDescription = _hashDescription;
			Hashtable hashCategory = _hashCategory;
			Hashtable hashStrings = _hashStrings;
			Hashtable hashControls = _hashControls;

			// When the culture description table is empty, fresh tables are filled by
			// TableDispatcher.LoadTables with the saveLocalizations argument and blanked by
			// ClearHash, so the saved file lists keys with empty text; otherwise the culture
			// tables themselves are used with their texts.
			if (hashDescription.Count <= 0)
			{
				hashDescription = new Hashtable();
				hashCategory = new Hashtable();
				hashStrings = new Hashtable();
				hashControls = new Hashtable();

				TableDispatcher.LoadTables(hashDescription, hashCategory, hashStrings, hashControls,
					"saveLocalizations");

				ClearHash(hashDescription);
				ClearHash(hashCategory);
				ClearHash(hashStrings);
				ClearHash(hashControls);
			}

			ret.Add(DescriptionsBlock, hashDescription);
			ret.Add(CategoriesBlock, hashCategory);
			ret.Add(StringsBlock, hashStrings);
			ret.Add(FormsBlock, hashControls);
		}
		else
		{
			// A loaded override set is returned as is, so saving after loading writes it back.
			ret = _hashGlobal;
		}

		return ret;
	}

	/***************************************
	**Helpers for resources********
	****************************************/
	internal static string GetDescription(string key)
	{
		if (_hashDescription == null)
		{
			LoadDictionary();
		}

		// A key absent from the table gives a null default; LookupTranslation then looks up the
		// key itself, and null is returned when there is no override either.
		string def = (string)_hashDescription[key];

		string globalStr = LookupTranslation(DescriptionsBlock, def, key);
		if (globalStr != null) def = globalStr;

		return def;
	}
	internal static string GetCategory(string key)
	{
		if (_hashCategory == null)
		{
			LoadDictionary();
		}

		string def = (string)_hashCategory[key];

		string globalStr = LookupTranslation(CategoriesBlock, def, key);
		if (globalStr != null) def = globalStr;

		return def;
	}
	internal static string GetString(string key)
	{
		if (_hashStrings == null)
		{
			LoadDictionary();
		}

		string def = (string)_hashStrings[key];
		// Unlike descriptions and categories, strings fall back to the key itself, so GetString
		// never returns null for a non-null key.
		if (def == null) def = key;

		string globalStr = LookupTranslation(StringsBlock, def, key);
		if (globalStr != null) def = globalStr;

		return def;
	}

	internal static void ApplyLocalization(Control control, System.ComponentModel.IContainer container)
	{
		if (_hashControls == null)
		{
			LoadDictionary();
		}

		Hashtable hashControl = null;
		// The table is looked up by the instance Name and is the same object stored in
		// _hashControls, so the form entry added next must be removed afterwards.
		if (_hashControls != null && _hashControls.Contains(control.Name))
			hashControl = _hashControls[control.Name] as Hashtable;

		// If the control has no table but the form has overrides, ExamineFormResource creates a
		// new table to carry them.
		bool bLocal = ExamineFormResource(control.Name, ref hashControl);
		
		if (hashControl != null)
		{
			InitControl(control, container, hashControl);
			// The entry is removed only when ExamineFormResource added it, so a later call's
			// Hashtable.Add of the same key does not throw on a duplicate.
			if (bLocal)
				ClearParentForm(hashControl);
		}
	}
	/// <summary>
	/// Initialize the control's components' localization data by the current localization table.
	/// </summary>
	internal static void ApplyLocalizationWithExtras(Control control, System.ComponentModel.IContainer container, object[] addedColl)
	{
		if (_hashControls == null)
		{
			LoadDictionary();
		}

		if (_hashControls != null)
		{
			Type t = control.GetType();
			// The first lookup uses the instance Name, and each later pass uses a base type's name
			// with its namespace stripped. For example, a form named mainForm derived from Form
			// tries mainForm, then Form, ContainerControl, ScrollableControl and Control, and
			// stops at Component. Each matching table is applied in turn, so later tables see text
			// already translated by earlier ones.
			string typeName = control.Name;
			while (true)
			{
				if (_hashControls.Contains(typeName))
				{
					Hashtable hashControl = (Hashtable)_hashControls[typeName];
					InitControl(control, container, hashControl);

					if (addedColl != null)
					{
						foreach (object coll in addedColl)
						{
							AddToolStrip(coll, hashControl);
						}
					}
				}

				t = t.BaseType;
				// Control itself passes this test and is looked up; Component does not.
				if (!typeof(Control).IsAssignableFrom(t))
					break;

				typeName = t.FullName.Replace(t.Namespace + ".", string.Empty);
			}
		}
	}
	internal static void ApplyLocalizationHierarchy(Control control, System.ComponentModel.IContainer container)
	{
		ApplyLocalizationWithExtras(control, container, null);
	}

	internal static string LookupTranslation(string hashName, string defStr, string key)
	{
		if ((defStr == null) && (key == null))
			return null;

		System.Collections.Hashtable hash = null;
		if (_hashGlobal != null)
		{
			hash = _hashGlobal[hashName] as Hashtable;
		}

		if (hash != null)
		{
			// The default text, not the key, indexes the override block when there is one, so one
			// translation serves every key that shares that text.
			string localizeKey = defStr != null ? defStr : key;
			return hash[localizeKey] as string;
		}
		
		return null;
	}
	private static bool ExamineFormResource(string frmName, ref Hashtable parentHash)
	{
		bool local = false;
		Hashtable hashForm = null;
		if (_hashGlobal != null)
		{
			// The Forms block maps a form name to its own text table and is always present once an
			// override set has loaded.
			hashForm = _hashGlobal[FormsBlock][frmName] as Hashtable;
		}

		if (hashForm != null)
		{
			if (parentHash == null)
			{
				parentHash = new Hashtable();
			}

			// Add throws if the key is already present, which is why callers remove it with
			// ClearParentForm.
			parentHash.Add(specialFormName, hashForm);
			local = true;
		}

		return local;
	}
	private static void ClearParentForm(Hashtable hashControl)
	{
		if (hashControl != null)
		{
			//put back in time in case it is needed by other control
			if (hashControl.ContainsKey(specialFormName))
				hashControl.Remove(specialFormName);
		}
	}
	internal static string ResolveText(string key, Hashtable hashControl)
	{
		string localizedStr = null;
		if (!string.IsNullOrEmpty(key))
		{
			// Lookup happens in two stages: the control table maps the current text to a
			// translation, then the form override table is keyed by that translation, or by the
			// text itself when there is none. For example, text Open with control table
			// Open→Ouvrir and form table Ouvrir→Ouvrir un fichier gives Ouvrir un fichier. Empty
			// or null text gives null, and the caller leaves it unchanged.
			localizedStr = hashControl[key] as string;

			Hashtable hashForm = hashControl[specialFormName] as Hashtable;
			if (hashForm != null)
			{
				string defStr = localizedStr == null ? key : localizedStr;

				string formText = hashForm[defStr] as string;
				if (formText != null)
				{
					localizedStr = formText;
				}
			}
		}
		return localizedStr;
	}

	private static void LoadDictionary()
	{
		// The tables are keyed by the UI culture name, such as fr-FR, and TableDispatcher fills
		// all four at once.
		CultureInfo ci = CultureInfo.CurrentUICulture;
		_hashDescription = new Hashtable();
		_hashCategory = new Hashtable();
		_hashStrings = new Hashtable();
		_hashControls = new Hashtable();
		TableDispatcher.ForwardTables(_hashDescription, _hashCategory, _hashStrings, _hashControls,
			ci.Name);
	}

	//sets the texts for the menus of ToolStripItemCollection
	internal static void LocalizeToolStripItems(ToolStripItemCollection collection,
		Hashtable hashControl)
	{
		foreach (ToolStripItem tool in collection)
		{
			string localStr = ResolveText(tool.Text, hashControl);
			if (localStr != null)
				tool.Text = localStr;

			// Nested menus are walked recursively; unlike InitToolStripItemCollection, tool tips
			// and combo box items are not translated here.
			if (tool is ToolStripDropDownItem)
			{
				ToolStripDropDownItem tsd = tool as ToolStripDropDownItem;
				LocalizeToolStripItems(tsd.DropDownItems, hashControl);
			}
		}
	}

	private static void AddToolStrip(object toolStrip, Hashtable hashControl)
	{
		// Dispatch is by runtime type; ColumnHeaderCollection is tested before IList because it
		// also implements IList.
		if (toolStrip is ContextMenuStrip)
		{
			ToolStripItemCollection tsmic = ((ContextMenuStrip)(toolStrip)).Items;
			LocalizeToolStripItems(tsmic, hashControl);
		}
		else if (toolStrip is ListView.ColumnHeaderCollection)
		{
			InitColumns(toolStrip as ListView.ColumnHeaderCollection, hashControl);
		}
		else if (toolStrip is FileDialog)
		{
			InitStandardDialog(toolStrip as FileDialog, hashControl);
		}
		else if (toolStrip is IList)
		{
			InitList(toolStrip as IList, hashControl);
		}
	}
	/// <summary>
	/// Initializes the column headers of a ListView control.
	/// </summary>
	private static void InitColumns(ListView.ColumnHeaderCollection columns,
		Hashtable hashControl)
	{
		if (columns != null)
		{
			foreach (ColumnHeader tool in columns)
			{
				string localStr = ResolveText(tool.Text, hashControl);
				if (localStr != null)
					tool.Text = localStr;
			}
		}
	}
	/// <summary>
	/// Initializes a standard Open/Save dialog.
	/// </summary>
	private static void InitStandardDialog(FileDialog dialog, Hashtable hashControl)
	{
		if (dialog != null)
		{
			string localStr = ResolveText(dialog.Title, hashControl);
			if (localStr != null)
				dialog.Title = localStr;

			localStr = ResolveText(dialog.Filter, hashControl);
			if (localStr != null)
				dialog.Filter = localStr;
		}
	}
	/// <summary>
	/// Initializes the column headers of a DataGridView control.
	/// </summary>
	private static void InitDataGridViewColumns(DataGridView dataGrid,
		Hashtable hashControl)
	{
		if (dataGrid != null && dataGrid.Columns != null)
		{
			foreach (DataGridViewColumn tool in dataGrid.Columns)
			{
				string localStr = ResolveText(tool.HeaderText, hashControl);
				if (localStr != null)
					tool.HeaderText = localStr;
			}
		}
	}

	private static void InitToolStripItemCollection(ToolStripItemCollection collection, Hashtable hashControl)
	{
		if (collection != null)
		{
			foreach (ToolStripItem tool in collection)
			{
				string localStr = ResolveText(tool.Text, hashControl);
				if (localStr != null)
					tool.Text = localStr;

				localStr = ResolveText(tool.ToolTipText, hashControl);
				if (localStr != null)
					tool.ToolTipText = localStr;

				if (tool is ToolStripDropDownItem)
				{
					InitToolStripItemCollection((tool as ToolStripDropDownItem).DropDownItems, hashControl);
				}
				else if (tool is ToolStripComboBox)
				{
					InitList((tool as ToolStripComboBox).Items, hashControl);
				}
			}
		}
	}
	/// <summary>
	/// Translates the texts of a control, of the controls inside it, and of the components of
	/// its container (menus, dialogs), by the control's table.
	/// </summary>
	private static void InitControl(Control control, System.ComponentModel.IContainer container, Hashtable hashControl)
	{
		InitControlTree(control, hashControl);
		if (container != null)
		{
			foreach (System.ComponentModel.IComponent component in container.Components)
			{
				// ContextMenuStrip derives from ToolStrip but is sent to AddToolStrip, which
				// translates item texts only, not tool tips.
				if (component is ToolStrip && !(component is ContextMenuStrip))
					InitToolStripItemCollection(((ToolStrip)component).Items, hashControl);
				else
					AddToolStrip(component, hashControl);
			}
		}
	}

	private static void InitControlTree(Control control, Hashtable hashControl)
	{
		string localStr = ResolveText(control.Text, hashControl);
		if (localStr != null)
			control.Text = localStr;

		// Only one specialized collection is handled per control, chosen by the first matching
		// type; children are then processed recursively with the same table.
		if (control is ToolStrip)
			InitToolStripItemCollection(((ToolStrip)control).Items, hashControl);
		else if (control is ListView)
			InitColumns(((ListView)control).Columns, hashControl);
		else if (control is DataGridView)
			InitDataGridViewColumns((DataGridView)control, hashControl);
		else if (control is ComboBox)
			InitList(((ComboBox)control).Items, hashControl);
		else if (control is ListBox)
			InitList(((ListBox)control).Items, hashControl);

		foreach (Control child in control.Controls)
			InitControlTree(child, hashControl);
	}
	/// <summary>
	/// Initializes a list collection object.
	/// </summary>
	private static void InitList(IList list, Hashtable hashControl)
	{
		// Read-only lists are skipped because assigning an item would throw; only string items are
		// replaced, and other objects keep their display.
		if (list != null && !list.IsReadOnly)
		{
			for (int i = 0; i < list.Count; i++)
			{
				string s = list[i] as string;
				if (s != null)
				{
					s = ResolveText(s, hashControl);
					if (s != null)
					{
						list[i] = s;
					}
				}
			}
		}
	}
}
