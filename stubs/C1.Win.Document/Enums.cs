// Stand-in for the document engine's enumerations (C1.Win.Document): units, alignment, text and border settings.
using System;

namespace C1.Win.Document
{
    /// <summary>Measurement units. Document means the document's own unit (twips here).</summary>
    public enum UnitTypeEnum
    {
        Document = 0,
        Pixel = 1,
        Point = 2,
        Inch = 3,
        Mm = 4,
        Twip = 5,
        Twips = Twip,
        Cm = 6,
    }

    public enum AlignHorzEnum
    {
        Left,
        Center,
        Right,
        Justify,
        JustifyChars,
        Far,
    }

    public enum AlignVertEnum
    {
        Top,
        Center,
        Middle = Center,
        Bottom,
        Justify,
    }

    public enum ImageAlignHorzEnum
    {
        Left,
        Center,
        Right,
    }

    public enum ImageAlignVertEnum
    {
        Top,
        Center,
        Middle = Center,
        Bottom,
    }

    /// <summary>How borders are drawn where an object is split between pages: not repeated, or repeated on each part.</summary>
    public enum BordersSplitMode
    {
        None = 0,
        Hide = None,
        SplitSmart = 1,
    }

    /// <summary>Direction of text lines: horizontal, or vertical with columns running right to left or left to right.</summary>
    public enum WritingMode
    {
        Horizontal = 0,
        LeftRight = Horizontal,
        VerticalRightToLeft = 1,
        RightLeft = VerticalRightToLeft,
        VerticalLeftToRight = 2,
    }

    public enum TextFitMode
    {
        None,
        AutoFontSize,
        AutoCharSpacing,
    }

    [Flags]
    public enum TextFlowDirectionEnum
    {
        Horizontal = 0,
        Vertical = 1,
    }

    public enum TextPositionEnum
    {
        Normal,
        Superscript,
        Subscript,
    }

    public enum C1FontStyle
    {
        Normal,
        Italic,
        Oblique,
    }

    public enum C1FontWeight
    {
        Normal,
        Bold,
    }

    [Flags]
    public enum C1TextDecoration
    {
        None = 0,
        Underline = 1,
        LineThrough = 2,
        Strikeout = LineThrough,
        Overline = 4,
    }

    public enum DashStyle
    {
        None,
        Solid,
        Dash,
        Dot,
        DashDot,
        DashDotDot,
        Empty = None,
    }

    public enum FontEmbedType
    {
        None,
        Full,
        Subset,
    }

    public enum BarCodeEnum
    {
        None,
        Code_2_of_5,
        Ansi39,
        Ansi39x,
        Code39,
        Code39x,
        Code93,
        Code93x,
        Code_128_A,
        Code_128_B,
        Code_128_C,
        Code_128auto,
        EAN_8,
        EAN_13,
        UPC_A,
        UPC_E0,
        UPC_E1,
        Codabar,
        Interleaved2of5,
        PostNet,
        QRCode,
        DataMatrix,
        Pdf417,
        MicroPDF417,
        Code49,
        RSS14,
        RSSExpandedStacked,
    }

    public enum ShapeType
    {
        Rectangle,
        Ellipse,
        Line,
        Arc,
        Pie,
        Polygon,
        IsoscelesTriangle,
        RightTriangle,
    }

    public enum LineSlantEnum
    {
        None,
        NoSlant = None,
        Up,
        Down,
    }

    public enum EditModeEnum
    {
        None,
        Points,
    }

    public enum LogEntrySeverity
    {
        Info,
        Warning,
        Error,
    }

    public enum MeasurementDevice
    {
        Screen,
        Printer,
    }

    public enum ParameterType
    {
        String,
        Integer,
        Float,
        Boolean,
        Date,
        DateTime,
        Time,
    }

    public enum C1DocumentSourceBusyState
    {
        None = 0,
        Generating = 1,
        /// <summary>The same state as Generating: generating a document is rendering its pages.</summary>
        Rendering = Generating,
        GeneratingThumbnails = 2,
        Exporting = 3,
    }

    [Flags]
    public enum DrawAttrs
    {
        None = 0,
        Whiten = 1,
    }

    public enum BordersModeEnum
    {
        Default = 0,
        Outside = 1,
    }
}
