using System;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Provides data for the page and section events of a report.
    /// </summary>
    public class ReportEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance for a page event.
        /// </summary>
        public ReportEventArgs(int page) : this(page, SectionTypeEnum.Undefined)
        {
        }

        /// <summary>
        /// Initializes a new instance for a section event.
        /// </summary>
        public ReportEventArgs(int page, SectionTypeEnum section)
        {
            Page = page;
            Section = section;
        }

        /// <summary>
        /// Gets the page being rendered (1-based).
        /// </summary>
        public int Page { get; private set; }

        /// <summary>
        /// Gets the section being formatted or printed.
        /// </summary>
        public SectionTypeEnum Section { get; private set; }
    }

    /// <summary>
    /// Represents the method that handles the page and section events of a report.
    /// </summary>
    public delegate void ReportEventHandler(object sender, ReportEventArgs e);

    /// <summary>
    /// Provides data for the <see cref="BraneLia.ReportError"/> event.
    /// </summary>
    public class ReportErrorEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        public ReportErrorEventArgs(int page, Exception exception, bool fatal)
        {
            Page = page;
            Exception = exception;
            Fatal = fatal;
        }

        /// <summary>
        /// Gets the page where the error happened.
        /// </summary>
        public int Page { get; private set; }

        /// <summary>
        /// Gets the error.
        /// </summary>
        public Exception Exception { get; private set; }

        /// <summary>
        /// Gets whether the error stops the report.
        /// </summary>
        public bool Fatal { get; private set; }

        /// <summary>
        /// Gets or sets whether the handler dealt with the error (it is then not thrown).
        /// </summary>
        public bool Handled { get; set; }
    }

    /// <summary>
    /// Represents the method that handles the <see cref="BraneLia.ReportError"/> event.
    /// </summary>
    public delegate void ReportErrorEventHandler(object sender, ReportErrorEventArgs e);

    /// <summary>
    /// Provides data for the <see cref="BraneLia.GetScriptObject"/> event: scripts ask the
    /// application for an object by name.
    /// </summary>
    public class ReportGetScriptObjectEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        public ReportGetScriptObjectEventArgs(string name)
        {
            Name = name;
        }

        /// <summary>
        /// Gets the name the script asks for.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets or sets the object to hand to the script (null: the name is unknown).
        /// </summary>
        public object Object { get; set; }
    }

    /// <summary>
    /// Represents the method that handles the <see cref="BraneLia.GetScriptObject"/> event.
    /// </summary>
    public delegate void ReportGetScriptObjectEventHandler(object sender, ReportGetScriptObjectEventArgs e);
}
