using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents the strongly typed collection of report objects.
    /// </summary>
    /// <typeparam name="TItem"></typeparam>
    abstract public class ReportObjectCollection<TItem> : 
		ICollection<TItem>, IList, IC1SerializableCollection where TItem : ReportObject
	{
		#region ** members

		#endregion

		#region ** object model
		/// <summary>
		/// Gets an item at the given index in the collection.
		/// </summary>
		abstract public TItem this[int index] { get;}
		/// <summary>
		/// Gets the number of elements actually contained in the collection. 
		/// </summary>
		abstract public int Count { get;}
        /// <summary>
        /// Gets a report which owns this collection.
        /// </summary>
        abstract public BraneLia Report { get; }

		/// <summary>
		/// Entry point for the serializer, which hands items over as object; the cast throws if the
		/// item is not a TItem, and no change notification is raised while loading.
		/// </summary>
		virtual internal void AddUntyped(object obj)
		{
			this.InsertItem((TItem)obj);
		}

		/// <summary>
		/// Reports a definition change to the owning report; a collection that has no report yet
		/// stays silent.
		/// </summary>
		internal void NotifyChanged()
		{
			BraneLia report = this.Report;
			if (report != null)
				report.OnReportDefinitionChanged();
		}

		/// <summary>
		/// The base collection rejects structural edits with InvalidOperationException, so a
		/// subclass that is meant to be editable must override InsertItem, MoveItem and
		/// RemoveItemAt.
		/// </summary>
		virtual internal void InsertItem(TItem item)
		{
			throw new System.InvalidOperationException();
		}
		virtual internal void MoveItem(int index, int newIndex)
		{
			throw new System.InvalidOperationException();
		}
		virtual internal void RemoveItemAt(int index)
		{
			throw new System.InvalidOperationException();
		}
		abstract internal void ClearItems();

        /// <summary>
        /// Gets a unique name that can be used to add a new element to this collection.
        /// </summary>
        /// <returns>A unique name that can be used to add a new element to this collection.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
		public string GetUniqueName()
		{
			// Candidate names are the item type name plus a counter starting at 1, for example
			// "Field1", "Field2" and so on. The first name that IndexByName does not find is
			// returned.
			string typeName = typeof(TItem).Name;
			// This loop always ends, because a collection holding Count items can block at most
			// Count candidates.
			for (int i = 1; ; i++)
			{
				string name = typeName + i.ToString();
				if (this.IndexByName(name) < 0)	// does not exists, good name
					return name;
			}
		}

		/// <summary>
		/// The item is inserted first and the report is notified afterwards, so handlers of the
		/// change event already see the new item.
		/// </summary>
		internal virtual void AddItem(TItem item)
		{
			InsertItem(item);
			NotifyChanged();
		}

		internal virtual void ClearAll()
		{
			ClearItems();
			NotifyChanged();
		}

		/// <summary>
		/// The base collection reports itself as read-only and fixed-size; ReportObjectList
		/// overrides this to return false.
		/// </summary>
		internal virtual bool IsLocked()
		{
			return true;
		}

		/// <summary>
		/// Each item is deep-copied through CreateSame and AssignFrom, so the two collections never
		/// share item instances. No change notification is raised here; the caller is responsible
		/// for that.
		/// </summary>
		internal virtual void CopyItemsFrom(ReportObjectCollection<TItem> source)
		{
			ClearItems();
			foreach (TItem item in source)
			{
				TItem newItem = (TItem)item.CreateSame();
				newItem.AssignFrom(item, true);
				InsertItem(newItem);
			}
		}

		internal virtual void RemoveAtAndNotify(int index)
		{
			RemoveItemAt(index);
			NotifyChanged();
		}

		#endregion

		#region ** index & search methods

		/// <summary>
		/// Determines whether the <see cref="ReportObjectCollection{TItem}"/> contains a specific value.
		/// </summary>
		public bool Contains(TItem item)
		{
			return this.IndexOf(item) >= 0;
		}

		/// <summary>
		/// Determines whether the <see cref="ReportObjectCollection{TItem}"/> contains an item with the given name.
		/// </summary>
		public bool Contains(string name)
		{
			return this.IndexByName(name) >= 0;
		}
		/// <summary>
		/// Searches for an item with the given name and returns its index in the collection.
		/// </summary>
		public int IndexByName(string name)
		{
			int count = Count;
			for (int i = 0; i < count; i++)
			{
				// Name matching ignores case, so "Field1" and "field1" count as the same name.
				// This rule also applies to uniqueness checks and to GetUniqueName.
				if (string.Compare(this[i].Name, name, true) == 0)
					return i;
			}
			return -1;
		}

		/// <summary>
		/// Searches for an item with the given name and returns it.
		/// </summary>
		public TItem FindByName(string name)
		{
			int index = this.IndexByName(name);
			return index >= 0 ? this[index] : default(TItem);
		}
		/// <summary>
		/// Returns the index of a particular item in the <see cref="ReportObjectCollection{TItem}"/>.
		/// </summary>
		public int IndexOf(TItem item)
		{
			int count = Count;
			for (int i = 0; i < count; i++)
			{
				// Matching is by reference, not by Equals, so an equal but distinct copy of an
				// item is not found.
				if (object.ReferenceEquals(this[i], item))
					return i;
			}
			return -1;
		}

		/// <summary>
		/// Moves an item in the collection from one index to another.
		/// </summary>
		public void Move(int index, int newIndex)
		{
			// Moving an item onto its own index returns before any bounds check, so an
			// out-of-range index passes here without error when both indexes are equal.
			if (index == newIndex)
				return;
			if (index < 0 || index >= Count)
				throw new ArgumentException("index");
			if (newIndex < 0 || newIndex >= Count)
				throw new ArgumentException("newIndex");
			this.MoveItem(index, newIndex);
			NotifyChanged();
		}

		/// <summary>
		/// Gets an item by its name.
		/// </summary>
		public TItem this[string name]
		{
			get
			{
				int index = this.IndexByName(name);
				if (index < 0)
					throw new Exception(string.Format(Strings.ItemNotFound, name));
				return this[index];
			}
		}
		#endregion

		#region ** Collections implementation

		/// <summary>
		/// Copies the entire collection to a compatible one-dimensional <see cref="Array"/>, 
		/// starting at the specified index of the target array.
		/// </summary>
		void ICollection.CopyTo(Array array, int index)
		{
			int count = this.Count;
			// No bounds or type checks are done here; the Array call throws if the target array is
			// too short or has an incompatible element type.
			for (int i = 0; i < count; i++)
				array.SetValue(this[i], index + i);
		}

		int ICollection.Count { get { return this.Count; } }
		bool ICollection.IsSynchronized { get { return false; } }
		/// <summary>
		/// The collection is not synchronized and returns no SyncRoot, so callers that lock on
		/// SyncRoot have nothing to lock on.
		/// </summary>
		object ICollection.SyncRoot { get { return null; } }

		/// <summary>
		/// Copies the entire collection to a compatible one-dimensional <see cref="Array"/>, 
		/// starting at the specified index of the target array.
		/// </summary>
		public void CopyTo(TItem[] array, int index)
        {
            for (int i = 0, cnt = this.Count; i < cnt; i++)
                array[index + i] = this[i];
        }
		#region typesafe enumerator

		/// <summary>
		/// This enumerator reads through the indexer on every step and keeps no version stamp. If
		/// the collection is changed during enumeration, the enumerator skips or repeats items
		/// rather than throwing.
		/// </summary>
		internal class CollectionEnumerator : IEnumerator<TItem>
		{
			ReportObjectCollection<TItem> _list;
			int _index = -1;

			public CollectionEnumerator(ReportObjectCollection<TItem> list) 
			{ _list = list; }
			/// <summary>
			/// Before the first MoveNext call, Current returns the default value instead of
			/// throwing.
			/// </summary>
			TItem IEnumerator<TItem>.Current 
			{ get { return _index >= 0 ? _list[_index] : default(TItem); }	}
			void IDisposable.Dispose()
			{ }
			object IEnumerator.Current 
			{ get {return (_index >= 0) ? _list[_index] : null; } }
			bool IEnumerator.MoveNext()
			{ _index++; return (_index < _list.Count); }
			void IEnumerator.Reset()
			{ _index = -1; }
		}

		/// <summary>
		/// Returns a <see cref="IEnumerator"/> that can iterate through the collection.
		/// </summary>
		IEnumerator IEnumerable.GetEnumerator()
		{
			return new CollectionEnumerator(this);
		}
		/// <summary>
		/// Returns a <see cref="IEnumerator"/> that can iterate through the collection.
		/// </summary>
		IEnumerator<TItem> IEnumerable<TItem>.GetEnumerator()
		{
			return new CollectionEnumerator(this);
		}

		#endregion

		#region ICollection Members

		void ICollection<TItem>.Add(TItem item)
		{
			this.AddItem(item);
		}

		void ICollection<TItem>.Clear()
		{
			this.ClearAll();
		}

		bool ICollection<TItem>.Contains(TItem item)
		{
			return this.Contains(item);
		}

		void ICollection<TItem>.CopyTo(TItem[] array, int arrayIndex)
		{
			this.CopyTo(array, arrayIndex);
		}

		int ICollection<TItem>.Count
		{
			get { return this.Count; }
		}

		bool ICollection<TItem>.IsReadOnly
		{
			get { return this.IsLocked(); }
		}

		bool ICollection<TItem>.Remove(TItem item)
		{
			int i = this.IndexOf(item);
			if (i < 0)
				return false;
			this.RemoveAtAndNotify(i);
			return true;
		}

		#endregion

		#region Serialization-related
		void IC1SerializableCollection.Add(object item)
		{
			AddUntyped(item);
		}

		int System.Collections.IList.Add(object item)
		{
			AddItem((TItem)item);
			// This assumes AddItem appended the item at the end of the list.
			return this.Count - 1;
		}

		void System.Collections.IList.Clear()
		{
			ClearAll();
		}

		bool System.Collections.IList.Contains(object item)
		{
			return Contains((TItem)item);
		}

		int System.Collections.IList.IndexOf(object item)
		{
			return IndexOf((TItem)item);
		}

		/// <summary>
		/// Inserting at a position and replacing by index are not supported through IList; items
		/// can only be added at the end, moved or removed.
		/// </summary>
		void System.Collections.IList.Insert(int index, object item)
		{
			throw new NotSupportedException();
		}

		bool System.Collections.IList.IsFixedSize
		{
			get { return IsLocked(); }
		}

		bool System.Collections.IList.IsReadOnly
		{
			get { return IsLocked(); }
		}

		void System.Collections.IList.Remove(object item)
		{
			int index = IndexOf((TItem)item);
			if (index >= 0)
				RemoveAtAndNotify(index);
		}

		void System.Collections.IList.RemoveAt(int index)
		{
			RemoveAtAndNotify(index);
		}

		object System.Collections.IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				throw new NotSupportedException();
			}
		}
		#endregion

		#endregion
	}

	/// <summary>
	/// Represents an indexed (based on lists) collection of <see cref="ReportObject"/> objects.
	/// </summary>
	/// <typeparam name="TItem">Class of the elements of this collection</typeparam>
    abstract public class ReportObjectList<TItem> : ReportObjectCollection<TItem> where TItem : ReportObject
	{
		#region ** members
		List<TItem> _list = new List<TItem>();
		#endregion

		#region ** object model
		internal override bool IsLocked()
		{ return false; }

		/// <summary>
		/// This swaps the two items in place, unlike RelocateItem, which shifts every item between
		/// the two positions. Neither method checks bounds or raises a change notification.
		/// </summary>
		internal void SwapItems(int index, int newIndex)
		{
			TItem temp = _list[index];
			_list[index] = _list[newIndex];
			_list[newIndex] = temp;
		}

		/// <summary>
		/// If newIndex is greater than index, the item ends up exactly at newIndex, because the
		/// insert happens after the removal. For example, moving from 0 to 2 in [A,B,C] gives
		/// [B,C,A].
		/// </summary>
		internal void RelocateItem(int index, int newIndex)
		{
			TItem item = _list[index];
			_list.RemoveAt(index);
			_list.Insert(newIndex, item);
		}

		/// <summary>
		/// This exposes the live backing list; changes made through it bypass name checks and
		/// change notifications.
		/// </summary>
		internal List<TItem> Items { get { return _list; } }
		/// <summary>
		/// Gets the number of elements actually contained in the collection. 
		/// </summary>
		override public int Count { get { return _list.Count; } }
		/// <summary>
		/// Gets the element at the given position in the collection.
		/// </summary>
		override public TItem this[int index] { get { return _list[index]; }	}
		#endregion
	}

	/// <summary>
	/// Represents a strong named report object.
	/// </summary>
    abstract public class StrongNamedReportObject : ReportObject
	{
		#region ** object model
		/// <summary>
		/// Gets a list which owns this instance.
		/// </summary>
		internal abstract INamedList OwnerList { get; }

		/// <summary>
		/// A name must be non-empty and, within the owning list, unique apart from the item itself,
		/// compared without regard to case. This lets an item be renamed to its current name or
		/// change only its letter case.
		/// </summary>
		internal override void ValidateName(string value)
		{
			if (string.IsNullOrEmpty(value))
				throw new Exception(string.Format(C1.Win.Document.Strings.NameCantBeNullOrEmpty, GetType().Name));
			INamedList nl = this.OwnerList;
			if (nl != null)
			{
				int index = nl.IndexByName(value);
				// The reference comparison excludes the item itself, so validation does not fail
				// against its own entry.
				if (index >= 0 && nl[index] != this)
					throw new Exception(string.Format(C1.Win.Document.Strings.NameAlreadyExists, GetType().Name, value));
			}
		}
		#endregion
	}

	/// <summary>
	/// Represents an indexed (based on lists) collection of <see cref="StrongNamedReportObject"/> objects.
	/// </summary>
	/// <typeparam name="TItem">Class of the elements of this collection</typeparam>
    abstract public class ReportObjectNamedList<TItem> : ReportObjectList<TItem>, INamedList where TItem : StrongNamedReportObject
	{
		#region ** object model

		/// <summary>
		/// Null items and duplicate names (compared without regard to case) are rejected here,
		/// before the base class inserts the item and notifies the report.
		/// </summary>
		internal override void AddItem(TItem item)
		{
			if (item == null)
				throw new ArgumentException();
			if (IndexByName(item.Name) >= 0)
				throw new Exception(string.Format(C1.Win.Document.Strings.NameAlreadyExists, item.GetType().Name, item.Name));
			base.AddItem(item);
		}

		int INamedList.IndexByName(string name)
		{
			return IndexByName(name);
		}

		object INamedList.this[int index]
		{
			get { return this[index]; }
		}
		#endregion
	}
}
