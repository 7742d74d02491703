/*
 * Holds the individual labels of a ChartLabels owner and keeps each label's LabelsCollection
 * reference in step with its membership. Insertion rejects a label that already has a collection.
 * Checked insertion also names an unnamed label "Label" followed by the first number not already
 * taken.
 */
using System.Linq;

namespace C1.Win.FlexReport.Chart
{
	public class ChartLabelsCollection : ChartObjectCollection<ChartLabel>
	{
		private readonly ChartLabels _owner;

		internal ChartLabelsCollection(ChartLabels owner)
		{
			_owner = owner;
		}

		internal ChartLabels Labels
		{
			get { return _owner; }
		}

		internal override void AddUntyped(object item)
		{
			var obj = (ChartLabel)item;
			InternalAdd(obj);
		}

		internal override void InsertItemChecked(int index, ChartLabel item)
		{
			base.InsertItemChecked(index, item);
			this.SetLabelName(item);
		}

		/// <summary>
		/// A label whose LabelsCollection is already set must be removed from that collection
		/// first. The back-reference is assigned only after the base insert.
		/// </summary>
		internal override void InsertItem(int index, ChartLabel value)
		{
			if (value.LabelsCollection != null)
				throw new System.ArgumentException(
					string.Format(Strings.ChartFieldExceptionItemNotBelong, "ChartLabel"));
			base.InsertItem(index, value);
			value.LabelsCollection = this;
		}
		/// <summary>
		/// Clearing the back-reference lets the removed label be inserted into a collection again.
		/// </summary>
		internal override void RemoveItem(int index, ChartLabel value)
		{
			base.RemoveItem(index, value);
			value.LabelsCollection = null;
		}
		internal override void ClearItems()
		{
			base.ClearItems();
			foreach (var item in this)
			{
				item.LabelsCollection = null;
			}
		}

		public void Add(ChartLabel label)
		{
			this.InternalAdd(label);
		}

		/// <summary>
		/// The new label goes through Add, so it passes the same ownership check.
		/// </summary>
		public ChartLabel AddNewLabel()
		{
			var label = new ChartLabel();
			this.Add(label);
			return label;
		}

		public void RemoveAt(int index)
		{
			InternalRemoveAt(index);
		}

		public void Remove(ChartLabel label)
		{
			var index = this.IndexOf(label);
			if (index >= 0)
				this.RemoveAt(index);
		}

		public void Clear()
		{
			InternalClear();
		}

		/// <summary>
		/// Existing names are compared by hash code, so a candidate is also skipped if it merely
		/// shares a hash with an existing name. For example, with Label0 and Label1 present, the
		/// loop tries Label0 and Label1, then assigns Label2.
		/// </summary>
		private void SetLabelName(ChartLabel item)
		{
			if (string.IsNullOrEmpty(item.Name))
			{
				var existsIndexes = this.Select(lbl => lbl.Name.GetHashCode()).ToList();
				var index = 0;

				while (true)
				{
					var newName = "Label" + index;
					var hc = newName.GetHashCode();
					if (!existsIndexes.Contains(hc))
					{
						item.Name = newName;
						break;
					}
					index++;
				}
			}
		}
	}
}
