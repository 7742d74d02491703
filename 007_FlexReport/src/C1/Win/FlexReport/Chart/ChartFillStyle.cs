/*
 * Holds the fill settings of a chart element (fill type, two colours, gradient and hatch styles,
 * alpha, outline colour and thickness, and an optional image) and calls OnPropertyChanged with the
 * property's tag whenever a setter actually changes a value. When the owner given to the
 * constructor is a ChartDataSeries, Color1 has no separate storage on read: it reads and writes
 * that series' LineStyle.Color, so fill and line share one colour. Serialization uses one static
 * props table whose readers assign the fields directly, without the setters. AssignFrom copies
 * fields in the same direct way.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;

using C1.Win.Interop;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Design;

namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Defines fill style.
    /// </summary>
    public class ChartFillStyle : ChartObject
    {
        #region ** consts

        /// <summary>
        /// These defaults are what ShouldSerializeColor1, ShouldSerializeColor2 and
        /// ShouldSerializeOutlineColor compare against and what the Reset methods restore; they are
        /// static readonly rather than const because Color is a struct and C# cannot declare it as
        /// a constant.
        /// </summary>
        private static readonly Color DefaultColor1 = C1Colors.Transparent;
        private static readonly Color DefaultColor2 = C1Colors.White;
        private static readonly Color DefaultOutlineColor = C1Colors.Transparent;
        // Tags
        private const string TagFillType = "FillType";
        /// <summary>
        /// Each tag is both the name passed to OnPropertyChanged and the key its value is stored
        /// under by the props table, so changing a tag string changes the stored format.
        /// </summary>
        private const string TagColor1 = "Color1";
        private const string TagColor2 = "Color2";
        private const string TagGradientStyle = "GradientStyle";
        private const string TagHatchStyle = "HatchStyle";
        private const string TagImage = "Image";
        private const string TagOutlineColor = "OutlineColor";
        private const string TagAlpha = "Alpha";
        private const string TagOutlineThickness = "OutlineThickness";
        // Defaults
        private const ChartFillType DefaultFillType = ChartFillType.SolidColor;
        /// <summary>
        /// 255 is the top of the byte range; the DefaultValue attribute on Alpha, IsDefault and the
        /// Alpha writer all use this constant.
        /// </summary>
        private const byte DefaultAlpha = 255;
        private const ChartGradientStyle DefaultGradientStyle = ChartGradientStyle.Horizontal;
        private const ChartHatchStyle DefaultHatchStyle = ChartHatchStyle.Horizontal;
        /// <summary>
        /// Same number as DefaultThickness in ChartLineStyle, which documents its thickness in
        /// twips; OutlineThickness is edited through PageUnitConverter.
        /// </summary>
        private const double DefaultOutlineThickness = 15;

        #endregion

        #region ** fields

        /// <summary>
        /// Every field starts at its default, so a newly constructed style passes each field check
        /// in IsDefault.
        /// </summary>
        private ChartFillType _fillType = DefaultFillType;
        private Color _color1 = DefaultColor1;
        private Color _color2 = DefaultColor2;
        private Color _outlineColor = DefaultOutlineColor;
        private ChartGradientStyle _gradientStyle = DefaultGradientStyle;
        private ChartHatchStyle _hatchStyle = DefaultHatchStyle;
        /// <summary>
        /// Null until Image is assigned or an image is read; the Image property takes any object
        /// but the field always holds a PictureHolder.
        /// </summary>
        private PictureHolder _image;
        private byte _alpha = DefaultAlpha;
        private double _outlineThickness = DefaultOutlineThickness;

        /// <summary>
        /// Set once in the constructor and may be null. GetReport recognises ChartNormalCurve and
        /// ChartDataSeries owners; only a ChartDataSeries owner changes how Color1 behaves.
        /// </summary>
        private readonly object _owner;

        #endregion

        #region ** initialization

        /// <summary>
        /// Initializes a new instance of the <see cref="ChartFillStyle"/> class.
        /// </summary>
        /// <param name="owner">Parent.</param>
        internal ChartFillStyle(object owner)
            : base()
        {
            _owner = owner;
        }

        #endregion

        #region ** object model

        /// <summary>
        /// Retrieves a BraneLia of which current object is a member
        /// </summary>
        private BraneLia GetReport()
        {
            // Walks up to the report: from a normal curve through Parent twice and then
            // ParentReport, from a data series through Parent twice, Field, and then ParentReport.
            // A null owner, a series with no parent, or any other owner type gives null. The
            // result is used only by the Image setter to obtain a base path.
            if (_owner == null)
            {
                return null;
            }
            ChartNormalCurve nc = _owner as ChartNormalCurve;
            if (nc != null)
            {
                return nc.Parent.Parent.ParentReport;
            }
            ChartDataSeries ds = _owner as ChartDataSeries;
            if (ds != null)
            {
                // Only the series' own Parent is checked here; a series that is not yet attached
                // to a parent gives null.
                if (ds.Parent == null)
                {
                    return null;
                }
                return ds.Parent.Parent.Field.ParentReport;
            }
            return null;
        }

        /// <summary>
        /// Gets the owner object.
        /// </summary>
        internal object Owner
        {
            get { return _owner; }
        }

        /// <summary>
        /// Gets the fill type.
        /// </summary>
        [C1Description("ChartFillStyle.FillType", "The fill type.")]
        [DefaultValue(DefaultFillType)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartFillType FillType
        {
            get { return _fillType; }
            set
            {
                // An equal assignment returns early, so setting the current value raises no change
                // notification; the other setters follow the same rule.
                if (_fillType == value)
                {
                    return;
                }
                _fillType = value;
                OnPropertyChanged(TagFillType);
            }
        }

        /// <summary>
        /// Gets the fill color.
        /// </summary>
        [C1Description("ChartFillStyle.Color1", "The fill color.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color Color1
        {
            get
            {
                // For a series owner the fill colour is the series' line colour and _color1 is
                // ignored on read, although the setter still keeps _color1 updated.
                if (_owner is ChartDataSeries ds)
                {
                    return ds.LineStyle.Color;
                }
                return _color1;
            }
            set
            {
                // The value is compared against both the local field and the getter. If a series
                // line colour was changed directly, assigning a different colour here still passes
                // this check and gets written back.
                if (C1Colors.AreColorsEqual(_color1, value) && C1Colors.AreColorsEqual(Color1, value))
                {
                    return;
                }
                // Writing through to the line style keeps the getter in step: setting Red on a
                // series fill sets ds.LineStyle.Color to Red and _color1 to Red, and Color1 then
                // reads Red.
                if (_owner is ChartDataSeries ds)
                {
                    ds.LineStyle.Color = value;
                }
                _color1 = value;
                OnPropertyChanged(TagColor1);
            }
        }

        /// <summary>
        /// Gets a value indicating if the Color should be serialized (not equal to default empty color)
        /// </summary>
        /// <returns>Whether the Color should be serialized.</returns>
        internal bool ShouldSerializeColor1()
        {
            // For a series owner the line style decides. It compares its colour with its own
            // default, set by SetColorAndDefault, not with DefaultColor1.
            if (_owner is ChartDataSeries ds)
            {
                return ds.LineStyle.ShouldSerializeColor();
            }
            // Without a series owner, only a _color1 that differs from transparent is serialized.
            return !C1Colors.AreColorsEqual(_color1, DefaultColor1);
        }

        /// <summary>
        /// Reset the Color property (when the Color should not be serialized)
        /// </summary>
        private void ResetColor1()
        {
            // The local field is reset through the setter first. The line colour is reset after
            // that, so the Color1 getter reports the line's default.
            Color1 = DefaultColor1;
            if (_owner is ChartDataSeries ds)
            {
                ds.LineStyle.ResetColor();
            }
        }

        /// <summary>
        /// Gets the second fill color.
        /// </summary>
        [C1Description("ChartFillStyle.Color2", "The second fill color.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color Color2
        {
            get { return _color2; }
            set
            {
                if (C1Colors.AreColorsEqual(_color2, value))
                {
                    return;
                }
                _color2 = value;
                OnPropertyChanged(TagColor2);
            }
        }

        /// <summary>
        /// Gets a value indicating if the Color should be serialized (not equal to default color)
        /// </summary>
        /// <returns>Whether the Color should be serialized.</returns>
        internal bool ShouldSerializeColor2()
        {
            // White is the baseline for Color2, so only a non-white second colour counts as
            // non-default here and in IsDefault.
            return !C1Colors.AreColorsEqual(_color2, DefaultColor2);
        }

        /// <summary>
        /// Reset the Color property (when the Color should not be serialized)
        /// </summary>
        private void ResetColor2()
        {
            Color2 = DefaultColor2;
        }

        /// <summary>
        /// Gets the outline color for filled region.
        /// </summary>
        [C1Description("ChartFillStyle.OutlineColor", "The color of filled region outlines.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color OutlineColor
        {
            get { return _outlineColor; }
            set
            {
                if (C1Colors.AreColorsEqual(_outlineColor, value))
                {
                    return;
                }
                _outlineColor = value;
                OnPropertyChanged(TagOutlineColor);
            }
        }

        /// <summary>
        /// Gets a value indicating if the Color should be serialized (not equal to default empty color)
        /// </summary>
        /// <returns>Whether the Color should be serialized.</returns>
        internal bool ShouldSerializeOutlineColor()
        {
            return !C1Colors.AreColorsEqual(_outlineColor, DefaultOutlineColor);
        }

        /// <summary>
        /// Reset the Color property (when the Color should not be serialized)
        /// </summary>
        private void ResetOutlineColor()
        {
            OutlineColor = DefaultOutlineColor;
        }
        /// <summary>
        /// Gets the fill gradient style.
        /// </summary>
        [C1Description("ChartFillStyle.GradientStyle", "The fill gradient style.")]
        [DefaultValue(DefaultGradientStyle)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartGradientStyle GradientStyle
        {
            get
            {
                return _gradientStyle;
            }
            set
            {
                if (_gradientStyle == value)
                {
                    return;
                }
                _gradientStyle = value;
                OnPropertyChanged(TagGradientStyle);
            }
        }

        /// <summary>
        /// Gets the fill hatch style.
        /// </summary>
        [C1Description("ChartFillStyle.HatchStyle", "The fill hatch style.")]
        [DefaultValue(DefaultHatchStyle)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartHatchStyle HatchStyle
        {
            get { return _hatchStyle; }
            set
            {
                if (_hatchStyle == value)
                {
                    return;
                }
                _hatchStyle = value;
                OnPropertyChanged(TagHatchStyle);
            }
        }

        /// <summary>
        /// Gets the fill alpha value (transparency).
        /// </summary>
        [C1Description("ChartFillStyle.Alpha", "The fill alpha value (transparency).")]
        [DefaultValue(DefaultAlpha)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public byte Alpha
        {
            get { return _alpha; }
            set
            {
                if (_alpha == value)
                {
                    return;
                }
                _alpha = value;
                OnPropertyChanged(TagAlpha);
            }
        }

        /// <summary>
        /// Gets the thickness of filled region outlines.
        /// </summary>
        [C1Description("ChartFillStyle.OutlineThickness", "The thickness of filled region outlines.")]
        [DefaultValue(DefaultOutlineThickness)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double OutlineThickness
        {
            get { return _outlineThickness; }
            set
            {
                // Exact double comparison: any different value, however small the difference, is
                // stored and raises a change.
                if (_outlineThickness == value)
                {
                    return;
                }
                _outlineThickness = value;
                OnPropertyChanged(TagOutlineThickness);
            }
        }

        /// <summary>
        /// Gets a fill image.
        /// </summary>
        [C1Description("ChartFillStyle.Image", "The fill image.")]
        [DefaultValue(null)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public object Image
        {
            get { return _image; }
            set
            {
                // PictureHolder.AreSame decides whether the assignment is a no-op. Otherwise the
                // value is wrapped in a holder by PictureHolder.FromObject, with a base path
                // obtained by passing GetReport's result, possibly null, to
                // BraneLia.GetActualBasePath.
                if (PictureHolder.AreSame(_image, value))
                {
                    return;
                }
                _image = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(GetReport()));
                OnPropertyChanged(TagImage);
            }
        }

        /// <summary>
        /// Indicates whether all of the properties have their default values.
        /// </summary>
        internal override bool IsDefault
        {
            get
            {
                // Colours are checked through the ShouldSerialize methods, so a series-owned
                // Color1 counts as default when the line colour equals the line's own default. The
                // other fields are compared with their constants, and any image makes the style
                // non-default.
                return base.IsDefault
                    && _fillType == DefaultFillType
                    && _gradientStyle == DefaultGradientStyle
                    && _hatchStyle == DefaultHatchStyle
                    && !ShouldSerializeColor1()
                    && !ShouldSerializeColor2()
                    && !ShouldSerializeOutlineColor()
                    && _image == null
                    && _alpha == DefaultAlpha
                    && _outlineThickness == DefaultOutlineThickness;
            }
        }

        /// <summary>
        /// Assigns the object from source.
        /// </summary>
        /// <param name="source">Source object.</param>
        public override void AssignFrom(ChartObject source)
        {
            // Base state is copied first; a source that is some other ChartObject type copies only
            // that. The direct field assignments below raise no change notification, and _owner is
            // kept because it is readonly.
            base.AssignFrom(source);
            ChartFillStyle src = source as ChartFillStyle;
            if (src == null)
            {
                return;
            }
            _fillType = src._fillType;
            _gradientStyle = src._gradientStyle;
            _hatchStyle = src._hatchStyle;
            // Only the field is copied; for a series owner the line colour is not changed, so
            // Color1 still reads the series line colour afterwards.
            _color1 = src._color1;
            _color2 = src._color2;
            _outlineColor = src._outlineColor;
            _alpha = src._alpha;
            _outlineThickness = src._outlineThickness;
            // The field is passed by ref so PictureHolder.Assign can replace the holder stored in
            // it.
            PictureHolder.Assign(ref _image, src._image);
        }

        #endregion

        #region ** serialization

        /// <summary>
        /// One static table serves every instance and holds the writer and reader delegate for each
        /// tag.
        /// </summary>
        private static readonly FillStylePropsTable _pt = new FillStylePropsTable();

        internal override IC1PropsTable GetPropsTable() { return _pt; }

        private class FillStylePropsTable : C1PropsTable<ChartFillStyle>
        {
            public FillStylePropsTable()
            {
                RegisterProp(
                    ChartFillStyle.TagFillType,
                    (w, o) => w.WriteEnum(ChartFillStyle.TagFillType, o._fillType, ChartFillStyle.DefaultFillType),
                    (r, o) => o._fillType = r.ReadEnum<ChartFillType>());
                RegisterProp(
                    ChartFillStyle.TagGradientStyle,
                    (w, o) => w.WriteEnum(ChartFillStyle.TagGradientStyle, o._gradientStyle, ChartFillStyle.DefaultGradientStyle),
                    (r, o) => o._gradientStyle = r.ReadEnum<ChartGradientStyle>());
                RegisterProp(
                    ChartFillStyle.TagHatchStyle,
                    (w, o) => w.WriteEnum(ChartFillStyle.TagHatchStyle, o._hatchStyle, ChartFillStyle.DefaultHatchStyle),
                    (r, o) => o._hatchStyle = r.ReadEnum<ChartHatchStyle>());
                RegisterProp(
                    ChartFillStyle.TagColor1,
                    (w, o) =>
                    {
                        // Uses ShouldSerializeColor1 rather than a default argument, because for a
                        // series owner the decision depends on the line style; the value written
                        // is _color1, not the Color1 getter.
                        if (o.ShouldSerializeColor1())
                        {
                            w.WriteColor(ChartFillStyle.TagColor1, o._color1);
                        }
                    },
                    (r, o) => o._color1 = r.ReadColor());
                RegisterProp(
                    ChartFillStyle.TagColor2,
                    (w, o) => w.WriteColor(ChartFillStyle.TagColor2, o._color2, ChartFillStyle.DefaultColor2),
                    (r, o) => o._color2 = r.ReadColor());
                RegisterProp(
                    ChartFillStyle.TagOutlineColor,
                    (w, o) => w.WriteColor(ChartFillStyle.TagOutlineColor, o._outlineColor, ChartFillStyle.DefaultOutlineColor),
                    (r, o) => o._outlineColor = r.ReadColor());
                // Alpha is stored as an int and cast back to byte on read; in an unchecked context
                // the cast keeps the low eight bits, so a stored 300 would come back as 44.
                RegisterProp(
                    ChartFillStyle.TagAlpha,
                    (w, o) => w.WriteInt(ChartFillStyle.TagAlpha, o._alpha, ChartFillStyle.DefaultAlpha),
                    (r, o) => o._alpha = (byte)r.ReadInt());
                RegisterProp(
                    ChartFillStyle.TagOutlineThickness,
                    (w, o) => w.WriteDouble(ChartFillStyle.TagOutlineThickness, o._outlineThickness, ChartFillStyle.DefaultOutlineThickness),
                    (r, o) => o._outlineThickness = r.ReadDouble());
                RegisterProp(
                    ChartFillStyle.TagImage,
                    (w, o) =>
                    {
                        // The image is written only when a holder exists, so a style without an
                        // image stores no Image entry.
                        if (o._image != null)
                        {
                            w.WriteObject(ChartFillStyle.TagImage, o._image, false, false);
                        }
                    },
                    (r, o) =>
                    {
                        // Reading starts from an empty holder with no source and no base path,
                        // fills it through ReadObject, and stores it in _image without going
                        // through the Image setter, so neither AreSame nor the report base path is
                        // involved.
                        var pic = PictureHolder.FromObject(null, null);
                        r.ReadObject(pic, null);
                        o._image = pic;
                    });
            }
        }
        #endregion
    }
}
