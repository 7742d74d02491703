/*
 * Base collection for owned report objects that tells the owning report its definition changed
 * after each clear, insert, remove or replace. A nesting counter lets BeginBatch and EndBatch
 * pairs hold back those notices, and AssignFrom uses it to raise a single notice after the whole
 * copy.
 */
using C1.Win.Document;
using System.Runtime.CompilerServices;
namespace C1.Win.FlexReport
{
	public abstract class ReportOwnedCollection<TItem> : OwnedCollection<TItem> where TItem : IOwnedObject, ICloneableObject
	{
		/// <summary>
		/// Depth of open BeginBatch calls; any nonzero value silences NotifyReportChanged, so each
		/// BeginBatch needs a matching EndBatch or notices stay held back.
		/// </summary>
		private int noReportDefinitionChanged_nestingCounter;

		public abstract BraneLia Report
		{
			get;
		}

		internal void BeginBatch()
		{
			this.noReportDefinitionChanged_nestingCounter++;
		}

		internal void EndBatch()
		{
			this.noReportDefinitionChanged_nestingCounter--;
		}

		internal void NotifyReportChanged()
		{
			if (this.IsBatching)
			{
				return;
			}
			BraneLia report = this.Report;
			if (report != null)
			{
				report.OnReportDefinitionChanged();
			}
		}

		internal bool IsBatching
		{
			get
			{
				return this.noReportDefinitionChanged_nestingCounter != 0;
			}
		}

		protected override void ClearItems()
		{
			base.ClearItems();
			this.NotifyReportChanged();
		}

		protected override void InsertItem(int index, TItem item)
		{
			base.InsertItem(index, item);
			this.NotifyReportChanged();
		}

		protected override void RemoveItem(int index)
		{
			base.RemoveItem(index);
			this.NotifyReportChanged();
		}

		protected override void SetItem(int index, TItem item)
		{
			base.SetItem(index, item);
			this.NotifyReportChanged();
		}

		public override void AssignFrom(OwnedCollection<TItem> source)
		{
			// Suppresses per-item events during the copy, and raises one after it.
			this.BeginBatch();
			base.AssignFrom(source);
			this.EndBatch();
			this.NotifyReportChanged();
		}
	}
}
