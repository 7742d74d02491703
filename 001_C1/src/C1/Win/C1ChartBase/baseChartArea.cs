namespace C1.Win.C1ChartBase
{
    using System.Drawing;
    using System.Windows.Forms;
    using System.ComponentModel;

    /// <summary>
    /// Represents a chart area.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    public abstract class baseChartArea : baseChartRect
    {
        /// <summary>
        /// The style, when present, is top-aligned vertically and marked as the default style; the
        /// area is west-placed, visible, with a hit value of 5.
        /// </summary>
        internal baseChartArea(baseChartStyle a, iChartRect b)
            : base(a, b)
        {
            if (ChartStyle != null)
            {
                ChartStyle.AlignVert = C1.Util.Styles.AlignVertEnum.Top;
            }
            this.m_compass = CompassEnum.West;
            this.m_visible = true;
            this.HitValue = 5;
            if (m_ChartStyle != null)
            {
                m_ChartStyle.setAsDefaultStyle();
            }
        }

        internal Style2 GetStyle(string bindFont)
        {
            // The style of that name in the chart's sheet, else the base style.
            StyleRenderer sheet = m_ChartStyle.BaseStyle.Context;
            return sheet.HasStyle(bindFont) ? sheet.GetStyle(bindFont) : m_ChartStyle.BaseStyle;
        }

        #region automatic size/location
        /// <summary>
        /// Based on the <see cref="C1.Win.C1ChartBase.elementBounds.IsAutomatic"/> property, this property set or
        /// not the automatic size location.
        /// </summary>
        /// <param name="g">
        /// <paramref name="g"/> parameter.
        /// </param>
        /// <param name="r">
        /// The text area where the header and the footer are going to be drawn. The chart height is minus the footer height
        /// and the chart width is minus the header height.
        /// </param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public override void AutoPosition(Graphics g, Rectangle r)
        {
            // Only positive defaults are scaled by DrawFactor; a negative default means automatic
            // and is replaced below. Example: width 200 with factor 1.5 gives 300.
            int nWidth = SizeDefault.Width;
            int nHeigth = SizeDefault.Height;
            int nX = LocationDefault.X;
            int nY = LocationDefault.Y;
            if (nX > 0)
            {
                nX = (int)(nX * DrawFactor.Width);
            }
            if (nWidth > 0)
            {
                nWidth = (int)(nWidth * DrawFactor.Width);
            }
            if (nY > 0)
            {
                nY = (int)(nY * DrawFactor.Height);
            }
            if (nHeigth > 0)
            {
                nHeigth = (int)(nHeigth * DrawFactor.Height);
            }
            // Automatic sizes leave the margin on both sides, so a 400-wide rectangle with margin 10
            // gives width 380 at X = r.Left + 10.
            int margin = ComputeMargin(r.Width, r.Height);
            if (nWidth < 0 || nHeigth < 0)
            {
                if (nWidth < 0)
                {
                    nWidth = r.Width - (2 * margin);
                }
                if (nHeigth < 0)
                {
                    nHeigth = r.Height - (2 * margin);
                }
            }
            if (nX < 0 || nY < 0)
            {
                if (nX < 0)
                {
                    nX = r.Left + margin;
                }
                if (nY < 0)
                {
                    nY = r.Top + margin;
                }
            }
            m_location.X = nX;
            m_location.Y = nY;
            m_size.Width = nWidth;
            m_size.Height = nHeigth;
        }
        #endregion
    }
}
