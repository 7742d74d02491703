/*
 * Defines a report document source that keeps shared static defaults, builds and disposes report
 * instances, supplies designer serialization hooks, and lays rendered section bands out onto
 * pages. Each section is rendered to a SectionBand, given its border, placed in the current column
 * layout by PlaceSection, and then passed to ArrangeFragment, which sets background and content
 * offsets on the fragments of split objects. AddPages turns the column sets of a PageLayoutState
 * into C1Page objects, with the watermark and overlay added around the bands. The layout methods
 * share currentPage, pageLayout, currentY, maxY, columnLeft and scopeCollection. Before each
 * section script runs they switch dataScopeManager to that section's data scope, and they restore
 * the previous scope afterwards.
 */
#pragma warning disable 1591

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using C1.Util.Licensing;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Document.Util;
using C1.Win.FlexReport.Rendering;
using C1.Win.Interop;

namespace C1.Win.FlexReport
{    
    /// <summary>
    /// Represents a control that creates banded reports and 
    /// provides previewing, printing and exporting functionalities.
    /// </summary>
    [C1Description("BraneLia",
        "Represents a control that creates banded reports and provides previewing, printing and exporting functionalities.")]
    [System.Drawing.ToolboxBitmap(typeof(BraneLia), "BraneLia.png")]
    [Designer("C1.Win.Design.C1ComponentDesigner")]
    [DefaultProperty("ReportName")]
    public partial class BraneLia 
        : C1DocumentSource, 
            IC1Serializable,
            IGroupContext
    {
        #region Constants

#pragma warning disable 0618
        /// <summary>
        /// Report coordinates use this unit. Because this is a public const, assemblies that
        /// reference it copy the value in when they are compiled.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const C1.Win.Document.UnitTypeEnum MeasurementUnits = C1.Win.Document.UnitTypeEnum.Twip;
        #endregion
#pragma warning restore 0618


        #region Constants (Private)

        /// <summary>
        /// The version of XML format used to save template files for FlexReport.
        /// </summary>
        private const string DefaultFormatVersion = "1.0";

        /// <summary>
        /// The name of the section used to save the XML format version.
        /// </summary>
        private const string FormatVersionKey = "FormatVersion";
        #endregion

        #region Script section names
        /// <summary>
        /// Names of the report-level script sections. As public constants, their values are
        /// compiled into every assembly that uses them, so a changed value only takes effect in
        /// those assemblies after a rebuild.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const string c_ScriptNameReportOnError = "Report.OnError";
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const string c_ScriptNameReportOnNoData = "Report.OnNoData";
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const string c_ScriptNameReportOnOpen = "Report.OnOpen";
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const string c_ScriptNameReportOnPage = "Report.OnPage";
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const string c_ScriptNameGlobalScripts = "Report.GlobalScripts";
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const string c_ScriptNameOnClose = "Report.OnClose";
        [EditorBrowsable(EditorBrowsableState.Never)]
        public const string c_ScriptNameUserScript = "User script";
        #endregion

        #region Static fields

        /// <summary>
        /// Created once in the static constructor and shared by every instance.
        /// </summary>
        private static ReportFeatures reportFeatures;

        #endregion

        #region Fields

        private const bool DefaultDisableRenderingRounding = false;
        private const string FlexReportMarker = "@FLXR@";

        [EditorBrowsable(EditorBrowsableState.Never)]
        public const bool UseGdiCompatibleTextLayout = false;

        private const int DefaultOffsetWidth = 0;
        private const GrowShrinkModeEnum DefaultGrowShrinkMode = GrowShrinkModeEnum.C1Report;
        private const bool DefaultDoEvents = true;
        private const bool DefaultExposeScriptObjects = false;
        private const bool DefaultAllowEvents = true;
        private const int DefaultMaxPages = 0;
        private const int DefaultLabelOffset = 0;

        /// <summary>
        /// The name of the report section, which has no data and no header / footer sections
        /// </summary>
        private const string DefaultReportName = "Main";

        /// <summary>
        /// Filled in the static constructor with five names: Detail, Header, Footer, PageHeader and
        /// PageFooter.
        /// </summary>
        private static string[] defaultSectionNames;

        private static C1FormatVersion formatVersion;

        private static XmlNodeWrapperBase versionNode;

        /// <summary>
        /// The single property table that CreateSerializer hands out to every instance, unless a
        /// derived class overrides it.
        /// </summary>
        private static FlexReportPropsTable<BraneLia> propsTable;

        /// <summary>
        /// Set to false in the static constructor. No code here reads it.
        /// </summary>
        private static bool fontsCleared;
        private static string fontFolderPath;
        /// <summary>
        /// Initialized to MeasurementDevice.Printer in the static constructor.
        /// </summary>
        private static MeasurementDevice defaultMeasurementDevice;
        private static string defaultScriptName;

        /// <summary>
        /// Both event flags start out true. They do not read the DefaultDoEvents or
        /// DefaultAllowEvents constants.
        /// </summary>
        private bool doEvents = true;
        private bool allowEvents = true;
        private bool exposeScriptObjects;
        private ReportFieldCollection fields;
        private SectionCollection sectionCollection;
        private GroupCollection groupCollection;
        private DataSourceCollection dataSourceCollection;
        private FontDataCollection fontDataCollection;
        private Layout layout;
        private BehaviorOptions behaviorOptions;
        private ReportInfo reportInfo;
        private string reportName;
        /// <summary>
        /// Script texts and the page limit are internal, so other types in the assembly read and
        /// write them directly rather than through properties.
        /// </summary>
        internal int maxPages;
        internal string onOpen;
        internal string onCloseScript;
        internal string onNoDataScript;
        internal string keywordsText;
        internal string onErrorScript;
        internal string globalScripts;
        private bool useGdiLayout = true;
        private object tag;
        private int printedPageCount;
        private GrowShrinkModeEnum growShrinkMode;
        private int currentPageIndex;
        private NetworkCredential credential;
        private string dataFilePath;
        private CultureInfo culture;
        private Watermark primaryWatermark;
        private Watermark overlayValue;
        private bool? rightToLeft;
        private int renderCounter;
        private C1.Win.FlexReport.ScriptEngine.ScriptEngine scriptEngine;
        /// <summary>
        /// Switches the active DataScope. SetDataScope returns the scope that was active before,
        /// and every layout method here keeps that value and passes it back to restore the old
        /// scope.
        /// </summary>
        private ScriptExecutor dataScopeManager;
        private string exportFileName;
        private string basePath;
        private GraphicsHolder graphicsHolder;
        private IC1TextMeasurementContext textMeasurementContext;
        private bool cancel;
        private bool firePageEvents;
        private DataHandler currentData;
        private GroupNodeList groupNodeList;
        private DataSource dataSource;
        private DataScope dataScope;
        private DocumentContext documentContext;
        private IFieldRenderHost renderState;
        /// <summary>
        /// AddPages holds this lock while it adds the document section and the new pages to
        /// activeState.
        /// </summary>
        private object lockObject;
        private PageBuffer paginatedBuffer;
        private PageBuffer continuousBuffer;
        /// <summary>
        /// activeState is the buffer whose Document and Pages receive new pages in AddPages.
        /// </summary>
        private PageBuffer currentState;
        private PageBuffer activeState;
        /// <summary>
        /// Gives the body bounds (BodyTop, BodyBottom), column width and count, margins and column
        /// sets of the page that is being laid out.
        /// </summary>
        private PageLayoutState pageLayout;
        /// <summary>
        /// The column set that placements target. RenderPageFooters changes it for each column, and
        /// RenderFragmentPaged sets it back to ColumnSets[0] on return.
        /// </summary>
        private ColumnLayoutState currentPage;
        private int labelIndex;
        private int pageEndIndex;
        private ColumnLayoutMode columnLayoutMode;
        /// <summary>
        /// Vertical cursor state. currentY is where the next flowing section starts, maxY is the
        /// lowest point reached, columnLeft is the x position of the current column, and
        /// RenderRepeatingHeaders sets bottomSpaceLeft to currentY.
        /// </summary>
        private double bottomSpaceLeft;
        private double currentY;
        private double maxY;
        private double columnLeft;
        private bool isRendering;
        private DrawMode reportPhase;
        private bool isPreparing;
        private bool isPreviewing;
        /// <summary>
        /// Stack of GroupEntry items. Repeating headers are walked from index 0 upward, and group
        /// footers from Depth - 1 downward.
        /// </summary>
        private GroupList scopeCollection;
        private PageBreakList fragmentListA;
        /// <summary>
        /// Holds the break offsets that band.ReserveBreaks collects in RenderFragmentPaged. It is
        /// cleared and filled again after each horizontal split.
        /// </summary>
        private PageBreakList fragmentListB;
        private DataScope activeScope;
        private int bookmarkIndex;
        private List<DeferredAction> deferredRenders;
        private PageState outlineTree;
        private Size paperSize;
        private int bookmarkCounter;
        private C1.Win.Document.Style defaultStyle;
        private C1.Win.Document.Style headerStyle;
        private C1.Win.Document.Style errorStyle;
        private static bool? defaultRightToLeft;

        /// <summary>
        /// Starts out empty. The assembly-name list below is lower case and readonly as a reference
        /// only, so its contents can still change.
        /// </summary>
        private static Dictionary<string, string> customFieldMap;
        private static readonly List<string> customFieldAssemblies;
        private string customFieldTypeName = "C1.Win.FlexReport.CustomFields.6";
        private string superLabelTypeName = "C1.Win.FlexReport.CustomFields.SuperLabel";
        private string mapTypeName = "C1.Win.FlexReport.CustomFields.Map";
        private static ReportVersion assemblyVersion;

        #endregion

        #region Static constructor

        /// <summary>
        /// Runs once, before the type is first used. It creates the shared tables, sets the
        /// defaults, and clears the font cache folder of the thread that triggers initialization.
        /// </summary>
        static BraneLia()
        {
            reportFeatures = new();
            defaultSectionNames = new string[] { "Detail", "Header", "Footer", "PageHeader", "PageFooter" };
            fontsCleared = false;
            defaultMeasurementDevice = MeasurementDevice.Printer;
            customFieldMap = new Dictionary<string, string>();
            customFieldAssemblies = new List<string> { "c1.win.c1report.customfields", "c1.win.c1report.customfields.2", "c1.c1report.customfields.2", "c1.c1report.customfields.4", "c1.c1report.customfields.4.5", "c1.c1report.customfields.5", "c1.c1report.customfields.6", "c1.wpf.c1report.customfields.4" };
            assemblyVersion = ReportVersion.Parse("2.6.20091.52011");
            formatVersion = new("1.0", "1.0.0.0");
            propsTable = new();
            // ClearFontCache keys its folder on the current managed thread id, so this call clears
            // only the folder of the thread running type initialization.
            ClearFontCache();
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BraneLia"/> class.
        /// </summary>
        public BraneLia()
        {
            LicenseHolder<LicenseDetails> licInfo = ProviderInfo.b(typeof(BraneLia), this);
            // Only the parameterless constructor assigns AddNagWatermark. The string constructor
            // used by the toolbox leaves it at its default.
            AddNagWatermark = licInfo.y;
        }

        // This constructor is for supporting the toolbox.
        [EditorBrowsable(EditorBrowsableState.Never)]
        public BraneLia(string info)
        {

        }
        #endregion

        #region Dispose
        /// <summary>
        /// Runs the base disposal first, then ResetDefinition, then releases the shared fonts and
        /// clears this thread's font cache folder. These steps run whatever the value of disposing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            ResetDefinition();
            FontHolder.ReleaseSharedFonts();
            ClearFontCache();
        }
        /// <summary>
        /// Deletes the files in the temp-path folder BraneLiaFonts/&lt;managed thread id&gt;; for
        /// thread 7 that is &lt;temp&gt;/BraneLiaFonts/7. Subfolders and the folder itself are
        /// kept. Every exception is swallowed, so a file that cannot be deleted ends the loop early
        /// and the files after it stay on disk.
        /// </summary>
        private static void ClearFontCache()
        {   
            try
            {
                string f = Path.Combine(Path.GetTempPath(), "BraneLiaFonts");
                f = Path.Combine(f, Environment.CurrentManagedThreadId.ToString());
                if (Directory.Exists(f))
                {
                    var files = Directory.GetFiles(f);
                    foreach (var item in files)
                    {
                        File.Delete(item);
                    }
                }
            }
            catch { }
        }

        #endregion

        #region Properties

        #region Serialization

        /// <summary>
        /// ShouldSerialize/Reset pairs are found by the designer by property name. RightToLeft is
        /// written only when it holds an explicit value, and resetting it sets it back to null.
        /// </summary>
        private bool ShouldSerializeRightToLeft()
        {
            return rightToLeft.HasValue;
        }

        private void ResetRightToLeft()
        {
            rightToLeft = null;
        }

        /// <summary>
        /// Each pair below delegates to the object that the report owns, so those fields must be
        /// non-null whenever the designer calls these methods.
        /// </summary>
        private bool ShouldSerializeReportInfo()
        {
            return reportInfo.ShouldSerialize();
        }

        private void ResetReportInfo()
        {
            reportInfo.Clear();
        }

        private bool ShouldSerializeLayout()
        {
            return layout.ShouldSerialize();
        }

        private void ResetLayout()
        {
            layout.Reset();
        }

        private bool ShouldSerializeBehaviorOptions()
        {
            return behaviorOptions.ShouldSerialize();
        }

        private void ResetBehaviorOptions()
        {
            behaviorOptions.Reset();
        }

        private bool ShouldSerializeWatermark()
        {
            return primaryWatermark.ShouldSerialize();
        }

        private void ResetWatermark()
        {
            primaryWatermark.Reset();
        }

        private bool ShouldSerializeOverlay()
        {
            return overlayValue.ShouldSerialize();
        }

        private void ResetOverlay()
        {
            overlayValue.Reset();
        }

        private bool ShouldSerializeFont()
        {
            return fontDataCollection.ShouldSerialize();
        }

        private void ResetFonts()
        {
            fontDataCollection.Reset();
        }

        /// <summary>
        /// Stands in for a field whose type cannot be created. It makes a TextField whose Text is
        /// the UnsupportedFieldType message formatted with the type name, and then reads the stored
        /// properties into it through a TextField property table. Text is set before deserializing.
        /// </summary>
        private object ReadUnsupportedField(C1ReaderBase reader, string fieldTypeName)
        {
            var txtField = new TextField();
            txtField.Text = String.Format(Strings.UnsupportedFieldType, fieldTypeName);
            new FieldBase.PropertyTableBase<TextField>().Deserialize(reader, txtField);
            return txtField;
        }

        /// <summary>
        /// Returns the static propsTable shared by all instances. It is virtual so that a derived
        /// report can supply its own table.
        /// </summary>
        internal virtual IC1PropsTable CreateSerializer()
        {
            return propsTable;
        }

        /// <summary>
        /// Empty hook. The base class writes nothing extra.
        /// </summary>
        protected virtual void Write(C1WriterBase writer)
        {
        }

        /// <summary>
        /// Empty hook. The base class reads no extra properties.
        /// </summary>
        protected virtual void ReadProp(C1ReaderBase reader)
        {
        }

        /// <summary>
        /// Does the work only once. After defaultStyle exists it returns at once, so the Culture
        /// and RightToLeft taken on the first call are not refreshed later. It creates the default
        /// style (Arial 10, black text, red dashed border of width 15.0) and two children that name
        /// it as their parent: a header style of size 12 and an error style with red text.
        /// </summary>
        private void InitDefaultStyles()
        {
            if (defaultStyle != null)
                return;

            defaultStyle = new C1.Win.Document.Style() { Owner = InternalDocument.Style.Children };
            defaultStyle.FontName = "Arial";
            defaultStyle.FontSize = 10f;
            defaultStyle.Culture = ActualCulture;
            defaultStyle.RightToLeft = ActualRightToLeft;
            defaultStyle.ForeColor = C1Colors.Black;
            defaultStyle.Borders = new C1.Win.Document.Border(15.0, C1Colors.Red, DashStyle.Dash);

            headerStyle = new C1.Win.Document.Style() { Owner = defaultStyle.Children };
            headerStyle.FontSize = 12f;
            headerStyle.Parents = defaultStyle;

            errorStyle = new C1.Win.Document.Style() { Owner = defaultStyle.Children };
            errorStyle.ForeColor = C1Colors.Red;
            errorStyle.Parents = defaultStyle;
        }

        /// <summary>
        /// Occurs when the value of RenderObject object contained in
        /// the report definition is changed.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">A PropertyChangedEventArgs that contains
        /// the event data.</param>
        private void OnOwnerPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Forwards every property change, whatever its name, to OnReportDefinitionChanged.
            OnReportDefinitionChanged();
        }

