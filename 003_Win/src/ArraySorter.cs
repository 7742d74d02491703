/*
 * Sorts arrays and lists in place with either a stable insertion sort or a quicksort that uses no
 * recursion, and both are driven by a Comparison<T> delegate. The IComparable overloads wrap
 * CompareTo in a lambda. The list overloads copy the list to an array, sort the array, then clear
 * the list and refill it from the array. Only the quicksort entry points return early on a null or
 * empty array.
 */
using System;
using System.Collections.Generic;

internal class ArraySorter
{
	public static void SortComparables(IComparable[] items)
	{
		InsertionSort<IComparable>(items, 0, items.Length - 1, (IComparable x, IComparable y) => { return x.CompareTo(y); });
	}

	public static void SortArray<T>(T[] items) where T : IComparable
	{
		InsertionSort<T>(items, 0, items.Length - 1, (T x, T y) => { return x.CompareTo(y); });
	}

	public static void SortList<T>(List<T> items) where T : IComparable
	{
		T[] array = items.ToArray();
		SortArray<T>(array);
		items.Clear();
		items.AddRange(array);
	}

	public static void SortListBy<T>(List<T> items, Comparison<T> comparison)
	{
		T[] array = items.ToArray();
		InsertionSort<T>(array, 0, array.Length - 1, comparison);
		items.Clear();
		items.AddRange(array);
	}

	/// <summary>
	/// Sorts items[first..last], both ends included. An element moves only when its left neighbour
	/// compares strictly greater, so equal elements keep their order. Trace on [3,1,2]: index 1
	/// moves 1 to the front, giving [1,3,2]; index 2 shifts 3 right and places 2 at position 1,
	/// giving [1,2,3]. An empty array passes last = -1, so the loop never runs.
	/// </summary>
	static void InsertionSort<T>(T[] items, int first, int last, Comparison<T> comparison)
	{
		for (int index = first + 1; index <= last; index++)
		{
			if (comparison(items[index - 1], items[index]) > 0)
			{
				T current = items[index];
				int position = index - 1;
				// The left neighbour is already known to be greater, so it shifts right before the
				// scan looks further left.
				items[index] = items[position];
				for (; position > first && comparison(items[position - 1], current) > 0; position--)
				{
					items[position] = items[position - 1];
				}
				items[position] = current;
			}
		}
	}

	public static void QuickSortComparables(IComparable[] items)
	{
		if (items == null || items.Length == 0)
			return;
		QuickSort<IComparable>(items, 0, items.Length - 1, (IComparable x, IComparable y) => { return x.CompareTo(y); });
	}

	public static void QuickSortArray<T>(T[] items) where T : IComparable
	{
		if (items == null || items.Length == 0)
			return;
		QuickSort<T>(items, 0, items.Length - 1, (T x, T y) => { return x.CompareTo(y); });
	}

	public static void QuickSortArrayBy<T>(T[] items, Comparison<T> comparison)
	{
		if (items == null || items.Length == 0)
			return;
		QuickSort<T>(items, 0, items.Length - 1, comparison);
	}

	public static void QuickSortList<T>(List<T> items) where T : IComparable
	{
		T[] array = items.ToArray();
		QuickSortArray<T>(array);
		items.Clear();
		items.AddRange(array);
	}

	public static void QuickSortListBy<T>(List<T> items, Comparison<T> comparison)
	{
		T[] array = items.ToArray();
		QuickSortArrayBy<T>(array, comparison);
		items.Clear();
		items.AddRange(array);
	}

	/// <summary>
	/// Picks the middle element as pivot and parks it at first. It then scans inward from both ends
	/// and swaps out-of-order pairs, and finally places the pivot at low - 1 and returns that
	/// index. Trace on [5,1,4,2,3]: pivot 4 gives [4,1,5,2,3]; 5 and 3 swap; low stops at 4, so
	/// split is 3 and the array becomes [2,1,3,4,5].
	/// </summary>
	static int Partition<T>(T[] items, int first, int last, Comparison<T> comparison)
	{
		int low = first + 1;
		int high = last;
		int middle = (first + last) / 2;
		T pivot = items[middle];
		items[middle] = items[first];
		items[first] = pivot;
		do
		{
			while (high >= low && comparison(items[high], pivot) > 0)
				high--;
			while (low <= high && comparison(items[low], pivot) < 0)
				low++;
			if (low <= high)
			{
				T temp = items[low];
				items[low] = items[high];
				items[high] = temp;
				high--;
				low++;
			}
		}
		while (low <= high);
		int split = low - 1;
		items[first] = items[split];
		items[split] = pivot;
		return split;
	}

	/// <summary>
	/// An explicit stack of (low, high) pairs held in a fixed 100-slot array replaces recursion.
	/// Each pair is pushed low then high and popped high then low.
	/// </summary>
	static void QuickSort<T>(T[] items, int first, int last, Comparison<T> comparison)
	{
		int[] stack = new int[100];
		int top = -1;
		if (last - first >= 0)
		{
			stack[++top] = first;
			stack[++top] = last;
		}
		while (top >= 0)
		{
			int high = stack[top--];
			int low = stack[top--];
			int split = Partition<T>(items, low, high, comparison);
			int leftLength = split - low;
			int rightLength = high - split;
			// The larger side is pushed first, so the smaller side sits on top and is partitioned
			// next, which keeps the number of pending pairs low. Sides of length zero are never
			// pushed.
			if (rightLength < leftLength)
			{
				if (leftLength > 0)
				{
					stack[++top] = low;
					stack[++top] = split - 1;
				}
				if (rightLength > 0)
				{
					stack[++top] = split + 1;
					stack[++top] = high;
				}
			}
			else
			{
				if (rightLength > 0)
				{
					stack[++top] = split + 1;
					stack[++top] = high;
				}
				if (leftLength > 0)
				{
					stack[++top] = low;
					stack[++top] = split - 1;
				}
			}
		}
	}
}
