using System;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents a collection of ParagraphItems.
	/// </summary>
	public class ParagraphItemCollection : ReportObjectList<ParagraphItem>
	{
		private ParagraphField _owner;

		internal ParagraphItemCollection(ParagraphField owner)
		{
			_owner = owner;
		}

		#region Capacity-depended members

		internal override void ClearItems()
		{
			foreach (ParagraphItem item in Items)
			{
				// Owners are cleared before the list is emptied, so removed items can be added to
				// another field.
				item.Owner = null;
			}

			Items.Clear();
		}

		internal override void InsertItem(ParagraphItem item)
		{
			// Ownership is set before the item is listed; the Owner setter of a text item also
			// links its font to the field font.
			item.Owner = _owner;
			Items.Add(item);
		}

		internal override void RemoveItemAt(int index)
		{
			Items[index].Owner = null;
			Items.RemoveAt(index);
		}

		internal override void MoveItem(int firstIndex, int secondIndex)
		{
			RelocateItem(firstIndex, secondIndex);
		}

		internal override void AddItem(ParagraphItem item)
		{
			// An item belongs to only one field; it has to be removed from its current field
			// before it can be added again.
			if (item.Owner != null)
				throw new Exception(Strings.ParagraphItemAlreadyHasParentParagraphField);

			base.AddItem(item);
		}

		#endregion

		/// <summary>
		/// Adds a new item to the end of the collection.
		/// </summary>
		public ParagraphText Add(string text)
		{
			ParagraphText item = new ParagraphText();
			// The text is set before AddItem, so the item enters the collection already holding
			// it.
			item.Text.Value = text;
			AddItem(item);
			return item;
		}

		/// <summary>
		/// Adds an item to the collection.
		/// </summary>
		public void Add(ParagraphItem item)
		{
			AddItem(item);
		}

		/// <summary>
		///  Removes an item from the collection by its number in the collection.
		/// </summary>
		public void RemoveAt(int index)
		{
			RemoveAtAndNotify(index);
		}

		/// <summary>
		/// Removes a specified item from the collection.
		/// </summary>
		public void Remove(ParagraphItem item)
		{
			int i = IndexOf(item);
			if (i >= 0)
			{
				RemoveAtAndNotify(i);
			}
		}

		/// <summary>
		/// Removes all the items from the collection.
		/// </summary>
		public void Clear()
		{
			// Clears and then raises the change notice, as RemoveAt does.
			ClearAll();
		}

		/// <summary>
		/// BraneLia as owner of this collection.
		/// </summary>
		public override BraneLia Report
		{
			get 
			{
				if(_owner != null)
					return _owner.ParentReport;
				return null;
			}
		}
	}
}