        /// <summary>
        /// Occurs when the childen(children ,styles or boders) of style contained in
        /// the report definition is changed.
        /// </summary>
        private void OnChildPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Forwards child changes to the same notification, with no filtering.
            OnReportDefinitionChanged();
        }

        #endregion


        #region XML manipulation methods

        /// <summary>
        /// These three helpers pass a stream, a string or a file path straight to the matching
        /// XmlDocumentWrapper factory.
        /// </summary>
        private static XmlDocumentWrapperBase ParseXmlStream(Stream stream)
        {
            return XmlDocumentWrapper.FromStream(stream);
        }

        private static XmlDocumentWrapperBase ParseXmlString(string xml)
        {
            return XmlDocumentWrapper.FromString(xml);
        }

        private static XmlDocumentWrapperBase ParseXmlFile(string path)
        {
            return XmlDocumentWrapper.FromFile(path);
        }
        #endregion

        #endregion
        /// <summary>
        /// Asks the dictionary for a unique name first, so a name that is already taken yields a
        /// different stored name. The returned image has already been added to the dictionary.
        /// </summary>
        internal DictionaryImage AddDictionaryImage(string name)
        {
            DictionaryImage result = new DictionaryImage(InternalDocument.Dictionary.GetUniqueName(name));
            InternalDocument.Dictionary.Add(result);
            return result;
        }
        /// <summary>
        /// For an object laid out as a grid of fragments (item.Table), works out how far each
        /// fragment's background and content are shifted relative to the whole object. The first
        /// pass measures the total sizes, the second assigns the offsets, and the third clears the
        /// grids and recurses. Example with two rows of height 100 and 80, half-border 5 at top and
        /// bottom, and split mode None: the row heights become 95 and 75, for a total of 170. Row 0
        /// gets Top 0 and Bottom 75. Row 1 gets Top -95 and Bottom 0.
        /// </summary>
        private void ArrangeFragmentOffsets(LayoutItem item)
        {
            // Items without a fragment table need no offsets.
            if (item.Table == null)
                return;
            PageTable table = item.Table;
            RenderObject renderObject = item.Render;
            C1.Win.Document.Border border = renderObject.Style.GetBorder();
            Thickness halfBorder = new Thickness(border.Left.ActualWidth / 2.0, border.Top.ActualWidth / 2.0, border.Right.ActualWidth / 2.0, border.Bottom.ActualWidth / 2.0);
            Thickness padding = renderObject.Style.Padding;
            // rowHeights holds each row's background height and contentHeights its content height.
            // The content height also subtracts padding.
            double[] rowHeights = new double[table.Rows.Count];
            double[] contentHeights = new double[table.Rows.Count];
            Size backgroundSize = C1.Win.Document.Utils.ZeroSize;
            Size contentSize = C1.Win.Document.Utils.ZeroSize;
            for (int i = 0; i < table.Rows.Count; i++)
            {
                var hor = table.Rows[i];
                double height1 = 0.0;
                double width1 = 0.0;
                for (int j = 0; j < hor.Count; j++)
                {
                    RenderFragment fragment = hor[j].Fragment;
                    // A row is as tall as its tallest fragment and as wide as the sum of its
                    // fragment widths.
                    height1 = Math.Max(height1, fragment.Bounds.Height);
                    width1 += fragment.Bounds.Width;
                }
                double resultHeight = height1;
                double resultHeight2 = height1;
                // The first row always loses the top half-border and the last row the bottom one.
                // When BordersSplitVertMode is not None, every row loses both.
                if (i == 0 || renderObject.BordersSplitVertMode != BordersSplitMode.None)
                {
                    resultHeight -= halfBorder.Top;
                    resultHeight2 -= (halfBorder.Top + padding.Top);
                }
                if (i == item.Table.Rows.Count - 1 || renderObject.BordersSplitVertMode != BordersSplitMode.None)
                {
                    resultHeight -= halfBorder.Bottom;
                    resultHeight2 -= (halfBorder.Bottom + padding.Bottom);
                }
                double resultWidth = width1 - halfBorder.Left - halfBorder.Right;
                double resultWidth2 = width1 - halfBorder.Left - halfBorder.Right - padding.Left - padding.Right;
                if (renderObject.BordersSplitHorzMode != BordersSplitMode.None)
                {
                    // With horizontal border splitting, each extra fragment in the row loses
                    // another pair of half-borders. For 3 fragments totalling 300 wide with
                    // half-borders of 5 on each side: 300 - 10 - 2*10 = 270.
                    resultWidth -= (hor.Count - 1) * (halfBorder.Left + halfBorder.Right);
                    resultWidth2 -= (hor.Count - 1) * (halfBorder.Left + halfBorder.Right + padding.Left + padding.Right);
                }
                // The total width is the widest row. The total height is the sum of all the row
                // heights.
                backgroundSize.Width = (Math.Max(backgroundSize.Width, resultWidth));
                contentSize.Width = (Math.Max(contentSize.Width, resultWidth2));
                rowHeights[i] = resultHeight;
                contentHeights[i] = resultHeight2;
                backgroundSize.Height += resultHeight;
                contentSize.Height += resultHeight2;
            }

            // shift1 and shift2 become more negative row by row, so each later row's Top points
            // further up into the whole object.
            double shift1 = 0.0;
            double shift2 = 0;
            for (int index = 0; index < table.Rows.Count; index++)
            {
                var hor = table.Rows[index];
                Thickness bgOffset = new Thickness();
                bgOffset.Top = shift1;
                // Bottom is the space left below this row: the total height, minus the rows
                // already consumed, minus this row's height. The last row gets 0.
                bgOffset.Bottom = backgroundSize.Height + shift1 - rowHeights[index];
                Thickness contentOffset = new Thickness();
                // Content offsets change vertically only when the item has a leading break, and
                // horizontally only when it has a trailing break. Otherwise they stay zero.
                if (item.LeadingBreak)
                {
                    contentOffset.Top = shift2;
                    contentOffset.Bottom = contentSize.Height + shift2 - contentHeights[index];
                }
                shift1 -= rowHeights[index];
                shift2 -= contentHeights[index];
                double width2 = 0;
                double width3 = 0;
                for (int index2 = 0; index2 < hor.Count; index2++)
                {
                    RenderFragment fragment = hor[index2].Fragment;
                    double resultWidth = fragment.Bounds.Width;
                    double resultWidth2 = fragment.Bounds.Width;
                    if (index2 == 0 || renderObject.BordersSplitHorzMode != BordersSplitMode.None)
                    {
                        resultWidth -= halfBorder.Left;
                        resultWidth2 -= (halfBorder.Left + padding.Left);
                    }
                    if (index2 == hor.Count - 1 || renderObject.BordersSplitHorzMode != BordersSplitMode.None)
                    {
                        resultWidth -= halfBorder.Right;
                        resultWidth2 -= (halfBorder.Right + padding.Right);
                    }
                    bgOffset.Left = (width2);
                    bgOffset.Right = (backgroundSize.Width + width2 - resultWidth);
                    if (item.TrailingBreak)
                    {
                        contentOffset.Left = (width3);
                        contentOffset.Right = (contentSize.Width + width3 - resultWidth2);
                    }
                    width2 -= resultWidth;
                    width3 -= resultWidth2;
                    fragment.BackgroundOffset = bgOffset;
                    fragment.ContentOffset = contentOffset;
                }

            }
            // Clears each cell's Table and processes the cell's children recursively, which
            // handles nested split objects.
            foreach (var ver in table.Rows)
            {
                foreach (LayoutItem child in ver)
                {
                    child.Table = null;
                    if (child.HasChildren)
                    {
                        foreach (LayoutItem subChild in child.Children)
                        {
                            ArrangeFragmentOffsets(subChild);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Passes the band to ArrangeFragmentOffsets, which returns at once when the band has no
        /// fragment table.
        /// </summary>
        private void ArrangeFragment(SectionBand band)
        {
            ArrangeFragmentOffsets(band);
        }

        /// <summary>
        /// Adds one C1Page for each column set of the layout state. It uses the body's first
        /// RenderSection, or creates one when the body has none. The page events are raised only
        /// after the lock is released.
        /// </summary>
        private void AddPages(PageLayoutState layoutState)
        {
            int pageCount;

            lock (lockObject)
            {
                RenderSection renderSection;
                if (activeState.Document.Body.Sections.Count > 0)
                {
                    renderSection = activeState.Document.Body.Sections[0];
                }
                else
                {
                    renderSection = new RenderSection();
                    activeState.Document.Body.Sections.Add(renderSection);
                }
                // pageCount is the index of the first new page. With 4 existing pages and 2 column
                // sets, the new pages get indices 4 and 5 and OnPagesLoaded receives (4, 2).
                pageCount = activeState.Pages.Count;
                foreach (var column in layoutState.ColumnSets)
                {
                    C1Page page = new C1Page(InternalDocument);
                    page.Owner = this;
                    // PageIndex is the count before this page is added, so page indices stay
                    // consecutive.
                    page.PageIndex = activeState.Pages.Count;
                    page.X = column.ColumnIndex;
                    page.Y = layoutState.PageIndex;
                    page.PageNo = column.ColumnCount;
                    page.PageCount = column.Number;
                    page.FullWidth = column.Width;
                    page.FullHeight = layoutState.PageHeight;
                    page.Margins = new Thickness(column.MarginLeft, layoutState.MarginTop, column.MarginRight, layoutState.MarginBottom);
                    RenderSectionFragment sectionFragment = new RenderSectionFragment(renderSection);
                    sectionFragment.Bounds = new Rect(0.0, 0.0, page.FullWidth, page.FullHeight);
                    page.Fragments.Add(sectionFragment);
                    // Fragments are added in this order: watermark, then the section bands, then
                    // the overlay. Watermark and overlay are added only when GetRenderFragment
                    // returns a fragment.
                    RenderFragment watermarkFragment = primaryWatermark.GetRenderFragment(page, "Watermark");
                    if (watermarkFragment != null)
                    {
                        renderSection.ChildObjects.Add(watermarkFragment.RenderObject);
                        sectionFragment.ChildFragments.Add(watermarkFragment);
                    }
                    foreach (SectionBand renderSectionRenderFragment in column.Elements)
                    {
                        // A band's Area joins the section's ChildObjects only if no other object
                        // owns it yet. Its fragment is attached to this page in every case.
                        if (renderSectionRenderFragment.Area.Owner == null)
                        {
                            renderSection.ChildObjects.Add(renderSectionRenderFragment.Area);
                        }
                        sectionFragment.ChildFragments.Add(renderSectionRenderFragment.AreaFragment);
                    }
                    RenderFragment overlayFragment = overlayValue.GetRenderFragment(page, "Overlay");
                    if (overlayFragment != null)
                    {
                        renderSection.ChildObjects.Add(overlayFragment.RenderObject);
                        sectionFragment.ChildFragments.Add(overlayFragment);
                    }
                    activeState.Pages.Add(page);
                }

            }
            // The page count and the load notifications change only when firePageEvents is set.
            if (firePageEvents)
            {
                PageCount += layoutState.ColumnSets.Count;

                FirePageCountChanged();

                OnPagesLoaded(pageCount, layoutState.ColumnSets.Count);
            }
        }

        /// <summary>
        /// Runs the section's print script under the report's dataScope, renders the section, adds
        /// its border, places it in the given rectangle of currentPage, arranges the fragment
        /// offsets, and then restores the previous data scope.
        /// </summary>
        private void RenderSectionAt(Section section, double left, double top, double right, double bottom)
        {

            DataScope tempDataScope = dataScopeManager.SetDataScope(dataScope);
            RunPrintSectionScript(section);//Fire the OnPrint event for sections and controls

            SectionBand renderSectionRenderFragment = section.RenderSection();
            section.RenderSectionSetBorder(renderSectionRenderFragment);
            PlaceSection(renderSectionRenderFragment, currentPage, left, top, right, bottom);
            ArrangeFragment(renderSectionRenderFragment);
            dataScopeManager.SetDataScope(tempDataScope);
        }

        /// <summary>
        /// Lays out the open group footers in two passes. The first pass walks from Depth - 1 down
        /// and stacks footers marked PrintAtPageBottom upward from BodyBottom. It stops at the
        /// first Footer entry that is not marked; entries of other kinds are skipped. The second
        /// pass flows the remaining entries, from index down to 0, at currentY, and continues only
        /// while currentY is above bottom. Example: with depth 3, where entries 2 and 1 are pinned
        /// and entry 0 is not, entries 2 and 1 are pinned and entry 0 flows.
        /// </summary>
        private void RenderGroupFooters()
        {
            bool printedAtBottom = false;
            double bottom = pageLayout.BodyBottom;

            // Rendering group footers with clause PrintAtPageBottom=True
            int index = scopeCollection.Depth - 1;
            for (; index >= 0; index--)
            {
                GroupEntry currentGroupInfo = scopeCollection[index];
                if (currentGroupInfo.Kind == GroupKind.Footer)
                {
                    Section groupFooter = currentGroupInfo.Group.SectionFooter;
                    if (groupFooter.PrintAtPageBottom == false)
                        break;
                    printedAtBottom = true;
                    DataScope scopeBackup = dataScopeManager.SetDataScope(currentGroupInfo.Scope);
                    // The footer's size is recalculated for each repeated instance only when this
                    // option is set. Visibility is checked after that.
                    if (behaviorOptions.FireOnFormatForEachInstanceOfRepeatedGroupSection)
                    {
                        groupFooter.CalcSize(false, true);
                    }
                    if (groupFooter.Visible)
                    {
                        RunPrintSectionScript(groupFooter);
                        SectionBand renderSectionRenderFragment = groupFooter.RenderSection();
                        groupFooter.RenderSectionSetBorder(renderSectionRenderFragment);

                        double sectionHeight = groupFooter.RenderHeight;
                        PlaceSection(renderSectionRenderFragment, currentPage, columnLeft, bottom - sectionHeight, columnLeft + pageLayout.Width, bottom);
                        bottom = bottom - sectionHeight;
                        ArrangeFragment(renderSectionRenderFragment);
                    }
                    dataScopeManager.SetDataScope(scopeBackup);
                }
            }

            //Rendering group footers without clause PrintAtPageBottom=True
            for (int gi = 0; gi <= index && DoubleExtensions.IsLess(currentY, bottom); gi++)
            {
                GroupEntry currentGroupInfo = scopeCollection[index - gi];
                if (currentGroupInfo.Kind == GroupKind.Footer)
                {

                    Section groupFooter = currentGroupInfo.Group.SectionFooter;
                    DataScope scopeBackup = dataScopeManager.SetDataScope(currentGroupInfo.Scope);

                    if (behaviorOptions.FireOnFormatForEachInstanceOfRepeatedGroupSection)
                    {
                        groupFooter.CalcSize(false, true);
                    }
                    if (groupFooter.Visible)
                    {
                        RunPrintSectionScript(groupFooter);
                        SectionBand renderSectionRenderFragment = groupFooter.RenderSection();
                        groupFooter.RenderSectionSetBorder(renderSectionRenderFragment);
                        PlaceSection(renderSectionRenderFragment, currentPage, columnLeft, currentY, columnLeft + pageLayout.Width, currentY + groupFooter.RenderHeight);
                        currentY = renderSectionRenderFragment.Bottom;
                        ArrangeFragment(renderSectionRenderFragment);
                    }
                    dataScopeManager.SetDataScope(scopeBackup);
                }
            }

            // When any footer was pinned to the bottom, maxY reaches BodyBottom. Otherwise it
            // reaches the cursor.
            if (printedAtBottom)
            {
                maxY = Math.Max(maxY, pageLayout.BodyBottom);
            }
            else
            {
                maxY = Math.Max(maxY, currentY);
            }
        }

        /// <summary>
        /// Places a band that may be wider than the page. When horizontal splitting is off, the
        /// band spans all the columns from the left margin. When it is on, the loop cuts off a part
        /// that fits the page width, places it, moves on with AdvanceSection, and repeats on the
        /// rest. The loop stops once the band fits, or once no split can be found and the measure
        /// context has no unmerged portion left.
        /// </summary>
        private void RenderFragmentPaged(SectionBand band, double top, double bottom)
        {
            if (!BehaviorOptions.AllowHorizontalSplitting)
            {
                PlaceSection(band, currentPage, currentPage.MarginLeft, top, (pageLayout.Width * pageLayout.Columns) + currentPage.MarginLeft, bottom);
                return;
            }

            // Collects the break offsets in the band into fragmentListB. They are recollected and
            // trimmed after every split, because the band that remains has changed.
            band.ReserveBreaks(this, fragmentListB, band.Width, 0, 0, band.Width);
            var hSplit = new MeasureContext(this);
            bool placed = false;
            while (true)
            {
                double width;

                // Shrink all
                width = currentPage.Width - currentPage.MarginLeft - currentPage.MarginRight;
                // The scan goes through the offsets from the start while they are within width, so
                // it depends on the list being in ascending order.
                if (fragmentListB.Count > 0 && DoubleExtensions.IsLessOrEqual(fragmentListB[0].Offset, width))
                {
                    int breakIndex = 0;
                    BreakPoint breakPoint = null;
                    for (; (breakIndex < fragmentListB.Count && DoubleExtensions.IsLessOrEqual(fragmentListB[breakIndex].Offset, width)); breakIndex++)
                    {
                        breakPoint = band.TryMeasure(new SplitRequest(fragmentListB[breakIndex], width - fragmentListB[breakIndex].Offset), hSplit);
                        if (breakPoint != null)
                            break;
                    }
                    if (breakPoint != null)
                    {
                        SectionBand part = ((SectionBand)band.AppendPart(breakPoint));
                        PlaceSection(part, currentPage, currentPage.MarginLeft, top, currentPage.Width - currentPage.MarginRight, bottom);
                        AdvanceSection();
                        fragmentListB.Clear();
                        band.ReserveBreaks(this, fragmentListB, band.Width, 0, 0, band.Width);
                        fragmentListB.TrimEdges(band.Width);
                        continue;
                    }

                    // Reached only when no reserved break produced a split. breakIndex - 1 is the
                    // last offset tried, which is valid because offset 0 fitted. Example: with
                    // width 500 and offsets 200, 500, 700, the whole band is placed if the offset
                    // tried last equals 500.
                    if (DoubleExtensions.IsEqual(fragmentListB[breakIndex - 1].Offset, width))
                    {
                        PlaceSection(band, currentPage, currentPage.MarginLeft, pageLayout.BodyTop, currentPage.Width - currentPage.MarginRight, pageLayout.CursorY);
                        placed = true;
                        break;
                    }
                }

                // Best fit ?
                if (band.FitsWidth(width))
                {
                    PlaceSection(band, currentPage, currentPage.MarginLeft, top, currentPage.Width - currentPage.MarginRight, bottom);
                    placed = true;
                    break;
                }

                // Shrink
                var breakPoint2 = band.TryMeasure(new SplitRequest(width, 0), hSplit);
                if (breakPoint2 != null)
                {
                    SectionBand part = (SectionBand)band.AppendPart(breakPoint2);
                    PlaceSection(part, currentPage, currentPage.MarginLeft, top, currentPage.Width - currentPage.MarginRight, bottom);
                    AdvanceSection();
                    fragmentListB.Clear();
                    band.ReserveBreaks(this, fragmentListB, band.Width, 0, 0, band.Width);
                    fragmentListB.TrimEdges(band.Width);
                    continue;
                }

                // Nix mehr zum Schrumpfen vorhanden
                if (!hSplit.HasSomeNotMergedPortion())
                    break;
                hSplit.ClearMergedPortions();
            }

            // A band that could not be split or fitted is still placed, at full page width.
            if (!placed)
            {
                PlaceSection(band, currentPage, currentPage.MarginLeft, top, currentPage.Width - currentPage.MarginRight, bottom);
            }
            currentPage = pageLayout.ColumnSets[0];
        }

        /// <summary>
        /// The groups list is ordered from the innermost scope outward, with the report itself last
        /// when it is present. Footers at the end of the list marked PrintAtPageBottom are stacked
        /// upward from bottom, and each is cleared of its formatting and placed with horizontal
        /// splitting. The rest then flow downward from top, while top is above bottom.
        /// </summary>
        private void RenderBottomGroupFooters(List<IGroupContext> groups, double top, double bottom)
        {
            int gi = groups.Count - 1;
            for (; gi >= 0 && groups[gi].FooterSection.PrintAtPageBottom; gi--)
            {
                IGroupContext currentFreeable = groups[gi];
                Section objSection = currentFreeable.FooterSection;
                DataScope scopeBackup = dataScopeManager.SetDataScope(currentFreeable.FooterDataScope);
                if (behaviorOptions.FireOnFormatForEachInstanceOfRepeatedGroupSection)
                {
                    objSection.CalcSize(false, true);
                }
                if (objSection.Visible)
                {
                    RunPrintSectionScript(objSection);
                    objSection.ClearFormat();
                    SectionBand sectionBand = objSection.RenderSection();
                    objSection.RenderSectionSetBorder(sectionBand);
                    double sectionHeight = objSection.RenderHeight;
                    RenderFragmentPaged(sectionBand, bottom - sectionHeight, bottom);
                    bottom -= sectionHeight;
                    ArrangeFragment(sectionBand);
                }
                dataScopeManager.SetDataScope(scopeBackup);
            }

            // Only the start position is compared with bottom. The height of the footer is not
            // checked before it is placed.
            for (int gj = 0; gj <= gi && DoubleExtensions.IsLess(top, bottom); gj++)
            {
                IGroupContext currentFreeable = groups[gj];
                Section section = currentFreeable.FooterSection;
                DataScope scopeBackup = dataScopeManager.SetDataScope(currentFreeable.FooterDataScope);
                if (behaviorOptions.FireOnFormatForEachInstanceOfRepeatedGroupSection)
                {
                    section.CalcSize(false, true);
                }
                if (section.Visible)
                {
                    RunPrintSectionScript(section);
                    section.ClearFormat();
                    SectionBand renderValue = section.RenderSection();
                    section.RenderSectionSetBorder(renderValue);
                    RenderFragmentPaged(renderValue, top, bottom);
                    top = renderValue.Bottom;
                    ArrangeFragment(renderValue);
                }
                dataScopeManager.SetDataScope(scopeBackup);
            }
        }

        /// <summary>
        /// Places the bottom of the page. First comes the page footer of the first column set,
        /// flush with the bottom margin. Then come the footers of the open detail groups and, when
        /// the page has a top margin, the report's own footer, between top and the space that is
        /// left. Last come the page footers for the other column sets.
        /// </summary>
        private void RenderPageFooters(double top)
        {

            double bottom = pageLayout.PageHeight - pageLayout.MarginBottom;

            // Page footer
            if (pageLayout.HasBottomMargin)
            {
                // The ScopeRestorer is disposed at the end of the block, including when an
                // exception leaves it. The data handler is moved to the saved bookmarkIndex before
                // the footer is sized.
                using (ScopeRestorer scope = new ScopeRestorer(dataScopeManager, activeScope))
                {
                    currentData.SetBookmark(bookmarkIndex);
                    currentPage = pageLayout.ColumnSets[0];
                    Section section = sectionCollection.PageFooter;
                    section.CalcSize(false, true);
                    if (section.Visible)
                    {
                        // With horizontal splitting on, the footer spans the page between its
                        // margins. With it off, it spans only the width of the columns.
                        if (BehaviorOptions.AllowHorizontalSplitting)
                        {
                            RenderSectionAt(section, currentPage.MarginLeft, bottom - sectionCollection.PageFooter.RenderHeight, currentPage.Width - currentPage.MarginRight, bottom);
                        }
                        else
                        {
                            RenderSectionAt(section, currentPage.MarginLeft, bottom - sectionCollection.PageFooter.RenderHeight, currentPage.MarginLeft + pageLayout.Width * pageLayout.Columns, bottom);
                        }
                        bottom -= section.RenderHeight;
                    }
                }
            }
            if (pageLayout.HasTopMargin || scopeCollection.Any(rgi => rgi.Kind == GroupKind.Detail))
            {
                List<IGroupContext> footers = new List<IGroupContext>();
                // Hidden entries and entries that are not Detail are left out. The list runs from
                // the deepest index to 0, and the report is added last. Example: with depth 2,
                // both entries shown and a top margin, the list is [entry 1, entry 0, report].
                for (int gi = scopeCollection.Depth - 1; gi >= 0; gi--)
                {
                    GroupEntry grpInfo = scopeCollection[gi];
                    if (grpInfo.IsHidden == false && grpInfo.Kind == GroupKind.Detail)
                    {
                        footers.Add(grpInfo);
                    }
                }
                if (pageLayout.HasTopMargin)
                {
                    footers.Add(this);
                }
                RenderBottomGroupFooters(footers, top, bottom);
            }

            // Page footers for second columns and further
            if (pageLayout.HasBottomMargin && pageLayout.ColumnSets.Count > 1)
            {
                using (ScopeRestorer scope = new ScopeRestorer(dataScopeManager, activeScope))
                {
                    currentData.SetBookmark(bookmarkIndex);

                    // Column set 0 was handled above. Each later column set gets its own page
                    // footer, sized again before placement.
                    for (int gi = 1; gi < pageLayout.ColumnSets.Count; gi++)
                    {
                        currentPage = pageLayout.ColumnSets[gi];
                        sectionCollection.PageFooter.CalcSize(false, true);
                        if (sectionCollection.PageFooter.Visible)
                        {
                            RenderSectionAt(sectionCollection.PageFooter,
                                currentPage.MarginLeft,
                                pageLayout.PageHeight - pageLayout.MarginBottom - sectionCollection.PageFooter.RenderHeight,
                                currentPage.Width - currentPage.MarginRight,
                                pageLayout.PageHeight - pageLayout.MarginBottom);

                            bottom -= sectionCollection.PageFooter.RenderHeight;
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Draws again the headers of open groups marked Repeat, from the outermost scope index to
        /// the innermost. Each header is evaluated on its group's first record and placed at
        /// currentY, which then moves down by the header height.
        /// </summary>
        private void RenderRepeatingHeaders(bool firstColumn)
        {
            for (int gi = 0; gi < scopeCollection.Depth; gi++)
            {
                GroupEntry grpInfo = scopeCollection[gi];
                Section section = grpInfo.Group.SectionHeader;
                if (section.Repeat)
                {
                    // When the handler is not at BOF, it steps forward to look ahead. If that
                    // reaches EOF, it goes back to the last record and this header is skipped.
                    if (!grpInfo.Scope.DataHandler.BOF())
                    {
                        grpInfo.Scope.DataHandler.MoveNext();
                        if (grpInfo.Scope.DataHandler.EOF())
                        {
                            grpInfo.Scope.DataHandler.MoveLast();
                            continue;
                        }
                    }

                    // Undoes the look-ahead step before the scope is switched.
                    grpInfo.Scope.DataHandler.MovePrevious();

                    using (ScopeRestorer scope = new ScopeRestorer(dataScopeManager, grpInfo.Scope))
                    {
                        grpInfo.Scope.DataHandler.MoveFirst();
                        section.CalcSize(false, true);
                        if (section.Visible)
                        {
                            // In a multi-column layout, headers that use the column layout are
                            // drawn only for columns after the first, or in Across mode. Other
                            // headers are always drawn.
                            if (section.UseColumnLayout == false || pageLayout.Columns <= 1 || (firstColumn == false) || columnLayoutMode == ColumnLayoutMode.Across)
                            {
                                RunPrintSectionScript(section);
                                double followingColumnsSectionHeight = section.RenderHeight;
                                SectionBand headerBand = section.RenderSection();
                                section.RenderSectionSetBorder(headerBand);
                                // A column-layout header goes only into the current column. Any
                                // other header spans the page through RenderFragmentPaged, and
                                // BodyTop moves down by the header height together with the
                                // cursor.
                                if (pageLayout.Columns > 1 && section.UseColumnLayout)
                                {
                                    PlaceSection(headerBand, currentPage, columnLeft, currentY, columnLeft + pageLayout.Width, currentY + followingColumnsSectionHeight);
                                    currentY += followingColumnsSectionHeight;
                                }
                                else
                                {
                                    RenderFragmentPaged(headerBand, currentY, currentY + followingColumnsSectionHeight);
                                    pageLayout.BodyTop += followingColumnsSectionHeight;
                                    currentY += followingColumnsSectionHeight;
                                    bottomSpaceLeft = currentY;
                                }
                                ArrangeFragment(headerBand);
                            }
                        }
                    }
                }
            }
        }
    }
}

#pragma warning restore 1591
