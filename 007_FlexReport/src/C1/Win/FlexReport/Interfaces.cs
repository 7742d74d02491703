using C1.Win.FlexReport.ScriptEngine;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// The object a script value belongs to: it gives the script context the value is parsed and
    /// evaluated in, and hears when the value changes.
    /// </summary>
    internal interface IScriptOwner
    {
        ReportScriptContextBase ScriptContext { get; }
        void NotifyChanged(object scriptValue);
    }

    /// <summary>
    /// A level whose footer is printed when the page ends inside it: the report itself or one
    /// open group. FooterDataScope is the data scope the footer is printed in.
    /// </summary>
    internal interface IGroupContext
    {
        Section FooterSection { get; }
        DataScope FooterDataScope { get; }
    }

    /// <summary>
    /// Receives the layout items of a subreport while it renders inside a field.
    /// </summary>
    internal interface IFieldRenderHost
    {
        BraneLia ParentReport { get; }
        bool IsRightToLeft { get; }
        void AddChildFragment(LayoutItem item);
        void AddNestedElement(NestedElement element);
        void ClearChildFragments();
    }

    /// <summary>
    /// A list whose items are found by name (used to check that names are unique).
    /// </summary>
    internal interface INamedList
    {
        int IndexByName(string name);
        object this[int index] { get; }
    }

    /// <summary>
    /// The owner of a list of report parameter values (a bookmark link target).
    /// </summary>
    public interface IReportParameterValuesOwner
    {
        BraneLia Report { get; }
    }

    /// <summary>
    /// The records under one group node: either nested group nodes or record indexes.
    /// </summary>
    public interface IGroupNodeList
    {
        int GetRecordCount();
        int GetFirstRecord();
        int GetLastRecord();
        GroupNode GetNode(int index);
    }

    /// <summary>
    /// Work left for the second pass, when the page count is known (page-number expressions).
    /// </summary>
    internal interface DeferredAction
    {
        void Apply(BraneLia report);
    }
}

/// <summary>
/// A row of a split container: it may span following rows (RowSpan) and sits at a nesting Level.
/// </summary>
internal interface ILayoutRow
{
    int RowSpan { get; }
    int Level { get; set; }
    void SetRowWidth(double width);
    void CollectRowBreaks(C1.Win.FlexReport.BraneLia report, PageBreakList breaks, double xLeft, double yTop, double xRight, double yBottom);
}
