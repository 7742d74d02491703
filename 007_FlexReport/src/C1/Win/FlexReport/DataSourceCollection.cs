using System;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// DataSource collection.
	/// </summary>
	public class DataSourceCollection : ReportObjectNamedList<DataSource>
	{
		private BraneLia _parent;

		/// <summary>
		/// The parent is fixed here and every inserted data source is bound to it; Report always
		/// returns this value.
		/// </summary>
		internal DataSourceCollection(BraneLia parent)
		{
			_parent = parent;
		}

		internal override void ClearItems()
		{
			// Ownership is released before the list is emptied, so each removed data source can be
			// added to another collection later.
			foreach (DataSource ds in Items)
			{
				ds.ParentReport = null;
			}
			Items.Clear();
		}

		internal override void InsertItem(DataSource item)
		{
			item.ParentReport = _parent;
			Items.Add(item);
		}

		/// <summary>
		/// Detaching before removal lets the removed data source pass the owner check in AddItem
		/// again.
		/// </summary>
		internal override void RemoveItemAt(int index)
		{
			if (Items[index].ParentReport != null)
				Items[index].ParentReport = null;
			Items.RemoveAt(index);
		}

		internal override void AddItem(DataSource item)
		{
			// A data source can belong to only one report; adding one that still has a parent
			// throws instead of moving it.
			if (item.ParentReport != null)
				throw new Exception(C1.Win.Document.Strings.ItemAlreadyHasOwner);

			base.AddItem(item);
		}

		internal override void MoveItem(int index, int count)
		{
			RelocateItem(index, count);
		}

		/// <summary>
		/// Appends new element to the collection.
		/// </summary>
		/// <param name="dataSource">DataSource to add.</param>
		public void Add(DataSource dataSource)
		{
			AddItem(dataSource);
		}

		/// <summary>
		/// Removes element at specified index.
		/// </summary>
		/// <param name="index">Index of element to remove.</param>
		public void RemoveAt(int index)
		{
			RemoveAtAndNotify(index);
		}

		/// <summary>
		/// Parent report definition.
		/// </summary>
		public override BraneLia Report
		{
			get
			{
				return _parent;
			}
		}
	}
}
