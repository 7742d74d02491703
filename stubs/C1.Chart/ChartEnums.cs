// Stand-in for the FlexChart core (C1.Chart): chart types, element positions and sizes.
namespace C1.Chart
{
    public enum ChartType
    {
        Column,
        Bar,
        Line,
        LineSymbols,
        Scatter,
        Area,
        Spline,
        SplineSymbols,
        SplineArea,
        Step,
        StepSymbols,
        StepArea,
        Bubble,
        Histogram,
    }

    public enum Position
    {
        None,
        Left,
        Top,
        Right,
        Bottom,
        Auto,
    }

    public enum Orientation
    {
        Auto,
        Horizontal,
        Vertical,
    }

    public enum SymbolMarker
    {
        Dot,
        Box,
    }

    public enum SeriesVisibility
    {
        Visible,
        Plot,
        Legend,
        Hidden,
    }

    public enum HistogramAppearance
    {
        Bar,
        Line,
        Area,
    }

    public enum LabelPosition
    {
        None,
        Left,
        Top,
        Right,
        Bottom,
        Center,
    }

    public enum TickMark
    {
        None,
        Outside,
        Inside,
        Cross,
    }

    public enum ElementSizeType
    {
        Absolute,
        Percentage,
    }

    /// <summary>A size given absolutely or as a percentage.</summary>
    public class ElementSize
    {
        public ElementSizeType SizeType { get; set; }
        public double Value { get; set; }
    }
}
