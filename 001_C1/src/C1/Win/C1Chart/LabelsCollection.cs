using System;
using System.ComponentModel;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The LabelsCollection class is a collection of index labels.
	/// </summary>
	public class LabelsCollection : System.Collections.CollectionBase
	{
		/// <exclude/>
		public LabelsCollection()
		{ }

		internal void CopyFrom(LabelsCollection labels)
		{
			// Clear disposes the current labels unless suppressDispose is set.
			Clear();
			foreach(Label l in labels)
			{
				// Each label is cloned into this collection's chart and default style, then its
				// settings are copied, so the copy shares no state object with the source.
				ChartLabelCore blabel = l.LabelState.CloneFor(m_labels.Chart, m_labels.StyleBase);
				blabel.CopyFrom(l.LabelState);
				Label label = new Label(blabel);
				AddLabel(label);
			}
		}

		/// <exclude/>
		public LabelsCollection(ChartLabels labels)
		{
			m_labels = labels;                    
		}

		internal void SetOwner(ChartLabels labels)
		{
			m_labels = labels;                    
		}

		internal void NotifyChanges()
		{
			if(m_labels != null) m_labels.NotifyChanges();
		}

		/// <summary>
		/// LabelsCollection[index] is indexer of the collection by numerical index.
		/// </summary>
		[LocalizedDescription("Gets the specified label from the collection by numeric index"), RefreshProperties(RefreshProperties.Repaint)]
		public Label this[int index]
		{
			get {
				return (Label)InnerList[index];
			}	
		}

		/// <summary>
		/// LabelsCollection["name"] is indexer of the collection by name.
		/// </summary>
		[LocalizedDescription("Gets the specified label from the collection by name")]
		public Label this[string name]
		{
			get {
				// Linear scan with ordinal equality; the first match wins when names repeat, and
				// null is returned when none match.
				for(int i = 0, n = Count; i < n; i++)
				{	
					Label label = this[i];
					if(label.Name == name) return label;
				}
				return null;
			}	
		}

		internal C1Chart ParentChart
		{
			get 
			{
				if(m_labels == null) return null;
				return m_labels.Chart;
			}
		}

		#region Internal Methods

		internal void InitializeLabel(ChartLabelCore label)
		{
			// Without an owner collection nothing is initialized, so the label keeps no chart,
			// style or generated name.
			if(ParentChart != null)
			{
				// If the label hasn't been added to a chart, add it to this chart.
				if(label.OwnerChart == null) label.OwnerChart = ParentChart;

				// label should have chartStyle .
				if(label.Style == null)
				{
					baseChartStyle defaultStyle = m_labels.StyleBase.GetDefaultStyle(null);
					label.StyleName = defaultStyle.GetName();
					label.ChangeStyle(defaultStyle);
				}

				// Generated names follow Label0, Label1, and so on, and the lowest unused index is
				// chosen. Duplicates are detected by comparing hash codes, so a hash collision
				// with an unrelated name also skips that index. Each existing label's Name must be
				// non-null here.
				if(label.customName == null || label.customName.Length == 0)
				{
					int i = 0;
					while(true)
					{
						string id = "Label" + i.ToString();
						long intid = id.GetHashCode();
						bool newid = true;
						foreach(Label l in this)
						{
							if(intid == l.Name.GetHashCode()) { newid = false; break; }
						}
						if(newid) 
						{
							label.customName = id;
							break;
						}
						i++;
					}
				}
			}

		}

		internal int AddLabel(Label alabel)
		{
			// Goes through List so the OnInsert hooks run initialization and the change
			// notification.
			return List.Add(alabel);
		}

		internal void InsertLabel(int index, Label alabel)
		{
			List.Insert(index, alabel);
		}

		#endregion

		/// <summary>
		/// Creates a new <see cref="Label"/> and adds it to this
		/// collection.
		/// </summary>
		/// <returns>A reference to the newly created <see cref="Label"/>.</returns>
		public Label AddNewLabel()
		{
			// Initializes the label explicitly because InnerList.Add bypasses the OnInsert hooks.
			// For the same reason no change notification is raised.
			Label label = new Label(new ChartLabelCore());
			InitializeLabel(label.LabelState);
			InnerList.Add(label);
			return label;
		}

		/// <summary>
		/// Creates a new <see cref="Label"/> that is inserted into this collection.
		/// </summary>
		/// <param name="index">The zero-based index at which the new label should be inserted.</param>
		/// <returns>A reference to the newly created <see cref="Label"/>.</returns>
		/// <exception cref="ArgumentOutOfRangeException">
		/// <paramref name="index"/> is less than 0, or greater than 
		/// the current number of items in this collection.
		/// </exception>
		public Label InsertNewLabel(int index)
		{
			Label label = new Label(new ChartLabelCore());
			InitializeLabel(label.LabelState);
			// InnerList.Insert throws ArgumentOutOfRangeException for an index below 0 or above
			// Count, after the label has already been initialized.
			InnerList.Insert(index, label);
			return label;
		}

		/// <summary>
		/// Removes <paramref name="label"/>.
		/// </summary>
		/// <param name="label">The <see cref="Label"/> to remove.</param>
		/// <exception cref="ArgumentException">
		/// <paramref name="label"/> is not found in this collection.</exception>
		public void Remove(Label label)
		{
			List.Remove(label);
		}

		/// <summary>
		/// Removes all labels from the chart.
		/// </summary>
		public void RemoveAll()
		{
			// Disposes the labels here, and Clear then runs OnClear, which disposes them again
			// unless suppressDispose is set.
			for(int i = Count - 1; i >= 0; i--) this[i].Dispose();
			Clear();
			NotifyChanges();
		}

		/// <summary>
		/// Retrieves the index of the <see cref="Label"/> in this collection.
		/// </summary>
		/// <param name="lbl">The <see cref="Label"/> whose index is being determined.</param>
		/// <returns>The zero-based index of <paramref name="lbl"/> in this
		/// collection, or -1 if <paramref name="lbl"/> is not in this collection.</returns>
		public int IndexOf(Label lbl)
		{
			return List.IndexOf(lbl);
		}

		#region Protected methods

		/// <exclude/>
		protected override void OnInsert(int index, Object value)
		{
			Label label = (Label)value;
			// Runs before the item is stored, so a generated name cannot clash with the label
			// being inserted.
			InitializeLabel(label.LabelState);
			base.OnInsert(index, value);
		}

		/// <exclude/>
		protected override void OnInsertComplete(int index, Object value)
		{
			base.OnInsertComplete (index, value);
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnRemove(int index, Object value)
		{
			Label label = ((Label)value);
			// A removed label is disposed, so it cannot be re-added to another collection and
			// still work.
			label.Dispose();
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnClear()
		{	
			// Set suppressDispose when clearing a list whose labels are still in use elsewhere,
			// for example after moving them.
			if(!suppressDispose)
				for(int i = Count - 1; i >= 0; i--) this[i].Dispose();
			base.OnClear ();
		}

		/// <exclude/>
		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
			NotifyChanges();
		}

		#endregion

		private ChartLabels m_labels;

		internal bool suppressDispose = false;
	}


}
