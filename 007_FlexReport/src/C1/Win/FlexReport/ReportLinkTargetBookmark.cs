/*
 * Describes a jump to a bookmark, optionally in another report and with parameter values for it.
 * ReportHyperlink.CreateHyperlink reads Report, Bookmark and ParameterValues to choose between a
 * plain bookmark link and a render action. The bookmark text and the parameter list are created
 * once, with this target as their host or owner, and later changes go into these same objects. The
 * linked report is held by reference. The parameter values get their report through the owner's
 * script context, not from Report.
 */
namespace C1.Win.FlexReport
{
    /// <summary>
    /// Describes a destination within another BraneLia instance.
    /// </summary>
    public class ReportLinkTargetBookmark : ReportLinkTargetBase, IReportParameterValuesOwner
    {
        ScriptStringValue _bookmark;
        /// <summary>
        /// Null means the bookmark is in the current report.
        /// </summary>
        BraneLia _report;
        ReportParameterValues _parameterValues;

        /// <summary>
        /// Creates a new ReportLinkTargetBookmark.
        /// </summary>
        public ReportLinkTargetBookmark()
        {
            _bookmark = new ScriptStringValue() { Host = this };
            _parameterValues = new ReportParameterValues() { Owner = this };
        }

        #region Internal

        /// <summary>
        /// Setting only Report is enough to make the target worth writing, even with no bookmark or
        /// parameters.
        /// </summary>
        internal override bool ShouldSerialize()
        {
            return
                ShouldSerializeBookmark() ||
                _report != null ||
                ShouldSerializeParameterValues();
        }

        bool ShouldSerializeBookmark()
        {
            return _bookmark.ShouldSerialize(null);
        }

        void ResetBookmark()
        {
            _bookmark.Reset();
        }

        /// <summary>
        /// Parameter values count as set only when the list is non-empty.
        /// </summary>
        bool ShouldSerializeParameterValues()
        {
            return _parameterValues.Count > 0;
        }

        void ResetParameterValues()
        {
            _parameterValues.Clear();
        }
        #endregion // Internal

        internal override C1.Win.Document.Serialization.IC1PropsTable PropsTable()
        {
            return s_propsTable;
        }

        /// <summary>
        /// Deactivate and Refresh both reach the parameter values, but Activate only marks the
        /// bookmark stale and leaves the parameter values untouched.
        /// </summary>
        internal override void Deactivate()
        {
            _bookmark.Invalidate();
            _parameterValues.Deactivate();
        }

        internal override void Activate()
        {
            _bookmark.MarkStale();
        }

        internal override void Refresh()
        {
            _bookmark.MarkStale();
            _parameterValues.Refresh();
        }

        internal override ReportLinkTargetBase CreateSame()
        {
            return new ReportLinkTargetBookmark();
        }

        /// <summary>
        /// Gets a string representation of the link target.
        /// </summary>
        public override string ToString()
        {
            // Example: a report named Sales plus a bookmark gives "Sales\" followed by the
            // bookmark's text. Only the report gives "Sales", and neither gives the bracketed none
            // text from Strings.
            string result = string.Empty;
            if (_report != null)
            {
                result += _report.ReportName;
            }

            // Uses ShouldSerializeBookmark as the test for a bookmark being set, so a bookmark at
            // its default is not shown.
            if (ShouldSerializeBookmark())
            {
                if (string.IsNullOrEmpty(result))
                    result = _bookmark.ToString();
                else
                    result = result + "\\" + _bookmark.ToString();
            }

            if (!string.IsNullOrEmpty(result))
                return result;

            return Strings.GetNoneInBrackets();
        }

        /// <summary>
        /// Copies the properties of another <see cref="ReportLinkTargetBookmark"/> to this instance.
        /// </summary>
        public override void AssignFrom(ReportLinkTargetBase source)
        {
            // A source of another type leaves this object unchanged. The bookmark and parameters
            // are copied into this object's own instances, keeping their host and owner, while the
            // report reference is shared.
            base.AssignFrom(source);
            ReportLinkTargetBookmark s = source as ReportLinkTargetBookmark;
            if (s == null)
                return;

            _bookmark.AssignFrom(s._bookmark);
            _parameterValues.AssignFrom(s._parameterValues);
            _report = s._report;
        }

        /// <summary>
        /// Gets/sets the current report to be used as the destination of the link.
        /// If null, the link is to a bookmark within the current report.
        /// </summary>
        [C1Description("ReportLinkTarget.Report", "Specifies BraneLia object which should be opened.")]
        [System.ComponentModel.DefaultValue(null)]
        public BraneLia Report
        {
            get
            {
                return _report;
            }
            set
            {
                // Assigning the same reference raises no notification.
                if (_report == value)
                    return;
                _report = value;
                NotifyOwner();
            }
        }

        /// <summary>
        /// Gets the name of the bookmark to which the link target refers.
        /// </summary>
        [C1Description("ReportLinkTarget.Bookmark", "Text or expression yielding the bookmark in the current report. (To associate a bookmark with an object, use the object's Bookmark property.)")]
        public ScriptStringValue Bookmark
        {
            get
            {
                return _bookmark;
            }
            set
            {
                // Notifies only when TryAssign reports a change.
                if (_bookmark.TryAssign(value))
                    NotifyOwner();
            }
        }

        /// <summary>
        /// Returns the list of named values that will be assigned to the parameters of the report.
        /// </summary>
        [C1Description("ReportLinkTarget.ParameterValues", "The list of named values that will be assigned to the parameters of the report.")]
        public ReportParameterValues ParameterValues
        {
            // Read-only; callers edit the list itself, which keeps this target as its owner.
            get { return _parameterValues; }
        }

        #region ReportParameterValuesOwner Members

        BraneLia IReportParameterValuesOwner.Report
        {
            get
            {
                // Returns the report that hosts the link, found through the owner's script
                // context, not the linked Report. It is null when the target has no owner or the
                // owner has no context.
                if (Owner != null && Owner.ScriptContext != null)
                    return Owner.ScriptContext.Report;
                else
                    return null;
            }
        }

        #endregion

        static readonly BookmarkPropsTable s_propsTable = new BookmarkPropsTable();
        internal class BookmarkPropsTable : LinkTargetPropsTable<ReportLinkTargetBookmark>
        {
            private const string BOOKMARK = "Bookmark";
            private const string REPORT = "Report";
            private const string PARAMETER_VALUES = "ParameterValues";

            public BookmarkPropsTable()
            {
                RegisterProp(BOOKMARK,
                    (w, o) =>
                    {
                        if (o.ShouldSerializeBookmark())
                            w.WriteObject(BOOKMARK, o._bookmark, false, false);
                    },
                    (r, o) => r.ReadObject(o._bookmark, null));

                // Written on every save, with no ShouldSerialize check here, through the
                // FontSerializer helpers. Reading assigns whatever ReadReport returns.
                RegisterProp(REPORT,
                    (w, o) => FontSerializer.WriteReport(w, REPORT, o._report),
                    (r, o) => o._report = FontSerializer.ReadReport(r));

                RegisterProp(PARAMETER_VALUES,
                    (w, o) =>
                    {
                        // Skipped when the list is empty. Reading fills the existing
                        // _parameterValues, so its owner stays this target.
                        if (o.ShouldSerializeParameterValues())
                            w.WriteCollection(PARAMETER_VALUES, o._parameterValues, false, false, false, true);
                    },
                    (r, o) => r.ReadCollection(o._parameterValues, null));
            }
        }
    }
}
