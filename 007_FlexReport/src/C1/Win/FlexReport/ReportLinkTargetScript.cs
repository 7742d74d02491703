namespace C1.Win.FlexReport
{
    /// <summary>
    /// Refers a script that will be executed when then the user clicks on the link.
    /// </summary>
    public class ReportLinkTargetScript : ReportLinkTargetBase
    {
        /// <summary>
        /// Plain script text rather than an expression value. Null and empty both count as "no
        /// script".
        /// </summary>
        private string _script;

        #region ReportLinkTargetScript ctor

        /// <summary>Initializes a new instance of the <see cref="T:ReportLinkTargetScript"/> class.</summary>
        public ReportLinkTargetScript()
        {
        }

        #endregion ReportLinkTargetScript ctor

        #region Protected/Internal

        internal override bool ShouldSerialize()
        {
            return ShouldSerializeScript();
        }

        bool ShouldSerializeScript()
        {
            return !string.IsNullOrEmpty(_script);
        }

        void ResetScript()
        {
            _script = null;
        }

        internal override C1.Win.Document.Serialization.IC1PropsTable PropsTable()
        {
            return s_propsTable;
        }

         /// <summary>
         /// A script target holds no script values, so activation and refresh have nothing to do.
         /// </summary>
         internal override void Deactivate()
        {
        }

        internal override void Activate()
        {
        }

        internal override void Refresh()
        {
        }

        internal override ReportLinkTargetBase CreateSame()
        {
            return new ReportLinkTargetScript();
        }

        /// <summary>
        /// Gets a string representation of the link target.
        /// </summary>
        public override string ToString()
        {
            // The script text is never shown, only a fixed label.
            return "Script";
        }

        /// <summary>
        /// Copies the properties of another <see cref="ReportLinkTargetScript"/> to this instance.
        /// </summary>
        public override void AssignFrom(ReportLinkTargetBase source)
        {
            base.AssignFrom(source);

            ReportLinkTargetScript s = source as ReportLinkTargetScript;
            if (s == null)
                return;

            _script = s._script;
        }

        #endregion

        /// <summary>
        /// Gets or sets the script to execute when the link is clicked.
        /// </summary>
        [C1Description("ReportLinkTargetScript.OnNavigate", "The script to execute.")]
        public string OnNavigate
        {
            get
            {
                return _script;
            }
            set
            {
                // Uses ordinal string equality, so setting the same text again sends no
                // notification.
                if (_script == value)
                    return;

                _script = value;
                NotifyOwner();
            }
        }

        static readonly ScriptPropsTable s_propsTable = new ScriptPropsTable();
        internal class ScriptPropsTable : LinkTargetPropsTable<ReportLinkTargetScript>
        {
            private const string SCRIPT = "OnNavigate";

            public ScriptPropsTable()
            {
                RegisterProp(SCRIPT,
                    (w, o) => w.WriteIfNotNullOrEmpty(SCRIPT, o._script),
                    (r, o) => o._script = r.ReadString());
            }
        }
    }
}
