/*
 * Models one contour level of a 3D chart: an elevation value plus a ChartFillStyle for that band.
 * The level owns its style object and listens to it, turning any change inside the style into a
 * Style property change, so observers only need to watch the level. Owner is assigned by
 * Chart3DContourLevelCollection on insert and cleared on removal, and that collection refuses an
 * item that already has an owner.
 */
using C1.Win.Interop;

using C1.Win.Document.Serialization;
using System.ComponentModel;
using C1.Win.FlexReport.Chart;

/// <summary>
/// Represents elevation where color changes.
/// </summary>
internal class Chart3DContourLevel : ChartObject
{
    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="Chart3DContourLevel"/> class
    /// </summary>
    public Chart3DContourLevel()
    {
        InitProperties();
    }

    private void InitProperties()
    {
        style = new ChartFillStyle();
        // Subscribing here is what makes edits to the initial style reach this level's listeners.
        style.PropertyChanged += new PropertyChangedEventHandler(style_PropertyChanged);
    }
    void style_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
        OnPropertyChanged(styleProp);
    }

    #endregion

    #region Properties

    /// <summary>
    /// Set by the containing collection; while non-null, that collection rejects inserting this
    /// item again.
    /// </summary>
    internal Chart3DContourLevelCollection Owner { get; set; } ////Gets or sets the collection element belongs to.         

    const string levelProp = "Level";
    const string styleProp = "Style";
    const double defaultLevel = 0;
    double level = defaultLevel;
    /// <summary>
    /// Gets or sets the level.
    /// </summary>
	[
    DefaultValue(defaultLevel),
    NotifyParentProperty(true),
    RefreshProperties(RefreshProperties.All)
	]
    public double Level
    {
        get { return level; }
        set
        {
            // Exact double equality: an identical level returns without notifying.
            if (level == value)
                return;
            level = value;
            OnPropertyChanged(levelProp);
        }
    }

    private ChartFillStyle style;

    /// <summary>
    /// Gets or sets the fill and line style of the level.
    /// </summary>
	[
    NotifyParentProperty(true),
    RefreshProperties(RefreshProperties.All)
	]
    public ChartFillStyle Style
    {
        get { return style; }
        set
        {
            // The handler is detached from the old style before switching, so a replaced style no
            // longer raises changes on this level; a new delegate instance still removes the
            // earlier one because delegate equality compares target and method.
            if (style != null)
                style.PropertyChanged -= new PropertyChangedEventHandler(style_PropertyChanged);
            style = value;
            if (style != null)
                style.PropertyChanged += new PropertyChangedEventHandler(style_PropertyChanged);
            // Raised unconditionally, even when the same style instance is assigned again.
            OnPropertyChanged(styleProp);
        }
    }

    private bool ShouldSerializeStyle()
    {
        return !style.IsDefault;
    }

    internal override bool IsDefault
    {
        get 
        { 
            // Default requires the base to be default, a level of 0 and a default style.
            return base.IsDefault && level == defaultLevel && style.IsDefault; 
        }
    }

    #endregion

    /// <summary>
    /// Assigns this <see cref="Chart3DContourLevel"/> object with another one.
    /// </summary>
    /// <param name="source">The <see cref="ChartObject"/> to load properties from</param>
    public override void AssignFrom(ChartObject source)
    {
        base.AssignFrom(source);

        Chart3DContourLevel o = source as Chart3DContourLevel;
        if (o == null)
            return;

        this.level = o.level;
        // Copies into the existing style instead of taking the source's object, so the two levels
        // keep separate styles and the subscription stays in place.
        this.style.AssignFrom(o.style);
    }

    #region Serialization


#pragma warning disable 1591
    internal override IC1PropsTable GetPropsTable()
    {
        return propsTable;
    }

    private static readonly Chart3DContourLevelPropsTable propsTable = new Chart3DContourLevelPropsTable();
#pragma warning restore 1591

    private class Chart3DContourLevelPropsTable : C1PropsTable<Chart3DContourLevel>
    {
#pragma warning disable 1591
        public Chart3DContourLevelPropsTable()
        {
            RegisterProp(levelProp,
                delegate(C1WriterBase w, Chart3DContourLevel o) { w.WriteDouble(levelProp, o.level, defaultLevel); },
                delegate(C1ReaderBase r, Chart3DContourLevel o) { o.level = r.ReadDouble(); });
            // The style is written as a nested object only when it differs from default, and is
            // read back into the existing instance.
            RegisterProp(styleProp,
                delegate(C1WriterBase w, Chart3DContourLevel o) { if (o.ShouldSerializeStyle()) w.WriteObject(styleProp, o.style, false, false, true); },
                delegate(C1ReaderBase r, Chart3DContourLevel o) { r.ReadObject(o.style); });
        }
#pragma warning restore 1591
    }

    #endregion
}
