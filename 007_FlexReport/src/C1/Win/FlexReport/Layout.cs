/*
 * Holds a report's page layout in twips and turns it into a concrete page size. GetPageSize layers
 * three sources: a locale-based fallback, then the chosen paper, custom size or default printer
 * paper, then orientation, where Auto picks landscape from the total column width. PageSize caches
 * that result in _sizeCache, which setters that affect size clear. Setters skip unchanged values
 * and notify the owning report through OnPageSettingsChanged. ToPageSettings and ApplyPageSettings
 * convert to and from C1PageSettings, while serialization is handed to the static props table of
 * the partial class.
 */
using System;
using System.Globalization;
using System.Drawing.Printing;
using System.ComponentModel;
using C1.Util.Win;
using C1.Win.Document;
using C1.Win.FlexReport.Design;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Defines page layout preferences for a report.
    /// </summary>
    [TypeConverter( typeof( ExpandableObjectConverter ) ), DefaultProperty( "Width" )]
    public partial class Layout : IC1Serializable
    {
        #region Object Model
        // default values
        private const double DefaultMargin = 1440d;
        /// <summary>
        /// Lengths are twips, 1440 per inch. The defaults give one-inch margins and a 6.5-inch
        /// detail width, so one column plus both margins is 9360 + 1440 + 1440 = 12240 twips,
        /// exactly the 8.5-inch letter width.
        /// </summary>
        private const double DefaultWidth = 9360d;
        private const int DefaultColumns = 1;
        private const ColumnLayoutEnum DefaultColumnLayout = ColumnLayoutEnum.Down;
        private const OrientationEnum DefaultOrientation = OrientationEnum.Auto;
        private const PaperKind DefaultPaperKind = PaperKind.Custom;
        private const HdrFtrEnum DefaultPageHeader = HdrFtrEnum.AllPages;
        private const HdrFtrEnum DefaultPageFooter = HdrFtrEnum.AllPages;
        private const double DefaultCustomWidth = 0d;
        private const double DefaultCustomHeight = 0d;
        private const double DefaultLabelSpacingX = 0d;
        private const double DefaultLabelSpacingY = 0d;

        // locale information types
        private const uint LocalePaperSize = 0x100A;
        /// <summary>
        /// Together with LocalePaperSize above, these are the locale info types passed to
        /// GetLocaleInfoEx in GetPageWidthHeight: the first yields a paper-size code, the second a
        /// country abbreviation.
        /// </summary>
        private const uint LocaleAbbrevCountryName = 0x7;

        /// <summary>
        /// Owning report. It supplies the culture and printer option used to size the page,
        /// receives change notifications, and holds the watermark that ReadLegacyXml fills.
        /// </summary>
        private BraneLia _report;

        // layout parameters
        private double _width = DefaultWidth;
        private double _marginLeft = DefaultMargin;
        private double _marginTop = DefaultMargin;
        private double _marginRight = DefaultMargin;
        private double _marginBottom = DefaultMargin;

        private OrientationEnum _orientation = DefaultOrientation;
        private int _columns = DefaultColumns;
        private ColumnLayoutEnum _columnLayout = DefaultColumnLayout;

        private PaperKind _paperSize = DefaultPaperKind;
        private HdrFtrEnum _pageHeader = DefaultPageHeader;
        private HdrFtrEnum _pageFooter = DefaultPageFooter;

        private double _customWidth = DefaultCustomWidth;
        private double _customHeight = DefaultCustomHeight;

        private double _labelSpacingX = DefaultLabelSpacingX;
        private double _labelSpacingY = DefaultLabelSpacingY;

        /// <summary>
        /// Null means stale, and PageSize recomputes it on the next read. Every setter in this
        /// class whose value feeds GetPageSize clears it through ResetPageSize.
        /// </summary>
        private C1.Win.Interop.Size? _sizeCache; // PageSize cache

        internal Layout(BraneLia site)
        {
            _report = site;
        }

        /// <summary>
        /// True as soon as any single field differs from its Default* constant. Doubles are
        /// compared exactly, so a margin of 1440.0001 counts as changed.
        /// </summary>
        internal bool ShouldSerialize()
        {
            return _width != DefaultWidth
                || _marginLeft != DefaultMargin
                || _marginTop != DefaultMargin
                || _marginRight != DefaultMargin
                || _marginBottom != DefaultMargin
                || _orientation != DefaultOrientation
                || _columns != DefaultColumns
                || _columnLayout != DefaultColumnLayout
                || _paperSize != DefaultPaperKind
                || _pageHeader != DefaultPageHeader
                || _pageFooter != DefaultPageFooter
                || _customWidth != DefaultCustomWidth
                || _customHeight != DefaultCustomHeight
                || _labelSpacingX != DefaultLabelSpacingX
                || _labelSpacingY != DefaultLabelSpacingY;
        }

        /// <summary>
        /// Fallback page size in twips for the report's culture. The paper-size code is asked for
        /// first, and the country abbreviation only if that call returns nothing, reusing the same
        /// buffer. If both fail the string is empty and lands in the default letter branch.
        /// </summary>
        private void GetPageWidthHeight(out double width, out double height)
        {
            // determine width and height from the culture's paper size, or else from its country

            System.Text.StringBuilder sb = new System.Text.StringBuilder(500);
            string locale;
            if (C1.Util.Win.Win32.GetLocaleInfoEx(this._report.ActualCulture.Name, LocalePaperSize, sb, 500) > 0)
                locale = sb.ToString();
            else if (C1.Util.Win.Win32.GetLocaleInfoEx(this._report.ActualCulture.Name, LocaleAbbrevCountryName, sb, 500) > 0)
                locale = sb.ToString();
            else
                locale = String.Empty;

            // One switch handles both kinds of answer, so country codes and numeric paper codes
            // can share a branch. Letter is 8.5 x 11 inches, 12240 x 15840 twips; A4 at 210 x 297
            // mm works out to about 11906 x 16838 twips.
            switch (locale)
            {
                case "USA": // United States
                case "CAN": // Canada

                case "US": // United States
                case "CA": // Canada
                case "1": // letter

                case "5": // legal, treated as letter
                    {
                        width = Unit.Convert(8.5,  UnitTypeEnum.Inch, UnitTypeEnum.Twip);
                        height = Unit.Convert(11,  UnitTypeEnum.Inch, UnitTypeEnum.Twip);
                    }
                    break;

                case "8": // A3
                    {
                        width = Unit.Convert(297, UnitTypeEnum.Mm, UnitTypeEnum.Twip);
                        height = Unit.Convert(420, UnitTypeEnum.Mm, UnitTypeEnum.Twip);
                    }
                    break;

                case "9": // A4
                    {
                        width = Unit.Convert(210, UnitTypeEnum.Mm, UnitTypeEnum.Twip);
                        height = Unit.Convert(297, UnitTypeEnum.Mm, UnitTypeEnum.Twip);
                    }
                    break;

                // Any unmatched code or country, and the empty string, get letter size.
                default:   // Inches - US
                    {
                        width = Unit.Convert(8.5, UnitTypeEnum.Inch, UnitTypeEnum.Twip);
                        height = Unit.Convert(11, UnitTypeEnum.Inch, UnitTypeEnum.Twip);
                    }
                    break;
            }
        }

        /// <summary>
        /// Formats a twip length in the unit of the current region, not the report's culture. For
        /// example, 9360 twips becomes "165mm" in a metric region (165.1 rounded) and "6.50in"
        /// otherwise.
        /// </summary>
        private static string ToStringHelper(double value)
        {
            if (RegionInfo.CurrentRegion.IsMetric)
            {
                // convert from twips to mm
                value = Unit.Convert(value, UnitTypeEnum.Twip, UnitTypeEnum.Mm);
                return String.Format("{0:0}mm", value);
            }
            else
            {
                value = Unit.Convert(value, UnitTypeEnum.Twip, UnitTypeEnum.Inch);
                return String.Format("{0:0.00}in", value);
            }
        }

        /// <summary>
        /// The single path by which layout changes reach the report; the setters call it only after
        /// the stored value actually changed.
        /// </summary>
        private void OnPageSettingsChanged()
        {
            _report.OnReportDefinitionChanged();
        }

        /// <summary>
        /// Produces the final page size in twips, already oriented, plus the PaperKind and
        /// landscape flag that ToPageSettings passes on. Each layer overrides the last: the locale
        /// fallback, then a named paper, then for Custom either the custom dimensions or the
        /// default printer's paper. Orientation is applied last by swapping width and height.
        /// </summary>
        private void GetPageSize(out double width, out double height, out PaperKind paperKind, out bool landscape)
        {
            // takes width and height from layout taking in consideration paper size and orientation

            // set default paper size (letter or a4 depending on region)
            GetPageWidthHeight(out width, out height);

            // get paper size and custom size according to our PaperSize and CustomPageWidth/Height properties
            if (_paperSize != PaperKind.Custom)
            {
                // The named paper's dimensions replace the fallback, and the reported kind is
                // re-derived from that paper entry, becoming Custom when the entry has no
                // PaperKind.
                var paper = C1PaperSizeConverter.PaperByPaperSize(this._paperSize);
                if (paper != null)
                {
                    width = (double)paper.Width.Convert(UnitTypeEnum.Twip);
                    height = (double)paper.Height.Convert(UnitTypeEnum.Twip);
                    if (!C1PaperSizeConverter.TryFromC1PaperSize(paper.Size, out paperKind))
                        paperKind = PaperKind.Custom;
                }
                else
                {
                    // The converter knows no paper for this kind, so the locale fallback size
                    // stays and the kind is reported as Custom.
                    paperKind = PaperKind.Custom;
                }
            }
            else
            {
                paperKind = PaperKind.Custom;
                // Both custom dimensions must be positive to be used. If either is zero or
                // negative, the printer default is used when the report's behavior option asks for
                // it; otherwise the locale size computed above stays.
                if (_customWidth > 0 && _customHeight > 0)
                {
                    width = _customWidth;
                    height = _customHeight;
                }
                else if (_report.BehaviorOptions.UseDefaultPrinterPaperSize)
                {
                    try
                    {
                        PrinterSettings pset = new PrinterSettings();
                        PageSettings pageattr = pset.DefaultPageSettings;
                        PaperSize paperSize = pageattr.PaperSize;
                        // Printer paper sizes are in hundredths of an inch; dividing by 100 and
                        // multiplying by 1440 gives twips, so 850 becomes 12240.
                        var printerWidth = paperSize.Width / 100.0 * 1440.0;
                        var printerHeight = paperSize.Height / 100.0 * 1440.0;

                        // Zero or negative printer dimensions are ignored, keeping the locale
                        // size.
                        if(printerWidth > 0 && printerHeight > 0)
                        { 
                            // A printer set to landscape yields a wide base page here, before the
                            // report's own orientation is applied below.
                            if (pageattr.Landscape)
                                C1.Win.Document.Utils.Swap(ref printerWidth, ref printerHeight);
                            
                            width = printerWidth;
                            height = printerHeight;
                        }
                    }
                    catch
                    {
                        // no default printer, keep the default size
                    }
                }
            }

            // determine page orientation
            landscape = false;
            switch (this.Orientation)
            {

                case OrientationEnum.Auto:					// AUTO:
                    // Total width needed across the page: one detail width per column plus the
                    // left and right margins. With defaults, 9360 x 1 + 1440 + 1440 = 12240; on
                    // letter (12240 x 15840) neither rule fires and the page stays portrait. With
                    // 2 columns the total is 21600, above 12240 + 700 on a tall page, so rule 1
                    // sets landscape and the size becomes 15840 x 12240. The two rules need
                    // opposite page shapes, so at most one applies.
                    double tw = this._width * this._columns + this._marginLeft + this._marginRight;
                    // rule #1: if the width is big enough for landscape printing
                    // and is bigger than the printer height, then print along landscape
                    if (tw > width + 700 && height > width)
                        landscape = true;

                    // rule#2: if the width fits the narrow side of a wide page,
                    // then swap the sides to print portrait
                    if (tw < height + 700 && height < width)
                        landscape = true;
                    break;
                case OrientationEnum.Portrait:				// PORTRAIT:
                    break;
                case OrientationEnum.Landscape:				// LANDSCAPE:
                    landscape = true;
                    break;
            }
            // The swap turns the base size into the oriented size, so PageSize returns the width
            // actually laid out across the page. When rule 2 fires on a wide base page, the swap
            // yields a tall page while the flag still says landscape.
            if (landscape)
                C1.Win.Document.Utils.Swap(ref width, ref height);
        }

        /// <summary>
        /// Gets the actual page size, in twips.
        /// </summary>
        [Browsable(false)]
        public C1.Win.Interop.Size PageSize
        {
            get
            {
                // The first read after a reset runs the whole GetPageSize computation, including
                // locale and possibly printer queries. Later reads reuse the result until
                // ResetPageSize, ApplyPageSettings or Reset clears it.
                if (_sizeCache == null)
                {
                    ReCalcPageSizeCache();
                }
                return _sizeCache.Value;
            }
        }

        /// <summary>
        /// Only width and height are kept; the paper kind and landscape flag from GetPageSize are
        /// discarded here.
        /// </summary>
        private void ReCalcPageSizeCache()
        {
            double width, height;
            PaperKind pk;
            bool landscape;

            GetPageSize(out width, out height, out pk, out landscape);
            _sizeCache = new C1.Win.Interop.Size(width, height);
        }
        internal void ResetPageSize()
        {
            _sizeCache = null;
        }

        /// <summary>
        /// Recomputes through GetPageSize instead of reading the cache, and pairs the oriented
        /// size, kind and landscape flag with the four margins, all as twip Units.
        /// </summary>
        internal C1PageSettings ToPageSettings()
        {
            double width, height;
            PaperKind pk;
            bool landscape;

            GetPageSize(out width, out height, out pk, out landscape);
            return new C1PageSettings(new Unit(width, UnitTypeEnum.Twip), new Unit(height, UnitTypeEnum.Twip), pk, landscape)
            {
                LeftMargin = new Unit(_marginLeft, UnitTypeEnum.Twip),
                TopMargin = new Unit(_marginTop, UnitTypeEnum.Twip),
                RightMargin = new Unit(_marginRight, UnitTypeEnum.Twip),
                BottomMargin = new Unit(_marginBottom, UnitTypeEnum.Twip)
            };
        }

        /// <summary>
        /// Inverse of ToPageSettings. Incoming width and height are already oriented, so a
        /// landscape custom size is swapped back to the unrotated shape. For example, 15840 x 12240
        /// landscape is stored as 12240 x 15840, and GetPageSize swaps it again for Landscape. A
        /// named kind clears both custom dimensions.
        /// </summary>
        internal void ApplyPageSettings(C1PageSettings pageSettings)
        {
            _marginLeft = pageSettings.LeftMargin.Convert(UnitTypeEnum.Twip);
            _marginTop = pageSettings.TopMargin.Convert(UnitTypeEnum.Twip);
            _marginRight = pageSettings.RightMargin.Convert(UnitTypeEnum.Twip);
            _marginBottom = pageSettings.BottomMargin.Convert(UnitTypeEnum.Twip);
            _paperSize = pageSettings.PaperSize;
            if (_paperSize == PaperKind.Custom)
            {
                _customWidth = pageSettings.Width.Convert(UnitTypeEnum.Twip);
                _customHeight = pageSettings.Height.Convert(UnitTypeEnum.Twip);
                if (pageSettings.Landscape)
                    C1.Win.Document.Utils.Swap(ref _customWidth, ref _customHeight);
            }
            else
            {
                _customWidth = 0;
                _customHeight = 0;
            }
            // Orientation becomes explicit, so a layout that was Auto is Portrait or Landscape
            // after settings are applied.
            _orientation = pageSettings.Landscape ? OrientationEnum.Landscape : OrientationEnum.Portrait;
            // The cache is cleared here, but no change notification is raised, unlike in the
            // property setters.
            _sizeCache = null;
        }
        #endregion

        #region Public properties
        /// <summary>
        /// Gets or sets the width of the detail area (twips).
        /// </summary>
        /// <remarks>
        /// In multi-column reports, this value will be replicated to both header and footer sections so
        /// that width equals to the width of the Detail section times number of the columns determined by Columns property.
        /// </remarks>
        [DefaultValue( DefaultWidth )]
        [C1Description( "Layout.Width", "The width of the Detail section, in twips. (In multi-column reports, header and footer sections span all columns, so their width is this value times columns.)" )]
        [RefreshProperties( RefreshProperties.Repaint )]
        [TypeConverter( typeof( PageUnitConverter ) )]
        public double Width
    {
            get { return _width; }
            set
            {
                // Negative widths are clamped to zero rather than rejected; margins and columns
                // throw instead. The cache reset matters because width times columns decides Auto
                // orientation.
                if( value < 0 )
                    value = 0;
                if( _width == value )
                    return;
                _width = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }
    
        /// <summary>
        /// Gets or sets the left page margin (twips).
        /// </summary>
        [DefaultValue( DefaultMargin )]
        [C1Description( "Layout.MarginLeft", "The left page margin, in twips." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        [TypeConverter( typeof( PageUnitConverter ) )]
        public double MarginLeft
        {
            get { return _marginLeft; }
            set
            {
                // Zero is a valid margin and only negatives throw. Left and right margins enter
                // the Auto orientation width, so the size cache is cleared.
                if( value < 0 )
                    throw new ArgumentException( Strings.MarginsCannotBeNegative );
                if (_marginLeft == value)
                    return;
                _marginLeft = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the right page margin (twips).
        /// </summary>
        [DefaultValue( DefaultMargin )]
        [C1Description( "Layout.MarginRight", "The right page margin, in twips." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        [TypeConverter( typeof( PageUnitConverter ) )]
        public double MarginRight
        {
            get { return _marginRight; }
            set
            {
                if( value < 0 )
                    throw new ArgumentException( Strings.MarginsCannotBeNegative );
                if (_marginRight == value)
                    return;
                _marginRight = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the top page margin (twips).
        /// </summary>
        [DefaultValue( DefaultMargin )]
        [C1Description( "Layout.MarginTop", "The top page margin, in twips." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        [TypeConverter( typeof( PageUnitConverter ) )]
        public double MarginTop
        {
            get { return _marginTop; }
            set
            {
                if( value < 0 )
                    throw new ArgumentException( Strings.MarginsCannotBeNegative );
                if (_marginTop == value)
                    return;
                _marginTop = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the bottom page margin (twips).
        /// </summary>
        [DefaultValue( DefaultMargin )]
        [C1Description( "Layout.MarginBottom", "The bottom page margin, in twips." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        [TypeConverter( typeof( PageUnitConverter ) )]
        public double MarginBottom
        {
            get { return _marginBottom; }
            set
            {
                if( value < 0 )
                    throw new ArgumentException( Strings.MarginsCannotBeNegative );
                if (_marginBottom == value)
                    return;
                _marginBottom = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the number of detail columns.
        /// </summary>
        [DefaultValue( DefaultColumns )]
        [C1Description( "Layout.Columns", "The number of detail columns." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        public int Columns
        {
            get { return _columns; }
            set
            {
                // At least one column is required. Columns multiplies Width in the Auto
                // orientation test, so a change clears the size cache.
                if( value <= 0 )
                    throw new ArgumentException( Strings.InvalidColumnCount );
                if (_columns == value)
                    return;
                _columns = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the layout for the columns (down or across).
        /// </summary>
        [DefaultValue( ColumnLayoutEnum.Down )]
        [C1Description( "Layout.ColumnLayout", "The layout for the columns (down or across)." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        public ColumnLayoutEnum ColumnLayout
        {
            get { return _columnLayout; }
            set
            {
                // Column layout does not enter GetPageSize, so only the change notification is
                // raised and the size cache is kept.
                if (_columnLayout == value)
                    return;
                _columnLayout = value;
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the paper size. If Custom, use CustomWidth/CustomHeight to specify the size.
        /// </summary>
        [DefaultValue( DefaultPaperKind )]
        [C1Description( "Layout.PaperSize", "The paper size. If Custom, use CustomWidth/CustomHeight to specify the size." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        public PaperKind PaperSize
        {
            get { return _paperSize; }
            set
            {
                if (_paperSize == value)
                    return;
                _paperSize = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the custom paper width in twips (used if PaperSize is Custom
        /// and both dimensions are zero, the default paper size is used.)
        /// </summary>
        [DefaultValue( DefaultCustomWidth )]
        [C1Description( "Layout.CustomWidth", "The custom paper width, in twips. Used if PaperSize is Custom. Set to 0 to use the default paper size." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        [TypeConverter( typeof( PageUnitConverter ) )]
        public double CustomWidth
        {
            get { return _customWidth; }
            set
            {
                // No range check here: zero or negative values are stored as given, and
                // GetPageSize uses the custom size only when both dimensions are positive.
                if (_customWidth == value)
                    return;
                _customWidth = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the custom paper height in twips (used if PaperSize is Custom
        /// and both dimensions are zero, the default paper size is used.)
        /// </summary>
        [DefaultValue( DefaultCustomHeight )]
        [C1Description( "Layout.CustomHeight", "The custom paper height, in twips. Used if PaperSize is Custom. Set to 0 to use the default paper size." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        [TypeConverter( typeof( PageUnitConverter ) )]
        public double CustomHeight
        {
            get { return _customHeight; }
            set
            {
                if (_customHeight == value)
                    return;
                _customHeight = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the page orientation.
        /// </summary>
        [DefaultValue( DefaultOrientation )]
        [C1Description( "Layout.Orientation", "The page orientation." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        public OrientationEnum Orientation
        {
            get { return _orientation; }
            set
            {
                if (_orientation == value)
                    return;
                _orientation = value;
                ResetPageSize();
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets where the Page Header section should be displayed.
        /// </summary>
        [DefaultValue( DefaultPageHeader )]
        [C1Description( "Layout.PageHeader", "Determines on which pages the page header section should be displayed." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        public HdrFtrEnum PageHeader
        {
            get { return _pageHeader; }
            set
            {
                // Header and footer placement does not affect page size, so the cache is kept and
                // only the report is notified.
                if (_pageHeader == value)
                    return;
                _pageHeader = value;
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets where the Page Footer section should be displayed.
        /// </summary>
        [DefaultValue( DefaultPageFooter )]
        [C1Description( "Layout.PageFooter", "Determines on which pages the page footer section should be displayed." )]
        [RefreshProperties( RefreshProperties.Repaint )]
        public HdrFtrEnum PageFooter
        {
            get { return _pageFooter; }
            set
            {
                if (_pageFooter == value)
                    return;
                _pageFooter = value;
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the label horizontal spacing override (twips); 0 to keep the default.
        /// </summary>
        [DefaultValue( DefaultLabelSpacingX )]
        [Browsable(false)]
        [RefreshProperties(RefreshProperties.Repaint)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double LabelSpacingX
        {
            get { return _labelSpacingX; }
            set
            {
                // There is no range check, and the size cache is left alone because label spacing
                // does not enter GetPageSize.
                if (_labelSpacingX == value)
                    return;
                _labelSpacingX = value;
                OnPageSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the label vertical spacing override (twips); 0 to keep the default.
        /// </summary>
        [DefaultValue( DefaultLabelSpacingY )]
        [Browsable(false)]
        [RefreshProperties(RefreshProperties.Repaint)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double LabelSpacingY
        {
            get { return _labelSpacingY; }
            set
            {
                if (_labelSpacingY == value)
                    return;
                _labelSpacingY = value;
                OnPageSettingsChanged();
            }
        }

        #endregion

        #region Public implementation
        /// <summary>
        /// Gets a string representation of the Layout object.
        /// </summary>
        /// <returns>
        /// A string containing the width and the orientation.
        /// </returns>
        public override string ToString()
        {
            // Builds a one-line summary; with defaults in a non-metric region it reads "Width:
            // 6.50in; PaperSize: Printer Default, Auto".
            string paperSizeString;

            if (PaperSize == PaperKind.Custom)
            {
                // For Custom, the label is chosen from the custom dimensions alone, without
                // consulting the printer option or the size cache.
                if (_customHeight <= 0 || _customWidth <= 0)
                    paperSizeString = "Printer Default";
                else
                    paperSizeString = string.Format("{0} x {1}", ToStringHelper(_customWidth), ToStringHelper(_customHeight));
            }
            else
                paperSizeString = PaperSize.ToString();

            return string.Format("Width: {0}; PaperSize: {1}, {2}", ToStringHelper(_width), paperSizeString, _orientation);
        }

        /// <summary>
        /// Copies all the properties of a given Layout object onto the current object.
        /// </summary>
        public void AssignFrom(Layout source)
        {
            // Copies fields directly, so no validation runs and no change notification is raised.
            _width = source._width;
            _marginLeft = source._marginLeft;
            _marginTop = source._marginTop;
            _marginRight = source._marginRight;
            _marginBottom = source._marginBottom;

            _orientation = source._orientation;
            _columns = source._columns;
            _columnLayout = source._columnLayout;

            _paperSize = source._paperSize;
            _pageHeader = source._pageHeader;
            _pageFooter = source._pageFooter;

            _customWidth = source._customWidth;
            _customHeight = source._customHeight;

            _labelSpacingX = source._labelSpacingX;
            _labelSpacingY = source._labelSpacingY;

            // The cached page size is copied as well, null included, so this layout reports the
            // source's size until something resets it.
            _sizeCache = source._sizeCache;
        }

        /// <summary>
        /// Resets the Layout objects to their default values.
        /// </summary>
        public void Reset()
        {
            // Restores every field to its initializer value and drops the cached size; like
            // AssignFrom, it notifies nothing.
            _width             = DefaultWidth;
            _marginLeft        = DefaultMargin;
            _marginTop         = DefaultMargin;
            _marginRight       = DefaultMargin;
            _marginBottom      = DefaultMargin;
                            
            _orientation       = DefaultOrientation;
            _columns           = DefaultColumns;
            _columnLayout      = DefaultColumnLayout;
                           
            _paperSize         = DefaultPaperKind;
            _pageHeader        = DefaultPageHeader;
            _pageFooter        = DefaultPageFooter;
                            
            _customWidth       = DefaultCustomWidth;
            _customHeight      = DefaultCustomHeight;

            _labelSpacingX     = DefaultLabelSpacingX;
            _labelSpacingY     = DefaultLabelSpacingY;
                            
            _sizeCache         = null;
        }

        /// <summary>
        /// Both directions go through the shared static props table in Layout.Serialization.cs,
        /// which holds the stored property names and formats.
        /// </summary>
        void IC1Serializable.Serialize( C1WriterBase writer )
        {
            _propsTable.Serialize( writer, this );
        }

        void IC1Serializable.Deserialize( C1ReaderBase reader )
        {
            _propsTable.Deserialize( reader, this );
        }

        /// <summary>
        /// Has no effect, so any single property routed to this method is dropped.
        /// </summary>
        void IC1Serializable.ReadProp( C1ReaderBase reader )
        {
            // not supported
        }
        #endregion
    }
}
