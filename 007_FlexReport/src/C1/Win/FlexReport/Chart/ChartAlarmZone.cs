/*
 * Holds the settings of one chart alarm zone: four extents, a group index, minimum sizes, a name,
 * a hatch pattern, a shape, visibility, and back and fore colors kept in a private ChartStyle.
 * Each public setter ignores a value equal to the current one and otherwise stores it and raises
 * OnPropertyChanged with the matching propDES name. The colors resolve through _style, whose base
 * style comes from the owning collection's Owner once ParentCollection is set. Saving and loading
 * go through one static AlarmZonePropsTable keyed by the same propDES names. Its readers assign
 * fields directly, bypassing the setters.
 */
using C1.Win.Interop;
using C1.Win.Document.Serialization;
using System;
using System.Drawing;
using System.ComponentModel;
using C1.Win.FlexReport.Design;

namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Represents an alarm zone in a chart.
    /// </summary>
    public class ChartAlarmZone : ChartObject
    {
        #region Constants

        /// <summary>
        /// These names serve both as the property names passed to OnPropertyChanged and as the keys
        /// registered in AlarmZonePropsTable. Renaming one changes the key that is written and
        /// looked up when a zone is saved or loaded.
        /// </summary>
        private const string propDESBackColor = "BackColor";
        private const string propDESForeColor = "ForeColor";
        private const string propDESFarExtent = "FarExtent";
        private const string propDESNearExtent = "NearExtent";
        private const string propDESUpperExtent = "UpperExtent";
        private const string propDESLowerExtent = "LowerExtent";
        private const string propDESGroupIndex = "GroupIndex";
        private const string propDESMinHeight = "MinHeight";
        private const string propDESMinWidth = "MinWidth";
        private const string propDESName = "Name";
        private const string propDESPatternStyle = "PatternStyle";
        private const string propDESPatternVisible = "PatternVisible";
        private const string propDESShape = "Shape";
        private const string propDESVisible = "Visible";
        /// <summary>
        /// The defaults are used in three places that must agree: the DefaultValue attributes, the
        /// IsDefault comparison, and the default arguments passed to the serialization writers.
        /// </summary>
        private const double _DEFFarExtent = 0.0;
        private const double _DEFNearExtent = 0.0;
        private const double _DEFUpperExtent = 0.0;
        private const double _DEFLowerExtent = 0.0;
        private const int _DEFGroupIndex = 0;
        private const double _DEFMinHeight = 0.0;
        private const double _DEFMinWidth = 0.0;
        private const string _DEFName = "";
        private const ChartHatchStyle _DEFPatternStyle = ChartHatchStyle.BackwardDiagonal;
        private const bool _DEFPatternVisible = false;
        private const ChartAlarmZoneShape _DEFShape = ChartAlarmZoneShape.Rectangle;
        private const bool _DEFVisible = false;
        #endregion Constants

        #region Private Fields

        /// <summary>
        /// Only _name and _patternStyle get an explicit initializer. The other fields start at
        /// their type's zero value: 0, 0.0, false, or the enum's zero member.
        /// </summary>
        private double _farExtent;
        private double _nearExtent;
        private double _upperExtent;
        private double _lowerExtent;
        private int _groupIndex;
        private double _minHeight;
        private double _minWidth;
        private string _name = _DEFName;
        private ChartHatchStyle _patternStyle = _DEFPatternStyle;
        private bool _patternVisible;
        private ChartAlarmZoneShape _shape;
        private bool _visible;
        /// <summary>
        /// Set only through ParentCollection. A null value means the zone belongs to no collection,
        /// so CheckUniqueNames accepts any name.
        /// </summary>
        private ChartAlarmZonesCollection _myCollection;
        /// <summary>
        /// Holds BackColor and ForeColor for the zone. Its base style is linked to the collection
        /// owner's style in ParentCollection.
        /// </summary>
        readonly ChartStyle _style = new ChartStyle();

        #endregion Private Fields

        #region Overrides

        /// <summary>
        /// True only when the base object, the style and every field equal their _DEF constants.
        /// The doubles are compared exactly, so an extent of 1e-300 already makes the zone
        /// non-default.
        /// </summary>
        internal override bool IsDefault
        {
            get
            {
                return base.IsDefault && _style.IsDefault && _farExtent == _DEFFarExtent
                    && _nearExtent == _DEFNearExtent && _upperExtent == _DEFUpperExtent
                        && _lowerExtent == _DEFLowerExtent && _groupIndex == _DEFGroupIndex
                            && _minHeight == _DEFMinHeight && _minWidth == _DEFMinWidth && _name == _DEFName
                                && _patternStyle == _DEFPatternStyle && _patternVisible == _DEFPatternVisible
                                    && _shape == _DEFShape && _visible == _DEFVisible;
            }
        }

        /// <summary>
        /// Assigns the contents of one <see cref="ChartObject"/> into another.
        /// </summary>
        /// <param name="source">Object to use as a source.</param>
        public override void AssignFrom(ChartObject source)
        {
            // The base part is always copied first. When source is some other ChartObject, only
            // that base part is taken over.
            base.AssignFrom(source);
            ChartAlarmZone other = source as ChartAlarmZone;
            if (other == null) return;
            // Copies style values into this zone's own _style object rather than sharing other's
            // instance. The _myCollection link is not copied either, so the target keeps its own
            // parent and base style.
            _style.AssignFrom(other._style);
            _farExtent = other._farExtent;
            _nearExtent = other._nearExtent;
            _upperExtent = other._upperExtent;
            _lowerExtent = other._lowerExtent;
            _groupIndex = other._groupIndex;
            _minHeight = other._minHeight;
            _minWidth = other._minWidth;
            _name = other._name;
            _patternStyle = other._patternStyle;
            _patternVisible = other._patternVisible;
            _shape = other._shape;
            _visible = other._visible;
        }
        #endregion Overrides

        #region Public Properties

        #region Style
        /// <summary>
        /// Gets or sets the background color of the ChartAlarmZone.
        /// </summary>
        [C1Description("ChartAlarmZone.BackColor", "The background color of the ChartAlarmZone.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color BackColor
        {
            // Reads through _style, so with no color set locally the result depends on the base
            // style attached in ParentCollection.
            get { return _style.BackColor; }
            set
            {
                // The equality shortcut applies only when the style reports BackColor as worth
                // serializing. Otherwise the assignment always runs and raises a change, even if
                // value equals the color currently returned.
                if (_style.ShouldSerializeBackColor() && C1Colors.AreColorsEqual(_style.BackColor, value))
                    return;
                _style.BackColor = value;
                OnPropertyChanged(propDESBackColor);
            }
        }

        /// <summary>
        /// Indicates whether the <see cref="BackColor"/> should be serialized.
        /// </summary>
        /// <returns>True if the <see cref="BackColor"/> should be serialized, False otherwise.</returns>
        public bool ShouldSerializeBackColor()
        {
            // The answer comes entirely from _style. This same check decides, in the props table,
            // whether BackColor is written at all.
            return _style.ShouldSerializeBackColor();
        }
        /// <summary>
        /// Resets the <see cref="BackColor"/> to its default value.
        /// </summary>
        public void ResetBackColor()
        {
            // Raises the change notification even if the color was already at its default.
            _style.ResetBackColor();
            OnPropertyChanged(propDESBackColor);
        }

        /// <summary>
        /// Gets or sets the foreground color of the Chart2DAlarmZone.
        /// </summary>
        [C1Description("ChartAlarmZone.ForeColor", "The foreground color of the Chart2DAlarmZone.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Color ForeColor
        {
            get { return _style.ForeColor; }
            set
            {
                // Same rule as BackColor: the equality shortcut is used only when _style reports
                // ForeColor as worth serializing.
                if (_style.ShouldSerializeForeColor() && C1Colors.AreColorsEqual(_style.ForeColor, value))
                    return;
                _style.ForeColor = value;
                OnPropertyChanged(propDESForeColor);
            }
        }

        /// <summary>
        /// Indicates whether the <see cref="ForeColor"/> should be serialized.
        /// </summary>
        /// <returns>True if the <see cref="ForeColor"/> should be serialized, False otherwise.</returns>
        public bool ShouldSerializeForeColor()
        {
            return _style.ShouldSerializeForeColor();
        }
        /// <summary>
        /// Resets the <see cref="ForeColor"/> to its default value.
        /// </summary>
        public void ResetForeColor()
        {
            // Like ResetBackColor, this always notifies, whatever the previous state.
            _style.ResetForeColor();
            OnPropertyChanged(propDESForeColor);
        }
        #endregion Style

        /// <summary>
        /// Gets or sets the far extent of the ChartAlarmZone in X-axis data coordinates.
        /// </summary>
        [C1Description("ChartAlarmZone.FarExtent", "The far extent of the ChartAlarmZone in X-axis data coordinates.")]
        [DefaultValue(_DEFFarExtent)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double FarExtent
        {


            get { return _farExtent; }
            set
            {


                // The comparison is exact. Assigning NaN therefore stores it and raises a change
                // every time, since NaN never equals itself.
                if (_farExtent == value) return;
                _farExtent = value;
                OnPropertyChanged(propDESFarExtent);
            }
        }

        /// <summary>
        /// Gets or sets the near extent of the ChartAlarmZone in X-axis data coordinates.
        /// </summary>
        [C1Description("ChartAlarmZone.NearExtent", "The near extent of the ChartAlarmZone in X-axis data coordinates.")]
        [DefaultValue(_DEFNearExtent)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double NearExtent
        {


            get { return _nearExtent; }
            set
            {


                // Nothing constrains NearExtent relative to FarExtent. Either order is stored as
                // given.
                if (_nearExtent == value) return;
                _nearExtent = value;
                OnPropertyChanged(propDESNearExtent);
            }
        }

        /// <summary>
        /// Gets or sets the upper extent of the ChartAlarmZone in Y-axis data coordinates.
        /// </summary>
        [C1Description("ChartAlarmZone.UpperExtent", "The upper extent of the ChartAlarmZone in Y-axis data coordinates.")]
        [DefaultValue(_DEFUpperExtent)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double UpperExtent
        {


            get { return _upperExtent; }
            set
            {


                // Like the X extents, UpperExtent and LowerExtent are stored independently, with
                // no check that upper exceeds lower.
                if (_upperExtent == value) return;
                _upperExtent = value;
                OnPropertyChanged(propDESUpperExtent);
            }
        }

        /// <summary>
        /// Gets or sets the lower extent of the ChartAlarmZone in Y-axis data coordinates.
        /// </summary>
        [C1Description("ChartAlarmZone.LowerExtent", "The lower extent of the ChartAlarmZone in Y-axis data coordinates.")]
        [DefaultValue(_DEFLowerExtent)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double LowerExtent
        {


            get { return _lowerExtent; }
            set
            {


                if (_lowerExtent == value) return;
                _lowerExtent = value;
                OnPropertyChanged(propDESLowerExtent);
            }
        }


        /// <summary>
        /// Gets or sets the index of the data group of the ChartAlarmZone.
        /// </summary>
        [C1Description("ChartAlarmZone.GroupIndex", "The index of the data group of the ChartAlarmZone.")]
        [DefaultValue(_DEFGroupIndex)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public int GroupIndex
        {


            get { return _groupIndex; }
            set
            {


                // Any int is accepted here, including negative values. No range check is made
                // against the chart's data groups.
                if (_groupIndex == value) return;
                _groupIndex = value;
                OnPropertyChanged(propDESGroupIndex);
            }
        }

        /// <summary>
        /// Gets or sets the ChartAlarmZone minimum height, in twips.
        /// </summary>
        [C1Description("ChartAlarmZone.MinHeight", "The ChartAlarmZone minimum height, in twips.")]
        [DefaultValue(_DEFMinHeight)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double MinHeight
        {


            get { return _minHeight; }
            set
            {


                // The value is stored as a raw double. The PageUnitConverter on the property only
                // affects how the designer shows and parses it.
                if (_minHeight == value) return;
                _minHeight = value;
                OnPropertyChanged(propDESMinHeight);
            }
        }

        /// <summary>
        /// Gets or sets the ChartAlarmZone minimum width, in twips.
        /// </summary>
        [C1Description("ChartAlarmZone.MinWidth", "Gets or sets the ChartAlarmZone minimum width, in twips.")]
        [DefaultValue(_DEFMinWidth)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double MinWidth
        {


            get { return _minWidth; }
            set
            {


                // Same pattern as MinHeight: an exact compare, then store and notify.
                if (_minWidth == value) return;
                _minWidth = value;
                OnPropertyChanged(propDESMinWidth);
            }
        }

        /// <summary>
        /// Gets or sets the name of the ChartAlarmZone.
        /// </summary>
        [C1Description("ChartAlarmZone.Name", "The name of the ChartAlarmZone.")]
        [DefaultValue(_DEFName)]
        public string Name
        {
            get { return _name; }
            set
            {
                // Returning early on an unchanged name matters. Without it, CheckUniqueNames would
                // find this zone's own entry and reject the zone's current name. A different
                // duplicate name throws ArgumentException before anything is stored.
                if (_name == value) return;
                //check names
                if (!CheckUniqueNames(value))
                    throw new ArgumentException(Strings.ChartFieldExceptionAlarmZonesUniqueName);
                _name = value;
            }
        }

        /// <summary>
        /// Returns false as soon as any zone in the parent collection already has the name. With
        /// zones "A" and "B", renaming B to "A" fails.
        /// </summary>
        private bool CheckUniqueNames(string name)
        {
            if (_myCollection != null)
            {
                foreach (ChartAlarmZone alarmZone in _myCollection)
                {
                    // string.Equals on two strings is an ordinal, case-sensitive comparison.
                    // Renaming B to "a" therefore passes. Null names also compare without
                    // throwing.
                    if (string.Equals(alarmZone.Name, name))
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Gets or sets the pattern style to be used if <see cref="PatternVisible"/> is True.
        /// </summary>
        [C1Description("ChartAlarmZone.PatternStyle", "The pattern style to be used if PatternVisible is true.")]
        [DefaultValue(_DEFPatternStyle)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartHatchStyle PatternStyle
        {


            get { return _patternStyle; }
            set
            {


                // Storing a pattern style works even while PatternVisible is false. The style is
                // kept and still triggers a change.
                if (_patternStyle == value) return;
                _patternStyle = value;
                OnPropertyChanged(propDESPatternStyle);
            }
        }

        /// <summary>
        /// Indicates whether the specified <see cref="PatternStyle"/> should be used to brush the background of the ChartAlarmZone.
        /// </summary>
        [C1Description("ChartAlarmZone.PatternVisible", "Indicates whether the specified PatternStyle should be used to brush the background of the ChartAlarmZone.")]
        [DefaultValue(_DEFPatternVisible)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public bool PatternVisible
        {


            get { return _patternVisible; }
            set
            {


                // Toggling this does not touch PatternStyle. The two are saved and loaded as
                // separate keys.
                if (_patternVisible == value) return;
                _patternVisible = value;
                OnPropertyChanged(propDESPatternVisible);
            }
        }

        /// <summary>
        /// Gets or sets the shape of the ChartAlarmZone.
        /// </summary>
        [C1Description("ChartAlarmZone.Shape", "The shape of the ChartAlarmZone.")]
        [DefaultValue(_DEFShape)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartAlarmZoneShape Shape
        {


            get { return _shape; }
            set
            {


                // Enum values are compared and stored without checking that they are defined
                // members of ChartAlarmZoneShape.
                if (_shape == value) return;
                _shape = value;
                OnPropertyChanged(propDESShape);
            }
        }

        /// <summary>
        /// Gets or sets the visibility of the ChartAlarmZone.
        /// </summary>
        [C1Description("ChartAlarmZone.Visible", "The visibility of the ChartAlarmZone.")]
        [DefaultValue(_DEFVisible)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public bool Visible
        {


            get { return _visible; }
            set
            {


                // Because _DEFVisible is false, a new zone starts hidden until Visible is set.
                if (_visible == value) return;
                _visible = value;
                OnPropertyChanged(propDESVisible);
            }
        }

        #endregion Public Properties

        #region Internal Properties

        /// <summary>
        /// The collection side is expected to assign this when a zone is added or removed. The
        /// setter also re-links _style, so the colors resolve against the new owner's style.
        /// </summary>
        internal ChartAlarmZonesCollection ParentCollection
        {
            get { return _myCollection; }
            set
            {
                _myCollection = value;
                // Setting null detaches the base style. Otherwise the owner's Style becomes the
                // fallback for colors not set on the zone.
                _style.SetBaseStyle(_myCollection == null ? null : _myCollection.Owner.Style);
            }
        }

        #endregion Internal Properties

        #region Serialization

        /// <summary>
        /// Every instance returns the same static table. The table describes the class, not any one
        /// object.
        /// </summary>
        internal override IC1PropsTable GetPropsTable()
        {
            return propsTable;
        }

        /// <summary>
        /// Built once per type, when the class is initialized, and shared by all zones.
        /// </summary>
        private static readonly AlarmZonePropsTable propsTable = new AlarmZonePropsTable();
        /// <summary>
        /// Each RegisterProp pairs a key with a writer (w, o) and a reader (r, o). Readers assign
        /// fields or _style directly. Loading therefore raises no OnPropertyChanged and skips the
        /// unique-name check in Name.
        /// </summary>
        internal class AlarmZonePropsTable : C1PropsTable<ChartAlarmZone>
        {
            public AlarmZonePropsTable()
            {
                // A color is written only when ShouldSerializeBackColor is true, so inherited
                // colors are not saved. The reader sets _style.BackColor directly.
                RegisterProp(propDESBackColor,
                    (w, o) => { if (o.ShouldSerializeBackColor()) w.WriteColor(propDESBackColor, o.BackColor); },
                        (r, o) => { o._style.BackColor = r.ReadColor(); });
                RegisterProp(propDESForeColor,
                    (w, o) => { if (o.ShouldSerializeForeColor()) w.WriteColor(propDESForeColor, o.ForeColor); },
                        (r, o) => { o._style.ForeColor = r.ReadColor(); });
                // Each numeric writer receives the field together with its _DEF constant, the same
                // value IsDefault compares against.
                RegisterProp(propDESFarExtent,
                    (w, o) => w.WriteDouble(propDESFarExtent, o._farExtent, _DEFFarExtent),
                        (r, o) => o._farExtent = r.ReadDouble());
                RegisterProp(propDESNearExtent,
                    (w, o) => w.WriteDouble(propDESNearExtent, o._nearExtent, _DEFNearExtent),
                        (r, o) => o._nearExtent = r.ReadDouble());
                RegisterProp(propDESUpperExtent,
                    (w, o) => w.WriteDouble(propDESUpperExtent, o._upperExtent, _DEFUpperExtent),
                        (r, o) => o._upperExtent = r.ReadDouble());
                RegisterProp(propDESLowerExtent,
                    (w, o) => w.WriteDouble(propDESLowerExtent, o._lowerExtent, _DEFLowerExtent),
                        (r, o) => o._lowerExtent = r.ReadDouble());
                RegisterProp(propDESMinHeight,
                    (w, o) => w.WriteDouble(propDESMinHeight, o._minHeight, _DEFMinHeight),
                        (r, o) => o._minHeight = r.ReadDouble());
                RegisterProp(propDESMinWidth,
                    (w, o) => w.WriteDouble(propDESMinWidth, o._minWidth, _DEFMinWidth),
                        (r, o) => o._minWidth = r.ReadDouble());
                RegisterProp(propDESGroupIndex,
                    (w, o) => w.WriteInt(propDESGroupIndex, o._groupIndex, _DEFGroupIndex),
                        (r, o) => o._groupIndex = r.ReadInt());
                // The stored name is restored as read. Two zones loaded with the same name are not
                // rejected here, unlike assignments through Name.
                RegisterProp(propDESName,
                    (w, o) => w.WriteString(propDESName, o._name, _DEFName),
                        (r, o) => o._name = r.ReadString());
                RegisterProp(propDESVisible,
                    (w, o) => w.WriteBool(propDESVisible, o._visible, _DEFVisible),
                        (r, o) => o._visible = r.ReadBool());
                RegisterProp(propDESPatternVisible,
                    (w, o) => w.WriteBool(propDESPatternVisible, o._patternVisible, _DEFPatternVisible),
                        (r, o) => o._patternVisible = r.ReadBool());
                // Enums are written with their _DEF constant and read back through the generic
                // ReadEnum with the matching enum type.
                RegisterProp(propDESPatternStyle,
                    (w, o) => w.WriteEnum(propDESPatternStyle, o._patternStyle, _DEFPatternStyle),
                        (r, o) => o._patternStyle = r.ReadEnum<ChartHatchStyle>());
                RegisterProp(propDESShape,
                    (w, o) => w.WriteEnum(propDESShape, o._shape, _DEFShape),
                        (r, o) => o._shape = r.ReadEnum<ChartAlarmZoneShape>());
            }
        }

        #endregion Serialization
    }
}
