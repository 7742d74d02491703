/*
 * Represents one list definition: an ordered collection of ListLevel items plus the ids that link
 * it to the list table and the override table. ReadRtf fills it from a list group, and WriteRtf
 * writes it back. Both AbstractNumId and ListIdValue start at -1 to mean unassigned, and ListTable
 * fills them in when reading and reassigns them in ResolveEntries before writing. Style and
 * OverrideFormatId are clamped into 0..9 when read, and OverrideId falls back to the list id.
 */
using System;
using System.Xml;
using System.IO;

/// <summary>
/// A (numbering) list in RTF Document
/// </summary>
internal class ListDefinition: RtfObjectCollection, IRtfListItem
{
	/// <summary>
	/// Raw value behind Style. Any number can be stored, and the getter does the clamping.
	/// </summary>
	private int _simple;
	private int _overrideFormatID;
	private int _overrideID;
	private int _templateid;
	/// <summary>
	/// Backs AbstractNumId, which is -1 until a list table assigns it.
	/// </summary>
	private int _mapid;
	private int _listid;
	/// <summary>
	/// Set from an override entry's HasStart in ListTable.ReadRtf.
	/// </summary>
	private bool _overwriteLevels;
	private NumberFormat2 _lastAccessedLevel;

	internal ListDefinition( ListTable owner): base(owner)
	{
		this.InitJustCreated();
	}

	private void InitJustCreated()
	{
		// -1 marks both ids as unassigned. ListTable tests for negative or non-positive values to
		// decide which ids to fill in.
		this.AbstractNumId = -1;
		this.ListIdValue = -1;
	}

	public int ListId
	{
		get
		{
			return ListIdValue;
		}
	}

	public int TemplateId
	{
		get
		{
			return _templateid;
		}
		internal set
		{
			_templateid = value;
		}
	}

	public int Style
	{
		get
		{
			// Clamped to 0..9. For example, a stored 12 reads as 9 and a stored -3 reads as 0.
			return Math.Max(0, Math.Min(_simple, 9));
		}
		set
		{
			_simple = value;
		}
	}

	internal int AbstractNumId
	{
		get
		{
			return _mapid;
		}
		set
		{
			_mapid = value;
		}
	}

	internal int ListIdValue
	{
		get
		{
			return _listid;
		}
		set
		{
			_listid = value;
		}
	}

	internal int OverrideFormatId
	{
		get
		{
			return Math.Max(0, Math.Min(_overrideFormatID, 9));
		}
		set
		{
			_overrideFormatID = value;
		}
	}

	public int OverrideId
	{
		get
		{
			// An override id of 0 or less falls back to the list id, or to 0 while the list id is
			// still negative. For example, override 0 with list id 5 gives 5.
			if(_overrideID <= 0)
			{
				if(ListIdValue >= 0)
					return ListIdValue;
				return 0;
			}
			return _overrideID;
		}
		set
		{
			_overrideID = value;
		}
	}

	internal bool OverwriteLevels
	{
		get
		{
			return _overwriteLevels;
		}
		set
		{
			_overwriteLevels = value;
		}
	}

	internal NumberFormat2 LastAccessedLevel
	{
		get
		{
			return _lastAccessedLevel;
		}
		set
		{
			_lastAccessedLevel = value;
		}
	}

	/// <summary>
	/// Parse RTF file to read data
	/// </summary>
	/// <param name="reader">the RTF parser</param>
	internal override void ReadRtf(RtfReader reader)
	{
		// Reads one list group. Each listlevel word starts a ListLevel that reads its own tokens
		// and is then appended, and listname groups are skipped whole. The loop returns when a
		// closing group drops below the entry depth.
		int deep = reader.Depth;
		while(reader.Read(false, false))
		{
			switch(reader.CurrentKind)
			{
				case TokenKind.ControlWord:
				{
					switch(reader.CurrentText)
					{
						case "listlevel":
							ListLevel level = new ListLevel(this);
							level.ReadRtf(reader);
							Add(level);
							continue;
						case "listhybrid":
							// A hybrid list is kept as Style 0, which WriteRtf writes back as
							// listhybrid.
							this.Style = 0;
							continue;
						case "listname":
							RtfContentBlock.SkipGroup(reader);
							continue;
						default:
							WordDocument.SkipUnknown(reader);
							continue;
					}
				}
				case TokenKind.Integer:
				{
					RtfNumberedControlWord integer = (RtfNumberedControlWord)reader.Current;
					switch(reader.CurrentText)
					{
						case "listid":
							this.ListIdValue = integer.Value;
							continue;
						case "listtemplateid":
							this.TemplateId = integer.Value;
							continue;
						case "listsimple":
							this.Style = integer.Value;
							continue;
						default:
							WordDocument.SkipUnknown(reader);
							continue;
					}
				}
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
				{
					RtfGroup group = (RtfGroup)reader.Current;
					if( deep > reader.Depth && group.IsClosing)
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

	/// <summary>
	/// Parse RTF file to write data
	/// </summary>
	/// <param name="writer">the writer</param>
	internal override void WriteRtf(RtfWriter writer)
	{
		writer.Begin();
		writer.WriteControl("list");
		writer.WriteControl("listtemplateid", TemplateId);
		// Only Style 1 through 8 is written as listsimple. A clamped 0 or 9 is written as
		// listhybrid.
		if(this.Style > 0 && Style < 9)
		{
			writer.WriteControl("listsimple", Style);
		}
		else
		{
			writer.WriteControl("listhybrid");
		}
		// Levels are written in collection order.
		foreach(object level in this)
			((ListLevel)level).WriteRtf(writer);

		// After ResolveEntries, each definition it keeps has a list id of 1 or more.
		if(ListId != 0)
			writer.WriteControl("listid", ListId);
		writer.End();
	}

	/// <summary>
	/// Parse XML file to read data
	/// </summary>
	/// <param name="reader">the XML reader</param>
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

	/// <summary>
	/// overrided return array
	/// </summary>
	public new ListLevel this[int index]
	{
		get
		{
			return (ListLevel)base[index];
		}
		set
		{
			base[index] = value;
		}
	}

	/// <summary>
	/// Clone this collection
	/// </summary>
	/// <returns>cloned object of this object</returns>
	public override RtfObjectCollection Clone(RtfNode newOwner)
	{
		// The levels, the list id, the template id and Style are copied.
		if(!(newOwner is ListTable))
			throw new FormatException("The owner is Word/RTF list table only.");
		// AbstractNumId stays at the -1 set by the constructor. OverrideFormatId, OverrideId,
		// OverwriteLevels and LastAccessedLevel keep their defaults.
		ListDefinition list = new ListDefinition((ListTable)newOwner);
		list._listid = this._listid;
		list._templateid = this._templateid;
		list._simple = this._simple;
		for(int n = 0; n < this.Count; n++)
		{
			ListLevel el = (ListLevel)this[n].Clone();
			list.Add(el);
		}
		return list;
	}

	internal override bool ValidateItem(RtfNode item)
	{
		// Anything that is not a ListLevel throws before the base check runs.
		if(!(item is ListLevel))
			throw new ArgumentException("Collection for only RtfFont objects.");

		return base.ValidateItem(item);
	}

	internal override void Reset()
	{
		// Base state is reset first, then both ids go back to -1.
		base.Reset();
		this.InitJustCreated();
	}
}
