/*
 * Pairs a fill color with a line style for chart elements. The line style is created once as solid
 * black, owned by this object and never replaced, and its changes are re-raised as a LineStyle
 * property change. The defaults are a Transparent fill and a solid, black line of thickness 1, and
 * IsDefault, the serialization writers and AssignFrom are all built around those values.
 */
using System.Drawing;
using C1.Win.Interop;

using C1.Win.Document.Serialization;
using System.ComponentModel;
using C1.Win.FlexReport.Chart;

/// <summary>
/// Represents a fill color together with a line style.
/// </summary>
internal class ChartFillStyle : ChartObject
{
    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="ChartFillStyle"/> class
    /// </summary>
    public ChartFillStyle()
    {
        InitProperties();
    }

    private void InitProperties()
    {
        fillColor = defaultFillColor;
        // These initial values match what ShouldSerializeLineStyle treats as default, so a fresh
        // style is not persisted.
        lineStyle = new ChartLineStyle { Color = C1Colors.Black, Pattern = ChartLinePattern.Solid };
        lineStyle.PropertyChanged += delegate(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(lineStyleProp);
        };
    }
    #endregion

    #region Properties

    private System.Drawing.Color fillColor;

    /// <summary>
    /// Gets or sets the fill color.
    /// </summary>
	[
    NotifyParentProperty(true),
    RefreshProperties(RefreshProperties.All)
	]
    public Color FillColor
    {
        get { return fillColor; }
        set
        {
            // Compared through C1Colors.AreColorsEqual; an equal color returns without a change
            // event.
            if (C1Colors.AreColorsEqual(fillColor, value))
                return;
            fillColor = value;
            OnPropertyChanged(fillColorProp);
        }
    }
    private bool ShouldSerializeFillColor()
    {
        return !C1Colors.AreColorsEqual(fillColor, defaultFillColor);
    }
    /// <summary>
    /// Writes the field directly, so unlike a FillColor assignment it raises no change event.
    /// </summary>
    private void ResetFillColor()
    {
        fillColor = defaultFillColor;
    }

    private ChartLineStyle lineStyle;

    /// <summary>
    /// Gets a line style property which represents the Color, Pattern and Thickness of the line.
    /// </summary>
	[
    NotifyParentProperty(true),
    RefreshProperties(RefreshProperties.All)
	]
    public ChartLineStyle LineStyle
    {
        get { return lineStyle; }
    }
    /// <summary>
    /// Checks pattern, thickness and color against solid, 1 and black; any one differing makes the
    /// line style worth writing, for example a thickness of 2 with everything else unchanged.
    /// </summary>
    private bool ShouldSerializeLineStyle()
    {
        return lineStyle.Pattern != ChartLinePattern.Solid
            || lineStyle.Thickness != 1
            || !C1Colors.AreColorsEqual(lineStyle.Color, C1Colors.Black);
    }
    internal override bool IsDefault
    {
        get
        {
            return base.IsDefault && !ShouldSerializeFillColor() && !ShouldSerializeLineStyle();
        }
    }
    #endregion

    /// <summary>
    /// Assigns this object with another one.
    /// </summary>
    /// <param name="source">ChartObject object to load properties from.</param>
    public override void AssignFrom(ChartObject source)
    {
        base.AssignFrom(source);

        ChartFillStyle o = source as ChartFillStyle;
        if (o == null)
            return;

        this.fillColor = o.fillColor;
        // Copies into the owned line style rather than sharing the source's, which keeps the
        // forwarding handler attached.
        this.lineStyle.AssignFrom(o.lineStyle);
    }

    #region Serialization

#pragma warning disable 1591
    internal override C1.Win.Document.Serialization.IC1PropsTable GetPropsTable()
    {
        return propsTable;
    }

    private const string fillColorProp = "FillColor";
    private static readonly System.Drawing.Color defaultFillColor = C1.Win.Interop.C1Colors.Transparent;

    private const string lineStyleProp = "LineStyle";

    /// <summary>
    /// One static table is shared by all instances.
    /// </summary>
    private static readonly ChartFillStylePropsTable propsTable = new ChartFillStylePropsTable();

    private class ChartFillStylePropsTable : C1PropsTable<ChartFillStyle>
    {
        public ChartFillStylePropsTable()
        {
            RegisterProp(fillColorProp,
                delegate(C1WriterBase w, ChartFillStyle o) { w.WriteColor(fillColorProp, o.fillColor, defaultFillColor); },
                delegate(C1ReaderBase r, ChartFillStyle o) { o.fillColor = r.ReadColor(); });
            // The line style is written only when it differs from solid black of thickness 1, and
            // reading fills the existing object.
            RegisterProp(lineStyleProp,
                delegate(C1WriterBase w, ChartFillStyle o) { if (o.ShouldSerializeLineStyle()) w.WriteObject(lineStyleProp, o.lineStyle, false, false, true); },
                delegate(C1ReaderBase r, ChartFillStyle o) { r.ReadObject(o.lineStyle); });
        }
    }
#pragma warning restore 1591

    #endregion
}
