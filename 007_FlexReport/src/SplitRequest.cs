/// <summary>
/// Input to split calls: D is the offset to split at, taken from the entry's Offset when a portion
/// is given, and W goes alongside it.
/// </summary>
internal struct SplitRequest
{
    public double D;
    public double W;
    public PageBreakEntry portion;

    public SplitRequest(PageBreakEntry portion, double value)
    {
        this.portion = portion;
        this.D = this.portion.Offset;
        this.W = value;
    }

    public SplitRequest(double start, double value)
    {
        this.D = start;
        this.portion = null;
        this.W = value;
    }
}
