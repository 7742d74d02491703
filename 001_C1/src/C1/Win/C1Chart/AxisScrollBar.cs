/*
 * Implements a scroll bar that is drawn inside a chart control and pans and zooms one axis. Two
 * relative numbers drive it: Value, the thumb position from 0 to 1, and Scale, the visible
 * fraction of the Min..Max span. ApplyRange turns them into an axis range, and SyncWithTransform
 * derives them back from a range. LayoutParts splits the bar rectangle into button and track
 * rectangles, and Paint then places the thumb inside the track; HitTest and the rectangle map read
 * those rectangles, so they only give results after layout and painting have run. Mouse, repeat
 * timer and the public Scroll method send their changes through PerformScroll, which may raise
 * AxisScroll and let listeners alter the result, and then through the clamping Value setter; arrow
 * keys go straight to Value.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
    /// <summary>
    /// Represents custom scroll bar for <see cref="C1.Win.C1Chart.C1Chart"/>.
    /// </summary>
    [TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
    public class AxisScrollBar : IRectangleMapProvider
    {
        /// <summary>
        /// Imported from gdi32 so InitDpi can read the screen's logical DPI through a device
        /// context; InitDpi catches any failure of the call.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint = "GetDeviceCaps")]
        private static extern int GetDeviceCaps(IntPtr hdc, int nIndex);

        /// <summary>
        /// Creates a bar with every field at its initializer; _chart and _axis stay null until the
        /// internal Parent and Axis setters run, and IsScrollActive falls back to _visible alone
        /// while _axis is null.
        /// </summary>
        internal AxisScrollBar()
        {
        }

        /// <summary>
        /// Hides the bar and detaches its input handlers without calling NotifyChanges, so the
        /// chart is neither marked for relayout nor invalidated; the early return skips the work
        /// when the bar is already hidden.
        /// </summary>
        internal void ResetVisible()
        {
            if (!_visible)
                return;
            _visible = false;
            UpdateHandlers();
        }

        #region Interfaces
        /// <summary>
        /// Reports four map entries, indices 0 to 3; GetRect also answers index -1 with the whole
        /// bar, which lies outside this count.
        /// </summary>
        int IRectangleMapProvider.RectCount
        {
            get { return 4; }
        }

        /// <summary>
        /// Indices 0 and 1 are the decrease and increase arrows, 2 and 3 the two pieces of track on
        /// either side of the thumb, and -1 the whole bar. The track pieces are cut from the track
        /// _r2 and the thumb _r3 that Paint last placed, so they stay empty until both exist.
        /// </summary>
        Rectangle IRectangleMapProvider.GetRect(int i)
        {
            switch (i)
            {
                case -1: return _r;
                case 0: return _arw1;
                case 1: return _arw2;
                case 2:
                    if (!_r2.IsEmpty && !_r3.IsEmpty)
                    {
                        // Vertically, index 2 runs from the thumb's bottom edge down to the track
                        // bottom; horizontally, from the track's left edge to the thumb's left
                        // edge. A horizontal track at X 30..285 with the thumb at X 100..140 gives
                        // X 30, width 70.
                        if (IsVertical)
                            return new Rectangle(_r3.Left, _r3.Bottom, _r3.Width, _r2.Bottom - _r3.Bottom);
                        else
                            return new Rectangle(_r2.Left, _r3.Y, _r3.Left - _r2.Left, _r3.Height);
                    }
                    break;
                case 3:
                    if (!_r2.IsEmpty && !_r3.IsEmpty)
                    {
                        // Index 3 is the opposite strip: track top down to thumb top when
                        // vertical, thumb right edge to track right edge when horizontal.
                        if (IsVertical)
                            return new Rectangle(_r3.Left, _r2.Top, _r3.Width, _r3.Top - _r2.Top);
                        else
                            return new Rectangle(_r3.Right, _r3.Y, _r2.Right - _r3.Right, _r3.Height);
                    }
                    break;
            }
            // Any other index, or a track piece requested before the track and thumb exist, yields
            // an empty rectangle.
            return Rectangle.Empty;
        }

        /// <summary>
        /// When the axis is reversed, swaps decrease with increase and before-thumb track with
        /// after-thumb track; every other part, and every part on a non-reversed axis, is returned
        /// unchanged. Scroll passes its requests through here before ScrollChart, which applies its
        /// own Reversed sign as well.
        /// </summary>
        private ScrollHitPart FlipVert(ScrollHitPart bp)
        {
            if (_axis.Reversed)
                switch (bp)
                {
                    case ScrollHitPart.DecreaseButton: bp = ScrollHitPart.IncreaseButton; break;
                    case ScrollHitPart.IncreaseButton: bp = ScrollHitPart.DecreaseButton; break;
                    case ScrollHitPart.TrackBeforeThumb: bp = ScrollHitPart.TrackAfterThumb; break;
                    case ScrollHitPart.TrackAfterThumb: bp = ScrollHitPart.TrackBeforeThumb; break;
                    default: return bp;
                }
            return bp;
        }

        /// <summary>
        /// Scrolls the scroll bar.
        /// </summary>
        /// <param name="type">Scroll direction.</param>
        public void Scroll(ScrollEventType type)
        {
            // Maps the standard scroll event kinds onto the paths the mouse uses: small steps go
            // through the arrow logic (one Step), large steps through the track logic (one visible
            // window), and First and Last jump to 0 and 1. Other event kinds are ignored.
            switch (type)
            {
                case ScrollEventType.SmallDecrement:
                    ScrollChart(FlipVert(ScrollHitPart.DecreaseButton));
                    break;
                case ScrollEventType.SmallIncrement:
                    ScrollChart(FlipVert(ScrollHitPart.IncreaseButton));
                    break;
                case ScrollEventType.LargeDecrement:
                    // The true flag tells ScrollChart not to invert the page direction on a
                    // vertical bar, which it does for a mouse click on the track.
                    ScrollChart(FlipVert(ScrollHitPart.TrackBeforeThumb), true);
                    break;
                case ScrollEventType.LargeIncrement:
                    ScrollChart(FlipVert(ScrollHitPart.TrackAfterThumb), true);
                    break;
                case ScrollEventType.First:
                    // Passing -Value as the delta lands exactly on 0; Value 0.3 gives a delta of
                    // -0.3.
                    Value = PerformScroll(-Value, ScrollHitPart.First, true);
                    break;
                case ScrollEventType.Last:
                    // 1 - Value as the delta lands on 1; Value 0.3 gives +0.7.
                    Value = PerformScroll(1 - Value, ScrollHitPart.First, true);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Occurs when the scroll bar is scrolled.
        /// </summary>
        public event AxisScrollEventHandler AxisScroll;

        /// <summary>
        /// Turns a relative delta into the next Value. With no AxisScroll subscriber and no chart
        /// that handles axis scrolls, it returns oldValue + newValue unclamped and leaves clamping
        /// to the Value setter. With listeners, the target is clamped to 0..1, an event kind is
        /// picked from the hit part, and the listeners may replace the result through NewValue.
        /// </summary>
        private double PerformScroll(double newValue, ScrollHitPart buttonClicked, bool allowChange)
        {
            double oldValue = Value;
            if (AxisScroll != null || (_axis != null && _axis.ChartControl != null && _axis.ChartControl.isHandleAxisScroll))
            {
                // A zero delta keeps the value and raises no event.
                if (!double.IsNaN(newValue) && newValue == 0) return oldValue;  // keep the value

                double value = oldValue + (double.IsNaN(newValue) ? 0 : newValue);
                // Clamps the target: Value 0.95 plus a Step of 0.1 gives 1.05, cut to 1.
                if (value > 1) value = 1;
                if (value < 0) value = 0;
                // No event is raised when clamping leaves the value where it was, such as pressing
                // increase at Value 1.
                if (oldValue != value)
                {
                    // EndScroll stands for "no event" here; a hit part not listed below keeps it
                    // and falls through to the unclamped return.
                    ScrollEventType t = ScrollEventType.EndScroll;
                    switch (buttonClicked)
                    {
                        case ScrollHitPart.None:
                            t = ScrollEventType.ThumbPosition;
                            break;
                        case ScrollHitPart.DecreaseButton: t = ScrollEventType.SmallDecrement; break;
                        case ScrollHitPart.IncreaseButton: t = ScrollEventType.SmallIncrement; break;
                        case ScrollHitPart.TrackBeforeThumb: t = ScrollEventType.LargeDecrement; break;
                        case ScrollHitPart.TrackAfterThumb: t = ScrollEventType.LargeIncrement; break;
                        case ScrollHitPart.Thumb: t = ScrollEventType.ThumbTrack; break;
                        case ScrollHitPart.Last: t = ScrollEventType.Last; break;
                        case ScrollHitPart.First: t = ScrollEventType.First; break;
                    }
                    if (t != ScrollEventType.EndScroll)
                    {
                        ScrollOrientation o = IsVertical ? ScrollOrientation.VerticalScroll : ScrollOrientation.HorizontalScroll;
                        // The event arguments are built before the handlers run, and they read
                        // _axis.
                        AxisScrollEventArgs e = new AxisScrollEventArgs(_axis.AxisIdValue, t, oldValue, value, o);
                        // Direct subscribers run first, then the chart's own handler; both get the
                        // same argument object.
                        if (AxisScroll != null)
                            AxisScroll(this, e);
                        if (_axis != null && _axis.ChartControl != null && _axis.ChartControl.isHandleAxisScroll)
                            _axis.ChartControl.OnAxisScroll(e);
                        // For ThumbPosition the computed value is kept whatever the listeners did;
                        // for every other kind the listeners' NewValue wins and is then clamped
                        // again to 0..1.
                        if (t != ScrollEventType.ThumbPosition)
                            value = e.NewValue;
                        if (value > 1) value = 1;
                        if (value < 0) value = 0;
                        return value;
                    }
                }
            }
            // Reached with no listeners, or when clamping left the value unchanged; the sum may
            // lie outside 0..1, for example 1 + 0.1 = 1.1, which the Value setter cuts back to 1.
            return oldValue + newValue;
        }
        #endregion

        #region Properties
        /// <summary>
        /// True only for the Flat appearance, which selects flat button drawing and hover
        /// highlighting.
        /// </summary>
        private bool FlatAppearance
        {
            get { return _appearance == ScrollBarAppearanceEnum.Flat; }
        }

        /// <summary>
        /// The bar takes part in input only when it is visible, the chart object is visible, the
        /// axis is Cartesian and its chart group is not a pie: group 0 for the Y axis, group 1 for
        /// Y2. With no axis attached, visibility alone decides.
        /// </summary>
        internal bool IsScrollActive
        {
            get
            {
                if (_axis != null)
                {
                    if (!_axis.ChartControl.ChartObject.Visible)
                        return false;
                    if (_axis.IsYAxis && _axis.ChartControl.ChartGroups[0].ChartType == Chart2DTypeEnum.Pie)
                        return false;
                    if (_axis.IsY2Axis && _axis.ChartControl.ChartGroups[1].ChartType == Chart2DTypeEnum.Pie)
                        return false;
                    return _visible && _axis.IsCartesian;
                }
                return _visible;
            }
        }

        /// <summary>
        /// Gets or sets whether the scroll bar is visible.
        /// </summary>
        [DefaultValue(false)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the scroll bar visibility.")]
        public bool Visible
        {
            get { return _visible; }
            set
            {
                // A change of visibility attaches or detaches the chart event handlers and asks
                // for relayout; setting the same value does nothing.
                if (_visible != value)
                {
                    _visible = value;
                    UpdateHandlers();
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// Gets or sets the alignment of scroll bar relative to the plot area.
        /// </summary>
        [DefaultValue(System.Drawing.StringAlignment.Far)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the alignment of scroll bar relative to the plot area.")]
        public StringAlignment Alignment
        {    
            get { return _alignment; }
            set
            {
                // Stored and followed by a relayout request; within this class _alignment is
                // otherwise read only by IsDefaultState.
                if (value != _alignment)
                {
                    _alignment = value;
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// Gets or sets buttons of the scroll bar.
        /// </summary>
        [DefaultValue(AxisScrollBarButtonFlags.ScaleAndScrollButtons)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets buttons of the scroll bar.")]
        public AxisScrollBarButtonFlags Buttons 
        {
            get
            {
               return _buttons;
            }
            set
            {
                // A change only requests relayout; the button rectangles are rebuilt the next time
                // LayoutParts runs.
                if (_buttons != value)
                {
                    _buttons = value;
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// Gets or sets the size of the scroll bar.
        /// </summary>
        [DefaultValue(15)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the size of the scroll bar.")]
        public int Size
        {
        
            get { return _sz;}
            set
            {
                if (_sz != value)
                {
                    // Sizes outside 5..100 pixels are silently ignored. An accepted size re-lays
                    // the parts inside the current bar rectangle _r at once and then asks the
                    // chart to relayout.
                    if (value >= 5 && value <= 100)
                    {
                        _sz = value;
                        LayoutParts(_r);
                        NotifyChanges();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the appearance of the scroll bar.
        /// </summary>
        [DefaultValue(ScrollBarAppearanceEnum.Normal)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the appearance of the scroll bar.")]
        public ScrollBarAppearanceEnum Appearance
        {
            get { return _appearance; }
            set
            {
                // Flat is a flag within ButtonState, so it is added to or removed from all three
                // state values together; DrawButton tells the states apart by comparing against
                // these exact values.
                if (value != _appearance)
                {
                    _appearance = value;
                    if (FlatAppearance)
                    {
                        _normalState |= ButtonState.Flat;
                        _hotState |= ButtonState.Flat;
                        _pressedState |= ButtonState.Flat;
                    }
                    else
                    {
                        _normalState &= ~ButtonState.Flat;
                        _hotState &= ~ButtonState.Flat;
                        _pressedState &= ~ButtonState.Flat;
                    }
                    // Entering or leaving the XP appearance changes whether the visual-style
                    // painter is used.
                    UpdateUseVisualStyles();
                    NotifyChanges();
                }
            }
        }

        private void UpdateUseVisualStyles()
        {
            // Visual styles need the XP appearance, a parent chart with a ScrollBarPainter, and
            // ScrollBarRenderer support in the running environment; Paint can still turn them off
            // for a surface whose DPI differs from the screen.
            if (Appearance == ScrollBarAppearanceEnum.XP && _chart != null && _chart.ScrollBarPainter != null && ScrollBarRenderer.IsSupported)
                _useVisualStyles = true;
            else
                _useVisualStyles = false;
        }

        /// <summary>
        /// Gets or sets the value that represents the current relative position of the scroll box on the scroll bar.
        /// </summary>
        [DefaultValue(0d)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets a value that represents the current relative position of the scroll box on the scroll bar.")]
        public double Value
        {
            get { return _value; }
            set
            {
                // The comparison uses the raw value, so setting 1.5 when Value is already 1 still
                // reruns the layout. The value is clamped to 0..1, and RefreshLayout pushes the
                // new window to the axis with notification.
                if (value != _value)
                {
                    _value = value;
                    if (_value < 0)
                        _value = 0;
                    else if (_value > 1)
                        _value = 1;
                    RefreshLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets the scale of the scroll bar.
        /// </summary>
        [DefaultValue(1d)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the scale of the scroll bar.")]
        public double Scale
        {
            get { return _scale; }
            set
            {
                // Scale is clamped into (0, 1]: above 1 becomes 1, zero or negative becomes 0.001.
                // Keeping it positive keeps the thumb length, Scale times the track length, above
                // zero, and Paint divides by that length when it enforces the minimum thumb size.
                if (_scale != value)
                {
                    _scale = value;
                    if (_scale > 1) _scale = 1;
                    if (_scale <= 0) _scale = 0.001;
                    RefreshLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets the step of the scroll bar position changing.
        /// </summary>
        [DefaultValue(0.1)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the step of the scroll bar position changing.")]
        public double Step
        {
            get { return _step; }
            set
            {
                // Step is stored without a range check; arrow buttons, arrow keys and small scroll
                // events add it to or subtract it from Value.
                if (_step != value)
                {
                    _step = value;
                }
            }
        }
        
        /// <summary>
        /// Gets or sets the minimum value of the scroll bar position.
        /// </summary>
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the minimum value of the scroll bar position.")]
        [DefaultValue(0d)]
        public double Min
        {
            get { return _min; }
            set
            {
                // Moving Min to or past Max shifts Max by the old width so the span keeps its
                // size: Min 0, Max 100, then Min = 150 gives Max 250.
                if (_min != value)
                {
                    if (value >= _max) _max = value + (_max - _min);
                    _min = value;
                    RefreshLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets the maximum value of the scroll bar position.
        /// </summary>
        [XmlAttribute]
        [LocalizedDescription("Gets or sets the maximum value of the scroll bar position.")]
        [DefaultValue(0d)]
        public double Max
        {
            get { return _max; }
            set
            {
                // Mirror of Min: setting Max to 50 while Min is 100 and Max 200 gives Min 50 - 100
                // = -50.
                if (_max != value)
                {
                    if (value <= _min) _min = value - (_max - _min);
                    _max = value;
                    RefreshLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets name of <see cref="System.Windows.Forms.ContextMenuStrip"/> that will be shown when user clicks on scale button.
        /// </summary>
        [DefaultValue("")]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string ScaleMenuName
        {
            // Returns the site name of the assigned menu, which exists only for a sited component;
            // otherwise an empty string.
            get
            {
                if (_scaleMenu != null && _scaleMenu.Site!=null) 
                {
                    return _scaleMenu.Site.Name;
                }
                return "";
            }
            set
            {
                // A non-empty name is only remembered; ScaleMenu resolves it on its next read.
                // Null or empty leaves any pending name as it was.
                if (value != null && value.Length > 0)
                    _menuName = value;
            }
        }

        /// <summary>
        /// Gets or sets the custom <see cref="System.Windows.Forms.ContextMenuStrip"/> that will be shown when user clicks on scale button.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [LocalizedDescription("Gets or sets the custom context menu that will be shown when user clicks on scale button.")]
        [RefreshProperties(RefreshProperties.All)]
        public ContextMenuStrip ScaleMenu
        {
            get
            {
                // Resolves a pending menu name once. It first looks on the parent form for an
                // instance field named with a leading underscore, then for the plain name, and if
                // neither field exists, looks the name up in the chart's site container. Any
                // exception, such as from a missing parent form or site, is swallowed, and the
                // pending name is cleared either way, so the lookup is not retried.
                if (_scaleMenu == null && _menuName.Length > 0)
                {
                    try
                    {
                        System.Type t = _chart.ParentForm.GetType();
                        System.Reflection.FieldInfo fi = t.GetField("_" + _menuName, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic);
                        if (fi == null)
                            fi = t.GetField(_menuName, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic);

                        if (fi != null)
                        {
                            // The field must hold a ContextMenuStrip; a field of another type
                            // leaves the menu unset.
                            ContextMenuStrip cm = fi.GetValue(_chart.ParentForm) as ContextMenuStrip;
                            if (cm != null)
                                _scaleMenu = cm;
                        }
                        else
                        {
                            ContextMenuStrip cm = _chart.Site.Container.Components[_menuName] as ContextMenuStrip;
                            if (cm != null)
                                _scaleMenu = cm;
                        }

                    }
                    catch
                    {
                    }
                    _menuName = "";
                }
                return _scaleMenu;
            }
            set
            {
                // Assigning directly bypasses name resolution; while this stays null, a pending
                // name still resolves on the next read.
                _scaleMenu = value;
            }
        }

        /// <summary>
        /// Gets the collection of scale menu items.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [SerializedType(typeof(AxisScrollBar.ScaleMenuItem))]
        [LocalizedDescription("Gets the collection of scale menu items.")]
        [Editor(typeof(ScaleMenuItemCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public ScaleMenuItemCollection ScaleMenuItems
        {
            get
            {
                // Created on first read. The 1:1, 1:2, 1:5 and 1:10 defaults are added only when
                // an axis is already attached and IsEmptyScales was not set to true, so a bar
                // marked as having empty scales starts with none.
                if (_smis == null)
                {
                    _smis = new ScaleMenuItemCollection();
                    if (_axis != null && !_isEmptyScales)
                        _smis.AddDefaultScales();
                }
                return _smis;
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeScaleMenuItems()
        {
            // Items are serialized only once the collection exists and differs from the four
            // defaults.
            return _smis != null && !_smis.HasDefaultScales;
        }

        /// <summary>
        /// A user-assigned or resolved menu takes precedence. Otherwise the built-in menu is
        /// created once and refilled from ScaleMenuItems on every call, so edits to the items show
        /// on the next click; each entry calls OnScaleMenuItemClick, which maps it back by
        /// position.
        /// </summary>
        private ContextMenuStrip GetScaleMenu()
        {
            if (ScaleMenu != null)
                return _scaleMenu;
            if (_chmsMenu == null)
            {
                _chmsMenu = new ContextMenuStrip();
            }

            _chmsMenu.Items.Clear();
            foreach (ScaleMenuItem smi in ScaleMenuItems)
            {
                ToolStripItem mi = _chmsMenu.Items.Add(smi.Text, null, new EventHandler(OnScaleMenuItemClick));
                // An entry is disabled only when its Scale lies outside (0, 1] and its Value lies
                // outside [0, 1] as well, since clicking it would change nothing. The defaults
                // have Value -1 but valid scales, so they stay enabled.
                if (smi.Scale <= 0 || smi.Scale > 1)
                {
                    if (smi.Value < 0 || smi.Value > 1)
                        mi.Enabled = false;
                }
            }
            return _chmsMenu;
        }

        /// <summary>
        /// A flag that indicates whether or not to serialize the scale menu when EMPTY.
        /// </summary>
        [DefaultValue(false)]
        [XmlAttribute]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsEmptyScales
        {
            // Reading reports whether the created collection is empty; writing only sets the flag
            // ScaleMenuItems checks when it first creates the collection, so a write after
            // creation leaves the items alone.
            get { return _smis != null && _smis.Count == 0; }
            set { _isEmptyScales = value; }
        }

        /// <summary>
        /// Gets or sets the keys that scroll bar responds to.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(ScrollKeyFlags.None)]
        [LocalizedDescription("Gets or sets the keys that scroll bar responds to.")]
        public ScrollKeyFlags ScrollKeys
        {
            get { return _onKeys; }
            // OnKeyDown tests only the Arrows flag of this value.
            set
            {
                if (_onKeys != value)
                {
                    _onKeys = value;
                }
            }
        }
        #endregion

		/// <summary>
        /// Gets or sets whether the scrollbar position remains fixed on the PlotArea boundary.
		/// </summary>
		[DefaultValue(false), XmlAttribute, LocalizedDescription("Gets or sets whether the scrollbar position remains fixed on the PlotArea boundary.")]
		public bool Anchored
		{
			get { return _anchored; }
			set
			{
				// Stored and reported to the chart through NotifyChanges; the bar's own drawing
				// and input code does not read it.
				if (_anchored != value)
				{
					_anchored = value;
					NotifyChanges();
				}
			}
		}

        /// <summary>
        /// Default bar thickness in pixels, shared by the field initializer, IsDefaultState and
        /// ResetToDefaults.
        /// </summary>
        private const int _defScrollsSize = 15;
        private int _sz = _defScrollsSize;

        private bool _visible;
        private StringAlignment _alignment = StringAlignment.Far;
        private AxisScrollBarButtonFlags _buttons = AxisScrollBarButtonFlags.ScaleAndScrollButtons;
        /// <summary>
        /// Thumb position, kept in 0..1 by the Value setter; 0 puts the window at Min and 1 puts it
        /// at Max.
        /// </summary>
        private double _value = 0;
        private ScrollKeyFlags _onKeys = ScrollKeyFlags.None;
        /// <summary>
        /// Visible fraction of the Min..Max span, in (0, 1] after the setter; 1 shows the whole
        /// span.
        /// </summary>
        private double _scale = 1;
        /// <summary>
        /// Full scroll span in axis units; equal values mean unset, and the Axis setter or
        /// ApplyRange then copies the axis bounds.
        /// </summary>
        private double _min = 0, _max = 0;
        private double _step = 0.1;
        private bool _anchored = false;

        private ScrollBarAppearanceEnum _appearance = ScrollBarAppearanceEnum.Normal;

        /// <summary>
        /// Whether parts are drawn through the chart's ScrollBarPainter; recomputed by
        /// UpdateUseVisualStyles, including at the start of every Paint.
        /// </summary>
        private bool _useVisualStyles;

        /// <summary>
        /// Created lazily by ScaleMenuItems and cleared by ResetToDefaults so the defaults come
        /// back.
        /// </summary>
        private ScaleMenuItemCollection _smis;
        private bool _isEmptyScales = false;

        /// <summary>
        /// Menu shown instead of the built-in one; assigned directly or resolved from _menuName.
        /// </summary>
        private ContextMenuStrip _scaleMenu;
        /// <summary>
        /// Pending menu name waiting for ScaleMenu to resolve it; emptied after one attempt.
        /// </summary>
        private string _menuName = "";
        /// <summary>
        /// Built-in menu, created once and refilled from _smis each time it is about to be shown.
        /// </summary>
        private ContextMenuStrip _chmsMenu;

        #region Internal Properties
        private Rectangle _r = Rectangle.Empty;             // Rectangle of scroll bar
        private Rectangle _arw1 = Rectangle.Empty;          // Rectangle of button 1
        private Rectangle _arw2 = Rectangle.Empty;          // Rectangle of button 2
        private Rectangle _r2 = Rectangle.Empty;            // Rectangle of background without scroll button
        private Rectangle _r3 = Rectangle.Empty;            // Rectangle of the scroll button
        private Rectangle _rbtn = Rectangle.Empty;          // Rectangle of the menu button
        /// <summary>
        /// Last pointer position while the thumb is dragged; Point.Empty means no drag is in
        /// progress.
        /// </summary>
        private Point _dragPoint = Point.Empty;             // Mouse position

        /// <summary>
        /// Drawable parts. DrawButton and MouseOver compare these with ScrollHitPart by number,
        /// treating equal numbers as the same part.
        /// </summary>
        private enum ScrollPart
        {
            None = 0,
            IncreaseButton = 1,
            DecreaseButton = 2,
            ScaleButton = 3,
            Thumb = 4
        }
        /// <summary>
        /// Part last drawn as hot, so MouseOver can repaint it normally once the pointer leaves it.
        /// </summary>
        private ScrollPart _hotPart = ScrollPart.None;

        private C1Chart _chart;
        internal C1Chart Parent
        {
            get { return _chart; }
            // Changing the chart re-runs the handler subscription for the current visibility and
            // recomputes visual-style use.
            set
            {
                if (value != _chart)
                {
                    _chart = value;
                    UpdateHandlers();
                    UpdateUseVisualStyles();
                }
            }
        }

        private ChartAxis _axis;
        internal ChartAxis Axis
        {
            get { return _axis; }
            set
            {
                // Assigning an axis copies its Minimum and Maximum into the span only while the
                // span is unset (Min equals Max), so a span set earlier is kept.
                _axis = value;
                if (_axis != null && _min == _max)
                {
                    _min = _axis.Minimum;
                    _max = _axis.Maximum;
                }
            }
        }

        /// <summary>
        /// Button states for normal, hot and pressed drawing; the Appearance setter adds or removes
        /// the Flat flag on all three.
        /// </summary>
        private ButtonState _normalState = ButtonState.Normal;
        private ButtonState _hotState = ButtonState.Checked;
        private ButtonState _pressedState = ButtonState.Pushed;

        /// <summary>
        /// Result of the DPI check made in Paint; false sends classic drawing through offscreen
        /// bitmaps.
        /// </summary>
        private bool _xpStyleSupported = true;
        /// <summary>
        /// Orientation of the bar; it decides layout, hit testing, thumb placement, drag direction
        /// and which arrow keys respond.
        /// </summary>
        internal bool IsVertical;

        /// <summary>
        /// Marks the chart layout as changed and invalidates the control so the next paint lays out
        /// and redraws; does nothing before a chart is attached.
        /// </summary>
        internal void NotifyChanges()
        {
            if (_chart != null)
            {
                _chart.IsLayoutChanged = true;
                _chart.Invalidate();
            }
        }

        /// <summary>
        /// Pushes the current Value and Scale to the axis with notification.
        /// </summary>
        internal void RefreshLayout()
        {
            ApplyRange(true);
        }

        /// <summary>
        /// Maps the span [Min, Max], Value and Scale to an axis range, only while an axis is
        /// attached and the bar is active. The window is Scale of the span wide, and its start
        /// travels across the remaining (1 - Scale): Min 0, Max 100, Value 0.5, Scale 0.2 give
        /// 40..60. notify chooses SetRange over SetRangeSilent.
        /// </summary>
        internal void ApplyRange(bool notify)
        {
            if (_axis != null && IsScrollActive)
            {
                // An unset span, or one a log axis cannot take because a bound is not positive, is
                // replaced with the axis's own bounds.
                if (_min == _max || _axis.LogScale && (_min <= 0 || _max <= 0))
                {
                    _min = _axis.Minimum;
                    _max = _axis.Maximum;
                }
                double min, max;
                if (_axis.LogScale)
                {
                    if (_max > 0 && _min > 0)
                    {
                        // On a log axis the same mapping runs on logarithms: Min 1, Max 1000,
                        // Value 0.5, Scale 1/3 give a log start of ln 1000 / 3, so the window is
                        // 10..100.
                        double range = Math.Log(_max) - Math.Log(_min);
                        double logMin = Math.Log(_min) + range * _value * (1 - _scale);
                        min = Math.Exp(logMin);
                        // At Value 1 the maximum is taken from Max itself rather than recomputed,
                        // so rounding cannot leave the window short of the end.
                        max = _value == 1 ? _max : Math.Exp(logMin + range * _scale);
                    }
                    else
                    {
                        // A log axis whose bounds are still not positive shows the span unchanged.
                        min = _min;
                        max = _max;
                    }
                }
                else
                {
                    min = _min + (_max - _min) * _value * (1 - _scale);
                    max = _value == 1 ? _max : min + (_max - _min) * _scale;
                }
                if (notify)
                {
                    _axis.SetRange(min, max);
                    return;
                }
                _axis.SetRangeSilent(min, max);
            }
        }

        /// <summary>
        /// Derives Scale and Value from the range that the transform arguments carry for this bar's
        /// axis, the reverse of ApplyRange. Nothing happens without an axis or with an unset span.
        /// </summary>
        internal void SyncWithTransform(TransformEventArgs e)
        {
            if (_axis == null || _min == _max)
                return;
            double min = 0;
            double max = 0;
            // An axis that is none of X, Y or Y2 leaves both bounds at 0.
            if (_axis.IsXAxis)
            {
                min = e.MinX;
                max = e.MaxX;
            }
            else if (_axis.IsYAxis)
            {
                min = e.MinY;
                max = e.MaxY;
            }
            else if (_axis.IsY2Axis)
            {
                min = e.MinY2;
                max = e.MaxY2;
            }
            // The reported range is first cut to the scroll span, so a window as wide as the span
            // or wider yields Scale 1.
            if (min < Min) min = Min;
            if (max > Max) max = Max;
            // This inverts ApplyRange's linear mapping. For example, Min 0, Max 100 and a
            // transform of 40..60 give Scale 0.2 and Value 40 / (100 * 0.8) = 0.5.
            // A log axis with positive bounds is inverted in log space, as ApplyRange maps it.
            bool log = _axis.LogScale && min > 0 && max > 0 && Min > 0 && Max > 0;
            double range = log ? Math.Log(Max) - Math.Log(Min) : Max - Min;
            // Assigning Scale runs its clamp and RefreshLayout, so the next line reads the clamped
            // value.
            Scale = (log ? Math.Log(max) - Math.Log(min) : max - min) / range;
            // At Scale 1 the window cannot move and the divisor range × (1 - Scale) would be zero,
            // so Value is left as it is.
            if (Scale < 1)
                Value = (log ? Math.Log(min) - Math.Log(Min) : min - Min) / (range * (1 - Scale));
        }

        /// <summary>
        /// Subscribes to the chart's mouse, click and key events while visible and removes them
        /// while hidden; nothing is attached for web rendering or when the chart looks as if it is
        /// in a designer. Removal works with fresh delegate instances because delegate equality
        /// compares target and method.
        /// </summary>
        protected void UpdateHandlers()
        {
            if (_chart != null && !_chart.m_isWeb && !_chart.LooksLikeInDesigner)
            {
                if (_visible)
                {
                    _chart.MouseDown += new MouseEventHandler(OnMouseDown);
                    _chart.MouseUp += new MouseEventHandler(OnMouseUp);
                    _chart.MouseMove += new MouseEventHandler(OnMouseMove);
                    _chart.Click += new EventHandler(OnClick);
                    _chart.KeyDown += new KeyEventHandler(OnKeyDown);
                    return;
                }
                _chart.MouseDown -= new MouseEventHandler(OnMouseDown);
                _chart.MouseUp -= new MouseEventHandler(OnMouseUp);
                _chart.MouseMove -= new MouseEventHandler(OnMouseMove);
                _chart.Click -= new EventHandler(OnClick);
                _chart.KeyDown -= new KeyEventHandler(OnKeyDown);
            }
        }

        #endregion

        #region Timer
        private const int _scrollTimes = 10;
        /// <summary>
        /// Created on first use with a 200 ms interval; it drives repeat scrolling while an arrow
        /// or the track is held.
        /// </summary>
        internal System.Windows.Forms.Timer Repainter
        {
            get
            {
                if (RepaintTimer == null)
                {
                    RepaintTimer = new System.Windows.Forms.Timer();
                    RepaintTimer.Interval = 200;
                    RepaintTimer.Tick += new EventHandler(OnTimer);
                }
                return RepaintTimer;
            }
        }

        /// <summary>
        /// On each tick, repeats the scroll for the part pressed at mouse down, but only while the
        /// left button is still down and the pointer is still over that part; otherwise the timer
        /// stops. Because the thumb moves, holding on the track stops repeating once the thumb
        /// reaches the pointer and the part under it changes.
        /// </summary>
        private void OnTimer(object sender, System.EventArgs ea)
        {
            if (System.Windows.Forms.Control.MouseButtons == MouseButtons.Left && _timerButtonClicked != ScrollHitPart.None)
            {
                Point p = System.Windows.Forms.Control.MousePosition;
                p = _chart.PointToClient(p);
                ScrollHitPart hitPart = HitTest(p.X, p.Y);
                if (hitPart == _timerButtonClicked)
                {
                    ScrollChart(hitPart);
                    return;
                }
            }
            Repainter.Stop();
        }

        internal System.Windows.Forms.Timer RepaintTimer;
        private ScrollHitPart _timerButtonClicked = ScrollHitPart.None;
        #endregion

        #region Private Methods
        private bool ScrollChart(ScrollHitPart pressed)
        {
            return ScrollChart(pressed, false);
        }

        /// <summary>
        /// Turns a pressed part into a relative delta and applies it through PerformScroll and the
        /// Value setter; for the thumb, the scale button and empty space it returns false without
        /// scrolling. Arrows move by Step, with the sign reversed on a reversed axis.
        /// </summary>
        private bool ScrollChart(ScrollHitPart pressed, bool allowChange)
        {
            double d = 0;
            switch (pressed)
            {
                case ScrollHitPart.DecreaseButton:
                    d = _axis.Reversed ? _step : -_step; break;
                case ScrollHitPart.IncreaseButton:
                    d = _axis.Reversed ? -_step : _step; break;
                case ScrollHitPart.TrackBeforeThumb:
                case ScrollHitPart.TrackAfterThumb:
                    {
                        // A track click pages by one visible window: the delta is Scale / (1 -
                        // Scale), because ApplyRange moves the window by (1 - Scale) of the span
                        // per unit of Value. Scale 0.2 gives 0.25, which shifts the window by 0.25
                        // × 0.8 = 0.2 of the span. At Scale 1 the divisor is zero, and the
                        // infinite delta is clamped to 0 or 1.
                        double ft = _scale * 1 / (1 - _scale);
                        // Mouse clicks on a vertical bar invert the page direction; calls from
                        // Scroll pass allowChange and skip this.
                        if (IsVertical && !allowChange) ft = -ft;
                        if (pressed == ScrollHitPart.TrackBeforeThumb)
                            d = _axis.Reversed ? ft : -ft;
                        else
                            d = _axis.Reversed ? -ft : ft;
                    }
                    break;
                default:
                    return false;
            }
            Value = PerformScroll(d, pressed, allowChange);
            return true;
        }
        #endregion

        #region Methods for mouse and keyboard scrolling

        /// <summary>
        /// These four wrappers only name the part; DrawButton does the drawing.
        /// </summary>
        private void DrawDecreaseButton(Graphics g, ScrollHitPart hit, MouseButtons mbt)
        {
            DrawButton(g, ScrollPart.DecreaseButton, hit, mbt);
        }

        private void DrawIncreaseButton(Graphics g, ScrollHitPart hit, MouseButtons mbt)
        {
            DrawButton(g, ScrollPart.IncreaseButton, hit, mbt);
        }

        private void DrawScaleButton(Graphics g, ScrollHitPart hit, MouseButtons mbt)
        {
            DrawButton(g, ScrollPart.ScaleButton, hit, mbt);
        }

        private void DrawThumb(Graphics g, ScrollHitPart hit, MouseButtons mbt)
        {
            DrawButton(g, ScrollPart.Thumb, hit, mbt);
        }

        /// <summary>
        /// Draws one part in the state implied by the hit part and mouse button. The part under the
        /// pointer is pressed while the left button is down, or hot with no button down in flat
        /// style; in flat style the thumb under the pointer is hot whatever button is held. Parts
        /// with an empty rectangle, including ScrollPart.None, draw nothing.
        /// </summary>
        private void DrawButton(Graphics g, ScrollPart part, ScrollHitPart hit, MouseButtons mbt)
        {
            Rectangle r2 = Rectangle.Empty;
            // Arrow direction of the glyph; the thumb case keeps the Down default, which its
            // drawing never uses.
            ScrollButton sb = ScrollButton.Down;

            switch (part)
            {
                case ScrollPart.DecreaseButton:
                    r2 = _arw1;
                    // Decrease points down on a vertical bar, where it sits at the bottom, and
                    // left on a horizontal one.
                    sb = IsVertical ? ScrollButton.Down : ScrollButton.Left;
                    break;
                case ScrollPart.IncreaseButton:
                    r2 = _arw2;
                    sb = IsVertical ? ScrollButton.Up : ScrollButton.Right;
                    break;
                case ScrollPart.ScaleButton:
                    r2 = _rbtn;
                    // The scale button glyph points right on a vertical bar and down on a
                    // horizontal one, toward the side where OnClick opens the menu.
                    sb = IsVertical ? ScrollButton.Right : ScrollButton.Down;
                    break;
                case ScrollPart.Thumb:
                    r2 = _r3;
                    break;
            }
            if (r2.Width == 0 || r2.Height == 0) return;
            ButtonState bs = _normalState;
            if ((int)hit == (int)part)
            {
                if ((mbt == MouseButtons.None || part == ScrollPart.Thumb) && FlatAppearance)
                    bs = _hotState;
                else if (mbt == MouseButtons.Left)
                    bs = _pressedState;
            }

            if (_useVisualStyles)
            {
                // With visual styles, a hovered part is hot whenever no button is down, whatever
                // the appearance; the state is then translated into the painter's Normal, Hot or
                // Pressed.
                if ((int)hit == (int)part && mbt == MouseButtons.None)
                    bs = _hotState; // under mouse flat
                ButtonVisualStyle bb2 = ButtonVisualStyle.Normal;
                if (bs == _pressedState)
                    bb2 = ButtonVisualStyle.Pressed;
                else if (bs == _hotState)
                    bb2 = ButtonVisualStyle.Hot;
                if (part == ScrollPart.Thumb)
                {
                    _chart.ScrollBarPainter.DrawThumb(g, r2, IsVertical ? Orientation.Vertical : Orientation.Horizontal, bb2);
                    _chart.ScrollBarPainter.DrawThumbGrip(g, r2, IsVertical ? Orientation.Vertical : Orientation.Horizontal, bb2);
                    return;
                }
                // Each arrow maps to an orientation plus a flag for the painter: true for Right
                // and Down, false for Left and Up.
                switch (sb)
                {
                    case ScrollButton.Right:
                        _chart.ScrollBarPainter.DrawArrowButton(g, r2, Orientation.Horizontal, bb2, true);
                        break;
                    case ScrollButton.Left:
                        _chart.ScrollBarPainter.DrawArrowButton(g, r2, Orientation.Horizontal, bb2, false);
                        break;
                    case ScrollButton.Up:
                        _chart.ScrollBarPainter.DrawArrowButton(g, r2, Orientation.Vertical, bb2, false);
                        break;
                    case ScrollButton.Down:
                        _chart.ScrollBarPainter.DrawArrowButton(g, r2, Orientation.Vertical, bb2, true);
                        break;
                }
            }
            else
            {
                // Classic drawing: a flat thumb is a flat button, otherwise a control-colored
                // rectangle with a raised 3D border; arrows and the scale button are standard
                // scroll buttons.
                if (part == ScrollPart.Thumb)
                {
                    if (_r3.Width <= 0 || _r3.Height <= 0)
                        return;
                    if (FlatAppearance)
                    {
                        PaintStdButton(g, _r3, bs);
                    }
                    else
                    {
                        g.FillRectangle(SystemBrushes.Control, _r3);
                        Border3DPaint(g, _r3, Border3DStyle.Raised);
                    }

                    return;
                }
                PaintWinButton(g, r2, sb, bs);
            }
        }

        // draws 3D border
        private void Border3DPaint(Graphics g, Rectangle rc, Border3DStyle bs)
        {
            // The four painters share one pattern: when the surface DPI matches the screen,
            // ControlPaint draws directly; otherwise it draws onto a bitmap of the rectangle's
            // pixel size, which is copied pixel for pixel into place, and both bitmap and its
            // Graphics are disposed in finally.
            if (_xpStyleSupported)
            {
                ControlPaint.DrawBorder3D(g, rc, bs);
            }
            else
            {
                Bitmap b = null;
                Graphics g2 = null;
                try
                {
                    b = new System.Drawing.Bitmap(rc.Width, rc.Height);
                    Rectangle rc2 = new Rectangle(0, 0, rc.Width, rc.Height);
                    g2 = Graphics.FromImage(b);
                    ControlPaint.DrawBorder3D(g2, rc2, bs);
                    g.DrawImage(b, rc, rc2, GraphicsUnit.Pixel);
                }
                finally
                {
                    if (g2 != null) g2.Dispose();
                    if (b != null) b.Dispose();
                }
            }
        }

        private void PaintStdButton(Graphics g, Rectangle rc, ButtonState bs)
        {
            if (_xpStyleSupported)
            {
                ControlPaint.DrawButton(g, rc, bs);
            }
            else
            {
                Bitmap b = null;
                Graphics g2 = null;
                try
                {
                    b = new System.Drawing.Bitmap(rc.Width, rc.Height);
                    Rectangle rc2 = new Rectangle(0, 0, rc.Width, rc.Height);
                    g2 = Graphics.FromImage(b);
                    ControlPaint.DrawButton(g2, rc2, bs);
                    g.DrawImage(b, rc, rc2, GraphicsUnit.Pixel);
                }
                finally
                {
                    if (g2 != null) g2.Dispose();
                    if (b != null) b.Dispose();
                }
            }
        }

        /// <summary>
        /// Draws a plain border in color c; Paint uses it to outline the classic track.
        /// </summary>
        private void PaintWinButton(Graphics g, Rectangle rc, Color c, ButtonBorderStyle bs)
        {
            if (_xpStyleSupported)
            {
                ControlPaint.DrawBorder(g, rc, c, bs);
            }
            else
            {
                Bitmap b = null;
                Graphics g2 = null;
                try
                {
                    b = new System.Drawing.Bitmap(rc.Width, rc.Height);
                    Rectangle rc2 = new Rectangle(0, 0, rc.Width, rc.Height);
                    g2 = Graphics.FromImage(b);
                    ControlPaint.DrawBorder(g2, rc2, c, bs);
                    g.DrawImage(b, rc, rc2, GraphicsUnit.Pixel);
                }
                finally
                {
                    if (g2 != null) g2.Dispose();
                    if (b != null) b.Dispose();
                }
            }
        }

        // draws the arrow button
        private void PaintWinButton(Graphics g, Rectangle rc, ScrollButton type, ButtonState bs)
        {
            if (_xpStyleSupported)
            {
                ControlPaint.DrawScrollButton(g, rc, type, bs);
            }
            else
            {
                Bitmap b = null;
                Graphics g2 = null;
                try
                {
                    b = new System.Drawing.Bitmap(rc.Width, rc.Height);
                    Rectangle rc2 = new Rectangle(0, 0, rc.Width, rc.Height);
                    g2 = Graphics.FromImage(b);
                    ControlPaint.DrawScrollButton(g2, rc2, type, bs);
                    g.DrawImage(b, rc, rc2, GraphicsUnit.Pixel);
                }
                finally
                {
                    if (g2 != null) g2.Dispose();
                    if (b != null) b.Dispose();
                }
            }
        }

        /// <summary>
        /// True when _buttons and bf share at least one bit.
        /// </summary>
        private bool IsFlag(AxisScrollBarButtonFlags bf)
        {
            return (_buttons & bf) > 0;
        }

        /// <summary>
        /// Sets parameter for each Rectangle of scrollbar component
        /// </summary>
        /// <param name="r">Scrollbar rectangle</param>
        internal void LayoutParts(Rectangle r)
        {
            // Stores the bar rectangle and derives the button and track rectangles from it; the
            // thumb _r3 is placed later by Paint from Value and Scale. Each enabled button is a
            // _sz square, and a disabled one becomes empty so its zero size drops out of the track
            // arithmetic.
            _r = r;
            if (IsFlag(AxisScrollBarButtonFlags.ScaleButton))
            {
                _rbtn.Width = _sz;
                _rbtn.Height = _sz;
            }
            else
                _rbtn = Rectangle.Empty;

            if (IsFlag(AxisScrollBarButtonFlags.ScrollButtons))
            {
                _arw2.Width = _sz;
                _arw2.Height = _sz;
                _arw1.Width = _sz;
                _arw1.Height = _sz;
            }
            else
            {
                _arw1 = Rectangle.Empty;
                _arw2 = Rectangle.Empty;
            }

            // Vertical layout: scale button at the top, increase arrow below it, decrease arrow at
            // the bottom, and the track in between.
            if (IsVertical)
            {
                if (IsFlag(AxisScrollBarButtonFlags.ScaleButton))
                {
                    _rbtn.X = r.Left;
                    _rbtn.Y = r.Top;
                }

                if (IsFlag(AxisScrollBarButtonFlags.ScrollButtons))
                {
                    _arw1.X = r.Left;
                    _arw1.Y = r.Bottom - _sz;
                    _arw2.X = r.Left;
                    if (IsFlag(AxisScrollBarButtonFlags.ScaleButton))
                        _arw2.Y = _rbtn.Bottom;
                    else
                        _arw2.Y = r.Top;
                }

                _r2.X = r.X;
                _r2.Width = _sz;
                // Both arrows are either _sz or empty, so _arw1.Height stands in for the top
                // arrow's height. With r 300 high, _sz 15 and all buttons, the track starts 30
                // below the top and is 255 high.
                _r2.Y = r.Y + _arw1.Height + _rbtn.Height;
                _r2.Height = r.Height - (_rbtn.Height + _arw1.Height + _arw2.Height);

            }
            else
            {
                // Horizontal layout: scale button at the left, decrease arrow right after it,
                // increase arrow at the right end.
                if (IsFlag(AxisScrollBarButtonFlags.ScaleButton))
                {
                    _rbtn.X = r.Left;
                    _rbtn.Y = r.Top;
                }
                if (IsFlag(_buttons & AxisScrollBarButtonFlags.ScrollButtons))
                {
                    if (IsFlag(AxisScrollBarButtonFlags.ScaleButton))
                        _arw1.X = _rbtn.Right;
                    else
                        _arw1.X = r.Left;
                    _arw1.Y = r.Top;
                    _arw2.X = r.Right - _sz;
                    _arw2.Y = r.Top;
                }
                // With r at X 0, 300 wide, _sz 15 and all buttons, the track spans X 30 to 285,
                // 255 wide.
                _r2.X = r.X + _arw1.Width + _rbtn.Width;
                _r2.Width = r.Width - (_rbtn.Width + _arw1.Width + _arw2.Width);
                _r2.Y = r.Y;
                _r2.Height = _sz;
            }
        }

        /// <summary>
        /// Screen DPI shared by all bars; 0 means it has not been read or could not be read.
        /// </summary>
        static private int _dpiX;
        static private int _dpiY;
        /// <summary>
        /// Set after the first InitDpi attempt so XPStyleSupported does not call it again.
        /// </summary>
        static private bool _dpiListened = false;
        /// <summary>
        /// Reports whether the surface's DPI equals the screen's. The screen DPI is read once per
        /// process; if it could not be read, every surface counts as matching.
        /// </summary>
        static private bool XPStyleSupported(Graphics g)
        {
            if (!_dpiListened)
            {
                InitDpi();
                _dpiListened = true;
            }
            if (_dpiX == 0 || _dpiY == 0)
                return true;
            return g.DpiX == _dpiX && g.DpiY == _dpiY;
        }
        /// <summary>
        /// Reads the screen's horizontal and vertical logical DPI through a screen device context;
        /// any exception leaves the values as they were.
        /// </summary>
        static private void InitDpi()
        {
            Graphics g = null;
            IntPtr p = IntPtr.Zero;
            try
            {
                g = Graphics.FromHwnd(IntPtr.Zero);
                p = g.GetHdc();
                _dpiX = GetDeviceCaps(p, 88 /*LOGPIXELSX*/);
                _dpiY = GetDeviceCaps(p, 90 /*LOGPIXELSY*/);
                return;
            }
            catch { return; }
            finally
            {
                // The HDC is released (also when gdi32 is missing, on Mono) before the Graphics
                // is disposed.
                if (g != null)
                {
                    if (p != IntPtr.Zero) g.ReleaseHdc(p);
                    g.Dispose();
                }
            }
        }

        /// <summary>
        /// Accessors that call InitDpi again each time the stored value is still 0.
        /// </summary>
        static private int DpiX
        {
            get
            {
                if (_dpiX == 0) InitDpi();
                return _dpiX;
            }
        }
        static private int DpiY
        {
            get
            {
                if (_dpiY == 0) InitDpi();
                return _dpiY;
            }
        }

        /// <summary>
        /// Paint the scroll bar
        /// </summary>
        /// <param name="g">graphics</param>
        internal void Paint(Graphics g)
        {
            // Paints track, buttons and thumb, and places the thumb rectangle as a side effect, so
            // HitTest and GetRect see the thumb where it was last drawn. A bar 1 pixel wide or
            // high, or smaller, is skipped.
            if (_r.Width <= 1 || _r.Height <= 1) return;
            MouseButtons mbt = MouseButtons.None;
            ScrollHitPart hitPart = ScrollHitPart.None;
            // For interactive charts the current pointer and buttons choose hot or pressed states;
            // web rendering draws every part in its normal state.
            if (!_chart.m_isWeb)
            {
                Point p = System.Windows.Forms.Control.MousePosition;
                p = _chart.PointToClient(p);
                mbt = System.Windows.Forms.Control.MouseButtons;
                hitPart = HitTest(p.X, p.Y);
            }

            UpdateUseVisualStyles();
            // On a surface whose DPI differs from the screen, visual styles are off for this paint
            // and classic drawing goes through bitmaps.
            _xpStyleSupported = XPStyleSupported(g);
            if (!_xpStyleSupported)
                _useVisualStyles = false;
            if (_useVisualStyles)
                _chart.ScrollBarPainter.DrawTrack(g, _r2, IsVertical ? Orientation.Vertical : Orientation.Horizontal, ButtonVisualStyle.Normal, true);
            else
                if (FlatAppearance)
                    g.FillRectangle(SystemBrushes.ControlDark, _r2); // Bk color for Flat appearance
                else
                {
                    g.FillRectangle(SystemBrushes.ScrollBar, _r2);
                    PaintWinButton(g, _r2, SystemColors.ControlDark, ButtonBorderStyle.Solid);
                }

            DrawScaleButton(g, hitPart, mbt);
            DrawDecreaseButton(g, hitPart, mbt);
            DrawIncreaseButton(g, hitPart, mbt);

            // Minimum thumb length in pixels. When Scale would make the thumb shorter, nsc is the
            // scale matching that length, and the thumb travels (1 - nsc) of the track so it still
            // ends flush at Value 1. Track 200 wide, Scale 0.02: the thumb would be 4, becomes 10,
            // nsc is 0.05, and at Value 1 its offset is round(0.95 × 200) = 190.
            const double j = 10;
            if (IsVertical)
            {
                _r3.X = _r2.X;
                _r3.Width = _r2.Width;
                double vRBH = _scale * _r2.Height;
                double nsc = _scale;
                if (vRBH < j)
                {
                    nsc = j / vRBH * _scale;
                    vRBH = j;
                }
                _r3.Height = (int)Math.Round(vRBH);
                // A vertical thumb rises from the bottom as Value grows, or descends from the top
                // on a reversed axis; a horizontal one moves right, or left from the right edge
                // when reversed.
                if (_axis.Reversed)
                    _r3.Y = _r2.Top + (int)Math.Round((1 - nsc) * _value * _r2.Height);
                else
                    _r3.Y = _r2.Bottom - _r3.Height - (int)Math.Round((1 - nsc) * _value * _r2.Height);
            }
            else
            {
                double vRBW = _scale * _r2.Width;
                double nsc = _scale;
                if (vRBW < j)
                {
                    nsc = j / vRBW * _scale;
                    vRBW = j;
                }
                _r3.Width = (int)Math.Round(vRBW);

                if (_axis.Reversed)
                    _r3.X = _r2.Right - (int)Math.Round((1 - nsc) * _value * _r2.Width) - _r3.Width;
                else
                    _r3.X = _r2.X + (int)Math.Round((1 - nsc) * _value * _r2.Width);
                _r3.Y = _r2.Y;
                _r3.Height = _r2.Height;
            }

            DrawThumb(g, hitPart, mbt);
        }

        /// <summary>
        /// returns the buttonID which refers to where the rectangle the mouse is on
        /// </summary>
        /// <param name="x">mouse position X</param>
        /// <param name="y">mouse position Y</param>
        /// <returns>buttonID</returns>
        internal ScrollHitPart HitTest(int x, int y)
        {
            // Tests in a fixed order: arrows, thumb, scale button, then the track. A track hit is
            // split at the thumb: above it on a vertical bar, or left of it on a horizontal bar,
            // counts as before the thumb.
            if (_arw1.Contains(x, y))
                return ScrollHitPart.DecreaseButton;
            if (_arw2.Contains(x, y))
                return ScrollHitPart.IncreaseButton;
            if (_r3.Contains(x, y))
                return ScrollHitPart.Thumb;
            if (_rbtn.Contains(x, y))
                return ScrollHitPart.ScaleButton;
            if (_r2.Contains(x, y))
            {
                if (IsVertical)
                {
                    if (y < _r3.Bottom) return ScrollHitPart.TrackBeforeThumb;
                    return ScrollHitPart.TrackAfterThumb;
                }
                if (x < _r3.Left) return ScrollHitPart.TrackBeforeThumb;
                return ScrollHitPart.TrackAfterThumb;
            }
            return ScrollHitPart.None;
        }


        // mouser over the scrollbar  - UI hit tester
        private void MouseOver(MouseEventArgs e)
        {
            // With no button held, only flat and visual-style bars track hover; when the hovered
            // part changes, the new part is drawn hot and the old one normal, straight onto the
            // control.
            if (e.Button == MouseButtons.None)
            {
                // mouse over the scroll bar
                if (FlatAppearance || _useVisualStyles)
                {
                    ScrollHitPart hitPart = HitTest(e.X, e.Y);
                    ScrollPart hovered = ScrollPart.None;
                    // Hit parts whose number is above that of Thumb, such as track hits, count as
                    // hovering nothing.
                    if ((int)hitPart <= (int)ScrollPart.Thumb)
                        hovered = (ScrollPart)hitPart;
                    if (hovered != _hotPart)
                    {
                        Graphics g = _chart.CreateGraphics();
                        // button being moused over
                        DrawButton(g, hovered, hitPart, e.Button);
                        // button being moused out
                        DrawButton(g, _hotPart, hitPart, e.Button);
                        g.Dispose();
                        _hotPart = hovered;
                    }
                    PerformScroll(0, ScrollHitPart.None, false);
                }
            }

            // user is dragging of the scroll bar around
            else if (!_dragPoint.IsEmpty && e.Button == MouseButtons.Left)
            {
                // Dragging turns the pointer's movement since the last event into a fraction of
                // the track and divides it by (1 - Scale), the share of the track the thumb can
                // travel. Track 200 px, Scale 0.2, a 40 px drag: 0.2 becomes a Value change of
                // 0.25, which moves the thumb 0.8 × 0.25 × 200 = 40 px. Upward movement counts as
                // positive on a vertical bar.
                double d;
                if (IsVertical)
                    d = (_dragPoint.Y - e.Y) / (double)_r2.Height;
                else
                    d = (e.X - _dragPoint.X) / (double)_r2.Width;  // better precision
                if (d != 0)
                {
                    d = d * 1.0 / (1.0 - _scale);
                    double v;
                    if (_axis.Reversed)
                        v = -d;
                    else
                        v = d;

                    Value = PerformScroll(v, ScrollHitPart.Thumb, false);
                    // The drag origin advances only after a nonzero move, so each event applies
                    // just the movement since the previous one.
                    _dragPoint.X = e.X;
                    _dragPoint.Y = e.Y;
                }
            }
        }
        /// <summary>
        /// True when no chart is attached or neither chart group has a series; presses and releases
        /// are then ignored.
        /// </summary>
        private bool NoData()
        {
            if (_chart != null && (_chart.ChartGroups.Group0.ChartData.SeriesList.Count > 0 || _chart.ChartGroups.Group1.ChartData.SeriesList.Count > 0))
                return false;
            return true;
        }

        // mouse down or up on the scrollbar - UI hit tester
        private void MouseEvt(MouseEventArgs e, bool up)
        {
            if (NoData())
                return;
            // A press on the thumb starts a drag from that point; any other press, and every
            // release, ends it.
            ScrollHitPart i = HitTest(e.X, e.Y);
            if (!up && i == ScrollHitPart.Thumb)
                _dragPoint = new Point(e.X, e.Y);
            else
                _dragPoint = Point.Empty;
            // Buttons are repainted at once for press and release feedback; on release they are
            // drawn as if no button were down.
            Graphics g = _chart.CreateGraphics();
            if (up)
            {
                DrawScaleButton(g, i, MouseButtons.None);
                DrawDecreaseButton(g, i, MouseButtons.None);
                DrawIncreaseButton(g, i, MouseButtons.None);
            }
            else
            {
                DrawScaleButton(g, i, e.Button);
                DrawDecreaseButton(g, i, e.Button);
                DrawIncreaseButton(g, i, e.Button);
            }
            g.Dispose();
            // A left press on an arrow or the track scrolls once and arms the repeat timer for
            // that part; a press elsewhere disarms it, so a running timer stops on its next tick.
            if (!up && e.Button == MouseButtons.Left)
            {
                if (ScrollChart(i))
                {
                    _timerButtonClicked = i;
                    Repainter.Start();
                }
                else _timerButtonClicked = ScrollHitPart.None;
            }
        }

        private void OnMouseDown(object sender, MouseEventArgs e)
        {
            // Each input handler does nothing while the bar is inactive.
            if (!IsScrollActive) return;
            MouseEvt(e, false);
        }

        private void OnMouseUp(object sender, MouseEventArgs e)
        {
            if (!IsScrollActive) return;
            MouseEvt(e, true);
        }

        private void OnMouseMove(object sender, MouseEventArgs e)
        {
            if (!IsScrollActive) return;
            MouseOver(e);
        }

        /// <summary>
        /// Only a click on the scale button has an effect: the menu opens at the button's top-right
        /// corner on a vertical bar or its bottom-left corner on a horizontal bar.
        /// </summary>
        private void OnClick(object sender, System.EventArgs e)
        {
            System.Drawing.Point p = System.Windows.Forms.Control.MousePosition;
            p = _chart.PointToClient(p);
            ScrollHitPart hitPart = HitTest(p.X, p.Y);
            // user click on the scrollbar - UI hit tester
            if (hitPart == ScrollHitPart.ScaleButton)
            {
                ContextMenuStrip cm = GetScaleMenu();
                if (cm != null) // invoke ContextMenu
                {
                    p = IsVertical ? new Point(_rbtn.Right, _rbtn.Top) : new Point(_rbtn.Left, _rbtn.Bottom);
                    cm.Show(_chart, p);
                }
            }
        }

        // keyboard scrolling
        private void OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Arrow keys work only when ScrollKeys includes Arrows, and only the pair matching the
            // orientation: Up and Right add Step, Down and Left subtract it, with the sign swapped
            // on a reversed axis. They go straight to the Value setter, so no AxisScroll event is
            // raised; a key that moves the bar is marked handled.
            if ((_onKeys & ScrollKeyFlags.Arrows) > 0)
            {
                switch (e.KeyCode)
                {
                    case System.Windows.Forms.Keys.Up:
                        if (!IsVertical) return;
                        Value = Value + (_axis.Reversed ? -_step : _step);
                        e.Handled = true;
                        break;
                    case System.Windows.Forms.Keys.Down:
                        if (!IsVertical) return;
                        Value = Value - (_axis.Reversed ? -_step : _step);
                        e.Handled = true;
                        break;
                    case System.Windows.Forms.Keys.Left:
                        if (IsVertical) return;
                        Value = Value - (_axis.Reversed ? -_step : _step);
                        e.Handled = true;
                        break;
                    case System.Windows.Forms.Keys.Right:
                        if (IsVertical) return;
                        Value = Value + (_axis.Reversed ? -_step : _step);
                        e.Handled = true;
                        break;
                    default:
                        return;
                }
            }
        }

        /// <summary>
        /// Finds the clicked entry in ScaleMenuItems by its position in the built-in menu, then
        /// applies its Scale if within (0, 1] and its Value if within [0, 1]; a Value of -1, as in
        /// the defaults, keeps the current position.
        /// </summary>
        private void OnScaleMenuItemClick(object sender, System.EventArgs e)
        {
            System.Windows.Forms.ToolStripItem mi = sender as ToolStripItem;
            if (mi != null)
            {
                int index = _chmsMenu.Items.IndexOf(mi);
                // Positions outside the item collection are ignored.
                if (index >= 0 && index < _smis.Count)
                {
                    // check if scale exist
                    if (_smis[index].Scale > 0 && _smis[index].Scale <= 1)
                        Scale = _smis[index].Scale;
                    // check if value exist
                    if (_smis[index].Value >= 0 && _smis[index].Value <= 1)
                        Value = _smis[index].Value;
                }
            }
        }
        #endregion

        /// <summary>
        /// A flag that indicates whether or not the scrollbar is default.
        /// </summary>
        /// <returns></returns>
        internal bool IsDefaultState()
        {
            // True only when the bar is hidden, every stored setting equals its initializer and
            // the scale items are absent or exactly the defaults; rectangles, menus and the
            // attached chart and axis are not compared.
            if (!Visible &&
                _alignment == StringAlignment.Far &&
                _buttons == AxisScrollBarButtonFlags.ScaleAndScrollButtons &&
                _value == 0 &&
                _onKeys == ScrollKeyFlags.None &&
                _max == 0 &&
                _min == 0 &&
                _scale == 1 &&
                _step == 0.1 &&
				!_anchored &&
                _sz == _defScrollsSize &&
                _appearance == ScrollBarAppearanceEnum.Normal &&
                !ShouldSerializeScaleMenuItems())
                return true;
            return false;
        }

        /// <summary>
        /// Resets scroll bar to default value.
        /// </summary>
        internal void ResetToDefaults()
        {
            // Restores every setting to its initializer and detaches the handlers through
            // UpdateHandlers; clearing _smis makes the next read of ScaleMenuItems rebuild the
            // defaults. No relayout is requested, and an assigned scale menu is kept.
            _visible = false;
            UpdateHandlers();
            _alignment = StringAlignment.Far;
            _buttons = AxisScrollBarButtonFlags.ScaleAndScrollButtons;
            _value = 0;
            _onKeys = ScrollKeyFlags.None;
            _max = 0;
            _min = 0;
            _scale = 1;
            _step = 0.1;
            _sz = _defScrollsSize;
            _appearance = ScrollBarAppearanceEnum.Normal;
            _smis = null;  // use default
            _isEmptyScales = false;
            _anchored = false;
        }

        /// <summary>
        /// Represents collection of the ScaleMenuItems.
        /// </summary>
        public class ScaleMenuItemCollection : CollectionBase
        {
            public ScaleMenuItemCollection()
            {
            }

            /// <summary>
            /// Typed wrappers over the inner list of CollectionBase.
            /// </summary>
            public ScaleMenuItem this[int i] { get { return (ScaleMenuItem)List[i]; } }
            /// <summary>
            /// Creates an item whose Value stays -1, so choosing it changes only the scale.
            /// </summary>
            public int Add(double scale, string text)
            {
                return List.Add(new ScaleMenuItem(scale, text));
            }
            public int Add(ScaleMenuItem smi)
            {
                return List.Add(smi);
            }
            public void Insert(int index, ScaleMenuItem smi)
            {
                List.Insert(index, smi);
            }
            public void Remove(ScaleMenuItem smi)
            {
                List.Remove(smi);
            }
            public bool Contains(ScaleMenuItem smi)
            {
                return List.Contains(smi);
            }
            public void CopyTo(ScaleMenuItem[] array, int index)
            {
                List.CopyTo(array, index);
            }
            public int IndexOf(ScaleMenuItem smi)
            {
                return List.IndexOf(smi);
            }

            /// <summary>
            /// True only for exactly the four entries AddDefaultScales creates, in that order, with
            /// Value -1 and the same texts; the exact double comparisons hold because both sides
            /// come from the same literals.
            /// </summary>
            internal bool HasDefaultScales
            {
                get
                {
                    if (Count != 4)
                        return false;
                    if (this[0].Scale != 1 || this[0].Value != -1 || this[0].Text != "1:1")
                        return false;
                    if (this[1].Scale != (double)0.5 || this[1].Value != -1 || this[1].Text != "1:2")
                        return false;
                    if (this[2].Scale != (double)0.2 || this[2].Value != -1 || this[2].Text != "1:5")
                        return false;
                    if (this[3].Scale != (double)0.1 || this[3].Value != -1 || this[3].Text != "1:10")
                        return false;
                    return true;
                }
            }

            internal void AddDefaultScales()
            {
                Add(1, "1:1");
                Add(0.5, "1:2");
                Add(0.2, "1:5");
                Add(0.1, "1:10");
            }
        }

        /// <summary>
        /// A menu item in the <see cref="AxisScrollBar.ScaleMenuItems"/> that corresponds to the scale.
        /// </summary>
        public class ScaleMenuItem : ICloneable
        {
            /// <summary>
            /// Copies all three fields into a new item.
            /// </summary>
            object ICloneable.Clone()
            {
                ScaleMenuItem smi = new ScaleMenuItem();
                smi._scale = _scale;
                smi._text = _text;
                smi._value = _value;
                return smi;
            }

            public ScaleMenuItem()
            {
            }

            public ScaleMenuItem(double scale, string text)
            {
                _scale = scale;
                _text = text;
            }

            private double _scale;
            /// <summary>
            /// -1 lies outside 0..1, which OnScaleMenuItemClick treats as keeping the current
            /// position.
            /// </summary>
            private double _value = -1;
            private string _text = string.Empty;

            /// <summary>
            /// Gets or sets the scale that corresponds the menu item.
            /// </summary>
            [DefaultValue(0)]
            [XmlAttribute]
            [LocalizedDescription("Gets or sets the scale that corresponds to the menu item.")]
            public double Scale
            {
                get { return _scale; }
                set { _scale = value; }
            }

            /// <summary>
            /// Gets or sets the text of menu item.
            /// </summary>
            [DefaultValue("")]
            [XmlAttribute]
            [LocalizedDescription("Gets or sets the text of menu item.")]
            public string Text
            {
                get { return _text; }
                set { _text = value; }
            }

            /// <summary>
            /// Gets or sets the value that corresponds the menu item.
            /// </summary>
            [DefaultValue(-1d)]
            [XmlAttribute]
            [LocalizedDescription("Gets or sets the value that corresponds to the menu item.")]
            public double Value
            {
                get { return _value; }
                set { _value = value; }
            }

            /// <summary>
            /// Represents <see cref="AxisScrollBar.ScaleMenuItem"/> class in string format.
            /// </summary>
            /// <returns>String that represents class object.</returns>
            public override string ToString()
            {
                // Falls back to a fixed label when the text is null or empty.
                if (_text != null && _text.Length > 0)
                    return _text;
                return "ScaleMenuItem";
            }
        }
    }
}
