using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Base of the settings objects of a chart field: each reports its changes by name, knows
	/// whether all its values are the defaults, copies another object of its kind and saves itself
	/// through the property table of its class.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public abstract class ChartObject : IC1Serializable, INotifyPropertyChanged
	{
		/// <summary>
		/// Occurs when a property of the object (or of an object it contains) changes.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Raises <see cref="PropertyChanged"/> for the named property.
		/// </summary>
		protected void OnPropertyChanged(string propertyName)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
		}

		/// <summary>
		/// True when every value of the object is its default, so the object need not be saved.
		/// </summary>
		internal virtual bool IsDefault
		{
			get { return true; }
		}

		/// <summary>
		/// Copies the values of another object; the owner links of this object stay as they are.
		/// </summary>
		public virtual void AssignFrom(ChartObject source)
		{
		}

		/// <summary>
		/// The property table the object is saved with.
		/// </summary>
		internal abstract IC1PropsTable GetPropsTable();

		void IC1Serializable.Serialize(C1WriterBase writer)
		{
			GetPropsTable().Serialize(writer, this);
		}

		void IC1Serializable.Deserialize(C1ReaderBase reader)
		{
			GetPropsTable().Deserialize(reader, this);
		}

		void IC1Serializable.ReadProp(C1ReaderBase reader)
		{
		}
	}

	/// <summary>
	/// Base of the collections of chart settings objects. A change of the items is reported by
	/// <see cref="CollectionChanged"/>; the derived collections keep their items' owner links in
	/// <see cref="InsertItem"/>, <see cref="RemoveItem"/> and <see cref="ClearItems"/>.
	/// </summary>
	public abstract class ChartObjectCollection<T> : IEnumerable<T>, IList, IC1SerializableCollection where T : ChartObject
	{
		private readonly List<T> items = new List<T>();

		/// <summary>
		/// Occurs when items are added, removed or changed.
		/// </summary>
		public event EventHandler CollectionChanged;

		/// <summary>
		/// Gets the number of items.
		/// </summary>
		public int Count
		{
			get { return items.Count; }
		}

		/// <summary>
		/// Gets the item at the given index.
		/// </summary>
		public T this[int index]
		{
			get { return items[index]; }
		}

		/// <summary>
		/// Returns the index of the item, or -1.
		/// </summary>
		public int IndexOf(T item)
		{
			return items.IndexOf(item);
		}

		private void OnCollectionChanged()
		{
			CollectionChanged?.Invoke(this, EventArgs.Empty);
		}

		private void OnItemChanged(object sender, PropertyChangedEventArgs e)
		{
			OnCollectionChanged();
		}

		#region Hooks of the derived collections

		/// <summary>
		/// Adds an item the serializer created (typed as object).
		/// </summary>
		internal abstract void AddUntyped(object item);

		/// <summary>
		/// Checks an item added through the collection's own methods before it is inserted.
		/// </summary>
		internal virtual void InsertItemChecked(int index, T item)
		{
			InsertItem(index, item);
		}

		/// <summary>
		/// Inserts the item into the list.
		/// </summary>
		internal virtual void InsertItem(int index, T item)
		{
			items.Insert(index, item);
			item.PropertyChanged += OnItemChanged;
		}

		/// <summary>
		/// Removes the item at the index from the list.
		/// </summary>
		internal virtual void RemoveItem(int index, T item)
		{
			item.PropertyChanged -= OnItemChanged;
			items.RemoveAt(index);
		}

		/// <summary>
		/// Called before all items are removed: the items are still in the list.
		/// </summary>
		internal virtual void ClearItems()
		{
			foreach (T item in items)
				item.PropertyChanged -= OnItemChanged;
		}

		#endregion

		#region Used by the derived collections

		internal void InternalAdd(T item)
		{
			InsertItemChecked(items.Count, item);
			OnCollectionChanged();
		}

		internal void InternalRemoveAt(int index)
		{
			RemoveItem(index, items[index]);
			OnCollectionChanged();
		}

		internal void InternalClear()
		{
			ClearItems();
			items.Clear();
			OnCollectionChanged();
		}

		#endregion

		/// <summary>
		/// Replaces the items by copies of the items of another collection.
		/// </summary>
		public void AssignFrom(ChartObjectCollection<T> source)
		{
			ClearItems();
			items.Clear();
			foreach (T item in source.items)
			{
				T copy = (T)Activator.CreateInstance(item.GetType(), true);
				copy.AssignFrom(item);
				InsertItemChecked(items.Count, copy);
			}
			OnCollectionChanged();
		}

		public IEnumerator<T> GetEnumerator()
		{
			return items.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return items.GetEnumerator();
		}

		void IC1SerializableCollection.Add(object item)
		{
			AddUntyped(item);
		}

		#region IList (the serializer reads items through it)

		int IList.Add(object value)
		{
			AddUntyped(value);
			return items.Count - 1;
		}

		bool IList.Contains(object value)
		{
			return items.Contains(value as T);
		}

		int IList.IndexOf(object value)
		{
			return items.IndexOf(value as T);
		}

		void IList.Insert(int index, object value)
		{
			throw new NotSupportedException();
		}

		void IList.Remove(object value)
		{
			int i = items.IndexOf(value as T);
			if (i >= 0)
				InternalRemoveAt(i);
		}

		void IList.RemoveAt(int index)
		{
			InternalRemoveAt(index);
		}

		void IList.Clear()
		{
			InternalClear();
		}

		bool IList.IsReadOnly => false;

		bool IList.IsFixedSize => false;

		object IList.this[int index]
		{
			get { return items[index]; }
			set { throw new NotSupportedException(); }
		}

		void ICollection.CopyTo(Array array, int index)
		{
			((ICollection)items).CopyTo(array, index);
		}

		object ICollection.SyncRoot => ((ICollection)items).SyncRoot;

		bool ICollection.IsSynchronized => false;

		#endregion
	}
}
