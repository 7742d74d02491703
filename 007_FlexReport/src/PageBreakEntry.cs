using C1.Win.FlexReport;

/// <summary>
/// A forced page or column break: where it falls (Offset, from the top of the item), what it
/// starts (Kind), and whether it comes before the content at that position (IsBefore).
/// </summary>
internal class PageBreakEntry
{
    public double Offset;
    public DrawMode Kind;
    public bool IsBefore;
}
