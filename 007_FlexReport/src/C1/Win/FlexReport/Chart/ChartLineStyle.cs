/*
 * Describes how a chart line is drawn: colour, pattern, thickness, join style and miter limit,
 * calling OnPropertyChanged with the matching tag when a setter changes a value. Colour and
 * pattern have per-instance defaults: SetColorAndDefault and SetPatternAndDefault set both the
 * value and its default, and the ShouldSerialize, Reset and IsDefault members compare against
 * those rather than constants. ChartFillStyle uses ShouldSerializeColor and ResetColor for Color1
 * when its owner is a series. Serialization goes through a shared static props table whose readers
 * assign fields directly.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using C1.Win.Interop;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Design;

namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Defines the line style, including color, thickness, line join, miter limit, and pattern.
    /// </summary>
    public class ChartLineStyle : ChartObject
    {
        #region ** consts

        // Tags
        private const string TagColor = "Color";
        /// <summary>
        /// Each tag is both the OnPropertyChanged name and the key used by the props table.
        /// </summary>
        private const string TagThickness = "Thickness";
        private const string TagLineJoin = "LineJoin";
        private const string TagMiterLimit = "MiterLimit";
        private const string TagPattern = "Pattern";
        // Defaults
        private const double DefaultThickness = 15;
        /// <summary>
        /// Thickness, line join and miter limit have fixed defaults, unlike colour and pattern,
        /// whose defaults are held per instance.
        /// </summary>
        private const ChartLineJoin DefaultLineJoin = ChartLineJoin.Miter;
        private const float DefaultMiterLimit = 10f;

        #endregion

        #region ** fields

        private Color _color = C1Colors.Transparent;
        /// <summary>
        /// Starts transparent like _color and changes only through SetColorAndDefault;
        /// ShouldSerializeColor, ResetColor and IsDefault compare against it.
        /// </summary>
        private Color _defaultColor = C1Colors.Transparent;
        private ChartLinePattern _pattern;
        /// <summary>
        /// Both pattern fields start at the enum's zero value until SetPatternAndDefault is called.
        /// </summary>
        private ChartLinePattern _defaultPattern;
        private double _thickness = DefaultThickness;
        private ChartLineJoin _lineJoin = DefaultLineJoin;
        private float _miterLimit = DefaultMiterLimit;

        #endregion

        #region ** initialization

        /// <summary>
        /// Initializes a new instance of the <see cref="ChartLineStyle"/> class.
        /// </summary>
        public ChartLineStyle()
            : base()
        {
        }

        /// <summary>
        /// Sets value and default together without OnPropertyChanged, so the colour counts as
        /// default afterwards: after SetColorAndDefault(Red), ShouldSerializeColor is false until
        /// Color is set to something else.
        /// </summary>
        internal void SetColorAndDefault(Color c)
        {
            this._color = _defaultColor = c;
        }

        /// <summary>
        /// Same as SetColorAndDefault for the pattern; it also raises no notification.
        /// </summary>
        internal void SetPatternAndDefault(ChartLinePattern p)
        {
            _pattern = _defaultPattern = p;
        }

        #endregion

        #region ** object model

        /// <summary>
        /// A single static table serves every instance, with the type parameter fixed to
        /// ChartLineStyle.
        /// </summary>
        private static readonly LineStylePropsTable<ChartLineStyle> _pt = new LineStylePropsTable<ChartLineStyle>();

        internal override IC1PropsTable GetPropsTable()
        {
            return _pt;
        }

        /// <summary>
        /// Gets the line color.
        /// </summary>
        [C1Description("ChartLineStyle.Color", "The line color.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color Color
        {
            get { return _color; }
            set
            {
                if (C1Colors.AreColorsEqual(_color, value))
                {
                    return;
                }
                _color = value;
                OnPropertyChanged(TagColor);
            }
        }

        /// <summary>
        /// Returns a value indicating whether the Color should be serialized (not equal to the default color)
        /// </summary>
        /// <returns>Whether the Color should be serialized.</returns>
        internal bool ShouldSerializeColor()
        {
            // The comparison is with the per-instance default, not with transparent; when a series
            // owns a ChartFillStyle, this result also decides whether that fill writes Color1.
            return !C1Colors.AreColorsEqual(_color, _defaultColor);
        }

        /// <summary>
        /// Resets the Color property to the default value.
        /// </summary>
        internal void ResetColor()
        {
            // Unlike the Color setter, this raises a change notification even when the colour
            // already equals the default.
            _color = _defaultColor;
            OnPropertyChanged(TagColor);
        }

        /// <summary>
        /// Gets the line pattern.
        /// </summary>
        [C1Description("ChartLineStyle.Pattern", "The line pattern.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartLinePattern Pattern
        {
            get { return _pattern; }
            set
            {
                if (_pattern == value)
                {
                    return;
                }
                _pattern = value;
                OnPropertyChanged(TagPattern);
            }
        }

        /// <summary>
        /// Returns a value indicating whether the Pattern should be serialized (not equal to the default value)
        /// </summary>
        /// <returns>Whether the Pattern should be serialized.</returns>
        internal bool ShouldSerializePattern()
        {
            return _pattern != _defaultPattern;
        }

        /// <summary>
        /// Resets the Pattern property to the default value.
        /// </summary>
        private void ResetPattern()
        {
            // Goes through the setter, so unlike ResetColor nothing is raised when the pattern
            // already equals its default.
            Pattern = _defaultPattern;
        }

        /// <summary>
        /// Gets the line thickness, in twips.
        /// </summary>
        [C1Description("ChartLineStyle.Thickness", "The line thickness, in twips.")]
        [DefaultValue(DefaultThickness)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double Thickness
        {
            get { return _thickness; }
            set
            {
                if (_thickness == value)
                {
                    return;
                }
                _thickness = value;
                OnPropertyChanged(TagThickness);
            }
        }

        /// <summary>
        /// Gets the line join style.
        /// </summary>
        [C1Description("ChartLineStyle.LineJoin", "The line join style.")]
        [DefaultValue(DefaultLineJoin)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartLineJoin LineJoin
        {
            get { return _lineJoin; }
            set
            {
                if (_lineJoin == value)
                {
                    return;
                }
                _lineJoin = value;
                OnPropertyChanged(TagLineJoin);
            }
        }

        /// <summary>
        /// Gets the miter limit of line joins.
        /// </summary>
        [C1Description("ChartLineStyle.MiterLimit", "The miter limit of line joins.")]
        [DefaultValue(DefaultMiterLimit)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public float MiterLimit
        {
            get { return _miterLimit; }
            set
            {
                if (_miterLimit == value)
                {
                    return;
                }
                _miterLimit = value;
                OnPropertyChanged(TagMiterLimit);
            }
        }

        internal override bool IsDefault
        {
            get
            {
                // Colour and pattern are compared with the instance defaults; thickness, join and
                // miter limit are compared with the constants.
                return base.IsDefault
                    && !ShouldSerializeColor()
                    && _pattern == _defaultPattern
                    && _thickness == DefaultThickness
                    && _lineJoin == DefaultLineJoin
                    && _miterLimit == DefaultMiterLimit;
            }
        }

        /// <summary>
        /// Assigns this object from the source.
        /// </summary>
        /// <param name="source">Source object.</param>
        public override void AssignFrom(ChartObject source)
        {
            // Current values are copied but _defaultColor and _defaultPattern are not. If the
            // source holds its default Blue and this object's default is Red, this object ends
            // with Blue and ShouldSerializeColor becomes true.
            base.AssignFrom(source);
            ChartLineStyle src = source as ChartLineStyle;
            if (src == null)
            {
                return;
            }
            _color = src._color;
            _pattern = src._pattern;
            _thickness = src._thickness;
            _lineJoin = src._lineJoin;
            _miterLimit = src._miterLimit;
        }

        #endregion

        #region ** serialization

        /// <summary>
        /// Needed for internal serialization, shouldn't be used elsewhere
        /// </summary>
        internal class LineStylePropsTable<T> : C1PropsTable<T> where T : ChartLineStyle
        {
            public LineStylePropsTable()
            {
                RegisterProp(
                    ChartLineStyle.TagColor,
                    (w, o) =>
                    {
                        // A colour equal to the instance default is not written; on read, a
                        // missing Color tag leaves _color as the instance already had it.
                        if (o.ShouldSerializeColor())
                        {
                            w.WriteColor(ChartLineStyle.TagColor, o._color);
                        }
                    },
                    (r, o) => o._color = r.ReadColor());
                RegisterProp(
                    ChartLineStyle.TagPattern,
                    (w, o) =>
                    {
                        if (o.ShouldSerializePattern())
                        {
                            // No default argument is passed because the default pattern differs
                            // per instance; the ShouldSerializePattern check takes its place.
                            w.WriteEnum(ChartLineStyle.TagPattern, o._pattern);
                        }
                    },
                    (r, o) => o._pattern = r.ReadEnum<ChartLinePattern>());
                // Thickness, line join and miter limit pass their fixed defaults to the writer
                // alongside the value.
                RegisterProp(
                    ChartLineStyle.TagThickness,
                    (w, o) => w.WriteDouble(ChartLineStyle.TagThickness, o._thickness, ChartLineStyle.DefaultThickness),
                    (r, o) => o._thickness = r.ReadDouble());
                RegisterProp(
                    ChartLineStyle.TagLineJoin,
                    (w, o) => w.WriteEnum(ChartLineStyle.TagLineJoin, o._lineJoin, ChartLineStyle.DefaultLineJoin),
                    (r, o) => o._lineJoin = r.ReadEnum<ChartLineJoin>());
                RegisterProp(
                    ChartLineStyle.TagMiterLimit,
                    (w, o) => w.WriteFloat(ChartLineStyle.TagMiterLimit, o._miterLimit, ChartLineStyle.DefaultMiterLimit),
                    (r, o) => o._miterLimit = r.ReadFloat());
            }
        }
        #endregion
    }
}
