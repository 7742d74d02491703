/*
 * Grid, in rows of columns, of the pieces a split item became, filled by LayoutItem.AppendPart and
 * InsertPart; cells may hold null.
 */
using System.Collections.Generic;

internal class PageTable
{
    public class PageRow : List<LayoutItem>
    {

    }

    private List<PageRow> rows = new List<PageRow>();

    public List<PageRow> Rows
    {
        get
        {
            return rows;
        }
    }

    public PageRow AddRow()
    {
        PageRow row = new PageRow();
        rows.Add(row);
        return row;
    }
}
