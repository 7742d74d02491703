using System;
using System.Collections;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Defines the collection of elements of the internal representation of point data in the <see cref="C1Chart3D"/> control.
	/// </summary>
	public class Chart3DPointSeriesCollection : CollectionBase
	{
		internal Chart3DDataSetPoint owner;

		internal Chart3DPointSeriesCollection()
		{
		}

		/// <summary>
		/// Gets the series in the collection at the specified index.
		/// </summary>
		public Chart3DPointSeries this[int i]
		{
			get
			{
				return (Chart3DPointSeries)this.InnerList[i];
			}
		}
		/// <summary>
		/// Gets the specified series of the index.
		/// </summary>
		/// <param name="series">Series to be searched for.</param>
		public int IndexOf(Chart3DPointSeries series)
		{
			return this.List.IndexOf(series);
		}
		/// <summary>
		/// Adds the specified series to the collection.
		/// </summary>
		/// <param name="series">Series to be added to the collection.</param>
		/// <returns>Index of the added items.</returns>
		public int Add(Chart3DPointSeries series)
		{
			int index = this.List.Add(series);
            SyncLabel(series, index);
			return index;
		}
		/// <summary>
		/// Inserts series into the collection in at specified index.
		/// </summary>
		/// <param name="index">The zero-based index where series should be inserted.</param>
		/// <param name="series">Series to be inserted.</param>
		public void Insert(int index, Chart3DPointSeries series)
		{
			this.List.Insert(index, series);
			SyncLabel(series, index);
		}
		/// <summary>
		/// Checks if collection contains the specified series.
		/// </summary>
		/// <param name="series">Series to be checked for containtment.</param>
		/// <returns>True if colelction contains, False otherwise.</returns>
		public bool Contains(Chart3DPointSeries series)
		{
			return this.List.Contains(series);
		}
		/// <summary>
		/// Copies all series from the collection into destination array.
		/// </summary>
		/// <param name="array">Destingation array.</param>
		/// <param name="index">The index to start copying from.</param>
		public void CopyTo(Chart3DPointSeries[] array, int index)
		{
			this.List.CopyTo(array, index);
		}		
		/// <summary>
		/// Removes specified series from the collection.
		/// </summary>
		/// <param name="series">Series to be removed.</param>
		public void Remove(Chart3DPointSeries series)
		{
			this.List.Remove(series);
		}
		/// <summary>
		/// Adds array of series to the collection.
		/// </summary>
		/// <param name="series">Series to be added.</param>
		public void AddRange(Chart3DPointSeries[] series)
		{
            if (series == null || series.Length == 0)
                return;

			int count = series.Length;

			// Adds directly to InnerList, which skips the OnInsert hooks. Owner links, style moves
			// and the rebuild are therefore done here, and nothing is done while the owner is
			// suppressing rebuilds. Labels are not filled in on this path.
			this.InnerList.AddRange(series);

			if (owner != null && !owner.suppressRebuild)
			{
				for (int i = 0; i < count; i++)
				{
					Chart3DPointSeries ppcs = series[i];
					ppcs.owner = owner;
					// Moves a detached series' private style into the chart's list, reusing the
					// existing entry if it is already there.
					if (ppcs.ownStyle != null && owner.fParent != null)
					{
						Chart3DStylesCollection cs = owner.fParent.Chart.ChartGroups.ChartStyles;
						ppcs.styleSlot = cs.IndexOf(ppcs.ownStyle);
						if (ppcs.styleSlot == -1)
							ppcs.styleSlot = cs.Add(ppcs.ownStyle);
						ppcs.ownStyle = null;
					}
				}

				owner.RebuildPoints();
				owner.NotifyChanges();
			}
		}
		/// <summary>
		/// Removes all series in range.
		/// </summary>
		/// <param name="index">The range to start removing from.</param>
		/// <param name="count">The count of series to be removed.</param>
		public void RemoveRange (int index, int count)
		{
			// Goes through InnerList and skips the OnRemove hooks, so the removed series keep
			// their owner references.
			this.InnerList.RemoveRange(index, count);

			if (owner != null && !owner.suppressRebuild)
			{
				owner.RebuildPoints();
				owner.NotifyChanges();
			}
		}

        private string GetLabelForSeries()
        {
            string tmpLabel = "";
            // Returns the first unused label of the form "series N". If every N up to
            // Int16.MaxValue is taken, the last candidate is returned even though it is a
            // duplicate.
            for (int t = 0; t <= Int16.MaxValue; t++)
            {
                string tmp = "series " + t.ToString();
                bool flag = true;
                for (int j = 0; j < this.Count; j++)
                {
                    if (this[j] != null && this[j].Label == tmp)
                    { 
                        flag = false; 
                        break; 
                    }
                }
                tmpLabel = tmp;
                if (flag)
                    break;
            }
            return tmpLabel;
        }
        /// <summary>
        /// A series that already has a label keeps it. The index argument is not used.
        /// </summary>
        private void SyncLabel(Chart3DPointSeries series, int index)
        {
            if (series.label.Length == 0)
                series.label = GetLabelForSeries();
        }
		///<exclude/>
		protected override void OnInsert(int index, object value)
		{
            Chart3DPointSeries series = null;

			if (value is Chart3DPointSeries)
			{
				series = (Chart3DPointSeries)value;
				// Sets the owner before the insert completes, so the later rebuild and style
				// lookups can reach the data set.
				series.owner = owner;
			}
			// Any non-series value gives a null series here, and SyncLabel then throws.
			SyncLabel(series, index);

			base.OnInsert(index, value);
		}
		///<exclude/>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete (index, value);

			// InsertSeries sets suppressRebuild and adjusts the flat point array itself, so no
			// full rebuild is done then.
			if (owner != null && !owner.suppressRebuild)
			{
				owner.RebuildPoints();
				owner.NotifyChanges();
			}
		}
		///<exclude/>
		protected override void OnRemove(int index, object value)
		{
			if (value is Chart3DPointSeries)
				((Chart3DPointSeries)value).owner = null;

			base.OnRemove (index, value);
		}
		///<exclude/>
		protected override void OnRemoveComplete(int index, object value)
		{
			// Calls the base insert-complete handler rather than the remove-complete one.
			base.OnInsertComplete (index, value);

			if (owner != null && !owner.suppressRebuild)
			{
				owner.RebuildPoints();
				owner.NotifyChanges();
			}
		}
		///<exclude/>
		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
			// Clearing does not rebuild the points. It only refreshes the legend when the chart
			// has one.
			if (owner != null && owner.fParent != null && owner.fParent.Chart != null && owner.fParent.Chart.fLegend != null)
				owner.fParent.Chart.fLegend.Sync();
		}
	}
}
