namespace C1.Win.FlexReport
{
    /// <summary>
    /// Refers a file or other target specified by its URL.
    /// </summary>
    public class ReportLinkTargetUrl : ReportLinkTargetBase
    {
        private ScriptStringValue _url;

        #region ReportLinkTargetUrl ctor

        /// <summary>
        /// Creates a <see cref="ReportLinkTargetUrl"/> instance
        /// </summary>
        public ReportLinkTargetUrl()
        {
            _url = new ScriptStringValue() { Host = this };
        }

        /// <summary>
        /// Creates a <see cref="ReportLinkTargetUrl"/> instance
        /// </summary>
        /// <param name="target">URL to file to create <see cref="ReportLinkTargetUrl"/></param>
        public ReportLinkTargetUrl(string target)
            : this()
        {
            // This assigns into the field created by this(), so the value keeps Host set
            // to this target, and changes inside it are reported here.
            _url.AssignFrom((ScriptStringValue)target);
        }

        #endregion ReportLinkTargetUrl ctor

        #region Protected/Internal

        internal override bool ShouldSerialize()
        {
            return ShouldSerializeUrl();
        }

        bool ShouldSerializeUrl()
        {
            return _url.ShouldSerialize(null);
        }

        void ResetUrl()
        {
            _url.Reset();
        }

        internal override C1.Win.Document.Serialization.IC1PropsTable PropsTable()
        {
            return s_propsTable;
        }

         internal override void Deactivate()
        {
            _url.Invalidate();
        }

        internal override void Activate()
        {
            _url.MarkStale();
        }

        internal override void Refresh()
        {
            _url.MarkStale();
        }

        internal override ReportLinkTargetBase CreateSame()
        {
            return new ReportLinkTargetUrl();
        }

        /// <summary>
        /// Gets a string representation of the link target.
        /// </summary>
        public override string ToString()
        {
            // Shows the URL text when one is set, otherwise the "none" placeholder, formatted with
            // the URL format string.
            return string.Format(Strings.ReportLinkTagetUrlToStringFmt,
                ShouldSerialize() ? _url.ToString() : Strings.GetNoneInBrackets());
        }

        /// <summary>
        /// Copies the properties of another <see cref="ReportLinkTargetUrl"/> to this instance.
        /// </summary>
        public override void AssignFrom(ReportLinkTargetBase source)
        {
            base.AssignFrom(source);

            ReportLinkTargetUrl s = source as ReportLinkTargetUrl;
            if (s == null)
                return;

            _url.AssignFrom(s._url);
        }

        #endregion

        /// <summary>
        /// Gets the URL of the file to open.
        /// </summary>
        [C1Description("ReportLinkTargetUrl.Url", "The file or URL to open.")]
        public ScriptStringValue Url
        {
            get
            {
                return _url;
            }
            set
            {
                if (_url.TryAssign(value))
                    NotifyOwner();
            }
        }

        static readonly UrlPropsTable s_propsTable = new UrlPropsTable();
        internal class UrlPropsTable : LinkTargetPropsTable<ReportLinkTargetUrl>
        {
            private const string URL = "Url";

            public UrlPropsTable()
            {
                RegisterProp(URL,
                    (w, o) =>
                    {
                        if (o.ShouldSerializeUrl())
                            w.WriteObject(URL, o._url, false, false);
                    },
                    (r, o) => r.ReadObject(o._url, null));
            }
        }
    }
}
