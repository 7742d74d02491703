using System;
using System.Collections.Generic;
using System.Globalization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a collection of fields: the report's own list (<see cref="BraneLia.Fields"/>) or
    /// the fields of one section or sub-section.
    /// </summary>
    public abstract class FieldCollection : ReportObjectCollection<FieldBase>
    {
        /// <summary>
        /// Adds a field. A field without a name gets a unique one ("TextField1", ...).
        /// </summary>
        /// <param name="field">The field to add.</param>
        /// <returns>The field that was added.</returns>
        public FieldBase Add(FieldBase field)
        {
            if (field == null)
                throw new ArgumentNullException("field");
            if (string.IsNullOrEmpty(field.Name))
                field.Name = UniqueFieldName(field);
            AddItem(field);
            return field;
        }

        /// <summary>
        /// Removes a field.
        /// </summary>
        public void Remove(FieldBase field)
        {
            int index = IndexOf(field);
            if (index >= 0)
                RemoveAtAndNotify(index);
        }

        /// <summary>
        /// Removes the field at the given position.
        /// </summary>
        public void RemoveAt(int index)
        {
            RemoveAtAndNotify(index);
        }

        /// <summary>
        /// Removes all the fields of this collection.
        /// </summary>
        public void Clear()
        {
            ClearAll();
        }

        /// <summary>
        /// The unique name is looked for among all the fields of the report, since field names are
        /// shared by the scripts of the whole report.
        /// </summary>
        private string UniqueFieldName(FieldBase field)
        {
            BraneLia report = Report;
            FieldCollection all = report != null ? report.Fields : this;
            string typeName = field.GetType().Name;
            for (int i = 1; ; i++)
            {
                string name = typeName + i.ToString(CultureInfo.InvariantCulture);
                if (all.IndexByName(name) < 0)
                    return name;
            }
        }
    }

    /// <summary>
    /// The fields of a section or sub-section: a view over the report's field list that keeps the
    /// fields for which <see cref="IsOwnField"/> is true, in report order.
    /// </summary>
    public abstract class FieldCollectionBase : FieldCollection
    {
        internal abstract bool IsOwnField(FieldBase field);

        private List<FieldBase> OwnFields()
        {
            var result = new List<FieldBase>();
            BraneLia report = Report;
            if (report == null)
                return result;
            foreach (FieldBase f in report.Fields)
                if (IsOwnField(f))
                    result.Add(f);
            return result;
        }

        public override FieldBase this[int index]
        {
            get { return OwnFields()[index]; }
        }

        public override int Count
        {
            get { return OwnFields().Count; }
        }

        internal override bool IsLocked()
        {
            return false;
        }

        /// <summary>
        /// The field goes into the report's list; the subclass stamps it with its section.
        /// </summary>
        internal override void InsertItem(FieldBase item)
        {
            BraneLia report = Report;
            if (report == null)
                throw new InvalidOperationException("The section does not belong to a report.");
            report.Fields.InsertItem(item);
        }

        internal override void RemoveItemAt(int index)
        {
            FieldBase field = OwnFields()[index];
            FieldCollection all = Report.Fields;
            all.RemoveItemAt(all.IndexOf(field));
        }

        internal override void ClearItems()
        {
            BraneLia report = Report;
            if (report == null)
                return;
            FieldCollection all = report.Fields;
            for (int i = all.Count - 1; i >= 0; i--)
                if (IsOwnField(all[i]))
                    all.RemoveItemAt(i);
        }
    }

    /// <summary>
    /// Represents the collection of <see cref="Group"/> objects of a report. Every group owns a
    /// header and a footer section in <see cref="BraneLia.Sections"/>: adding, inserting and
    /// removing groups adds, inserts and removes those sections too.
    /// </summary>
    public class GroupCollection : ReportObjectList<Group>
    {
        private readonly BraneLia report;

        internal GroupCollection(BraneLia report)
        {
            this.report = report;
        }

        /// <summary>
        /// Gets the report which owns this collection.
        /// </summary>
        public override BraneLia Report
        {
            get { return report; }
        }

        internal IEnumerable<Group> ToEnumerable()
        {
            return Items;
        }

        /// <summary>
        /// Adds a group that breaks the records by <paramref name="groupBy"/>, sorted as given.
        /// </summary>
        /// <param name="name">Name of the group.</param>
        /// <param name="groupBy">Expression whose change starts a new group.</param>
        /// <param name="sort">Sort order of the group values.</param>
        /// <returns>The new group.</returns>
        public Group Add(string name, string groupBy, SortEnum sort)
        {
            Group group = new Group();
            group.Name = name;
            group.GroupBy = groupBy;
            group.Sort = sort;
            Insert(Count, group);
            return group;
        }

        /// <summary>
        /// Adds a group at the end of the collection.
        /// </summary>
        public Group Add(Group group)
        {
            Insert(Count, group);
            return group;
        }

        /// <summary>
        /// Inserts a group; its header and footer sections are inserted at the matching place
        /// in the sections list.
        /// </summary>
        public void Insert(int index, Group group)
        {
            if (group == null)
                throw new ArgumentNullException("group");
            if (index < 0 || index > Count)
                throw new ArgumentOutOfRangeException("index");
            if (string.IsNullOrEmpty(group.Name))
                group.Name = GetUniqueName();
            group.ParentReport = report;
            Items.Insert(index, group);
            if (report != null)
                report.Sections.InsertGroupSections(index);
            NotifyChanged();
        }

        /// <summary>
        /// Removes the group at the given position with its header and footer sections (and
        /// the fields in them).
        /// </summary>
        public void RemoveAt(int index)
        {
            RemoveAtAndNotify(index);
        }

        /// <summary>
        /// Removes a group with its header and footer sections.
        /// </summary>
        public void Remove(Group group)
        {
            int index = IndexOf(group);
            if (index >= 0)
                RemoveAtAndNotify(index);
        }

        /// <summary>
        /// Removes all the groups and their sections.
        /// </summary>
        public void Clear()
        {
            ClearAll();
        }

        internal override void InsertItem(Group item)
        {
            item.ParentReport = report;
            Items.Add(item);
        }

        internal override void RemoveItemAt(int index)
        {
            if (report != null)
                report.Sections.RemoveGroupSections(index);
            Items[index].ParentReport = null;
            Items.RemoveAt(index);
        }

        internal override void ClearItems()
        {
            for (int i = Items.Count - 1; i >= 0; i--)
                RemoveItemAt(i);
        }

        internal override void CopyItemsFrom(ReportObjectCollection<Group> source)
        {
            Items.ForEach(g => g.ParentReport = null);
            Items.Clear();
            foreach (Group g in source)
            {
                Group copy = (Group)g.CreateSame();
                copy.AssignFrom(g, true);
                InsertItem(copy);
            }
        }
    }
}
