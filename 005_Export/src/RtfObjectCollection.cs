using System;
using System.Collections.Generic;

internal abstract class RtfObjectCollection : RtfNode, System.Collections.IEnumerable
{
	private readonly List<RtfNode> m_list;
	internal RtfNode currentItem;

	public abstract RtfObjectCollection Clone(RtfNode owner);

	internal RtfObjectCollection(RtfNode owner)
		: base(owner)
	{
		this.m_list = new List<RtfNode>();
	}

	public int Count
	{
		get
		{
			return this.m_list.Count;
		}
	}

	/// <summary>
	/// Gets or sets an item.
	/// </summary>
	/// <param name="index">An index of the item to get or set</param>
	public virtual RtfNode this[int index]
	{
		get
		{
			RtfNode item = m_list[index];
			if (null != item)
				currentItem = item;
			return item;
		}

		set
		{
			RtfNode item = m_list[index];
			if (null != item)
				currentItem = item;
			if (item != value && ValidateItem(value))
			{
				m_list[index] = value;
				currentItem = value;
			}
		}
	}

	internal List<RtfNode> Items
	{
		get
		{
			return this.m_list;
		}
	}

	/// <summary>
	/// Adds the object to the end of the collection.
	/// </summary>
	/// <param name="obj">object to be added</param>
	public void Add(RtfNode obj)
	{
		if (ValidateItem(obj))
		{
			ParagraphCollection collection = obj as ParagraphCollection;
			if (collection != null)
			{
				foreach (RtfNode c in collection)
					AddItem(c);
			}
			else
			{
				AddItem(obj);
			}
		}
	}

	private void AddItem(RtfNode c)
	{
		this.m_list.Add(c);
		this.OnItemAdded(c);
		this.currentItem = c;
	}

	/// <summary>
	/// Clears the collection.
	/// </summary>
	public virtual void Clear()
	{
		this.m_list.Clear();
		this.currentItem = null;
	}

	/// <summary>
	/// Returns true if the collection contains a specified object.
	/// </summary>
	/// <param name="value">The object to search for</param>
	public bool Contains(RtfNode value)
	{
		return this.m_list.Contains(value);
	}

	/// <summary>
	/// Returns the index value of a specified object if it is in the collection. Return -1 if it's not in the collection.
	/// </summary>
	/// <param name="value">The object to search for</param>
	public int IndexOf(RtfNode value)
	{
		return this.m_list.IndexOf(value);
	}

	/// <summary>
	/// Inserts an object into a specified position in the collection.
	/// </summary>
	/// <param name="index">Index at which to insert the object</param>
	/// <param name="value">The object to insert</param>
	public void InsertItem(int index, RtfNode value)
	{
		if (ValidateItem(value))
		{
			this.m_list.Insert(index, value);
			this.OnItemAdded(value);
			this.currentItem = value;
		}
	}

	/// <summary>
	/// Removes an object from the collection.
	/// </summary>
	/// <param name="value">Object to be removed.</param>
	public void RemoveItem(RtfNode value)
	{
		this.m_list.Remove(value);
		this.OnItemRemoved(value);
	}

	/// <summary>
	/// Removes an object from the collection at a specified index.
	/// </summary>
	/// <param name="index">Index of the object to be removed</param>
	public void RemoveAtIndex(int index)
	{
		RtfNode tmp = this[index];
		this.m_list.RemoveAt(index);
		this.OnItemRemoved(tmp);
	}

	public System.Collections.IEnumerator GetEnumerator()
	{
		return this.m_list.GetEnumerator();
	}

	public override bool IsEmpty
	{
		get
		{
			return this.m_list.Count == 0;
		}
	}

	internal virtual bool ValidateItem(RtfNode a)
	{
		if(a == null)
			throw new System.ArgumentException("Need real RTF object.");

		if (!(a is SectionProperties) && a.Parent != this)
			a.Parent = this;
		return true;
	}

	internal virtual void OnItemAdded(RtfNode o)
	{
	}

	internal virtual void OnItemRemoved(RtfNode o)
	{
	}

	internal override void Reset()
	{
		base.Reset();
		this.Clear();
	}

	internal override void RegisterColors(DocumentContext r)
	{
		foreach (RtfNode c in this.m_list)
		{
			c.RegisterColors(r);
			BookmarkMarker m = c as BookmarkMarker;
			if (m != null)
				r.Content.Bookmarks.Add(m);
		}
	}
}
