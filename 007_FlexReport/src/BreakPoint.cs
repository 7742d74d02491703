/// <summary>
/// Split offset along one axis; only subclasses, such as SplitPositionOutput, can be created.
/// </summary>
internal class BreakPoint
{
    public double Position;

    protected BreakPoint()
    {
    }
}
