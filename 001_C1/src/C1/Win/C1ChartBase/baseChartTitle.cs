namespace C1.Win.C1ChartBase
{
    using System;
#if !ANALYSES_ONLY
    using System.Drawing;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.ComponentModel.Design.Serialization;
#endif

    /// <summary>
    /// Represents a title displayed on a chart.  Use the <seealso cref="C1.Win.C1Chart.C1Chart.Header"/>
    /// property of a <seealso cref="C1.Win.C1Chart.C1Chart"/> object to set its header.  Use the
    /// <seealso cref="C1.Win.C1Chart.C1Chart.Footer"/> property of a <seealso cref="C1.Win.C1Chart.C1Chart"/>
    /// object to set its footer.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    public class baseChartTitle : baseChartRect, IDisposable
    {
        #region Basic

        /// <summary>
        /// Initializes a new instance of the <see cref="C1.Win.C1ChartBase.baseChartTitle"/> class.
        /// </summary>
        /// <param name="c1Style">
        /// <paramref name="c1Style"/> parameter.
        /// </param>
        /// <param name="ctrl">
        /// <paramref name="ctrl"/> parameter.
        /// </param>
        public baseChartTitle(baseChartStyle c1Style, iChartRect ctrl)
            : base(c1Style, ctrl)
        {
            this.m_compass = CompassEnum.East;
            this.m_visible = true;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="C1.Win.C1ChartBase.baseChartTitle"/> class.
        /// </summary>
        /// <param name="c1Style">
        /// <paramref name="c1Style"/> parameter.
        /// </param>
        /// <param name="ctrl">
        /// <paramref name="ctrl"/> parameter.
        /// </param>
        /// <param name="compass">
        /// <paramref name="compass"/> parameter.
        /// </param>
        public baseChartTitle(baseChartStyle c1Style, iChartRect ctrl, CompassEnum compass)
            : base(c1Style, ctrl)
        {
            this.m_compass = compass;
            this.m_visible = true;
        }

        #endregion //Basic

        internal void CopyFrom(baseChartTitle a)
        {
            base.CopyFrom(a);
            this.m_Text = a.m_Text;
        }

        private RichTextFormatter _richTextBox;
        private string m_Text = "";
        private RichTextFormatter richTextBox
        {
            get
            {
                if (_richTextBox == null) _richTextBox = new RichTextFormatter();
                return _richTextBox;
            }
        }

        internal string RichText
        {
            get { return m_Text; }
            set
            {
                if (m_Text != value)
                {
                    m_Text = value;
                    this.NotifyChanges();
                }
            }
        }

        internal void AppendText2(string aText, Color aColor, Font aFont)
        {
            RichTextBox ctrl = new RichTextBox();
            ctrl.Rtf = m_Text;
            ctrl.SelectionStart = ctrl.TextLength;
            if (aColor == Color.Transparent) aColor = Color.Black;
            else if (aColor.A != 255) aColor = Color.FromArgb(255, aColor);
            ctrl.SelectionColor = aColor;
            ctrl.SelectionFont = aFont;
            ctrl.AppendText(aText);
            RichText = ctrl.Rtf;
        }

        internal void AppendTextAligned(string aText, Color aColor, Font aFont, HorizontalAlignment aAlign)
        {

            RichTextBox ctrl = new RichTextBox();
            ctrl.Rtf = m_Text;
            ctrl.SelectionStart = ctrl.TextLength;
            if (aColor == Color.Transparent) aColor = Color.Black;
            else if (aColor.A != 255) aColor = Color.FromArgb(255, aColor);
            ctrl.SelectionColor = aColor;
            ctrl.SelectionFont = aFont;
            ctrl.SelectionAlignment = aAlign;
            ctrl.AppendText(aText);
            RichText = ctrl.Rtf;
        }

        private bool HasTextMarkup { get { return m_Text != null && m_Text.Length > 0; } }

        #region Size calculation
        /// <summary>
        /// Calculates the size of the drawing area of the header or the footer.
        /// </summary>
        /// <param name="g">
        /// <paramref name="g"/> parameter.
        /// </param>
        /// <param name="rsz">
        /// <paramref name="rsz"/> parameter.
        /// </param>
        /// <param name="txt">
        /// <paramref name="txt"/> parameter.
        /// </param>
        /// <returns>
        /// Size value.
        /// </returns>
        protected override Size GetContentSize(Graphics g, Size rsz, string txt)
        {
            if (HasTextMarkup)
            {
                Size sz = this.SizeDefault;
                if (sz.Width <= 0)
                {
                    if (this.Compass == CompassEnum.North || this.Compass == CompassEnum.South)
                        sz.Width = rsz.Width;
                    else
                        sz.Width = rsz.Width / 2;
                }
                if (sz.Height <= 0)
                {
                    richTextBox.RtfText = m_Text;
                    SizeF sizeString = base.GetContentSize(g, rsz, null);
                    sz.Height = richTextBox.MeasureTextHeight(g, sz.Width) + (int)sizeString.Height;
                    int szMax;
                    if (this.Compass == CompassEnum.North || this.Compass == CompassEnum.South)
                        szMax = rsz.Height / 3;
                    else
                        szMax = rsz.Height;
                    if (sz.Height > szMax) sz.Height = szMax;
                }
                return sz;
            }
            return base.GetContentSize(g, rsz, txt);
        }
        #endregion

        #region Draw
        /// <summary>
        /// Function to draw the header or the footer of a chart.
        /// </summary>
        /// <param name="g">
        /// Graphics where to draw.
        /// </param>
        /// <param name="r">
        /// Way where to draw.
        /// </param>
        public override void Draw(Graphics g, Rectangle r)
        {
            if (this.HasTextMarkup)
            {
                if (m_visible)
                {
                    if (m_ChartStyle != null)
                    {
#if !ANALYSES_ONLY
                        Rectangle rcElement = new Rectangle(m_location, m_size);
                        if (rcElement.IntersectsWith(r))
                        {
                            // 1) Draw element without text.
                            m_ChartStyle.Draw(g, rcElement, null, null);

                            // 2) Load the text and the background into the formatter.
                            richTextBox.RtfText = m_Text;
                            richTextBox.BackgroundColor = m_ChartStyle.BackColor;

                            // 3) Render the text into the innermost bounds.
                            Rectangle rcText = InnermostBounds;
                            richTextBox.DrawAsImage(g, rcText.X, rcText.Y, rcText.Width, rcText.Height);
                            richTextBox.FlushFormatCache();
                        }
#endif
                    }
                }
            }
            else
                base.Draw(g, r);
        }
        #endregion Draw

        public void Dispose()
        {
            if (_richTextBox != null)
            {
                _richTextBox.Dispose();
                _richTextBox = null;
            }
        }

    }  //End class baseChartTitle
}  //End namespace C1.Win.C1ChartBase
