using System.Collections.Generic;
using C1.Win.FlexReport;

internal class ReportFieldCollection : FieldCollection
{
	BraneLia report;
	List<FieldBase> fieldList = new List<FieldBase>();

	internal ReportFieldCollection(BraneLia rep)
	{
		this.report = rep;
	}

	/// <summary>
	/// Adds a field and attaches it to this report; unlike InsertItem, this also calls OnInitialize on the field after
	/// adding it.
	/// </summary>
	internal override void AddUntyped(object fo)
	{
		var f = (FieldBase)fo;
		f.ParentReport = this.report;
		this.fieldList.Add(f);
		f.OnInitialize();
	}

	internal override void InsertItem(FieldBase f)
	{
		f.ParentReport = Report;
		this.fieldList.Add(f);
	}

	/// <summary>
	/// Detaches the field before removing it so it no longer refers to this report; an index out of
	/// range throws.
	/// </summary>
	internal override void RemoveItemAt(int i)
	{
		this.fieldList[i].ParentReport = null;
		this.fieldList.RemoveAt(i);
	}

	/// <summary>
	/// Every field is detached before the list is cleared.
	/// </summary>
	internal override void ClearItems()
	{
		foreach (var f in this.fieldList)
		{
			f.ParentReport = null;
		}
		this.fieldList.Clear();
	}

	internal List<FieldBase> Items
	{
		get { return this.fieldList; }
	}

	public override FieldBase this[int index]
	{
		get { return this.fieldList[index]; }
	}

	public override int Count
	{
		get { return this.fieldList.Count; }
	}

	public override BraneLia Report
	{
		get { return this.report; }
	}
}
