namespace C1.Win.C1ChartBase
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Windows.Forms.Design;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;
#if !ANALYSES_ONLY
#endif

    public class baseChartDesigner : ControlDesigner
    {
        protected baseChartDesigner()
        {
        }

        /// <summary>
        /// If control supports DataBinding - set it to force call 
        /// of RaiseComponentChanged notification event on Designer object
        /// </summary>
        protected void TryRaiseComponentChanged()
        {
            try
            {
                RaiseComponentChanging(null);
                RaiseComponentChanged(null, null, null);
            }
            catch (Exception) { }
        }

        internal bool CanRaiseComponentChanging()
        {
            bool result = true;
            try
            {
                RaiseComponentChanging(null);
            }
            catch { result = false; }
            return result;
        }

        #region Paint adornments for unset control border
        private void PaintAdornments(Graphics g)
        {
            Color clrBack;
            Control ctrl = Control;
            Rectangle rc = ctrl.ClientRectangle;
            if (ctrl.BackColor.GetBrightness() < 0.5)
                clrBack = ControlPaint.Light(ctrl.BackColor);
            else
                clrBack = ControlPaint.Dark(ctrl.BackColor);
            Pen p = new Pen(clrBack);
            p.DashStyle = DashStyle.Dash;
            rc.Width--;
            rc.Height--;
            g.DrawRectangle(p, rc);
            p.Dispose();
        }

        ///<summary>
        /// OnpaintAdornments
        /// </summary>
        protected override void OnPaintAdornments(PaintEventArgs pe)
        {
            if (((baseChart)Component).Style.Border.BorderStyle == BorderStyleEnum.None)
                PaintAdornments(pe.Graphics);
            base.OnPaintAdornments(pe);
        }
        #endregion

        #region Smart Tag Code
        protected virtual DesignerActionList CreateActionList()
        {
            return null;
        }

        private DesignerActionListCollection m_actionLists;

        public override DesignerActionListCollection ActionLists
        {
            get
            {
                if (m_actionLists == null)
                {
                    m_actionLists = new DesignerActionListCollection();
                    m_actionLists.Add(CreateActionList());
                }
                return m_actionLists;
            }
        }
        #endregion

        internal static DialogResult ShowDesignerDialog(object designer, Form dlg)
        {
            IDesigner idgn = designer as IDesigner;
            if (idgn != null && idgn.Component != null && idgn.Component.Site != null)
            {
                IUIService uis = (IUIService)idgn.Component.Site.GetService(typeof(IUIService));
                if (uis != null)
                    return uis.ShowDialog(dlg);
            }
            return dlg.ShowDialog();
        }
    }
}
