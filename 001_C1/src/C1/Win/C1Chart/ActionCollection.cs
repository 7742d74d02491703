using System;
using System.Collections;
using System.ComponentModel.Design;
using System.Collections.Generic;
using System.Resources;
using C1.Win.C1Chart;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Collection of actions
	/// </summary>
	public class ActionCollection : System.Collections.ReadOnlyCollectionBase
	{
		internal ActionCollection()
		{
		}

		/// <summary>
		/// Gets the action associated with the specified name.
		/// </summary>
		public Action this[string name]
		{
			get
			{
				// Actions are checked in insertion order, so the first action with a matching name
				// wins when names repeat.
				foreach (Action action in InnerList)
				{
					// Name comparison is ordinal and case-sensitive; an action whose Name is null
					// throws here.
					if (action.Name.Equals(name))
					{
						return action;
					}
				}

				// don't throw an exception
				return null;
			}
		}

		/// <summary>
		/// Gets the action associated with the specified index.
		/// </summary>
		public Action this[int i]
		{
			get
			{
				// No bounds check of its own; an out-of-range index throws from the underlying
				// list.
				return (Action)InnerList[i];
			}
		}

		internal void Add(Action action)
		{
			InnerList.Add(action);
		}

		/// <summary>
		/// Gives each action the event in insertion order and stops at the first one that returns
		/// something other than None, so later actions never see that event.
		/// </summary>
		internal ActionResult Raise(System.EventArgs eparg)
		{
			foreach (Action action in InnerList)
			{
				ActionResult result = action.GetActionKind(eparg);
				if (result != ActionResult.None)
				{
					return result;
				}
			}
			// Also returned when the collection is empty.
			return ActionResult.None;
		}

		/// <summary>
		/// Determines	whether the specified <see cref="Action"/>	value is located	in the collection.
		/// </summary>
		public bool Contains(Action value)
		{
			return InnerList.Contains(value);
		}

		/// <summary>
		/// Copies the entire <see cref="ActionCollection"/> to a one-dimensional array of <see cref="Action"/> type, starting at the specified index in the target array.
		/// </summary>
		public void CopyTo(Action[] array, int index)
		{
			InnerList.CopyTo(array, index);
		}
		
		/// <summary>
		/// Returns the index in this collection of the first occurrence of a specified <see cref="Action"/> value.
		/// </summary>
		/// <param name="value">The <see cref="Action"/> value to locate the index of.</param>
		public int IndexOf(Action value)
		{
			return InnerList.IndexOf(value);
		}
	}
}
