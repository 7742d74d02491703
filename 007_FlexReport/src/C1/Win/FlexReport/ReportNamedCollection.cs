using System;
using C1.Win.Document;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a base class for object-specific collections.
    /// </summary>
    public abstract class ReportNamedCollection<TItem> : NamedCollection<TItem> where TItem : INamedObject, IOwnedObject, ICloneableObject
    {
        /// <summary>
        /// Nesting depth of batches; every BeginBatch needs a matching EndBatch. While the depth is
        /// nonzero, edits raise no report-changed event, and EndBatch raises none either.
        /// </summary>
        private int noReportDefinitionChanged_nestingCounter;

        /// <summary>
        /// Gets report that uses current collection.
        /// </summary>
        public abstract BraneLia Report { get; }

        #region Object Model

        internal void BeginBatch()
        {
            noReportDefinitionChanged_nestingCounter++;
        }
        internal void EndBatch()
        {
            noReportDefinitionChanged_nestingCounter--;
        }

        internal void NotifyReportChanged()
        {
            // Also silent when the collection has no report.
            if (IsBatching)
                return;
            BraneLia rep = this.Report;
            if (rep != null)
                rep.OnReportDefinitionChanged();
        }

        internal bool IsBatching
        {
            get { return noReportDefinitionChanged_nestingCounter != 0; }
        }

        #endregion

        #region Editing

        /// <summary>
        /// Clears collection items.
        /// </summary>
        protected override void ClearItems()
        {
            // Notifies after the base change so that listeners see the new contents.
            base.ClearItems();
            NotifyReportChanged();
        }

        /// <summary>
        /// Inserts a new item to collection.
        /// </summary>
        protected override void InsertItem(int index, TItem item)
        {
            base.InsertItem(index, item);
            NotifyReportChanged();
        }

        /// <summary>
        /// Removes item from collection.
        /// </summary>
        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            NotifyReportChanged();
        }

        /// <summary>
        /// Replaces item in collection.
        /// </summary>
        protected override void SetItem(int index, TItem item)
        {
            base.SetItem(index, item);
            NotifyReportChanged();
        }

        #endregion

        /// <summary>
        /// Initializes the collection from another collection.
        /// </summary>
        public override void AssignFrom(OwnedCollection<TItem> source)
        {
            // Batching keeps each copied item from raising its own event, and one event follows the
            // copy.
            BeginBatch();
            base.AssignFrom(source);
            EndBatch();
            NotifyReportChanged();
        }
    }
}
