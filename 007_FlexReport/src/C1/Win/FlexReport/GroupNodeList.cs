/*
 * Builds a tree of groups over record numbers: each GroupNode holds one group value and a child
 * IGroupNodeList, which is either another GroupNodeList for the next grouping level or a
 * RecordIndexList of record numbers at the leaves. Record counts and first or last records are
 * found by recursing down the child lists until a RecordIndexList answers directly.
 * FindObjectIndex locates a group value among sibling nodes, and when it is absent it returns the
 * position where it would go.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace C1.Win.FlexReport
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class GroupNode
    {
        public GroupNode(GroupNodeList parentList)
        {
            ParentList = parentList;
        }
        public GroupNodeList ParentList;
        public bool Filtered = false;
        public object SortExpressionValue = null;
        public object Value;
        public IGroupNodeList List;

        /// <summary>
        /// True only when the child is a nested GroupNodeList; a RecordIndexList or a null child
        /// marks a leaf node.
        /// </summary>
        public bool HasSubGroups
        {
            get
            {
                return List is GroupNodeList;
            }
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public class GroupNodeList : List<GroupNode>, IGroupNodeList
    {
        public GroupNode GetNode(int index)
        {
            return this[index];
        }

        /// <summary>
        /// Sums recursively through every child list, so each node's List must be set; an empty
        /// list gives 0.
        /// </summary>
        public int GetRecordCount()
        {
            int count = 0;
            foreach (GroupNode node in this)
            {
                count += node.List.GetRecordCount();
            }
            return count;
        }

        /// <summary>
        /// Needs at least one node, since the indexer throws on an empty list.
        /// </summary>
        public int GetFirstRecord()
        {
            return this[0].List.GetFirstRecord();
        }

        public int GetLastRecord()
        {
            return this[Count - 1].List.GetLastRecord();
        }

        /// <summary>
        /// Descends through the first node at each level only. For example, two nested
        /// GroupNodeLists over record lists give count 1, then 2, and stop when the first child is
        /// a RecordIndexList.
        /// </summary>
        public int GetLevelCount()
        {
            int count = 1;
            GroupNode node = this[0];
            while (node.HasSubGroups)
            {
                count++;
                node = (node.List as GroupNodeList)[0];
            }
            return count;
        }

        /// <summary>
        /// Search for a value in node list.  This is used to access the index of a value in the list.  It is not
        /// used to return the node itself.
        /// </summary>
        public bool FindObjectIndex(C1.Win.FlexReport.ScriptEngine.ReportScriptContextBase sc, object v, SortEnum sort, out int index)
        {
            // An empty list has no match, and 0 is its only insertion point.
            if (Count == 0)
            {
                index = 0;
                return false;
            }

            // Unsorted values need a linear scan; when nothing matches, index ends at Count.
            if (sort == SortEnum.NoSort)
            {
                // Sequential search for matching index.
                for (index = 0; index < Count; index++)
                {
                    if (sc.ScriptEngine.Compare(this[index].Value, v) == 0)
                        return true;
                }
                return false;
            }
            else
            {
                // Binary search for index given sort order ASC/DESC
                int lo = 0;
                int hi = Count - 1;
                // On a miss the loop ends with lo at the insertion point. Ascending 10, 20, 30
                // searched for 25: index 1 gives lo 2, index 2 gives hi 1, so index becomes 2.
                while (lo <= hi)
                {
                    // Midpoint as lo plus half the span; lo 0 and hi 4 give 2.
                    index = ((hi - lo) / 2) + lo;
                    int compare = sc.ScriptEngine.Compare(this[index].Value, v);
                    if (sort == SortEnum.Descending)
                    {
                        // Negating the comparison lets descending lists reuse the ascending branch
                        // logic.
                        compare = -compare;
                    }
                    if (compare == 0)
                    {
                        return true;
                    }
                    else if (compare < 0)
                    {
                        lo = index + 1;
                    }
                    else
                    {
                        hi = index - 1;
                    }
                }
                // index set here -low point
                index = lo;
                return false;

            }
        }
    }
}

/// <summary>
/// Leaf list of record numbers; its count and its first and last items answer the IGroupNodeList
/// queries directly, and the first and last lookups need a non-empty list.
/// </summary>
class RecordIndexList : List<int>, C1.Win.FlexReport.IGroupNodeList
{
    #region IGroupNodeList Members

    public int GetRecordCount()
    {
        return Count;
    }

    public int GetFirstRecord()
    {
        return this[0];
    }

    public int GetLastRecord()
    {
        return this[Count - 1];
    }

    /// <summary>
    /// A leaf holds record numbers, not nodes, so it has no node to return; HasSubGroups on the
    /// parent tells the two list types apart.
    /// </summary>
    public C1.Win.FlexReport.GroupNode GetNode(int index)
    {
        throw new NotImplementedException("Should never be here");
    }

    #endregion
}
