/*
 * Keeps seven optional text values of report metadata, and the public setters raise
 * PropertyChanged through Set only when a value really changes. The same values can be read from
 * the older XML format, saved and loaded through a static property table that writes only
 * non-empty values, and copied into a new DocumentInfo for the generated document. Clear,
 * AssignFrom, the legacy reader and deserialization write the fields directly and raise no change
 * events.
 */
using System;
using System.ComponentModel;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// The metadata of a report (title, author, keywords...), copied into the generated document.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class ReportInfo : IC1Serializable, INotifyPropertyChanged
    {
        /// <summary>
        /// Each value stays null until set; null and empty both count as unset when deciding what
        /// to save.
        /// </summary>
        private string title;
        private string author;
        private string subject;
        private string keywords;
        private string creator;
        private string company;
        private string comment;

        /// <summary>
        /// Occurs when a property changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>Gets or sets the title.</summary>
        [DefaultValue(null)]
        public string Title { get { return title; } set { Set(ref title, value, "Title"); } }

        /// <summary>Gets or sets the author.</summary>
        [DefaultValue(null)]
        public string Author { get { return author; } set { Set(ref author, value, "Author"); } }

        /// <summary>Gets or sets the subject.</summary>
        [DefaultValue(null)]
        public string Subject { get { return subject; } set { Set(ref subject, value, "Subject"); } }

        /// <summary>Gets or sets the keywords.</summary>
        [DefaultValue(null)]
        public string Keywords { get { return keywords; } set { Set(ref keywords, value, "Keywords"); } }

        /// <summary>Gets or sets the application that created the report.</summary>
        [DefaultValue(null)]
        public string Creator { get { return creator; } set { Set(ref creator, value, "Creator"); } }

        /// <summary>Gets or sets the company.</summary>
        [DefaultValue(null)]
        public string Company { get { return company; } set { Set(ref company, value, "Company"); } }

        /// <summary>Gets or sets a comment.</summary>
        [DefaultValue(null)]
        public string Comment { get { return comment; } set { Set(ref comment, value, "Comment"); } }

        private void Set(ref string field, string value, string name)
        {
            // Strings are compared by value, so setting the same text again raises no event.
            if (field == value)
                return;
            field = value;
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        /// <summary>
        /// True when at least one of the seven values is non-empty; empty strings count as unset,
        /// as they do for WriteIfNotNullOrEmpty.
        /// </summary>
        internal bool ShouldSerialize()
        {
            return !string.IsNullOrEmpty(title) || !string.IsNullOrEmpty(author) || !string.IsNullOrEmpty(subject)
                || !string.IsNullOrEmpty(keywords) || !string.IsNullOrEmpty(creator) || !string.IsNullOrEmpty(company)
                || !string.IsNullOrEmpty(comment);
        }

        internal void Clear()
        {
            // Sets every value to null without raising PropertyChanged.
            title = author = subject = keywords = creator = company = comment = null;
        }

        internal void AssignFrom(ReportInfo source)
        {
            // Copies value by value without events; a null source throws a NullReferenceException.
            title = source.title;
            author = source.author;
            subject = source.subject;
            keywords = source.keywords;
            creator = source.creator;
            company = source.company;
            comment = source.comment;
        }

        /// <summary>
        /// The document metadata made from this report's metadata.
        /// </summary>
        internal DocumentInfo ConvertToC1DocumentInfo()
        {
            // CreationTime is the local time of this call, so each conversion stamps a new time
            // instead of one kept with the report.
            return new DocumentInfo
            {
                Title = title,
                Author = author,
                Subject = subject,
                Keywords = keywords,
                Creator = creator,
                Company = company,
                Comment = comment,
                CreationTime = DateTime.Now,
            };
        }

        /// <summary>
        /// Reads the "ReportInfo" element of the older format.
        /// </summary>
        internal void ReadLegacyXml(XmlNodeWrapperBase node)
        {
            // The third argument is the default, null, so an entry missing from the node
            // overwrites any earlier value with null.
            title = Legacy.Utils.ReadString(node, "Title", null);
            author = Legacy.Utils.ReadString(node, "Author", null);
            subject = Legacy.Utils.ReadString(node, "Subject", null);
            keywords = Legacy.Utils.ReadString(node, "Keywords", null);
            creator = Legacy.Utils.ReadString(node, "Creator", null);
            company = Legacy.Utils.ReadString(node, "Company", null);
            comment = Legacy.Utils.ReadString(node, "Comment", null);
        }

        /// <summary>
        /// Shows the title.
        /// </summary>
        public override string ToString()
        {
            // Never returns null: a report without a title gives an empty string.
            return title ?? string.Empty;
        }

        /// <summary>
        /// Built once for the type. Each property is registered with its name, a writer and a
        /// reader.
        /// </summary>
        private static readonly C1PropsTable<ReportInfo> props = CreateProps();

        private static C1PropsTable<ReportInfo> CreateProps()
        {
            var t = new C1PropsTable<ReportInfo>();
            // Writers skip null or empty values, so after loading, any value that was not written
            // stays as it was before reading.
            t.RegisterProp("Title", (w, o) => w.WriteIfNotNullOrEmpty("Title", o.title), (r, o) => o.title = r.ReadString());
            t.RegisterProp("Author", (w, o) => w.WriteIfNotNullOrEmpty("Author", o.author), (r, o) => o.author = r.ReadString());
            t.RegisterProp("Subject", (w, o) => w.WriteIfNotNullOrEmpty("Subject", o.subject), (r, o) => o.subject = r.ReadString());
            t.RegisterProp("Keywords", (w, o) => w.WriteIfNotNullOrEmpty("Keywords", o.keywords), (r, o) => o.keywords = r.ReadString());
            t.RegisterProp("Creator", (w, o) => w.WriteIfNotNullOrEmpty("Creator", o.creator), (r, o) => o.creator = r.ReadString());
            t.RegisterProp("Company", (w, o) => w.WriteIfNotNullOrEmpty("Company", o.company), (r, o) => o.company = r.ReadString());
            t.RegisterProp("Comment", (w, o) => w.WriteIfNotNullOrEmpty("Comment", o.comment), (r, o) => o.comment = r.ReadString());
            return t;
        }

        /// <summary>
        /// Saving and loading go through the props table; ReadProp does nothing, since all reading
        /// is done in Deserialize.
        /// </summary>
        void IC1Serializable.Serialize(C1WriterBase writer) { props.Serialize(writer, this); }
        void IC1Serializable.Deserialize(C1ReaderBase reader) { props.Deserialize(reader, this); }
        void IC1Serializable.ReadProp(C1ReaderBase reader) { }
    }
}
