/*
 * Holds the list definitions of a document and turns the RTF listtable and listoverridetable
 * groups into ListDefinition objects. ReadRtf runs on the same instance for both groups: list
 * groups append definitions, and listoverride groups patch the definition with the matching list
 * id. ResolveEntries runs before writing. It drops empty and duplicate definitions and makes their
 * ids unique. WriteRtf then writes the kept definitions, followed by one override entry for each
 * definition in the mapping, numbered from 1.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.IO;

/// <summary>
/// Collection of RTF list definitions
/// </summary>
internal class ListTable: RtfObjectCollection
{
	#region Constructure

	internal ListTable(WordDocument owner):base(owner)
	{
		this.IsNested = true;
	}

	#endregion

	#region Members for table

	private bool _nested;

	public bool IsNested
	{
		get { return _nested; }
		set { _nested = value; }
	}

	#endregion

	#region Overrides

	internal override void ReadRtf(RtfReader reader)
	{
		int deep = reader.Depth;
		while(reader.Read(true, false))
		{
			switch(reader.CurrentKind)
			{
				case TokenKind.ControlWord:
				{
					switch(reader.CurrentText)
					{
						case "list":
							// ListDefinition.ReadRtf never sets AbstractNumId, so it is still -1
							// here and takes the number of levels just read, for example 9 for a
							// nine-level list. ResolveEntries moves it up later if that value is
							// already taken.
							ListDefinition list = new ListDefinition(this);
							list.ReadRtf(reader);
							if(list.AbstractNumId < 0)
								list.AbstractNumId = list.Count;
							Add(list);
							continue;
						case "listoverride":
							ListOverride lo = new ListOverride(this);
							lo.ReadRtf(reader);
							// The first definition whose ListId matches takes the override's start
							// flag, format id and index. The index replaces its ListIdValue, so
							// later overrides match against the new id. An override with no match
							// changes nothing.
							foreach(ListDefinition rl in this)
							{
								if(rl.ListId == lo.ListId)
								{
									rl.OverwriteLevels = lo.HasStart;
									rl.OverrideFormatId = lo.Start;
									rl.ListIdValue = lo.OverrideIndex;
									break;
								}
							}
							continue;
						// A footnote separator group found here is skipped whole.
						case "ftnsep":
							RtfContentBlock.SkipGroup(reader);
							continue;
					}
					WordDocument.SkipUnknown(reader);
					continue;
				}
				case TokenKind.Integer:
				{
					WordDocument.SkipUnknown(reader);
					continue;
				}
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
				{
					RtfGroup group = (RtfGroup)reader.Current;
					// A closing group below the entry depth ends this table. Any other group must
					// keep the depth at or above the starting level.
					if(deep > reader.Depth && group.IsClosing)
						return;
					DocumentContext.ThrowIfNotRtf(deep <= reader.Depth);
					continue;
				}
				case TokenKind.LineBreak:
				{
					continue;
				}
				case TokenKind.Text:
				{
					continue;
				}
				default:
				{
					WordDocument.SkipUnknown(reader);
					continue;
				}
			}
		}
	}

	#endregion

	#region ListDefinition Accessor

	/// <summary>
	/// Linear search on ListIdValue. The first match wins, and null means no definition has that
	/// id.
	/// </summary>
	internal ListDefinition FindById(int id)
	{
		foreach(ListDefinition style in this)
		{
			if(style.ListIdValue == id)
			{
				return style;
			}
		}
		return null;
	}

	#endregion

	#region Method

	/// <summary>
	/// Prepares the definitions for writing. A definition with no items is dropped, and so is any
	/// definition whose ToString text equals an earlier one. Each kept definition goes into mapping
	/// under its OverrideId, moved up to the next free key on a collision, and into the returned
	/// list in table order. Map ids are bumped until they are unique. A positive list id belongs to
	/// the first definition that has it, and the second pass gives fresh ids to the rest.
	/// </summary>
	internal ICollection<ListDefinition> ResolveEntries(out SortedDictionary<int, ListDefinition> mapping)
	{
		// Only the presence of a key is checked. The stored value is never read.
		Dictionary<string, int> buffer = new Dictionary<string, int>();
		List<ListDefinition> keepList = new List<ListDefinition>();
		// Map id to mapping key, used to find which map ids are taken.
		Dictionary<int, int> reverseList = new Dictionary<int, int>();
		// List id to the mapping key of the definition that owns it.
		Dictionary<int, int> reverseOverrideList = new Dictionary<int, int>();
		mapping = new SortedDictionary<int, ListDefinition>();

		foreach(ListDefinition rl in this)
		{
			if(rl.Items.Count == 0)
				continue;

			string tostr = rl.ToString();
			if(!buffer.ContainsKey(tostr))
			{
				buffer.Add(tostr, mapping.Count);
				int order = rl.OverrideId;
				// For example, two definitions with OverrideId 3 land on keys 3 and 4.
				while(mapping.ContainsKey(order))
					order ++;
				mapping.Add(order, rl);
				if(rl.AbstractNumId >= 0)
				{
					// The bump changes the definition itself. For example, two kept definitions
					// with map id 2 end up with 2 and 3.
					while(reverseList.ContainsKey(rl.AbstractNumId))
						rl.AbstractNumId ++;
					reverseList.Add(rl.AbstractNumId, order);
				}
				// Positive list ids are recorded first. When two definitions have the same id,
				// only the first is recorded in reverseOverrideList and keeps it.
				if(rl.ListIdValue > 0 && !reverseOverrideList.ContainsKey(rl.ListIdValue))
				{
					reverseOverrideList.Add(rl.ListIdValue, order);
				}
				keepList.Add(rl);
			}
		}

		// A second pass fills in the ids that are still unset, and the list ids that an earlier
		// definition holds. Map ids start from the lowest free value at or above 0, and list ids
		// from the lowest free value at or above 1.
		foreach(KeyValuePair<int, ListDefinition> ele in mapping)
		{
			// Mapping is a SortedDictionary, so this pass runs in ascending key order and lower
			// keys take free ids first.
			int key = ele.Value.AbstractNumId;
			if(key < 0)
			{
				key = 0;
				while(reverseList.ContainsKey(key))
					key ++;
				reverseList.Add(key, ele.Key);
				ele.Value.AbstractNumId = key;
			}
			int override_key = ele.Value.ListIdValue;
			// The lookup is reached only for a positive id, and the first pass recorded every
			// positive id held by a kept definition. A different key means an earlier definition
			// owns the id. For example, two definitions with list id 7 at keys 1 and 2: the one at
			// key 2 gets the lowest free id counting from 1.
			if(override_key <= 0 || reverseOverrideList[override_key] != ele.Key)
			{
				override_key = 1;
				while(reverseOverrideList.ContainsKey(override_key))
					override_key ++;
				reverseOverrideList.Add(override_key, ele.Key);
				ele.Value.ListIdValue = override_key;
			}
		}

		return keepList;
	}

	/// <summary>
	/// Both tables are written as ignorable groups. The list table follows table order, and the
	/// override table follows mapping's key order. Each override gets an ls number counting from 1
	/// in that key order, so three kept lists get ls 1, 2 and 3. listoverridecount carries the
	/// clamped Style, and listoverrideformat appears only when OverrideFormatId is above 0.
	/// </summary>
	internal override void WriteRtf(RtfWriter writer)
	{
		int n = 0;
		SortedDictionary<int, ListDefinition> sd;
		ICollection<ListDefinition> keeps = this.ResolveEntries(out sd);

		writer.BeginIgnorable();
		writer.WriteControl("listtable");
		foreach(ListDefinition rl in keeps)
		{
			rl.WriteRtf(writer);
		}
		writer.End();

		writer.BeginIgnorable();
		writer.WriteControl("listoverridetable");
		foreach(KeyValuePair<int,ListDefinition> item in sd)
		{
			ListDefinition rl = item.Value;
			writer.Begin();
			writer.WriteControl("listoverride");
			writer.WriteControl("listid", rl.ListId);
			writer.WriteControl("listoverridecount", rl.Style);
			if(rl.OverrideFormatId > 0)
				writer.WriteControl("listoverrideformat", rl.OverrideFormatId);
			n++;
			writer.WriteControl("ls", n);
			writer.End();
		}
		writer.End();
	}

	internal override void ReadXml(XmlReader reader)
	{
	}

	/// <summary>
	/// write XML file
	/// </summary>
	/// <param name="writer">the XML writer</param>
	internal override void WriteXml(XmlWriter writer)
	{
	}

	internal override void ReadText(TextReader reader)
	{
	}

	internal override void WriteText(TextWriter writer)
	{
	}
	#endregion

	#region Overrides Methods

	/// <summary>
	/// overrided return array
	/// </summary>
	public new IRtfListItem this[int index]
	{
		get
		{
			return (IRtfListItem)base[index];
		}
		set
		{
			base[index] = (RtfNode)value;
		}
	}

	/// <summary>
	/// Clone this collection
	/// </summary>
	/// <returns>cloned object of this object</returns>
	public override RtfObjectCollection Clone(RtfNode newOwner)
	{
		return null;
	}

	internal override bool ValidateItem(RtfNode item)
	{
		// Only items that implement IRtfListItem pass. Anything else throws before the base check
		// runs.
		if(!(item is IRtfListItem))
			throw new ArgumentException("Collection for only RtfFont objects.");
		
		return base.ValidateItem(item);
	}
	#endregion
}
