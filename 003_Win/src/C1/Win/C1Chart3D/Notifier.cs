using System;
using System.Collections;
using System.ComponentModel;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Implemented by the chart elements that pass changes on to the chart.
	/// </summary>
	public interface INotifyChanges
	{
		/// <summary>
		/// Tells the owner that the element changed.
		/// </summary>
		void NotifyChanges();
	}

	/// <summary>
	/// Describes a change of the chart.
	/// </summary>
	public class ChangeArgs : EventArgs
	{
	}

	/// <summary>
	/// Base class of the items of a <see cref="NotifiersCollection"/>: a change of an item is
	/// passed on to the owner of its collection.
	/// </summary>
	public class Notifier
	{
		internal NotifiersCollection m_chart;

		/// <summary>
		/// Tells the owner of the collection that the item changed.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges()
		{
			if (m_chart != null)
				m_chart.NotifyChanges();
		}
	}

	/// <summary>
	/// Collection of <see cref="Notifier"/> items that passes their changes on to its owner.
	/// </summary>
	public class NotifiersCollection : CollectionBase, INotifyChanges
	{
		internal INotifyChanges list;

		internal NotifiersCollection(INotifyChanges owner)
		{
			list = owner;
		}

		/// <summary>
		/// Tells the owner that the collection changed.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges()
		{
			if (list != null)
				list.NotifyChanges();
		}

		/// <exclude/>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			Notifier n = value as Notifier;
			if (n != null)
				n.m_chart = this;
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			Notifier n = value as Notifier;
			if (n != null)
				n.m_chart = null;
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnClearComplete()
		{
			base.OnClearComplete();
			NotifyChanges();
		}
	}
}
