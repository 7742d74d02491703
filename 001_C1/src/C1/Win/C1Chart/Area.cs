using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

#pragma warning disable 1591

namespace C1.Win.C1Chart
{
    /// <summary>
    /// Represents a ChartArea within a Chart.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    public class Area
    {
        /// <summary>
        /// The area and all its lazily created wrappers share this core, and every read and write
        /// goes through it.
        /// </summary>
        internal ChartAreaCore core;

        private PlotArea _plotArea = null;
        private Axis _dataX = null;
        private Axis _dataY = null;
        private Axis _dataY2 = null;
        private Style _style = null;
        private Margin _margin = null;

        internal Area(ChartAreaCore bkca)
        {
            core = bkca;
        }
        internal ChartAreaCore Core
        {
            get { return core; }
        }
        internal static Area FromCore(ChartAreaCore baseObj)
        {
            if (baseObj == null) return null;
            return new Area(baseObj);
        }

        /// <summary>
        /// Gets the PlotArea object
        /// </summary>
        [LocalizedDescription("Gets the PlotArea object")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [ChartProperty(false)]
        public PlotArea PlotArea
        {
            get
            {
                // The wrapper is created on first access and cached, so repeated reads return the
                // same PlotArea instance.
                if (_plotArea == null)
                    _plotArea = PlotArea.FromCore(core.PlotArea);
                return _plotArea;
            }
        }
        /// <summary>
        /// Gets the X axis
        /// </summary>
        [LocalizedDescription("Gets the X axis")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [ChartProperty(false)]
        public Axis AxisX
        {
            get
            {
                // The axis wrappers are cached the same way, one instance per axis for the life of
                // this Area.
                if(_dataX == null)
                   _dataX = Axis.FromBaseObj(core.AxisX);
                return _dataX;
            }
        }
        /// <summary>
        /// Gets the Y axis
        /// </summary>
        [LocalizedDescription("Gets the Y axis")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [ChartProperty(false)]
        public Axis AxisY
        {
            get
            {
                if(_dataY == null)
                   _dataY = Axis.FromBaseObj(core.AxisY);
                return _dataY;
            }
        }
        /// <summary>
        /// Gets the Y2 axis
        /// </summary>
        [LocalizedDescription("Gets the Y2 axis")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [ChartProperty(false)]
        public Axis AxisY2
        {
            get
            {
                if(_dataY2 == null)
                    _dataY2 = Axis.FromBaseObj(core.AxisY2);
                return _dataY2;
            }
        }
        /// <summary>
        /// Gets the axes collection. This collection contains the X, Y and Y2 axes
        /// </summary>
        [LocalizedDescription("Gets the axes collection. This collection contains the X, Y and Y2 axes")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [Editor(typeof(AxesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public AxesCollection Axes
        {
            get
            {
                return core.Axes;
            }
        }

        #region Public properties

        /// <summary>
        /// Gets or sets the location of the ChartArea in chart control client coordinates.  Modifying this value will change <see cref="LocationDefault"/>.
        /// </summary>
        [LocalizedDescription("Gets or sets the location of the ChartArea in chart control client coordinates.  Modifying this value will change LocationDefault.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Point Location
        {
            get
            {
                int iX = core.LocationDefault.X;
                int iY = core.LocationDefault.Y;
                // -1 in a coordinate means that coordinate is positioned automatically. When only
                // one is -1, it falls back to the laid-out location. For example, LocationDefault
                // (-1, 20) with a laid-out location of (5, 7) gives (5, 20). When both are -1, the
                // laid-out location is returned unchanged.
                if(!(iX == -1 && iY == -1))
                {
                    if(iX == -1)iX = core.Location.X;
                    if(iY == -1)iY = core.Location.Y;
                    return new Point(iX,iY);
                }
                else
                    return core.Location;
            }
            set {core.Location = value;}
        }
        
        /// <summary>
        /// Gets or sets the size of the ChartArea in chart control client coordinates.  Modifying this value will change <see cref="SizeDefault"/>.
        /// </summary>
        [LocalizedDescription("Gets or sets the size of the ChartArea in chart control client coordinates.  Modifying this value will change SizeDefault.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Size Size
        {
            get {
                int sW = core.SizeDefault.Width;
                int sH = core.SizeDefault.Height;
                // Same rule as Location. For example, SizeDefault (300, -1) with a laid-out size
                // of (250, 180) gives (300, 180).
                if(!(sW == -1 && sH == -1))
                {
                    if(sW == -1)sW = core.Size.Width;
                    if(sH == -1)sH = core.Size.Height;
                    return new Size(sW,sH);
                }
                else
                    return core.Size;
            }
            set {core.Size = value;}
        }

        /// <summary>
        /// Gets or sets the margins of the ChartArea
        /// </summary>
        [LocalizedDescription("Gets or sets the margins of the ChartArea")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Margin Margins
        {
            get
            {
                // The Margin wrapper is cached, so edits made through it go straight to the core
                // padding.
                if (_margin == null)
                    _margin = Margin.FromCore(((baseChartRect)core).PaddingValue);
                return _margin;
            }
            // Assigning copies the values into the existing padding and does not replace the
            // cached wrapper. A null value fails when its core is read.
            set
            {
                ((baseChartRect)core).PaddingValue.CopyFrom(value._bkm);
            }
        }
        
        /// <summary>
        /// Determines if the <see cref="Margins"/> property should be serialized.
        /// This property is not browsable.
        /// </summary>
        public bool ShouldSerializeMargins()
        {
            // Margins are written to generated code only when they are set explicitly, not when
            // they are calculated automatically.
            return !((baseChartRect)core).PaddingValue.IsUnset;
        }

        /// <summary>
        /// Gets or sets the default location of the ChartArea.  Negative values will allow autopositioning.
        /// </summary>
        [LocalizedDescription("Gets or sets the default location of the ChartArea.  Negative values will allow autopositioning.")]
        [ChartProperty(false)]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Point LocationDefault
        {
            get {return core.LocationDefault;}
            set {core.LocationDefault = value;}
        }

        /// <summary>
        /// Determines if the <see cref="LocationDefault"/> property should be serialized.
        /// </summary>
        public bool ShouldSerializeLocationDefault()
        {
            // -1,-1 is the default that means automatic positioning, so only other values are
            // serialized.
            return (core.LocationDefault.X != -1 || core.LocationDefault.Y != -1);
        }

        /// <summary>
        /// Resets the LocationDefault property to its default value.
        /// </summary>
        public void ResetLocationDefault()
        {
            core.LocationDefault = new Point(-1,-1);
        }
        /// <summary>
        /// Gets or sets the default size of the ChartArea.  Negative values will allow autopositioning.
        /// </summary>
        [LocalizedDescription("Gets or sets the default size of the ChartArea.  Negative values will allow autopositioning.")]
        [ChartProperty(false)]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Size SizeDefault
        {
            get {return core.SizeDefault;}
            set {core.SizeDefault = value;}
        }

        /// <summary>
        /// Determines if the <see cref="SizeDefault"/> property should be serialized.
        /// </summary>
        public bool ShouldSerializeSizeDefault()
        {
            // Same convention as LocationDefault, where -1,-1 means automatic sizing.
            return (core.SizeDefault.Width != -1 || core.SizeDefault.Height != -1);
        }

        /// <summary>
        /// Resets the SizeDefault property to its default value.
        /// </summary>
        public void ResetSizeDefault()
        {
            core.SizeDefault = new Size(-1,-1);
        }

        /// <summary>
        /// Gets the ChartArea style. Inherits from the C1Chart style
        /// </summary>
        [LocalizedDescription("Gets the ChartArea style. Inherits from the C1Chart style")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Style Style
        {
            get
            {
                if (_style == null)
                    _style = Style.FromBaseStyle(((baseChartRect)core).ChartStyle);
                return _style;
            }
        }
        
        /// <summary>
        /// Determines if the <see cref="Style"/> property should be serialized.
        /// This property is not browsable.
        /// </summary>
        public bool ShouldSerializeStyle()
        {
            // The style is serialized only when its property bag holds explicit settings.
            return ((baseChartRect)core).ChartStyle._IsPropertyBag();
        }

        /// <summary>
        /// Resets the Style property to its default value.
        /// </summary>
        public void ResetStyle()
        {
            ((baseChartRect)core).ChartStyle._ResetDefaultStyle();
        }
        /// <summary>
        /// Gets or sets the ChartArea visibility
        /// </summary>
        [LocalizedDescription("Gets or sets the ChartArea visibility")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [System.Xml.Serialization.XmlAttribute()]
        [DefaultValue(true)]
        public bool Visible
        {
            get { return core.Visible; }
            set
            {
                // Work is done only when the visibility actually changes.
                if(core.Visible != value)
                {
                    // Chart labels are forced to lay out again before the area is shown or hidden,
                    // because their placement depends on the area.
                    if(core.Chart != null && core.Chart.ChartLabels != null)
                        core.Chart.ChartLabels.InvalidateArrangement();
                    core.Visible = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets whether the X and Y axes are inverted (swapped)
        /// </summary>
        [LocalizedDescription("Gets or sets whether the X and Y axes are inverted (swapped)")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [System.Xml.Serialization.XmlAttribute()]
        [DefaultValue(false)]
        public bool Inverted
        {
            get { return core.IsInverted; }
            set { core.IsInverted = value; }
        }
        #endregion
    }
}
#pragma warning restore 1591
