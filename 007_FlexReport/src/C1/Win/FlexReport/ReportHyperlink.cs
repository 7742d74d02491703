/*
 * Holds a link's status text and its one target, and turns them into a document hyperlink when the
 * report is rendered. The status text and the target pass edits back up through IScriptOwner, and
 * this object forwards them to its own owner, so a change in either part reaches whoever set
 * Owner. Activate, Deactivate and Refresh fan out to both parts, and CreateHyperlink picks the
 * kind of link from the target's concrete type. Saving and loading go through a shared props table
 * that skips parts still at their defaults; the default target is an empty URL target.
 */
using System;
using System.Collections.Generic;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a hyperlink that can be used as a field in a <see cref="BraneLia"/>.
    /// The target of the hyperlink may be either a bookmark in the same report, or a file
    /// (usually an external URL, e.g. mailto:, http://, etc.
    /// </summary>
    public class ReportHyperlink : IScriptOwner, C1.Win.Document.Serialization.IC1Serializable
    {
        IScriptOwner _owner;
        ScriptStringValue _statusText;
        /// <summary>
        /// Starts as an empty URL target. The LinkTarget setter rejects null and copies values into
        /// this field rather than keeping the caller's object.
        /// </summary>
        ReportLinkTargetBase _target;

        /// <summary>
        /// Creates a new ReportHyperlink.
        /// </summary>
        public ReportHyperlink()
        {
            _statusText = new ScriptStringValue() { Host = this };
            // The target gets this object as its owner, so its NotifyOwner calls reach
            // NotifyChanged below and its ScriptContext lookups climb through Owner.
            _target = new ReportLinkTargetUrl() { Owner = this };
        }

        #region Internal

        /// <summary>
        /// True when either part would be written; when neither would be, the whole hyperlink can
        /// be left out.
        /// </summary>
        internal bool ShouldSerialize()
        {
            return
                ShouldSerializeStatusText() ||
                ShouldSerializeLinkTarget();
        }

        internal void Reset()
        {
            ResetStatusText();
            ResetLinkTarget();
        }

        bool ShouldSerializeStatusText()
        {
            return _statusText.ShouldSerialize(null);
        }

        void ResetStatusText()
        {
            _statusText.Reset();
        }

        /// <summary>
        /// A target of any type other than ReportLinkTargetUrl is always written, even when empty.
        /// Otherwise a freshly built hyperlink, which starts with a URL target, would read back
        /// with the wrong target type. A URL target is written only when its own ShouldSerialize
        /// says so.
        /// </summary>
        bool ShouldSerializeLinkTarget()
        {
            return _target.GetType() != typeof(ReportLinkTargetUrl) ||
                _target.ShouldSerialize();
        }

        void ResetLinkTarget()
        {
            // Goes through the LinkTarget setter, so the owner is notified. AssignTarget either
            // clears an existing URL target in place or replaces a target of another type, keeping
            // its owner.
            LinkTarget = new ReportLinkTargetUrl() { Owner = this };
        }

        /// <summary>
        /// Changes are only passed upward; with no owner set, they are dropped.
        /// </summary>
        void NotifyOwner()
        {
            if (_owner != null)
                _owner.NotifyChanged(this);
        }

        /// <summary>
        /// Deactivate invalidates the status text, while Activate and Refresh only mark it stale.
        /// Refresh differs from Activate only in which target method it calls.
        /// </summary>
        internal void Deactivate()
        {
            _statusText.Invalidate();
            _target.Deactivate();
        }

        internal void Activate()
        {
            _statusText.MarkStale();
            _target.Activate();
        }

        internal void Refresh()
        {
            _statusText.MarkStale();
            _target.Refresh();
        }

        /// <summary>
        /// Returns null when the target gives nothing to navigate to. For example, a bookmark
        /// target with no report, no parameters and an empty bookmark falls through the URL and
        /// script checks, because the target is neither, and reaches the final return.
        /// </summary>
        internal C1.Win.Document.C1Hyperlink CreateHyperlink()
        {
            ReportLinkTargetBookmark b = _target as ReportLinkTargetBookmark;
            if (b != null)
            {
                // Only a bookmark in the current document with no parameters becomes a plain
                // bookmark link carrying the status text. A linked report or any parameter value
                // needs a RenderReportAction instead.
                if (b.Report == null && b.ParameterValues.Count <= 0)
                {
                    string bookmark = b.Bookmark.Value;
                    if (!string.IsNullOrEmpty(bookmark))
                        return new C1.Win.Document.C1Hyperlink(
                            new C1.Win.Document.C1LinkTarget(null, bookmark),
                            _statusText.Value);
                }
                else
                {
                    Dictionary<string, object> parametersToSend = null;
                    // Parameter values are copied into a dictionary keyed by name, and
                    // Dictionary.Add throws ArgumentException if two values share a name. Example:
                    // Report null with one parameter Year = 2020 takes this branch, leaves report
                    // null and sends { Year: 2020 }.
                    if (b.ParameterValues.Count > 0)
                    {
                        parametersToSend = new Dictionary<string, object>();
                        foreach (ReportParameterValue pv in b.ParameterValues)
                            parametersToSend.Add(pv.Name, pv.Value.Value);
                    }

                    byte[] report = null;
                    if (b.Report != null)
                    {
                        // The linked report is saved to memory and passed as a byte array, so the
                        // action carries the report as it stands when the link is created.
                        using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
                        {
                            b.Report.Save(ms, true, true, false, C1.Win.Document.FontEmbedType.None);
                            ms.Flush();
                            report = ms.ToArray();
                        }
                    }
                    
                    return new C1.Win.Document.C1Hyperlink(
                        new C1.Win.Document.C1LinkTarget(new RenderReportAction(report, parametersToSend),
                        b.Bookmark.Value));
                }
            }

            // Also reached when a bookmark target produced no link; the cast then gives null and
            // this block is skipped.
            ReportLinkTargetUrl u = _target as ReportLinkTargetUrl;
            if (u != null)
            {
                string url = u.Url.Value;
                // A null or empty URL gives no link.
                if (!string.IsNullOrEmpty(url))
                    return new C1.Win.Document.C1Hyperlink(
                        new C1.Win.Document.C1LinkTargetFile(url),
                        _statusText.Value);
            }

            ReportLinkTargetScript s = _target as ReportLinkTargetScript;
            if (s != null)
            {
                // The OnNavigate text itself is handed to ExecuteScriptAction, with no bookmark
                // name.
                if (!string.IsNullOrEmpty(s.OnNavigate))
                    return new C1.Win.Document.C1Hyperlink(
                        new C1.Win.Document.C1LinkTarget(new ExecuteScriptAction(s.OnNavigate), null));
            }

            return null;
        }

        internal IScriptOwner Owner
        {
            get { return _owner; }
            set { _owner = value; }
        }

        #endregion

        /// <summary>
        /// Gets a string representation of the link target.
        /// </summary>
        public override string ToString()
        {
            return _target.ToString();
        }

        /// <summary>
        /// Copies the properties of another <see cref="ReportHyperlink"/> to this instance.
        /// </summary>
        public void AssignFrom(ReportHyperlink source)
        {
            _statusText.AssignFrom(source._statusText);
            // AssignTarget copies values into this hyperlink's own target, replacing it with a
            // fresh instance only when the source target has a different type. Unlike the property
            // setters, this raises no notification.
            ReportLinkTargetBase.AssignTarget(ref _target, source._target);
        }

        /// <summary>
        /// Gets the <see cref="ScriptStringValue"/> that is the status text when the mouse is over the hyperlink.
        /// </summary>
        [C1Description("ReportHyperlink.StatusText", "Text or expression yielding the text shown in the status line when the mouse is over the hyperlink.")]
        public ScriptStringValue StatusText
        {
            get { return _statusText; }
            set
            {
                // TryAssign reports whether anything changed, and the owner is notified only when
                // it returns true.
                if (_statusText.TryAssign(value))
                    NotifyOwner();
            }
        }

        /// <summary>
        /// Gets o sets the target of the hyperlink.
        /// </summary>
        [C1Description("ReportHyperlink.LinkTarget", "The target of the hyperlink (a bookmark within the current report, or an external URL).")]
        public ReportLinkTargetBase LinkTarget
        {
            get { return _target; }
            set
            {
                // A hyperlink must always have a target. Clearing is done by assigning an empty
                // ReportLinkTargetUrl, as ResetLinkTarget does.
                if (value == null)
                    throw new ArgumentException();
                // Assigning the object this hyperlink already holds does nothing. Any other
                // object, even one of the same type, has its values copied in and triggers a
                // notification.
                if (_target == value)
                    return;
                ReportLinkTargetBase.AssignTarget(ref _target, value);
                NotifyOwner();
            }
        }

        #region IScriptOwner members

        /// <summary>
        /// Script lookups from the target climb through here to the owner; a hyperlink with no
        /// owner has no script context.
        /// </summary>
        C1.Win.FlexReport.ScriptEngine.ReportScriptContextBase IScriptOwner.ScriptContext
        {
            get
            {
                if (_owner != null)
                    return _owner.ScriptContext;
                else
                    return null;
            }
        }

        /// <summary>
        /// The child's origin is dropped, and this hyperlink is reported as the origin instead.
        /// </summary>
        void IScriptOwner.NotifyChanged(object origin)
        {
            NotifyOwner();
        }

        #endregion

        #region IC1Serializable member

        void C1.Win.Document.Serialization.IC1Serializable.Serialize(C1.Win.Document.Serialization.C1WriterBase a)
        {
            // Serialize and Deserialize hand the whole job to the shared props table.
            s_propsTable.Serialize(a, this);
        }

        void C1.Win.Document.Serialization.IC1Serializable.Deserialize(C1.Win.Document.Serialization.C1ReaderBase a)
        {
            s_propsTable.Deserialize(a, this);
        }

        /// <summary>
        /// Left empty; all reading is done by the props table in Deserialize.
        /// </summary>
        void C1.Win.Document.Serialization.IC1Serializable.ReadProp(C1.Win.Document.Serialization.C1ReaderBase r)
        {

        }

        #endregion

        static readonly HyperlinkPropsTable s_propsTable = new HyperlinkPropsTable();
        /// <summary>
        /// A single static table, registered once, names both saved properties and does the writing
        /// and reading for every hyperlink.
        /// </summary>
        class HyperlinkPropsTable : C1.Win.Document.Serialization.C1PropsTable<ReportHyperlink>
        {
            const string STATUS_TEXT = "StatusText";
            const string LINK_TARGET = "LinkTarget";

            public HyperlinkPropsTable()
            {
                RegisterProp(STATUS_TEXT,
                    (w, o) =>
                    {
                        // Skipped while at its default. On reading, ReadObject is given the
                        // existing _statusText to fill, so its Host stays this hyperlink.
                        if (o.ShouldSerializeStatusText())
                            w.WriteObject(STATUS_TEXT, o._statusText, false, false);
                    },
                    (r, o) => r.ReadObject(o._statusText, null));

                RegisterProp(LINK_TARGET,
                    (w, o) =>
                    {
                        if (o.ShouldSerializeLinkTarget())
                            w.WriteObject(LINK_TARGET, o._target, false, true);
                    },
                    (r, o) =>
                    {
                        // Written only when ShouldSerializeLinkTarget allows. The reader gets no
                        // instance, so the object it returns replaces the whole target, and that
                        // may be null. A newly read target has no owner, so its owner is set here.
                        o._target = (ReportLinkTargetBase)r.ReadObject(null, null);

                        if (o._target != null)
                            o._target.Owner = o;
                    });
            }
        }
    }
}
