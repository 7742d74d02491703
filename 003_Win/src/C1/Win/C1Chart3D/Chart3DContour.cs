/*
 * Chart3DContour holds a chart group's contour levels and paints contour lines and filled zones
 * onto 3D surfaces with GDI+. RecalculateScale keeps the level list consistent with the settings.
 * In automatic mode it resizes the list to NumLevels, spaces values evenly over the data's contour
 * range and spreads the group's styles across them; in manual mode it keeps user values. Property
 * setters call NotifyChanges, which recalculates and requests a full redraw. The drawing methods
 * read _levelZ, which RefreshCache fills, and share the scratch arrays _nodesC1 and _nodesC2 and
 * the static pen _mpen.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Xml;

namespace C1.Win.C1Chart3D
{
    /// <summary>
    /// Represents the element that visualizes the contour surface in a chart.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class Chart3DContour : INotifyChanges
    {
        #region Private field definitions
        private Chart3DGroup _groupContainer; // Group, to which this element belongs
        private Chart3DData _data; // Element data
        private Chart3DContourStyles _styles;
        private bool _isContoured;
        private bool _isZoned;
        private ZoneMethodEnum _zoneMethod;
        private ContourMethodEnum _contourMethod;
        /// <summary>
        /// Static, so one pen is shared by every instance; DrawZones, DrawContourLines and
        /// DrawContourBands set its color and width before each use.
        /// </summary>
        private static Pen _mpen = new Pen(System.Drawing.Color.Empty, 0);

        // Contour number (total number of contour segments)
        private int _contourNumber = 10;
        /// <summary>
        /// In automatic mode RecalculateScale grows or shrinks this list to _contourNumber entries;
        /// in manual mode its count defines _contourNumber instead.
        /// </summary>
        private Chart3DContourLevelsCollection _levels = new Chart3DContourLevelsCollection();
        /// <summary>
        /// When true, level values are generated from the data range, Distribution's setter is
        /// ignored and its getter returns an empty array.
        /// </summary>
        internal bool autoDistributionFlag = true;
        // Polygons
        private PointF[] _nodesC1 = new PointF[4]; // Points of the first triangle (or quadrangle)
        /// <summary>
        /// Together with _nodesC1 a reusable four-point scratch polygon. In DrawContourSegments
        /// indices 0 and 1 hold the current level's edge and 3 and 2 the previous level's;
        /// DrawZones uses only _nodesC1.
        /// </summary>
        private PointF[] _nodesC2 = new PointF[4]; // Points of the second triangle (or quadrangle)

        // Levels sorted by Z (used to sort pieces of surface)
        private double[] _levelZ;
        #endregion
        #region Constructors

        /// <summary>
        /// At this point _styles is still null, so the RecalculateScale call returns at its first
        /// check; values and styles are assigned by a later RecalculateScale, after the Group
        /// setter has supplied styles.
        /// </summary>
        internal Chart3DContour(Chart3DGroup group, Chart3DData data)
        {
            _groupContainer = group;
            _data = data;
            InitializeClass();
            RecalculateScale();
        }
        /// <summary>
        /// Leaves _groupContainer and _data null; Group and Data have to be assigned before
        /// RecalculateScale can get past its style check, since it then reads both the styles and
        /// _data.
        /// </summary>
        internal Chart3DContour()
        {
            InitializeClass();
        }
        #endregion
        #region Internal properties
        #region Internal properties definition

        internal Chart3DGroup Group
        {
            get { return _groupContainer; }
            // Takes the owning chart's shared contour styles and registers this contour as their
            // owner; the value and its owning chart must be non-null.
            set
            {
                _groupContainer = value;
                _styles = _groupContainer._ownerChart.ContourStyles;
                _styles.Styles.OwnerContour = this;
            }
        }

        internal Chart3DData Data
        {
            set { _data = value; }
        }


        internal Chart3DContourStyles ContourStyles
        {
            get { return _styles; }
        }

        /// <summary>
        /// Reports false only when zones are on and there is at most one level, so no pair of
        /// levels exists to bound a zone.
        /// </summary>
        internal bool HasVisibleLevels
        {
            get
            {
                if (NumLevels <= 1 && _isZoned)
                    return false;
                return true;
            }
        }
        #endregion
        #endregion

        #region Event handlers
        /// <summary>
        /// Sets the collection's owner back-reference; both constructors call it before any level
        /// is added.
        /// </summary>
        private void InitializeClass()
        {
            _levels.Owner = this;
        }
        #endregion

        #region Public properties

        #region Public properties definition

        /// <summary>
        /// Gets levels list
        /// </summary>
        [LocalizedDescription("Gets levels list")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Editor(typeof(Chart3DContourLevelsCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public Chart3DContourLevelsCollection Levels
        {
            get { _levels.EnsureSorted(); return _levels; }
        }

        /// <summary>
        /// Gets or sets array of levels for contour calculation
        /// </summary>
        [Browsable(false)]
        [LocalizedDescription("Gets or sets array of levels for contour calculation")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public double[] Distribution
        {
            get
            {
                // Manual levels are exposed only in manual mode; with automatic distribution an
                // empty array is returned rather than the computed values.
                if (!autoDistributionFlag)
                    return _levels.GetManualLevels();
                return new double[0];
            }
            set
            {
                // In automatic mode the assignment is dropped without error, so AutoDistribution
                // has to be set to false first.
                if (!autoDistributionFlag)
                {
                    _levels.Clear();
                    _levels.AddRange(value);
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// Auto calculation of contour levels
        /// </summary>
        [LocalizedDescription("Auto calculation of contour levels")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(true)]
        [XmlAttribute]
        public bool AutoDistribution
        {
            get { return autoDistributionFlag; }
            // The change goes through NotifyChanges and RecalculateScale: switching to true
            // regenerates values and styles, switching to false keeps the current values and makes
            // NumLevels follow the list size.
            set
            {
                autoDistributionFlag = value;
                NotifyChanges();
            }
        }

        /// <summary>
        /// Gets or sets whether the chart is contoured.
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(false)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets whether the chart is contoured.")]
        public bool IsContoured
        {
            get { return _isContoured; }
            set
            {
                _isContoured = value;
                NotifyChanges();
            }
        }
        /// <summary>
        /// Gets or sets whether the chart is zoned.
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(false)]
        [XmlAttribute]
        [LocalizedDescription("Gets or sets whether the chart is zoned.")]
        public bool IsZoned
        {
            get { return _isZoned; }
            set
            {
                _isZoned = value;
                NotifyChanges();
            }
        }
        /// <summary>
        /// Gets or sets zone calculation method
        /// </summary>
        [LocalizedDescription("Gets or sets zone calculation method")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(ZoneMethodEnum.Contours)]
        [XmlAttribute]
        public ZoneMethodEnum ZoneMethod
        {
            get { return _zoneMethod; }
            set
            {
                _zoneMethod = value;
                NotifyChanges();
            }
        }
        /// <summary>
        /// Gets or sets the contour calculation method.
        /// </summary>
        [LocalizedDescription("Gets or sets the contour calculation method.")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(ContourMethodEnum.Default)]
        [XmlAttribute]
        public ContourMethodEnum ContourMethod
        {
            get { return _contourMethod; }
            set 
            {
                _contourMethod = value;
                // The group's triangle strip is reinitialized before NotifyChanges requests the
                // redraw; a contour without a group only stores the value.
                if (_groupContainer != null)
                {
                    _groupContainer._initializeTriangleStrip();
                }
                NotifyChanges();
            }
        }
        /// <summary>
        /// Gets or sets numbers of contours
        /// </summary>
        [LocalizedDescription("Gets or sets numbers of contours")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(10)]
        [XmlAttribute]
        public int NumLevels
        {
            get { return _contourNumber; }
            set
            {
                // Values equal to the current count or outside 1 to 1000 are ignored without
                // error. An accepted value also switches back to automatic distribution, so manual
                // level values are overwritten by the recalculation.
                if (_contourNumber != value)
                {
                    if (value > 0 && value <= 1000)
                    {
                        _contourNumber = value;
                        autoDistributionFlag = true;
                        RecalculateScale();
                        NotifyChanges();
                    }
                }
            }
        }

        #endregion
        #endregion

        #region Private methods

        /// <summary>
        /// Nothing happens until styles are attached; an empty style list is reset to defaults
        /// first so the style mapping below has entries to pick from.
        /// </summary>
        private void RecalculateScale()
        {
            if (_styles == null)
                return;
            if (ContourStyles.Styles.Count == 0 )
            {
                ContourStyles.Styles.ResetDefaults();
            }
            int i;
            // Automatic mode trims or pads the list at its end to exactly _contourNumber entries;
            // manual mode lets the list win and makes _contourNumber follow its count.
            if (autoDistributionFlag)
            {
                if (_contourNumber > _levels.Count)
                {

                    int d = _contourNumber - _levels.Count;
                    for (i = 0; i < d; i++)
                    {
                        _levels.Add(new Chart3DContourLevel());
                    }

                }
                else if (_contourNumber < _levels.Count)
                {

                    int d = _levels.Count - _contourNumber;
                    for (i = 0; i < d; i++)
                    {
                        _levels.RemoveAt(_levels.Count - 1);
                    }
                }
            }
            else
            {
                _levels.EnsureSorted();
                _contourNumber = _levels.Count;
            }
            double min_val = _data.GetMinContourValue();
            double max_val = _data.GetMaxContourValue();

            // n levels leave n - 1 gaps, e.g. min 0, max 100 and n 5 give interval 25 and levels
            // 0, 25, 50, 75, 100. With n 1 the interval is not finite, but the single level has j
            // 0 = n - 1 and takes max_val.
            double interval = (max_val - min_val) / (_contourNumber - 1);

            int j = 0;
            foreach (object o in _levels)
            {
                Chart3DContourLevel l = null;
                if (o is Chart3DContourLevel)
                {
                    l = (Chart3DContourLevel)o;
                }
                if (autoDistributionFlag)
                {
                    // The last level is set to max_val directly instead of min_val + interval * j,
                    // so floating-point rounding cannot leave it just below the data maximum.
                    if (j == _contourNumber - 1)
                    {
                        l.levelValue = max_val;
                    }
                    else
                    {
                        l.levelValue = (min_val + interval * j);
                    }
                }
                // Styles are spread by integer division so the first level gets the first style
                // and the last level the last: with 5 styles and 10 levels, j 0 maps to 0, j 4 to
                // 16 / 9 = 1 and j 9 to 4. Manual levels keep their style unless it is null.
                if (autoDistributionFlag || l.Style == null)
                {
                    if (_levels.Count != 1)
                    {
                        l.Style = ContourStyles[j * (ContourStyles.Styles.Count - 1) / (_levels.Count - 1)];
                    }
                    else
                    {
                        l.Style = ContourStyles[0];
                    }
                }
                j++;
            }
        }

        /// <summary>
        /// Draws horizontal slices through the two edges pts[0]-pts[1] and pts[1]-pts[2]: each
        /// level's viewport Z lifts both edges, and the area between consecutive levels is filled
        /// when zoned and outlined when contoured. Level heights are clamped to the range zMin to
        /// zMax.
        /// </summary>
        internal void DrawContourSegments(Graphics g, Chart3DView view, PointF[] pts, double zMin, double zMax, bool lightBFill)
        {
            if (_isContoured == false && _isZoned == false)
                return;
            Pen pen = new Pen(System.Drawing.Color.Empty);
            SolidBrush brush = new SolidBrush(System.Drawing.Color.Empty);
            Chart3DV3 p1 = new Chart3DV3(0, 0, 0);
            Chart3DV3 p2 = new Chart3DV3(0, 0, 0);
            Chart3DV3 p3 = new Chart3DV3(0, 0, 0);
            bool flag = true;
            bool top = false;
            for (int i = 0; i < _levels.Count; i++)
            {
                double z = view.ViewportZTransform(AxisTypeEnum.AxisZ, this[i].Level);
                // A level below zMin is skipped unless it is the last one or the next level
                // reaches zMin; then it is clamped to zMin so the first band starts at the bottom.
                // Viewport Z 5, 15, 25 with zMin 10 and zMax 20 give bands 10 to 15 and 15 to 20.
                if (z < zMin)
                {
                    if (i != _levels.Count - 1 && view.ViewportZTransform(AxisTypeEnum.AxisZ, this[i + 1].Level) < zMin)
                        continue;
                    else
                        z = zMin;
                }
                // Clamping to zMax and setting top lets this level's band still be drawn; the
                // break after drawing then ends the loop.
                if (z > zMax)
                {
                    z = zMax;
                    top = true;
                }
                p1.Set(pts[0].X, pts[0].Y, z);
                p2.Set(pts[1].X, pts[1].Y, z);
                p3.Set(pts[2].X, pts[2].Y, z);
                p1.Side(view.Perspective);
                p2.Side(view.Perspective);
                p3.Side(view.Perspective);

                _nodesC1[0].X = (float)p1.pX;
                _nodesC1[1].X = (float)p2.pX;
                _nodesC1[0].Y = (float)p1.pY;
                _nodesC1[1].Y = (float)p2.pY;

                _nodesC2[0].X = (float)p2.pX;
                _nodesC2[1].X = (float)p3.pX;
                _nodesC2[0].Y = (float)p2.pY;
                _nodesC2[1].Y = (float)p3.pY;

                // The first kept level only records its edges; from the second on there is a
                // previous edge to close the quadrangles.
                if (flag == false)
                {
                    if (lightBFill)
                    {
                        // The band between two levels takes the previous level's fill color;
                        // without lighting fill it is painted in the view's background color.
                        brush.Color = this[i - 1].Style.FillColor;
                    }
                    else
                    {
                        brush.Color = view.BackColor;
                    }

                    if (_isZoned)
                    {
                        g.FillPolygon(brush, _nodesC1);
                        g.FillPolygon(brush, _nodesC2);
                    }

                    if (_isContoured)
                    {
                        pen.Color = this[i].Style.LineStyle.Color;
                        // A zero-width GDI+ pen draws a one-pixel line regardless of the
                        // transform.
                        pen.Width = 0.0f;
                        g.DrawLine(pen, _nodesC1[0], _nodesC1[1]);
                        g.DrawLine(pen, _nodesC2[0], _nodesC2[1]);

                        // Indices 2 and 3 hold the previous level's edge, which is drawn in that
                        // level's line color.
                        pen.Color = this[i - 1].Style.LineStyle.Color;
                        pen.Width = 0.0f;
                        g.DrawLine(pen, _nodesC1[2], _nodesC1[3]);
                        g.DrawLine(pen, _nodesC2[2], _nodesC2[3]);
                    }
                }
                if (top) break;
                // The current edge is copied to indices 3 and 2 in reverse, so the next quadrangle
                // runs 0, 1 along the new level and back 2, 3 along this one without crossing
                // itself.
                _nodesC1[3].X = _nodesC1[0].X;
                _nodesC1[2].X = _nodesC1[1].X;
                _nodesC1[3].Y = _nodesC1[0].Y;
                _nodesC1[2].Y = _nodesC1[1].Y;

                _nodesC2[3].X = _nodesC2[0].X;
                _nodesC2[2].X = _nodesC2[1].X;
                _nodesC2[3].Y = _nodesC2[0].Y;
                _nodesC2[2].Y = _nodesC2[1].Y;
                flag = false;
            }
        }

        /// <summary>
        /// True when val lies between the two bounds with the lower end included and the upper
        /// excluded: bounds 2 and 6 accept 2 but not 6, in either order. Equal bounds accept
        /// nothing, which keeps InterpolateNCross from dividing by zero.
        /// </summary>
        private bool CheckCross(double min, double max, double val)
        {
            return (val >= min && val < max) || (val >= max && val < min);
        }

        /// <summary>
        /// Finds where val crosses the edge Min to Max by linear interpolation on vZ, e.g. vZ 0 and
        /// 10 with val 4 give interp 0.4 along x, y and z, then projects the point into PPP. A
        /// depthOverride of float.MaxValue means no override. Without a crossing, PPP is untouched
        /// and false is returned.
        /// </summary>
        private bool InterpolateNCross(Chart3DView view, GridPoint Min, GridPoint Max, double val, ref Chart3DV3 PPP, double depthOverride)
        {
            if (CheckCross(Min.vZ, Max.vZ, val))
            {
                double interp = (val - Min.vZ) / (Max.vZ - Min.vZ);
                if (depthOverride == float.MaxValue)
                {
                    PPP.Set(Min.x + interp * (Max.x - Min.x), Min.y + interp * (Max.y - Min.y), Min.z + interp * (Max.z - Min.z));
                }
                else
                {
                    PPP.Set(Min.x + interp * (Max.x - Min.x), Min.y + interp * (Max.y - Min.y), depthOverride);
                }
                PPP.Side(view.PerspectiveZRange);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Method for Sorting levels by Z value.
        /// </summary>
        internal void RefreshCache()
        {
            if (_levels != null)
            {
                // The draw methods and GetLevelColor index _levelZ by level position, so this has
                // to run after any change to the levels and before the next paint.
                _levelZ = _levels.FillLevels(_levelZ);
            }
        }

        /// <summary>
        /// Internal method for filling surface pieces with contour (triangle based).
        /// </summary>
        internal void DrawZones(Graphics g, Chart3DView view, SolidBrush brush, Chart3DTriangleStrip tri, double depthOverride,
           bool fillSurface, bool paintC, bool paintZ, SolidBrush brushFirstLevelZone)
        {
            // Paints one triangle by stacking fills: the whole triangle first gets the color of
            // the band holding its lowest vertex, then each higher level paints the part above it
            // over the lower bands. The branches read Z1 >= Z2 >= Z3, with angles[0] highest, and
            // _levelZ ascending.
            if (!fillSurface && !paintC)
                return;
            Chart3DV3 pppMin = new Chart3DV3(0, 0, 0);
            Chart3DV3 pppMax = new Chart3DV3(0, 0, 0);
            // With a depth override the precomputed 2D points in tri.department are used,
            // otherwise the projected vertices; index 3 repeats index 2 so the four-point array is
            // the plain triangle.
            if (depthOverride != float.MaxValue)
            {
                _nodesC1[0] = tri.department[0];
                _nodesC1[1] = tri.department[1];
                _nodesC1[2] = tri.department[2];
                _nodesC1[3] = tri.department[2];
            }
            else
            {
                _nodesC1[0].X = tri.angles[0].pX;
                _nodesC1[0].Y = tri.angles[0].pY;
                _nodesC1[1].X = tri.angles[1].pX;
                _nodesC1[1].Y = tri.angles[1].pY;
                _nodesC1[2].X = tri.angles[2].pX;
                _nodesC1[3].X = tri.angles[2].pX;
                _nodesC1[2].Y = tri.angles[2].pY;
                _nodesC1[3].Y = tri.angles[2].pY;
            }
            double Z1 = tri.angles[0].vZ;
            double Z2 = tri.angles[1].vZ;
            double Z3 = tri.angles[2].vZ;
            Pen pen = null;
            // The inverse of the transform's X scale keeps lines about one device unit wide: a
            // scale of 2 gives 0.5.
            float lineWidth = 1 / g.Transform.Elements[0];
            // When the lowest vertex is below every level, or there are no levels, the base color
            // is the first-level-zone brush; the Count check short-circuits before _levelZ[0] is
            // read.
            if ((_levels.Count == 0 || Z3 < _levelZ[0]) && paintZ)
            {
                g.FillPolygon(brushFirstLevelZone, _nodesC1);
            }


            int num = _levels.Count;
            for (int i = 0, j = num; i < j; i++)
            {
                double currZ = _levelZ[i];
                double prevZ;
                if (i != num - 1)
                {
                    prevZ = _levelZ[i + 1];
                }
                else
                {
                    // prevZ holds the next higher level. The last level has none, and this 0 is
                    // never compared, since each use is behind i != num - 1 or a short-circuit.
                    prevZ = 0;
                }

                // Levels ascend, so once one lies above the highest vertex no later level can
                // touch the triangle.
                if (currZ > Z1)
                    break;

                // Levels whose band ends at or below the lowest vertex are skipped; the last
                // level's band is open-ended and is always considered.
                if (i == num - 1 || !(prevZ < Z3))
                {
                    // Per-level style brush and pen replace the caller's brush only when contours
                    // and zones are both painted and zones are not cell-based.
                    if (paintC && paintZ && ZoneMethod != ZoneMethodEnum.Cells)
                    {
                        Chart3DContourStyle ls = _levels[i].Style;
                        brush = ls.FillBrush;
                        pen = ls.LinePen;
                        pen.Width = lineWidth;
                    }
                    // With surface fill and contours off, a translucent brush is made opaque, e.g.
                    // alpha 128 becomes the same color at alpha 255, with a matching pen.
                    if (fillSurface && paintC == false && brush != null)
                    {
                        if (brush.Color.A != 255)
                        {
                            brush = new SolidBrush(System.Drawing.Color.FromArgb(255, brush.Color));
                            pen = new Pen(brush.Color, lineWidth);
                        }
                    }

                    if (pen == null && brush != null)
                    {
                        pen = new Pen(brush.Color, lineWidth);
                    }
                    if (i != num - 1)
                    {
                        // The band spans the whole triangle: fill it once and stop, since every
                        // later level lies above Z1.
                        if (currZ <= Z3 && prevZ >= Z1)
                        {
                            if (brush != null)
                                g.FillPolygon(brush, _nodesC1);
                            break;
                        }
                        // The band holds the lowest vertex but not the top: the whole triangle
                        // gets this color as its base and the loop goes on, so higher levels paint
                        // over the upper part.
                        if (currZ < Z3 && prevZ >= Z3 && prevZ < Z1)
                        {
                            if (brush != null)
                                g.FillPolygon(brush, _nodesC1);
                            continue;
                        }
                    }
                    else if (brushFirstLevelZone != null && currZ <= Z3)
                    {
                        // For the last level, a level at or below the lowest vertex covers the
                        // whole triangle with the first-level-zone brush.
                        g.FillPolygon(brushFirstLevelZone, _nodesC1);
                        break;
                    }

                    // _mpen takes the level's line color for the contour line drawn between the
                    // two crossing points below.
                    if (fillSurface)
                    {
                        _mpen.Color = _levels[i].Style.LineStyle.Color;
                        _mpen.Width = lineWidth;
                    }
                    // The level crosses the lower part: crossings lie on edges 2-0 and 2-1, and
                    // the quadrangle 0, 1, pppMax, pppMin is the part at or above the level. With
                    // Z1 10, Z2 6, Z3 2 and levels 0, 4, 8: level 0 fills the whole triangle,
                    // level 4 this quadrangle, level 8 the next branch.
                    if (currZ >= Z3 && currZ < Z2)
                    {
                        InterpolateNCross(view, tri.angles[2], tri.angles[0], currZ, ref pppMin, depthOverride);
                        InterpolateNCross(view, tri.angles[2], tri.angles[1], currZ, ref pppMax, depthOverride);

                        _nodesC1[2].X = (float)pppMax.pX;
                        _nodesC1[2].Y = (float)pppMax.pY;
                        _nodesC1[3].X = (float)pppMin.pX;
                        _nodesC1[3].Y = (float)pppMin.pY;
                        if (brush != null)
                        {
                            // The last level paints with the first-level-zone brush instead of its
                            // own style; with that brush null nothing is filled here.
                            if (i == _levels.Count -1)
                            {
                                if (brushFirstLevelZone != null)
                                {
                                    g.FillPolygon(brushFirstLevelZone, _nodesC1);

                                    // The two sides lying on triangle edges are stroked in the
                                    // fill color; the using block disposes this temporary pen.
                                    using (Pen tmpPEN = new Pen(brushFirstLevelZone, lineWidth))
                                    {
                                        g.DrawLine(tmpPEN, _nodesC1[0].X, _nodesC1[0].Y, _nodesC1[3].X, _nodesC1[3].Y);
                                        g.DrawLine(tmpPEN, _nodesC1[1].X, _nodesC1[1].Y, _nodesC1[2].X, _nodesC1[2].Y);
                                    }
                                }
                            }
                            else
                            {
                                g.FillPolygon(brush, _nodesC1);
                                if (!fillSurface)
                                {
                                    g.DrawLine(pen, _nodesC1[0].X, _nodesC1[0].Y, _nodesC1[3].X, _nodesC1[3].Y);
                                    g.DrawLine(pen, _nodesC1[1].X, _nodesC1[1].Y, _nodesC1[2].X, _nodesC1[2].Y);
                                }
                            }

                        }

                        if (fillSurface && _mpen != null)
                        {
                            g.DrawLine(_mpen,
                                (float)pppMin.pX,
                                (float)pppMin.pY, 
                                (float)pppMax.pX,
                                (float)pppMax.pY
                                );
                        }
                    }

                    // The level crosses the upper part: crossings lie on edges 2-0 and 1-0, so
                    // node 1 moves to the top vertex and the polygon becomes the triangle top,
                    // pppMax, pppMin. Levels ascend, so any later level also lands here and the
                    // moved node 1 stays valid.
                    if (currZ >= Z2 && currZ < Z1)
                    {
                        InterpolateNCross(view, tri.angles[2], tri.angles[0], currZ, ref pppMin, depthOverride);
                        InterpolateNCross(view, tri.angles[1], tri.angles[0], currZ, ref pppMax, depthOverride);
                        if (depthOverride != float.MaxValue)
                        {
                            _nodesC1[1] = tri.department[0];
                        }
                        else
                        {
                            _nodesC1[1].X = tri.angles[0].pX;
                            _nodesC1[1].Y = tri.angles[0].pY;
                        }

                        _nodesC1[2].X = (float)pppMax.pX;
                        _nodesC1[2].Y = (float)pppMax.pY;
                        _nodesC1[3].X = (float)pppMin.pX;
                        _nodesC1[3].Y = (float)pppMin.pY;
                        if (brush != null)
                        {
                            if (i == _levels.Count - 1)
                            {
                                if (brushFirstLevelZone != null)
                                {
                                    g.FillPolygon(brushFirstLevelZone, _nodesC1);

                                    using (Pen tmpPEN = new Pen(brushFirstLevelZone, lineWidth))
                                    {
                                        g.DrawLine(tmpPEN, _nodesC1[0].X, _nodesC1[0].Y, _nodesC1[3].X, _nodesC1[3].Y);
                                        g.DrawLine(tmpPEN, _nodesC1[1].X, _nodesC1[1].Y, _nodesC1[2].X, _nodesC1[2].Y);
                                    }
                                }
                            }
                            else
                            {
                                g.FillPolygon(brush, _nodesC1);
                                if (!fillSurface)
                                {
                                    g.DrawLine(pen, _nodesC1[0].X, _nodesC1[0].Y, _nodesC1[3].X, _nodesC1[3].Y);
                                    g.DrawLine(pen, _nodesC1[1].X, _nodesC1[1].Y, _nodesC1[2].X, _nodesC1[2].Y);
                                }
                            }

                        }

                        if (fillSurface && _mpen != null)
                        {
                            g.DrawLine(_mpen,
                                (float)pppMin.pX,
                                (float)pppMin.pY,
                                (float)pppMax.pX,
                                (float)pppMax.pY
                                );
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Handles one four-corner cell. Unless contours are painted, one triangle of it is filled
        /// first: 1-4-3 with the zone brush when reverseBarrelColorDir is set, else 1-3-2 with the
        /// elevation surface brush or the given brush. Then each level's contour through the cell
        /// is traced and, with fillSurface, drawn.
        /// </summary>
        internal void DrawContourLines(Graphics g, Chart3DView view, SolidBrush brush, Chart3DTriangleStrip tri, double depthOverride,
          bool fillSurface, bool paintC, bool paintZ, SolidBrush brushZoneColor)
        {
            if (!fillSurface && !paintC)
                return;
            // A cell without corners has nothing to fill or trace.
            if (tri.Corner1 == null)
                return;

            int num = _levels.Count;

            PointF point1 = new PointF(tri.Corner1.pX, tri.Corner1.pY);
            PointF point2 = new PointF(tri.Corner2.pX, tri.Corner2.pY);
            PointF point3 = new PointF(tri.Corner3.pX, tri.Corner3.pY);
            PointF point4 = new PointF(tri.Corner4.pX, tri.Corner4.pY);

            if (!paintC)
            {
                if (tri.reverseBarrelColorDir)
                {
                    if (brushZoneColor != null)
                        g.FillPolygon(brushZoneColor, new PointF[] { point1,
                                                            point4, 
                                                            point3
                                                            });

                }
                else if (tri.numBarrel)
                {
                    g.FillPolygon(_groupContainer.Elevation.SurfaceBrush, new PointF[] { point1, 
                                                    point3,
                                                    point2
                                                    });

                }
                else if (brush != null)
                {
                    g.FillPolygon(brush, new PointF[] { point1, 
                                                        point3,
                                                        point2
                                                        });
                }
            }

            for (int i = 0; i < num; i++)
            {
                double value = _levelZ[i];
                ContourGeometry geometry = ContourTracer.Trace(
                    new PointF(tri.Corner1.pX, tri.Corner1.pY),
                    new PointF(tri.Corner2.pX, tri.Corner2.pY),
                    new PointF(tri.Corner3.pX, tri.Corner3.pY),
                    new PointF(tri.Corner4.pX, tri.Corner4.pY),
                    tri.Corner1.z, tri.Corner2.z, tri.Corner3.z, tri.Corner4.z, value);
                if (fillSurface && geometry.Points.Count > 0)
                {
                    _mpen.Color = this[i].Style.LineStyle.Color;
                    _mpen.Width = 0;
                    // Points are read as consecutive pairs, each pair one segment, so Trace has to
                    // return an even number of points.
                    for (int j = 0; j < geometry.Points.Count; j += 2)
                    {
                        g.DrawLine(_mpen, geometry.Points[j], geometry.Points[j + 1]);
                    }
                }
            }

        }

        /// <summary>
        /// Builds band polygons between each pair of adjacent levels with
        /// ContourTracer.ClassifyCell, num - 1 bands at most and none with fewer than two levels.
        /// Each carries the lower level's fill brush and line color, and all are painted after a
        /// depth sort.
        /// </summary>
        internal void DrawContourBands(Graphics g, Chart3DView view, SolidBrush brush, Chart3DTriangleStrip tri, double depthOverride,
           bool fillSurface, bool paintC, bool paintZ, SolidBrush brushZoneColor)
        {
            if (!fillSurface && !paintC)
                return;
            if (tri.Corner1 == null)
                return;
            int num = _levels.Count;

            List<ContourBand> bands = new List<ContourBand>();

            for (int i = 0; i < num-1; i++)
            {
                Chart3DContourStyle ls = _levels[i].Style;
                SolidBrush zoneBrush = ls.FillBrush;
                               
                double value = _levelZ[i];
                double nextValue = i != num - 1 ? 
                                   _levelZ[i + 1] 
                                   : value;
                PolygonCollection polygons = ContourTracer.ClassifyCell(tri.Corner1, tri.Corner2, tri.Corner3, tri.Corner4,
                    tri.Corner1.z, tri.Corner2.z, tri.Corner3.z, tri.Corner4.z, value, nextValue);
                foreach (ContourPolygon polygon in polygons.Polygons)
                {
                    bands.Add(new ContourBand(zoneBrush, ls.LineStyle.Color, polygon.Vertices, polygon.Indices, view));
                }
            }
            // Sorting puts the greatest mean Z first; when the view's forward vector has a
            // positive Z component the list is reversed, so the paint order follows the viewing
            // direction along Z.
            bands.Sort();
            Chart3DV3 zAxis = new Chart3DV3(0, 0, 1);
            if (zAxis.Dot(view.Forward) > 0)
                bands.Reverse();

            foreach (ContourBand band in bands)
            {
                int len = band.Triangles.Length;
                // Every vertex is projected with the Z-range perspective; the whole vertex list is
                // filled as one polygon, and Indices pairs give the segments drawn in the band
                // color.
                PointF[] points = new PointF[band.Triangles.Length];
                for (int j = 0; j < len; j++)
                {
                    Point3D p = band.Triangles[j];
                    Chart3DV3 p3 = new Chart3DV3(p.X, p.Y, p.Z);
                    p3.Side(view.PerspectiveZRange);
                    points[j] = new PointF((float)p3.pX, (float)p3.pY);
                }
                if (paintC)
                    g.FillPolygon(band.BandBrush, points);
                if (fillSurface && band.Indices != null)
                {
                    _mpen.Color = band.BandColor;
                    _mpen.Width = 0;
                    for (int j = 0; j < band.Indices.Length; j += 2)
                    {
                        g.DrawLine(_mpen, points[band.Indices[j]], points[band.Indices[j + 1]]);
                    }
                }

            }

        }

        /// <summary>
        /// Draws cell sides 1-4 and 3-2 as the first pair and 4-3 and 1-2 as the second. CellType 1
        /// to 4 each omits the two sides meeting at one corner: 1 at corner 3, 2 at corner 2, 3 at
        /// corner 1, 4 at corner 4. Nothing is drawn with a null pen.
        /// </summary>
        internal void DrawCellEdges(Graphics g, Chart3DTriangleStrip tri, Pen pen, bool drawFirstPair, bool drawSecondPair)
        {
            if (pen != null)
            {
                PointF point1 = new PointF(tri.Corner1.pX, tri.Corner1.pY);
                PointF point2 = new PointF(tri.Corner2.pX, tri.Corner2.pY);
                PointF point3 = new PointF(tri.Corner3.pX, tri.Corner3.pY);
                PointF point4 = new PointF(tri.Corner4.pX, tri.Corner4.pY);
                if (drawFirstPair)
                {
                    if (tri.CellType != 4 && tri.CellType != 3)
                        g.DrawLine(pen, point1, point4);
                    if (tri.CellType != 1 && tri.CellType != 2)
                        g.DrawLine(pen, point3, point2);
                }
                if (drawSecondPair)
                {
                    if (tri.CellType != 1 && tri.CellType != 4)
                        g.DrawLine(pen, point4, point3);
                    if (tri.CellType != 2 && tri.CellType != 3)
                        g.DrawLine(pen, point1, point2);
                }
            }
        }

        /// <summary>
        /// Returns the largest ChartMath.GetOrderOfMagnitude result over the gaps between
        /// consecutive levels, or int.MinValue with fewer than two levels; it loops on NumLevels,
        /// so the list count and NumLevels must agree.
        /// </summary>
        private int GetMaxLevelMagnitude()
        {
            int max = int.MinValue;
            for (int i = 0; i < NumLevels - 1; i++)
            {
                int magnitude = ChartMath.GetOrderOfMagnitude(_levels[i + 1].Level - _levels[i].Level);
                if (magnitude > max)
                    max = magnitude;
            }
            return max;
        }

        /// <summary>
        /// Widest formatted text among the levels, each rounded as GetLegendText rounds it; the
        /// last level is left out. Rounding is capped at 15 decimals, the most Math.Round accepts.
        /// </summary>
        private int GetMaxLevelTextLength(int digits, string format)
        {
            int max = 0;
            for (int i = 0; i < NumLevels - 1; i++)
            {
                double value = Math.Round(_levels[i].Level, Math.Min(digits + 1, 15));
                int length = value.ToString(format, CultureInfo.CurrentCulture).Length;
                if (length > max)
                    max = length;
            }
            return max;
        }

        internal string GetLegendText(int index, LegendTypeEnum legendType, string format, string separator)
        {
            string text = "";
            _levels.EnsureSorted();
            if (_levels.Count == 0)
                return text;
            int digits = GetMaxLevelMagnitude();
            // Clamping to -1 keeps digits + 1 at zero or more, since Math.Round rejects a negative
            // decimal count; digits 2 rounds values to 3 decimals.
            if (digits < -1)
                digits = -1;
            int width = GetMaxLevelTextLength(digits, format);
            double value;
            // A leading '-' in the format turns padding off and is stripped before formatting;
            // width was measured with the prefix, but it is applied only when there is no prefix.
            bool noPadding = format != null && format.Length > 0 && format[0] == '-';
            if (noPadding)
                format = format.Substring(1);
            // Continuous legends label one level, at any index from 0 to NumLevels - 1, given at
            // least two levels. Stepped legends join level index and index + 1 with separator:
            // levels 0, 25, 50 with format "0" and separator " - " give "25 - 50" at index 1.
            // Other indexes give an empty string.
            if (legendType == LegendTypeEnum.Continuous && NumLevels > 1 && index >= 0 && index < NumLevels)
            {
                value = Math.Round(Levels[index].Level, Math.Min(digits + 1, 15));
                text = value.ToString(format, CultureInfo.CurrentCulture);
                if (!noPadding)
                    text = text.PadLeft(width);
            }
            if (legendType == LegendTypeEnum.Stepped && index >= 0 && index < NumLevels - 1)
            {
                value = Math.Round(Levels[index].Level, Math.Min(digits + 1, 15));
                double nextValue = Math.Round(Levels[index + 1].Level, Math.Min(digits + 1, 15));
                if (noPadding)
                {
                    text = value.ToString(format, CultureInfo.CurrentCulture) + separator +
                        nextValue.ToString(format, CultureInfo.CurrentCulture);
                }
                else
                {
                    text = value.ToString(format, CultureInfo.CurrentCulture).PadLeft(width) + separator +
                        nextValue.ToString(format, CultureInfo.CurrentCulture).PadLeft(width);
                }
            }
            return text;
        }
        #endregion

        /// <summary>
        /// Gets <see cref="Chart3DContourLevel"/> with specified index.
        /// </summary>
        /// <value> The <see cref="Chart3DContourLevel"/> value.</value>
        public Chart3DContourLevel this[int i]
        {
            get
            {
                // An index at or past the end returns null instead of throwing.
                if (_levels != null && i < _levels.Count)
                {
                    return _levels[i];
                }
                return null;
            }
        }



        #region INotifyChanges interface members

        /// <summary>
        /// Gets notifications on change element appearance.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void NotifyChanges()
        {
            // The level calculation reruns before the repaint is requested, so the redraw sees the
            // updated levels.
            RecalculateScale();
            InvalidateOwner();
        }

        /// <summary>
        /// Flags the chart area for a full re-render; Invalidate is called only when the area has a
        /// legend.
        /// </summary>
        internal void InvalidateOwner()
        {
            if (_groupContainer != null && _groupContainer._ownerChart != null && _groupContainer._ownerChart._area != null)
            {
                _groupContainer._ownerChart._area._renderFull = true;
                if (_groupContainer._ownerChart._area.Legend != null)
                {
                    _groupContainer._ownerChart._area.Invalidate();
                }
            }
        }
        #endregion

        /// <summary>
        /// Finds the band with _levelZ[i] &lt;= value &lt; _levelZ[i + 1] and returns level i's
        /// fill color. Levels 0, 10, 20 give level 0's color for 5, level 2's for exactly 20, and
        /// defColor for -1 or 25. RefreshCache must have run, as _levelZ is read without a null
        /// check.
        /// </summary>
        internal Color GetLevelColor(double value, Color defColor)
        {
            if (_levelZ.Length == 0)
            {
                return defColor;
            }
            if (_levelZ[0] > value)
            {
                return defColor;
            }

            int max = _levels.Count - 1;
            for (int i = 0; i < max; i++)
            {
                double upper = _levelZ[i];
                double lower = _levelZ[i + 1];
                if (upper <= value && lower > value)
                {
                    return this[i].Style.FillColor;
                }
            }
            if (this[max].Level == value)
                return this[max].Style.FillColor;

            return defColor;
        }

        /// <summary>
        /// True when level count, distribution mode, both contour and zone flags and zone method
        /// equal their property defaults; ContourMethod is not compared.
        /// </summary>
        internal bool IsDefaultConfig()
        {
            return _contourNumber == 10 && autoDistributionFlag &&
                !_isContoured && !_isZoned &&
                _zoneMethod == ZoneMethodEnum.Contours;
        }

        /// <summary>
        /// One band polygon with its brush, line color, line index pairs and the mean Z of its
        /// vertices as sort key.
        /// </summary>
        private class ContourBand : IComparable<ContourBand>
        {
            private Brush _bandBrush;
            private Color _bandColor;
            private Point3D[] _triangles;
            private int[] _indices;
            private double _depth;

            public Brush BandBrush { get { return _bandBrush; } private set { _bandBrush = value; } }
            public Color BandColor { get { return _bandColor; } private set { _bandColor = value; } }
            public Point3D[] Triangles { get { return _triangles; } private set { _triangles = value; } }
            public int[] Indices { get { return _indices; } private set { _indices = value; } }

            public ContourBand(Brush brush, Color color, Point3D[] triangles, int[] indices, Chart3DView view)
            {
                BandBrush = brush;
                BandColor = color;
                Triangles = triangles;
                Indices = indices;
                int count = triangles.Length;
                double sumZ = 0;
                for (int i = 0; i < count; i++)
                {
                    sumZ += triangles[i].Z;
                }
                // Depth is the plain average of vertex Z: Z values 1, 2 and 6 give 3.
                _depth = sumZ / count;
            }

            /// <summary>
            /// Orders by depth descending: a band with greater depth sorts before one with smaller
            /// depth, and equal depths compare as 0.
            /// </summary>
            public int CompareTo(ContourBand other)
            {
                if (_depth > other._depth)
                    return -1;
                if (_depth < other._depth)
                    return 1;
                return 0;
            }
        }
    }
}
