using System;
using System.Runtime;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Represents the collection of <see cref="Chart3DContourLevel"/> objects.
	/// <seealso cref="Chart3DContourLevel"/>
	/// <seealso cref="Chart3DDataSeries"/>
	/// <seealso cref="Chart3DDataSeries.Levels"/>
	/// <seealso cref="Chart3D"/>
	/// </summary>
	public class Chart3DContourLevelsCollection : CollectionBase
	{
		#region Constructors
		/// <summary>
		/// Initializes a new instance of the <see cref="Chart3DContourLevelsCollection"/> class. 
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public Chart3DContourLevelsCollection()
		{
		}
		#endregion Constructors

		#region Fields
		internal Chart3DContour? Owner;

		// true if the levels are known to be sorted
		private bool m_sorted = true;

		#endregion Fields

		#region Properties and indexers
		/// <summary>
		/// Gets a <see cref="Chart3DContourLevel"/> at the specified index.
		/// </summary>
		public Chart3DContourLevel this[int i] => (Chart3DContourLevel)List[i]!;
		#endregion Properties

		#region Methods
		/// <summary>
		/// Sorting is deferred until the levels are read, relying on Chart3DContourLevel's
		/// IComparable. InnerList is used so that the reorder raises no collection events.
		/// </summary>
		internal void EnsureSorted()
		{
			if (!m_sorted)
			{
				InnerList.Sort();
				m_sorted = true;
			}
		}

		private void cLev_Changed(object? sender, EventArgs e)
		{
			// A level's value changed, so its position may be wrong now.
			m_sorted = false;
			NotifyChanges();
		}

		internal void NotifyChanges()
		{
			Owner?.NotifyChanges();
		}

		/// <summary>
		/// Appends a <see cref="Chart3DContourLevel"/> to the end of the <see cref="Chart3DContourLevelsCollection"/>.
		/// </summary>
		/// <param name="level">The <see cref="Chart3DContourLevel"/> to be appended to the end of the <see cref="Chart3DContourLevelsCollection"/>.</param>
		public int Add(Chart3DContourLevel level)
		{
			int retVal = List.Add(level);
			// Any addition may break the order, whatever the value added.
			m_sorted = false;
			return retVal;
		}

		/// <summary>
		/// Inserts the specified value at the end of the <see cref="Chart3DContourLevelsCollection"/>.
		/// </summary>
		/// <param name="value">The contour level to be appended to the end of the <see cref="Chart3DContourLevelsCollection"/>. </param>
		/// <returns>The index of the inserted level.</returns>
		public int Add(double value)
		{
			// Unlike Add(Chart3DContourLevel), this overload counts as a manual edit: it turns off
			// auto distribution and notifies the owner.
			int retVal = Add(new Chart3DContourLevel(value));
			if (Owner != null)
			{
				Owner.autoDistributionFlag = false;
			}
			m_sorted = false;
			NotifyChanges();
			return retVal;
		}

		/// <summary>
		/// Removes the specified <paramref name="value">value</paramref> from the collection.
		/// </summary>
		/// <param name="value"><see cref="double"/> representing the level to remove.</param>
		public void Remove(double value)
		{
			// Uses exact double equality and removes only the first match; if nothing matches, the
			// call does nothing.
			for (int i = 0; i < Count; i++)
			{
				if (this[i].Level == value)
				{
					RemoveAt(i);
					if (Owner != null)
					{
						Owner.autoDistributionFlag = false;
					}
					m_sorted = false;
					NotifyChanges();
					return;
				}
			}
		}

		/// <summary>
		/// This goes through Add, so each level is hooked and marked unsorted, but the owner is not
		/// notified and the auto flag is left untouched.
		/// </summary>
		internal void AddRange(double[] val)
		{
			foreach (double d in val)
			{
				Add(new Chart3DContourLevel(d));
			}
		}

		/// <summary>
		/// Returns levels in their current stored order, without sorting. A null result means auto
		/// distribution, or no owner at all.
		/// </summary>
		internal double[]? GetManualLevels()
		{
			// if AutoDistribution don't need to return levels
			if (Owner == null || Owner.AutoDistribution)
			{
				return null;
			}

			double[] values = new double[Count];
			// copy values
			for (int i = 0; i < Count; i++)
			{
				values[i] = this[i].Level;
			}
			return values;
		}

		internal double[] GetLevels()
		{
			EnsureSorted();
			double[] retVal = new double[Count];
			for (int i = 0; i < Count; i++)
			{
				retVal[i] = this[i].Level;
			}
			return retVal;
		}

		/// <summary>
		/// Reuses the caller's buffer when its length matches, to avoid allocating; otherwise a new
		/// array is returned, so callers must use the return value.
		/// </summary>
		internal double[] FillLevels(double[]? newVal)
		{
			EnsureSorted();
			int len = Count;
			if (newVal == null || newVal.Length != len)
			{
				newVal = new double[len];
			}

			for (int i = 0; i < len; i++)
			{
				newVal[i] = this[i].Level;
			}
			return newVal;
		}

		/// <summary>
		/// Inserts a <see cref="Chart3DContourLevel"/> to the <see cref="Chart3DContourLevelsCollection"/> at the specified <paramref name="index">index</paramref>.
		/// </summary>
		/// <param name="index">The zero-based index at which level should be inserted.</param>
		/// <param name="lvl"><see cref="Chart3DContourLevel"/> to insert.</param>
		public void Insert(int index, Chart3DContourLevel lvl)
		{
			List.Insert(index, lvl);
			m_sorted = false;
		}

		/// <summary>
		/// Removes a specific <see cref="Chart3DContourLevel"/> object from the <see cref="Chart3DContourLevelsCollection"/>.
		/// </summary>
		/// <param name="lvl"><see cref="Chart3DContourLevel"/> to delete.</param>
		public void Remove(Chart3DContourLevel lvl) 
		{
			List.Remove(lvl);
			m_sorted = false;
		} 
		#endregion Methods

		/// <summary>
		/// Every inserted level is subscribed, including levels added through AddRange. There is no
		/// matching unsubscribe on removal, so a removed level still marks the collection unsorted.
		/// </summary>
		protected override void OnInsertComplete(int index, object? value)
		{
			base.OnInsertComplete(index, value);
			if (value is Chart3DContourLevel level)
			{
				level.Changed += new EventHandler(cLev_Changed);
			}
		}

		/// <summary>
		/// Determines whether this <see cref="Chart3DContourLevelsCollection"/> class contains the specified level.
		/// </summary>
		/// <param name="lvl">Level to find.</param>
		/// <returns><b>True</b> if the specified value exists; otherwise, <b>False</b>.</returns>
		public bool Contains(Chart3DContourLevel lvl) => List.Contains(lvl);

		/// <summary>
		/// Copies the entire <see cref="Chart3DContourLevelsCollection"/> to a compatible one-dimensional array, starting at the specified index of the target array.
		/// </summary>
		/// <param name="array">The one-dimensional array that is the destination of the elements copied from <see cref="Chart3DContourLevelsCollection"/>. The array must have zero-based indexing.</param>
		/// <param name="index">The zero-based index in <see cref="Chart3DContourLevelsCollection"/> at which copying begins.</param>
		public void CopyTo(Chart3DContourLevel[] array, int index) => List.CopyTo(array, index);

		/// <summary>
		/// Searches for the specified <see cref="Chart3DContourLevel"/> and returns the zero-based index of the first occurrence within the entire <see cref="Chart3DContourLevelsCollection"/>.
		/// </summary>
		/// <param name="lvl">Contour level to locate in the <see cref="Chart3DContourLevelsCollection"/>. The value can be <b>null</b>.</param>
		/// <returns>The zero-based index of the first occurrence of lvl within the entire <see cref="Chart3DContourLevelsCollection"/>, if found; otherwise, –1.</returns>
		public int IndexOf(Chart3DContourLevel lvl) => List.IndexOf(lvl); 

	}
}
