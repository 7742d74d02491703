// Stand-in for the outside framework's AutoSizeElement: which sides of a ribbon or status bar follow their content.
namespace C1.Framework
{
    public enum AutoSizeElement
    {
        None = 0,
        Width = 1,
        Height = 2,
        Both = 3
    }
}
