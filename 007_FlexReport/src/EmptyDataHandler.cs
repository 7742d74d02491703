/*
 * Stands in for a source with no records and no fields: one shared instance reports both BOF and
 * EOF, a count of 0 and bookmark -1, and ignores every move.
 */
using C1.Win.FlexReport;

internal class EmptyDataHandler : DataHandler
{
	private EmptyDataHandler()
	{
		m_Fields = new DataFieldCollection(new System.Collections.Generic.List<DataField>());
	}

	public static readonly EmptyDataHandler Instance = new EmptyDataHandler();

	public override bool BOF() { return true; }

	public override bool EOF() { return true; }

	public override int GetBookmark() { return -1; }

	public override void MoveFirst() { }

	public override void MoveLast() { }

	public override void MoveNext() { }

	public override void MovePrevious() { }

	public override void SetBookmark(int dataRecordNumber) { }

	public override int Count { get { return 0; } }
}
