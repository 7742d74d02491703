/*
 * Text formatting state for report fields: alignment, color, rotation, wrapping, font, line
 * spacing, writing mode and fit mode. Each property setter returns early on an unchanged value;
 * otherwise it stores the value, clears cached render objects and raises a property change, so the
 * field is laid out again. At render time ApplyStyle copies the settings into a TextStyleData, and
 * SetAttributesInto later pushes them onto a Style. TextFieldProps registers a writer and reader
 * per property for serialization. The font is a FontHolder whose parent font follows the parent
 * report's font and whose own change events route through OnFontChanged.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using C1.Win.Document;
using C1.Win.FlexReport.Legacy;
using DD = C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
  public abstract class TextFieldBase : FieldBase
  {
    /// <summary>
    /// Flag identifier in the inherited flags word; WordWrap uses it through GetFlag/SetFlag, and
    /// serialization uses it through WriteFlag/ReadFlag on o.flags.
    /// </summary>
    private const int f_WordWrap = 2;
    internal const FieldAlignEnum DefaultAlign = FieldAlignEnum.General;
    private const double DefaultLineSpacing = 100d;

    /// <summary>
    /// Serialization and AssignFrom write AlignValue and ForeColorValue directly, which skips
    /// render-cache invalidation and change notification.
    /// </summary>
    internal FieldAlignEnum AlignValue = DefaultAlign;
    internal Color ForeColorValue;
    private float m_textAngle;
    private FontHolder m_font;
    private double m_lineSpacing = DefaultLineSpacing;
    private WritingMode m_writingMode;
    private TextFitMode m_textFitMode;

    public TextFieldBase()
    {
      // Word wrap starts on, matching the DefaultValue(true) attribute and the true default passed
      // to WriteFlag.
      SetFlag(f_WordWrap, true);
      ForeColorValue = BlackColor;
      // The holder starts with no parent font; the ParentReport setter links it to the report font
      // later. Subscribing here means edits to the font's own properties also invalidate this
      // field.
      m_font = new FontHolder((FontHolder)null);
      m_font.PropertyChanged += OnFontChanged;
    }

    #region Properties

    /// <summary>
    /// The text writing mode.
    /// </summary>
    [DefaultValue(WritingMode.Horizontal)]
    [C1Category("Layout")]
    [C1Description("TextFieldBase.WritingMode", "The text writing mode.")]
    public WritingMode WritingMode
    {
      get
      {
        return m_writingMode;
      }
      set
      {
        if (m_writingMode == value)
          return;
        m_writingMode = value;

        // The cache is cleared before the change notification, so handlers reacting to the change
        // find no stale render objects.
        InvalidateCachedRenderObjects();
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// Determines how text is aligned within the field.
    /// </summary>
    [DefaultValue(FieldAlignEnum.General)]
    [C1Category("Appearance")]
    [C1Description("TextFieldBase.Align", "Determines how text is aligned within the field.")]
    public FieldAlignEnum Align
    {
      get
      {
        return AlignValue;
      }
      set
      {
        if (AlignValue == value)
          return;
        AlignValue = value;

        InvalidateCachedRenderObjects();
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// The text color.
    /// </summary>
    [DefaultValue(typeof(Color), "Black")]
    [C1Category("Appearance")]
    [C1Description("TextFieldBase.ForeColor", "The text color.")]
    public Color ForeColor
    {
      get
      {
        return ForeColorValue;
      }
      set
      {
        // SetForeColor does no equality check of its own, so the unchanged-value check happens
        // here. Because SetForeColor is virtual, derived fields can extend what a color change
        // does.
        if (ForeColorValue == value)
          return;
        SetForeColor(value);
      }
    }

    /// <summary>
    /// The text rotation angle.
    /// </summary>
    [DefaultValue(0f)]
    [C1Category("Appearance")]
    [C1Description("TextFieldBase.TextAngle", "The text rotation angle.")]
    public float TextAngle
    {
      get
      {
        return m_textAngle;
      }
      set
      {
        if (m_textAngle == value)
          return;
        m_textAngle = value;

        InvalidateCachedRenderObjects();
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// Indicates whether automatic word wrapping is on.
    /// </summary>
    [DefaultValue(true)]
    [C1Category("Appearance")]
    [C1Description("TextFieldBase.WordWrap", "Indicates whether automatic word wrapping is on.")]
    public bool WordWrap
    {
      get
      {
        return GetFlag(f_WordWrap);
      }
      set
      {
        // The comparison reads the current flag through the getter, so an unchanged wrap setting
        // raises nothing.
        if (WordWrap == value)
          return;
        SetFlag(f_WordWrap, value);

        InvalidateCachedRenderObjects();
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// The text font.
    /// </summary>
    [C1Category("Appearance")]
    [C1Description("TextFieldBase.Font", "The text font.")]
    public FontHolder Font
    {
      get
      {
        return m_font;
      }
      set
      {
        // The value is copied into the existing holder instead of replacing it, which keeps the
        // constructor's PropertyChanged subscription attached. A false result means nothing
        // changed, so no notification is raised.
        if (m_font.Assign(value) == false)
          return;
        // The font handler is called by hand with the name Font. It then does the same
        // invalidation and notification as an edit made inside the holder.
        OnFontChanged(m_font, new PropertyChangedEventArgs(nameof(Font)));
      }
    }

    /// <summary>
    /// The line spacing, as percent. Default is 100%.
    /// </summary>
    [DefaultValue(100d)]
    [C1Category("Appearance")]
    [C1Description("TextFieldBase.LineSpacing", "The line spacing, in percent. The default (100) corresponds to normal line spacing.")]
    public double LineSpacing
    {
      get
      {
        return m_lineSpacing;
      }
      set
      {
        if (m_lineSpacing == value)
          return;
        m_lineSpacing = value;

        InvalidateCachedRenderObjects();
        OnPropertyChanged();
      }
    }

    /// <summary>
    /// Specifies how text is adjusted to fit in the fields bounds.
    /// </summary>
    [DefaultValue(TextFitMode.None)]
    [C1Category("Layout")]
    [C1Description("TextFieldBase.TextFitMode", "Specifies how text is adjusted to fit in the field's bounds.")]
    public TextFitMode TextFitMode
    {
      get
      {
        return m_textFitMode;
      }
      set
      {
        if (m_textFitMode == value)
          return;
        m_textFitMode = value;

        InvalidateCachedRenderObjects();
        OnPropertyChanged();
      }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Gets the contents of the field.
    /// </summary>
    /// <returns>String containing the contents of the field.</returns>
    public abstract string GetText();

    /// <summary>
    /// Font has no DefaultValue attribute. The ShouldSerializeFont/ResetFont pair follows the
    /// component-model naming convention for deciding persistence and reset. The serializer below
    /// also calls ShouldSerializeFont.
    /// </summary>
    private bool ShouldSerializeFont()
    {
      return m_font.ShouldSerialize();
    }

    public void ResetFont()
    {
      m_font.Reset();
    }

    #endregion

    /// <summary>
    /// The cast requires the caller to pass a TextStyleData; any other RenderStateBase throws
    /// InvalidCastException. The base call fills the inherited state first.
    /// </summary>
    internal override void ApplyStyle(FieldBase.RenderStateBase a)
    {
      base.ApplyStyle(a);
      TextFieldBase.TextStyleData to = (TextFieldBase.TextStyleData)a;
      to.Angle = TextAngle;
      to.LineSpacingValue = LineSpacing;
      to.Wrap = WordWrap;
      to.WritingModeValue = WritingMode;
      to.FitMode = m_textFitMode;
    }

    /// <summary>
    /// Fields are copied raw, without invalidation or notification. The font is assigned into this
    /// field's own holder, so the two fields never share one FontHolder.
    /// </summary>
    public override void AssignFrom(ReportObject source, bool assignName)
    {
      base.AssignFrom(source, assignName);
      var _source = source as TextFieldBase;
      if (_source == null)
        return;
      AlignValue = _source.AlignValue;
      ForeColorValue = _source.ForeColorValue;
      m_textAngle = _source.m_textAngle;
      m_lineSpacing = _source.m_lineSpacing;
      m_writingMode = _source.m_writingMode;
      m_textFitMode = _source.m_textFitMode;
      m_font.Assign(_source.m_font);
    }

    /// <summary>
    /// The default text color.
    /// </summary>
    internal static readonly Color BlackColor = C1.Win.Interop.C1Colors.Black;

    /// <summary>
    /// Virtual function to set foreground color.
    /// </summary>
    /// <param name="value">New foreground color.</param>
    internal virtual void SetForeColor(Color value)
    {
      // ForeColorValue is updated before the cache is cleared and listeners are notified, so both
      // see the new color.
      ForeColorValue = value;
      InvalidateCachedRenderObjects();
      OnPropertyChanged();
    }

    /// <summary>
    /// Font changed event handler.
    /// </summary>
    /// <param name="sender">The object invoking the event.</param>
    /// <param name="e">Information about event parameters.</param>
    internal virtual void OnFontChanged(object sender, PropertyChangedEventArgs e)
    {
      // Runs for changes made inside the FontHolder and also for whole-font assignment through the
      // Font setter.
      InvalidateCachedRenderObjects();
      OnPropertyChanged();
    }

    internal override void ClearLayoutCache()
    {
      base.ClearLayoutCache();
    }

    internal override void RefreshLayoutCache()
    {
      base.RefreshLayoutCache();
    }

    /// <summary>
    /// The parent report.
    /// </summary>
    public override BraneLia ParentReport
    {
      get { return base.ParentReport; }
      [EditorBrowsable(EditorBrowsableState.Never)]
      set
      {
        // The base report is set first. Then the font's parent follows the new report's font, or
        // becomes null when the report is cleared.
        base.ParentReport = value;
        m_font.ParentFont = value?.Font;
      }
    }

    #region SerializationCode

    /// <summary>
    /// Generic over T, so property tables for derived field types can inherit these registrations.
    /// Each reader assigns its backing field directly and raises no change events.
    /// </summary>
    internal class TextFieldProps<T> : FieldBase.PropertyTableBase<T> where T : TextFieldBase
    {
      public TextFieldProps()
      {
        RegisterProp(p_Align,
          (w, o) => w.WriteEnum(p_Align, o.AlignValue, DefaultAlign),
          (r, o) => o.AlignValue = r.ReadEnum<FieldAlignEnum>());
        RegisterProp(p_ForeColor,
          (w, o) => w.WriteColor(p_ForeColor, o.ForeColorValue, BlackColor),
          (r, o) => o.ForeColorValue = r.ReadColor());
        RegisterProp(p_TextAngle,
          (w, o) => w.WriteFloat(p_TextAngle, o.m_textAngle, 0f),
          (r, o) => o.m_textAngle = r.ReadFloat());
        // WordWrap is stored as a bit in flags; ReadFlag takes the flags word by ref and updates
        // that bit in place.
        RegisterProp(p_WordWrap,
          (w, o) => w.WriteFlag(p_WordWrap, o.flags, f_WordWrap, true),
          (r, o) => r.ReadFlag(ref o.flags, f_WordWrap));
        RegisterProp(p_Font,
        (w, o) => {
          // The font is written only when the holder reports it needs saving. Reading fills the
          // existing holder, which keeps its event subscription and parent link.
          if (o.ShouldSerializeFont() == true)
            FontSerializer.Write(w, p_Font, o.m_font);
        },
        (r, o) => FontSerializer.Read(r, o.m_font));
        RegisterProp(p_LineSpacing,
          (w, o) => w.WriteDouble(p_LineSpacing, o.m_lineSpacing, DefaultLineSpacing),
          (r, o) => o.m_lineSpacing = r.ReadDouble());
        RegisterProp(p_WritingMode,
          (w, o) => w.WriteEnum(p_WritingMode, o.m_writingMode, WritingMode.Horizontal),
          (r, o) => o.m_writingMode = r.ReadEnum<WritingMode>());
        RegisterProp(p_TextFitMode,
          (w, o) => w.WriteEnum(p_TextFitMode, o.m_textFitMode, TextFitMode.None),
          (r, o) => o.m_textFitMode = r.ReadEnum<TextFitMode>());
      }

      const string p_Align = "Align";
      const string p_ForeColor = "ForeColor";
      const string p_TextAngle = "TextAngle";
      const string p_WordWrap = "WordWrap";
      const string p_Font = "Font";
      const string p_LineSpacing = "LineSpacing";
      const string p_WritingMode = "WritingMode";
      const string p_TextFitMode = "TextFitMode";
    }

    #endregion

    /// <summary>
    /// Text style settings applied to the rendered style.
    /// </summary>
    internal class TextStyleData : FieldBase.RenderStateBase
    {
      public AlignHorzEnum AlignHorz;
      public AlignVertEnum AlignVert;
      public float Angle;
      public double LineSpacingValue;
      public bool Wrap;
      public WritingMode WritingModeValue;
      public TextFitMode FitMode;

      public override void SetAttributesInto(Style a)
      {
        base.SetAttributesInto(a);
        a.TextAlignHorz = AlignHorz;
        a.TextAlignVert = AlignVert;
        a.WritingMode = WritingModeValue;
        a.WordWrap = Wrap;
        // The double spacing is narrowed to the float type that Style stores.
        a.LineSpacing = (float)LineSpacingValue;
        a.TextAngle = Angle;
        a.TextFitMode = FitMode;
      }

      public override bool Equals(object a)
      {
        var other = a as TextStyleData;
        if (other == null)
          return false;
        // Two states are equal only when the base state and all seven text settings match. A
        // non-TextStyleData argument is never equal.
        return base.Equals(a)
          && AlignHorz == other.AlignHorz
          && AlignVert == other.AlignVert
          && Angle == other.Angle
          && LineSpacingValue == other.LineSpacingValue
          && Wrap == other.Wrap
          && WritingModeValue == other.WritingModeValue
          && FitMode == other.FitMode;
      }

      public override int GetHashCode()
      {
        // The fields are XORed into the base hash, and Angle and LineSpacingValue are truncated to
        // int. For example, spacing 100.4 and 100.9 both contribute 100. Equal states still always
        // hash alike, while Equals separates such near values.
        return base.GetHashCode() ^ (int)AlignHorz ^ (int)AlignVert ^ (int)Angle ^ (int)LineSpacingValue
          ^ (Wrap ? 1 : 0) ^ (int)WritingModeValue ^ (int)FitMode;
      }
    }
  }
}
