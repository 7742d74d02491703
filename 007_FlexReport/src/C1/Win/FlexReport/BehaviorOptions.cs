using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Options that change how a report lays out and renders (kept for compatibility with
    /// reports made by older versions).
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class BehaviorOptions : IC1Serializable
    {
        private readonly BraneLia report;
        private bool allowHorizontalSplitting;
        private bool enableAggregatesOnReportFields;
        private bool ignoreInvisibleFieldsInGrowShrinkSections;
        private bool increaseSubSectionHeightToFitFields;
        private bool useDefaultPrinterPaperSize;
        private bool fireOnFormatForEachInstanceOfRepeatedGroupSection;

        internal BehaviorOptions(BraneLia report)
        {
            this.report = report;
        }

        /// <summary>
        /// Gets or sets whether content wider than the page is split onto further pages across.
        /// </summary>
        [DefaultValue(false)]
        public bool AllowHorizontalSplitting
        {
            get { return allowHorizontalSplitting; }
            set { if (allowHorizontalSplitting != value) { allowHorizontalSplitting = value; Changed(); } }
        }

        /// <summary>
        /// Gets or sets whether aggregate functions may refer to report fields (not only to data
        /// fields). Reports read from the older format have it set.
        /// </summary>
        [DefaultValue(false)]
        public bool EnableAggregatesOnReportFields
        {
            get { return enableAggregatesOnReportFields; }
            set { if (enableAggregatesOnReportFields != value) { enableAggregatesOnReportFields = value; Changed(); } }
        }

        /// <summary>
        /// Gets or sets whether invisible fields are left out when sections grow or shrink.
        /// </summary>
        [DefaultValue(false)]
        public bool IgnoreInvisibleFieldsInGrowShrinkSections
        {
            get { return ignoreInvisibleFieldsInGrowShrinkSections; }
            set { if (ignoreInvisibleFieldsInGrowShrinkSections != value) { ignoreInvisibleFieldsInGrowShrinkSections = value; Changed(); } }
        }

        /// <summary>
        /// Gets or sets whether a sub-section grows to hold fields that reach below it.
        /// </summary>
        [DefaultValue(false)]
        public bool IncreaseSubSectionHeightToFitFields
        {
            get { return increaseSubSectionHeightToFitFields; }
            set { if (increaseSubSectionHeightToFitFields != value) { increaseSubSectionHeightToFitFields = value; Changed(); } }
        }

        /// <summary>
        /// Gets or sets whether a report without a paper size uses the default printer's paper.
        /// </summary>
        [DefaultValue(false)]
        public bool UseDefaultPrinterPaperSize
        {
            get { return useDefaultPrinterPaperSize; }
            set { if (useDefaultPrinterPaperSize != value) { useDefaultPrinterPaperSize = value; Changed(); } }
        }

        /// <summary>
        /// Gets or sets whether the OnFormat script of a group section repeated on a new page runs
        /// again for each repetition.
        /// </summary>
        [DefaultValue(false)]
        public bool FireOnFormatForEachInstanceOfRepeatedGroupSection
        {
            get { return fireOnFormatForEachInstanceOfRepeatedGroupSection; }
            set { if (fireOnFormatForEachInstanceOfRepeatedGroupSection != value) { fireOnFormatForEachInstanceOfRepeatedGroupSection = value; Changed(); } }
        }

        private void Changed()
        {
            if (report != null)
                report.OnReportDefinitionChanged();
        }

        internal bool ShouldSerialize()
        {
            return allowHorizontalSplitting || enableAggregatesOnReportFields || ignoreInvisibleFieldsInGrowShrinkSections
                || increaseSubSectionHeightToFitFields || useDefaultPrinterPaperSize || fireOnFormatForEachInstanceOfRepeatedGroupSection;
        }

        internal void Reset()
        {
            allowHorizontalSplitting = false;
            enableAggregatesOnReportFields = false;
            ignoreInvisibleFieldsInGrowShrinkSections = false;
            increaseSubSectionHeightToFitFields = false;
            useDefaultPrinterPaperSize = false;
            fireOnFormatForEachInstanceOfRepeatedGroupSection = false;
        }

        internal void AssignFrom(BehaviorOptions source)
        {
            allowHorizontalSplitting = source.allowHorizontalSplitting;
            enableAggregatesOnReportFields = source.enableAggregatesOnReportFields;
            ignoreInvisibleFieldsInGrowShrinkSections = source.ignoreInvisibleFieldsInGrowShrinkSections;
            increaseSubSectionHeightToFitFields = source.increaseSubSectionHeightToFitFields;
            useDefaultPrinterPaperSize = source.useDefaultPrinterPaperSize;
            fireOnFormatForEachInstanceOfRepeatedGroupSection = source.fireOnFormatForEachInstanceOfRepeatedGroupSection;
        }

        /// <summary>
        /// Reads the "CompatibilityOptions" element of the older format.
        /// </summary>
        internal void ReadLegacyXml(XmlNodeWrapperBase node)
        {
            ignoreInvisibleFieldsInGrowShrinkSections = Legacy.Utils.ReadBool(node, "IgnoreInvisibleFieldsInGrowShrinkSections", false);
            increaseSubSectionHeightToFitFields = Legacy.Utils.ReadBool(node, "IncreaseSubSectionHeightToFitFields", false);
            useDefaultPrinterPaperSize = Legacy.Utils.ReadBool(node, "UseDefaultPrinterPaperSize", false);
            fireOnFormatForEachInstanceOfRepeatedGroupSection = Legacy.Utils.ReadBool(node, "FireOnFormatForEachInstanceOfRepeatedGroupSection", false);
            allowHorizontalSplitting = Legacy.Utils.ReadBool(node, "AllowHorizontalSplitting", allowHorizontalSplitting);
        }

        /// <summary>
        /// Shows the options that are set.
        /// </summary>
        public override string ToString()
        {
            return ShouldSerialize() ? "(set)" : "(default)";
        }

        private static readonly C1PropsTable<BehaviorOptions> props = CreateProps();

        private static C1PropsTable<BehaviorOptions> CreateProps()
        {
            var t = new C1PropsTable<BehaviorOptions>();
            t.RegisterProp("AllowHorizontalSplitting", (w, o) => w.WriteBool("AllowHorizontalSplitting", o.allowHorizontalSplitting, false), (r, o) => o.allowHorizontalSplitting = r.ReadBool());
            t.RegisterProp("EnableAggregatesOnReportFields", (w, o) => w.WriteBool("EnableAggregatesOnReportFields", o.enableAggregatesOnReportFields, false), (r, o) => o.enableAggregatesOnReportFields = r.ReadBool());
            t.RegisterProp("IgnoreInvisibleFieldsInGrowShrinkSections", (w, o) => w.WriteBool("IgnoreInvisibleFieldsInGrowShrinkSections", o.ignoreInvisibleFieldsInGrowShrinkSections, false), (r, o) => o.ignoreInvisibleFieldsInGrowShrinkSections = r.ReadBool());
            t.RegisterProp("IncreaseSubSectionHeightToFitFields", (w, o) => w.WriteBool("IncreaseSubSectionHeightToFitFields", o.increaseSubSectionHeightToFitFields, false), (r, o) => o.increaseSubSectionHeightToFitFields = r.ReadBool());
            t.RegisterProp("UseDefaultPrinterPaperSize", (w, o) => w.WriteBool("UseDefaultPrinterPaperSize", o.useDefaultPrinterPaperSize, false), (r, o) => o.useDefaultPrinterPaperSize = r.ReadBool());
            t.RegisterProp("FireOnFormatForEachInstanceOfRepeatedGroupSection", (w, o) => w.WriteBool("FireOnFormatForEachInstanceOfRepeatedGroupSection", o.fireOnFormatForEachInstanceOfRepeatedGroupSection, false), (r, o) => o.fireOnFormatForEachInstanceOfRepeatedGroupSection = r.ReadBool());
            return t;
        }

        void IC1Serializable.Serialize(C1WriterBase writer) { props.Serialize(writer, this); }
        void IC1Serializable.Deserialize(C1ReaderBase reader) { props.Deserialize(reader, this); }
        void IC1Serializable.ReadProp(C1ReaderBase reader) { }
    }
}
