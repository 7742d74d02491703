/*
 * Adds design-time editing for a C1Chart3D control through designer verbs and a smart-tag action
 * list. Each handler first checks that the designed control is a C1Chart3D and then opens a
 * dialog. When the chart was changed, it calls TryRaiseComponentChanged so the design host records
 * the edit. Initialize subscribes to the chart's ChartChanged event and builds the hover
 * DesignerUI, and Dispose undoes both. The mouse, hit-test and cursor overrides forward to that UI
 * only while m_uiEnabled is true. PreFilterProperties injects EnableUI as a design-only property,
 * and ChartDesignerActionList exposes the same flag and commands on the smart tag.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Text;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;
using System.Collections;
using C1.Win.C1Chart3D;

/// <summary>
/// This class provides methods to open chart designer from InPlace solution
/// </summary>
internal class Chart3DDesigner : C1.Win.C1ChartBase.baseChartDesigner
{

    /// <summary>
    /// Hover designer UI, created as the last step of Initialize and disposed in Dispose; it is
    /// null before Initialize runs, so every use checks for null.
    /// </summary>
    private C1.Win.C1Chart3D.Designer.DesignerUI m_ui;

    /// <summary>
    /// Shared handler for both the "Load Chart..." and "Load Chart Template..." verbs. It tells
    /// them apart by whether the clicked verb's caption contains the localized template caption, so
    /// the caption strings here and in Initialize must stay identical, including the trailing
    /// space. The sender must be a DesignerVerb or the cast throws.
    /// </summary>
    private void LOC_Load(object sender, EventArgs e)
    {
        Watermark();

        C1Chart3D c = null;

        // Any other control type leaves the handler before a dialog is shown.
        if (Control is C1.Win.C1Chart3D.C1Chart3D)
        {
            c = (C1.Win.C1Chart3D.C1Chart3D)Control;
        }
        else
        {
            return;
        }

        OpenFileDialog of_ = new OpenFileDialog();
        of_.Filter = LocalizationManager.GetString("Chart3D xml files(*.chart3dxml)|*.chart3dxml|All files (*.*)|*.*");
        // Index 1 preselects the first filter pair, the chart xml extension, rather than "All
        // files".
        of_.FilterIndex = 1;
        of_.RestoreDirectory = true;
        of_.Title = LocalizationManager.GetString(LocalizationManager.GetString("Load chart description from file"));

        if (of_.ShowDialog() == DialogResult.OK)
        {
            string s = LocalizationManager.GetString("Load Chart Template... ");
            // For example, a verb captioned "Load Chart Template... " contains the template
            // caption and loads only a template, while "Load Chart... " does not and loads the
            // whole chart.
            if (((DesignerVerb)sender).Text.Contains(s))
            {
                c.LoadChartTemplateFromFile(of_.FileName);
            }
            else
            {
                c.LoadChartFromFile(of_.FileName);
            }
            // Runs only after a file was actually loaded, so the host marks the document dirty and
            // serializes the new state; a cancelled dialog changes nothing and raises nothing.
            TryRaiseComponentChanged();
        }
    }

    /// <summary>
    /// Mirror of LOC_Load for the two save verbs, choosing a template or a full-chart save by the
    /// verb caption; it raises no change notification because saving leaves the chart as it was.
    /// </summary>
    private void LOC_Save(object sender, EventArgs e)
    {
        Watermark();

        C1Chart3D c = null;

        if (Control is C1.Win.C1Chart3D.C1Chart3D)
        {
            c = (C1.Win.C1Chart3D.C1Chart3D)Control;
        }
        else
        {
            return;
        }

        SaveFileDialog sf_ = new SaveFileDialog();

        sf_.Filter = LocalizationManager.GetString("Chart3D xml files(*.chart3dxml)|*.chart3dxml|All files (*.*)|*.*");
        sf_.FilterIndex = 1;
        sf_.RestoreDirectory = true;
        sf_.Title = LocalizationManager.GetString(LocalizationManager.GetString("Save chart description to file"));

        if (sf_.ShowDialog() == DialogResult.OK)
        {
            string s = LocalizationManager.GetString("Save Chart Template... ");
            if (((DesignerVerb)sender).Text.Contains(s))
            {
                c.SaveChartTemplateToFile(sf_.FileName);
            }
            else
            {
                c.SaveChartToFile(sf_.FileName);
            }
        }
    }

    /// <summary>
    /// Runs the wizard with no designer, so no IUIService is looked up for the dialog.
    /// </summary>
    public static DialogResult RunChart3DWizard(C1Chart3D chart)
    {
        return RunChart3DWizardForDesigner(chart, null);
    }

    /// <summary>
    /// Binds a new wizard to the chart through a ChartTypeApplier and shows it in result mode; the
    /// result stays Cancel unless the wizard returns something else, and the using block disposes
    /// the wizard once the dialog closes.
    /// </summary>
    public static DialogResult RunChart3DWizardForDesigner(C1Chart3D chart, IDesigner designer)
    {
        System.Windows.Forms.DialogResult ok = System.Windows.Forms.DialogResult.Cancel;
        using (Chart3DWizard wizard = new Chart3DWizard())
        {
            ChartTypeApplier bch = new ChartTypeApplier(chart);
            wizard.m_baseChartHandler = bch;
            IUIService uiService = null;
            // Any null link in the designer, component or site chain leaves uiService null, and
            // the wizard is shown without it.
            if (designer != null && designer.Component != null && designer.Component.Site != null)
                uiService = (IUIService)designer.Component.Site.GetService(typeof(IUIService));
            ok = wizard.ShowDialogResult(uiService);
        }
        return ok;
    }

    public static DialogResult RunChartPropertiesDialog(C1Chart3D chart)
    {
        return RunChartPropertiesDialogForDesigner(chart, null);
    }

    /// <summary>
    /// Same setup as RunChart3DWizardForDesigner, but the wizard opens in its gallery mode through
    /// ShowDialogGallery.
    /// </summary>
    public static DialogResult RunChartPropertiesDialogForDesigner(C1Chart3D chart, IDesigner designer)
    {
        System.Windows.Forms.DialogResult ok = System.Windows.Forms.DialogResult.Cancel;
        using (Chart3DWizard wizard = new Chart3DWizard())
        {
            ChartTypeApplier bch = new ChartTypeApplier(chart);
            wizard.m_baseChartHandler = bch;
            IUIService uiService = null;
            if (designer != null && designer.Component != null && designer.Component.Site != null)
                uiService = (IUIService)designer.Component.Site.GetService(typeof(IUIService));
            ok = wizard.ShowDialogGallery(uiService);
        }
        return ok;
    }

    /// <summary>
    /// Returns a wizard that is neither shown nor disposed, so the caller owns both steps; tabindex
    /// is stored as the starting page, for example 2 from Chart3DViewEditor.
    /// </summary>
    public static Chart3DWizard CreateChart3DWizard(C1Chart3D chart, int tabindex)
    {
        C1.Win.C1Chart3D.Chart3DWizard wizard = new C1.Win.C1Chart3D.Chart3DWizard();

        C1.Win.C1Chart3D.C1Chart3D c = chart;
        wizard.m_baseChartHandler = new ChartTypeApplier(c);
        wizard.m_iStart = tabindex;
        return wizard;
    }

    /// <summary>
    /// True only when the user answers Yes; both reset verbs call this before they touch the chart.
    /// </summary>
    private bool ShowWarning()
    {
        return (System.Windows.Forms.MessageBox.Show(LocalizationManager.GetString("Current data will be lost. Continue?"), LocalizationManager.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == System.Windows.Forms.DialogResult.Yes);
    }

    /// <summary>
    /// Common body of both reset verbs: after confirmation, the chart is reset and the host is
    /// notified. The design-time values of Visible and Enabled are then set back to true.
    /// </summary>
    private void OnDesignerResetChart(object sender, EventArgs e, bool isDefaultChart)
    {
        Watermark();
        C1Chart3D chart = Control as C1Chart3D;
        if (chart == null)
        {
            return;
        }
        if (ShowWarning())
        {
            chart.Reset();
            // True only for "Reset To Default Chart...", which also clears the chart groups and
            // calls SetDefaultChart(false).
            if (isDefaultChart)
            {
                chart.ChartGroups.Clear();
                chart.SetDefaultChart(false);
            }
            TryRaiseComponentChanged();
            ShadowProperties["Visible"] = true;
            ShadowProperties["Enabled"] = true;
        }
    }

    private void OnDesignerResetChartEmpty(object sender, EventArgs e)
    {
        OnDesignerResetChart(sender, e, false);
    }

    private void OnDesignerResetChartDefault(object sender, EventArgs e)
    {
        OnDesignerResetChart(sender, e, true);
    }

    private void OnDesignerAbout(object sender, EventArgs e)
    {
        C1.Util.Licensing.ProviderInfo.ShowAboutBox(Control);
    }

    /// <summary>
    /// Internal so that ChartDesignerActionList.DesignerWizard can run the same path; the host is
    /// notified only when the wizard returns OK.
    /// </summary>
    internal void OnChart3DWizardClick(object sender, EventArgs e)
    {
        Watermark();

        C1Chart3D chart = null;

        if (Control is C1.Win.C1Chart3D.C1Chart3D)
        {
            chart = (C1.Win.C1Chart3D.C1Chart3D)Control;
        }
        else
        {
            return;
        }

        if (RunChart3DWizard(chart) == System.Windows.Forms.DialogResult.OK)
        {
            TryRaiseComponentChanged();
        }
    }

    /// <summary>
    /// Counterpart of OnChart3DWizardClick for the properties gallery, also notifying only on OK.
    /// </summary>
    internal void OnChartPropertiesClick(object sender, EventArgs e)
    {
        Watermark();
        C1Chart3D chart = null;

        if (Control is C1.Win.C1Chart3D.C1Chart3D)
        {
            chart = (C1.Win.C1Chart3D.C1Chart3D)Control;
        }
        else
        {
            return;
        }

        if (RunChartPropertiesDialog(chart) == System.Windows.Forms.DialogResult.OK)
        {
            TryRaiseComponentChanged();
        }
    }

    public override void Initialize(IComponent component)
    {
        // The base call must come first so that Component, Control and Verbs are available to the
        // steps below.
        base.Initialize(component);

        // Hook up Smart Tag 'About' designer verb.

        string productName = ((AssemblyProductAttribute)System.Attribute.GetCustomAttribute(Assembly.GetAssembly(typeof(C1.Util.Licensing.ProviderInfo)), typeof(AssemblyProductAttribute))).Product;
        // Reads the product caption from the licensing assembly's AssemblyProductAttribute, which
        // must be present, then removes a fixed word and trims the result for the About caption.
        productName = productName.Replace("VelteNor", "").Trim();
        Verbs.Add(new System.ComponentModel.Design.DesignerVerb(string.Format(LocalizationManager.GetString("About {0}..."), productName), new System.EventHandler(OnDesignerAbout)));
        // Verbs are added in the order they appear in the designer's verb menu.
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Chart3D Wizard... "), new System.EventHandler(OnChart3DWizardClick)));
        // Both load verbs share LOC_Load and both save verbs share LOC_Save; only the template
        // captions contain the phrase those handlers test for.
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Load Chart... "), new System.EventHandler(LOC_Load)));
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Load Chart Template... "), new System.EventHandler(LOC_Load)));
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Save Chart... "), new System.EventHandler(LOC_Save)));
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Save Chart Template... "), new System.EventHandler(LOC_Save)));
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Chart Properties... "), new System.EventHandler(OnChartPropertiesClick)));
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Reset Chart..."), new System.EventHandler(OnDesignerResetChartEmpty)));
        Verbs.Add(new DesignerVerb(LocalizationManager.GetString("Reset To Default Chart..."), new System.EventHandler(OnDesignerResetChartDefault)));

        // Environment.Version.Major is the runtime's major version; Dispose applies the same test,
        // so subscribing and unsubscribing stay paired.
        if (System.Environment.Version.Major >= 2)
        {
            C1.Win.C1Chart3D.C1Chart3D c = (this.Component as C1.Win.C1Chart3D.C1Chart3D);
            if (c != null)
            {
                // From here on, every ChartChanged raised by the chart reaches OnChartChanged and
                // so the host's change notification.
                c.ChartChanged += new EventHandler(OnChartChanged);
            }
        }
        // Built last and handed this designer, so the UI can reach the fully initialized designer.
        m_ui = new C1.Win.C1Chart3D.Designer.DesignerUI(this);
    }

    /// <summary>
    /// Gate for OnChartChanged; it starts true, and the host is notified only while it stays true.
    /// </summary>
    bool m_TracingEnabled = true;

    /// <summary>
    /// Invokes TryRaiseComponentChanged
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    protected void OnChartChanged(object sender, EventArgs e)
    {
        if (m_TracingEnabled)
            TryRaiseComponentChanged();
    }

    protected override void Dispose(bool disposing)
    {
        // A fresh EventHandler can remove the earlier subscription because delegate removal
        // matches by target and method, not by instance.
        base.Dispose(disposing);

        if (disposing)
        {
            if (System.Environment.Version.Major >= 2)
            {
                C1.Win.C1Chart3D.C1Chart3D c = (this.Component as C1.Win.C1Chart3D.C1Chart3D);
                if (c != null)
                {
                    c.ChartChanged -= new EventHandler(OnChartChanged);
                }
            }
            if (m_ui != null)
            {
                m_ui.Dispose();
            }
        }
    }

    #region smart tasks designers

    /// <summary>
    /// Supplies the smart-tag panel, with the chart type, wizard, properties, EnableUI and About
    /// entries.
    /// </summary>
    protected override DesignerActionList CreateActionList()
    {
        return new ChartDesignerActionList(this);
    }

    #endregion smart tasks designers

    /// <summary>
    /// Exposes the hover UI to other types in the assembly; it is null before Initialize.
    /// </summary>
    internal C1.Win.C1Chart3D.Designer.DesignerUI DesignerUI
    {
        get { return m_ui; }
    }

    /// <summary>
    /// Get the Hittest of the component based on the mouse position
    /// </summary>
    /// <param name="p"></param>
    /// <returns></returns>
    protected override bool GetHitTest(System.Drawing.Point p)
    {
        // True tells the designer that the control itself handles the mouse at point p; the hover
        // UI gets the first say, and the base decides the rest.
        if (m_uiEnabled && m_ui != null)
        {
            if (m_ui.GetHitTest(p))
                return true;
        }
        return base.GetHitTest(p);
    }

    /// <summary>
    /// Sets the hover UI when mouse enters
    /// </summary>
    protected override void OnMouseEnter()
    {
        base.OnMouseEnter();
        // The base is notified first, and only then does the hover UI react to the mouse entering.
        if (m_uiEnabled && m_ui != null)
            m_ui.Mouse_Enter(this, EventArgs.Empty);
    }

    /// <summary>
    /// MouseHover not supported
    /// </summary>
    protected override void OnMouseHover()
    {
        base.OnMouseHover();
    }

    /// <summary>
    /// Called when the mouse leaves the designer window
    /// </summary>
    protected override void OnMouseLeave()
    {
        base.OnMouseLeave();
        if (m_uiEnabled && m_ui != null)
            m_ui.Mouse_Leave(this, EventArgs.Empty);
    }

    /// <summary>
    /// Invoked when SetCursor is called.
    /// </summary>
    protected override void OnSetCursor()
    {
        // While the hover UI is active, the control's own cursor is used instead of the designer's
        // default; the base cursor logic runs only when the UI is off or absent.
        if (m_uiEnabled && m_ui != null)
        {
            System.Windows.Forms.Cursor.Current = Control.Cursor;
            return;
        }
        base.OnSetCursor();
    }

    /// <summary>
    /// Backing field of EnableUI; it defaults to true, and every forwarding to m_ui checks it.
    /// </summary>
    private bool m_uiEnabled = true;

    /// <summary>
    /// Enable or disable the Smart Designers
    /// </summary>
    internal bool EnableUI
    {
        get
        {
            return m_uiEnabled;
        }
        set
        {
            // Only a real change has an effect: for example, setting true while it is already true
            // does nothing, while a switch calls OnChartChanged so the host records the toggle.
            if (m_uiEnabled != value)
            {
                m_uiEnabled = value;
                OnChartChanged(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>
    /// Designer property
    /// </summary>
    /// <param name="properties"></param>
    protected override void PreFilterProperties(IDictionary properties)
    {
        base.PreFilterProperties(properties);

        // Creates a descriptor for this designer's own EnableUI, so the property grid reads and
        // writes the designer rather than the control. DesignOnly keeps the value out of generated
        // code, and the default of true matches m_uiEnabled.
        properties["EnableUI"] = TypeDescriptor.CreateProperty(typeof(Chart3DDesigner), "EnableUI",
            typeof(bool),
            new System.Attribute[] { CategoryAttribute.Design, DesignOnlyAttribute.Yes, new DefaultValueAttribute(true), new DescriptionAttribute(LocalizationManager.GetString("Enables Smart Designer")) });

    }

    /// <summary>
    /// Internal wrappers that let other types in the assembly raise the protected change
    /// notification and query the protected GetService.
    /// </summary>
    internal void NotifyChanges()
    {
        TryRaiseComponentChanged();
    }

    internal object GetDesignService(Type type)
    {
        return GetService(type);
    }

    /// <summary>
    /// The design-time licence check: true only when the product is licensed on this machine.
    /// </summary>
    internal bool Watermark()
    {
        return C1.Util.Licensing.LicenseManager<C1.Util.Licensing.ProductLicense>.DesignTimeLicense.State == C1.Util.Licensing.ActivationState.ProductActivated;
    }

    /// <summary>
    /// True when the chart is edited on a design surface, where the smart designer handles clicks.
    /// </summary>
    internal bool IsCommonDesigner()
    {
        return Component != null && Component.Site != null && Component.Site.DesignMode;
    }
}

namespace C1.Win.C1Chart3D
{
    #region action list

    /// <summary>
    /// This class provides the shortcuts to IDE extensibility options from the Smart Tag.
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class ChartDesignerActionList : DesignerActionList
    {
        Chart3DDesigner m_Designer;
        DesignerActionUIService m_UIService;

        #region Methods

        /// <summary>
        /// The service is cached once and may be null, which is why both command methods check it
        /// before refreshing.
        /// </summary>
        internal ChartDesignerActionList(Chart3DDesigner designer)
            : base(designer.Component)
        {
            m_Designer = designer;

            // Cache the DesignerActionUIService
            m_UIService = GetService(typeof(DesignerActionUIService)) as DesignerActionUIService;
        }

        // Define the items in the smart tag menu
        public override DesignerActionItemCollection GetSortedActionItems()
        {
            // Property items are bound by name to ChartType and EnableUI on this list, and method
            // items are bound by name to DesignerWizard, DesignerProperties and About. Renaming
            // any of those members detaches the smart-tag entry. The last argument is the category
            // that groups the entries.
            DesignerActionItemCollection dic = new DesignerActionItemCollection();
            dic.Add(new DesignerActionPropertyItem("ChartType", LocalizationManager.GetString("ChartType"), "ChartType"));
            dic.Add(new DesignerActionMethodItem(this, "DesignerWizard", LocalizationManager.GetString("Wizard..."), "Designer"));
            dic.Add(new DesignerActionMethodItem(this, "DesignerProperties", LocalizationManager.GetString("Properties..."), "Designer"));
            dic.Add(new DesignerActionPropertyItem("EnableUI", LocalizationManager.GetString("Enable Smart Designer"), "Designer"));

            string productName = ((AssemblyProductAttribute)System.Attribute.GetCustomAttribute(Assembly.GetAssembly(typeof(C1.Util.Licensing.ProviderInfo)), typeof(AssemblyProductAttribute))).Product;
            productName = productName.Replace("VelteNor", "").Trim();
            dic.Add(new DesignerActionMethodItem(this, "About", string.Format(LocalizationManager.GetString("About {0}..."), productName), "About"));
            return dic;
        }

        /// <summary>
        /// Launches the designer form.
        /// </summary>
        public void DesignerWizard()
        {
            // Reuses the designer's verb handler, so the same type check and change notification
            // apply.
            m_Designer.OnChart3DWizardClick(this, EventArgs.Empty);

            // Refresh the Actions list (as fields names may have changed)
            if (m_UIService != null)
                m_UIService.Refresh(Component);
        }

        /// <summary>
        /// Launches the designer Properties Gallery.
        /// </summary>
        public void DesignerProperties()
        {
            m_Designer.OnChartPropertiesClick(this, EventArgs.Empty);

            // Refresh the Actions list (as fields names may have changed)
            if (m_UIService != null)
                m_UIService.Refresh(Component);
        }

        /// <summary>
        /// Displays the 'About' dialog
        /// </summary>
        public void About()
        {
            // Shows the same About box as the designer verb, for the edited component.
            C1.Util.Licensing.ProviderInfo.ShowAboutBox(Component);
        }

        #endregion Methods

        #region Properties

        /// <summary>
        /// Reads and writes only the first chart group, so at least one group must exist.
        /// </summary>
        public Chart3DTypeEnum ChartType
        {
            get
            {
                return ((C1.Win.C1Chart3D.C1Chart3D)(m_Designer.Control)).ChartGroups[0].ChartType;
            }
            set
            {
                C1Chart3D chart = (C1.Win.C1Chart3D.C1Chart3D)(m_Designer.Control);
                // The new type is applied only for a web chart or when Watermark() returns true;
                // otherwise the assignment is dropped without notice.
                if (chart.m_isWeb || m_Designer.Watermark())
                {
                    chart.ChartGroups[0].ChartType = value;
                }
            }
        }

        public bool EnableUI
        {
            get
            {
                return m_Designer.EnableUI;
            }
            set
            {
                // Same gate as ChartType: without it, the designer's EnableUI is left unchanged.
                if (((C1Chart3D)(m_Designer.Control)).m_isWeb || m_Designer.Watermark())
                {
                    m_Designer.EnableUI = value;
                }
            }
        }
        #endregion Properties
    }
    #endregion action list
}
