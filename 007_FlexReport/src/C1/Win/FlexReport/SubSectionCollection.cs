using System;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Rendering;
using System.Drawing.Design;
using System.ComponentModel.Design;
using C1.Win.Document;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents collection of sub-sections within a report section.
    /// </summary>
    public class SubSectionCollection : ReportObjectList<SubSection>
    {
        private Section owner;

        #region Object Model

        internal SubSectionCollection(Section owner)
        {
            this.owner = owner;
        }

        internal override void ClearItems()
        {
            // Detaching lets removed sub-sections be added again, since AddItem rejects items that
            // still have a parent.
            foreach (SubSection item in Items)
                item.ParentSection = null;
            Items.Clear();
        }

        internal override void InsertItem(SubSection item)
        {
            item.ParentSection = this.owner;
            Items.Add(item);
        }

        private void RemoveRaw(int index)
        {
            Items[index].ParentSection = null;
            Items.RemoveAt(index);
        }

        internal override void MoveItem(int oldIndex, int newIndex)
        {
            // Fields are renumbered before the item moves so that their indexes match the new
            // order. Example: moving 0 to 2 sends index 0 to 2 and shifts 1 and 2 down to 0 and 1.
            // Moving 2 to 0 sends 2 to 0 and shifts 0 and 1 up.
            BraneLia rep = this.Report;
            for (int i = 0; i < rep.FieldList.Count; i++)
            {
                FieldBase fld = rep.FieldList[i];
                if (fld.Section == owner.Type)
                {
                    if (fld.SubSectionIndex == oldIndex)
                        fld._subSectionIndex = newIndex; // не вызываем ParentReport.ReportDefinitionChanged() - операция проводится целиком внутри
                    else if (fld.SubSectionIndex > oldIndex && fld.SubSectionIndex <= newIndex)
                        fld.SubSectionIndex--; // не вызываем ParentReport.ReportDefinitionChanged() - операция проводится целиком внутри
                    else if (fld.SubSectionIndex < oldIndex && fld.SubSectionIndex >= newIndex)
                        fld.SubSectionIndex++; // не вызываем ParentReport.ReportDefinitionChanged() - операция проводится целиком внутри
                }
            }
            RelocateItem(oldIndex, newIndex);
        }

        internal override void AddItem(SubSection item)
        {
            // A sub-section belongs to one section at a time.
            if (item.ParentSection != null)
                throw new Exception(Strings.SubSectionAlreadyHasParentSection);

            base.AddItem(item);
        }

        internal override void RemoveItemAt(int index)
        {
            // A section always keeps at least one sub-section.
            if (Items.Count <= 1)
                throw new Exception(Strings.SubSectionCollectionCanNotBeEmpty);

            BraneLia rep = this.Report;
            // Walks backward so that removing an entry does not skip the next one. Fields of the
            // removed sub-section are detached and dropped, and higher indexes move down by one.
            for (int i = rep.FieldList.Count - 1; i >= 0; i--)
            {
                FieldBase fld = rep.FieldList[i];
                if (fld.Section == owner.Type)
                {
                    if (fld.SubSectionIndex == index)
                    {
                        fld.ParentReport = null;
                        rep.FieldList.RemoveAt(i); // не вызываем ParentReport.ReportDefinitionChanged() - операция проводится целиком внутри
                    }
                    else if (fld.SubSectionIndex > index)
                        fld.SubSectionIndex -= 1; // не вызываем ParentReport.ReportDefinitionChanged() - операция проводится целиком внутри

                }
            }

            RemoveRaw(index);
        }

        internal override void ClearAll()
        {
            // Clearing is refused because the collection may never be empty.
            throw new Exception(Strings.SubSectionCollectionCanNotBeEmpty);
        }


        #endregion

        #region Add/Remove

        /// <summary>
        /// Adds new subsection to the section.
        /// </summary>
        /// <returns>Added subsection.</returns>
        public SubSection Add()
        {
            SubSection ss = new SubSection();
            AddItem(ss);
            return ss;
        }
        
        /// <summary>
        /// Removes subsection from the section.
        /// </summary>
        /// <param name="index">Index of subsection to remove.</param>
        public void RemoveAt(int index)
        {
            RemoveItemAt(index);
        }

        /// <summary>
        /// Removes subsection from the section.
        /// </summary>
        /// <param name="item">Subsection to remove.</param>
        public void Remove(SubSection item)
        {
            int index = IndexOf(item);
            // Removing an item that is not in the collection does nothing.
            if (index >= 0)
                RemoveItemAt(index);
        }

        #endregion

        /// <summary>
        /// Returns parent report object.
        /// </summary>
        public override BraneLia Report
        {
            get
            {
                if (owner != null)
                    return owner.ParentReport;
                return null;
            }
        }
    }
}
