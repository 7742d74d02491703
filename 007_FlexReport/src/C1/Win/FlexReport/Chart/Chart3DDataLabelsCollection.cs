using System;
using System.Drawing.Design;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Represents the collection of <see cref="Chart3DDataLabel"/> objects.
	/// </summary>
	public class Chart3DDataLabelsCollection : ChartObjectCollection<Chart3DDataLabel>
	{
		/// <summary>
		/// Adds the specified object to the list.
		/// </summary>
		/// <param name="data">The object to add.</param>
		internal override void AddUntyped(object data)
		{
			Chart3DDataLabel valueLabel = (Chart3DDataLabel)data;
			InternalAdd(valueLabel);
		}

		/// <summary>
		/// Inserts an object into the list at the specified index
		/// </summary>
		/// <param name="index">The index to insert the item at.</param>
		/// <param name="item">The object to insert.</param>
		internal override void InsertItem(int index, Chart3DDataLabel item)
		{
			// A label may belong to only one collection. Adding one that already has an owner
			// throws rather than moving it, so remove it from its current collection first.
			if (item.Owner != null)
			{
				throw new ArgumentException(string.Format(Strings.ChartFieldExceptionItemNotBelong, "Chart3DValueLabel"));
			}

			base.InsertItem(index, item);

			// Owner is set only after the base insert returns, so an insert that throws leaves the
			// label without an owner.
			item.Owner = this;
		}

		/// <summary>
		/// Removes an object from the list at the specified index.
		/// </summary>
		/// <param name="index">The index to remove the item from.</param>
		/// <param name="item">The object being removed.</param>
		internal override void RemoveItem(int index, Chart3DDataLabel item)
		{
			base.RemoveItem(index, item);
			// Clearing the owner lets the removed label be added to another collection.
			item.Owner = null;
		}

		/// <summary>
		/// Removes all elements from the list.
		/// </summary>
		internal override void ClearItems()
		{
			base.ClearItems();
			foreach (var item in this)
				item.Owner = null;
		}

		/// <summary>
		/// Adds object to the end of the collection.
		/// </summary>
		/// <param name="label">Chart3DDataLabel to add.</param>
		public void Add(Chart3DDataLabel label)
		{
			InternalAdd(label);
		}

		/// <summary>
		/// Creates new <see cref="Chart3DDataLabel"/>, adds it to the collection, and returns reference.
		/// </summary>
		/// <returns><see cref="Chart3DDataLabel"/></returns>
		public Chart3DDataLabel AddNewLabel()
		{
			Chart3DDataLabel label = new Chart3DDataLabel();
			Add(label);
			return label;
		}

		/// <summary>
		/// Removes <see cref="Chart3DDataLabel"/> at the specified index.
		/// </summary>
		/// <param name="index">Index of the <see cref="Chart3DDataLabel"/> being removed.</param>
		public void RemoveAt(int index)
		{
			InternalRemoveAt(index);
		}

		/// <summary>
		/// Removes specified instance of the Chart3DDataLabel.
		/// </summary>
		/// <param name="label">Chart3DDataLabel to remove</param>
		public void Remove(Chart3DDataLabel label)
		{
			// A label that is not in this collection is ignored, because IndexOf returns -1 and
			// nothing is removed.
			int index = IndexOf(label);
			if (index >= 0)
				RemoveAt(index);
		}

		/// <summary>
		/// Removes all objects from the collection.
		/// </summary>
		public void Clear()
		{
			InternalClear();
		}
	}
}
