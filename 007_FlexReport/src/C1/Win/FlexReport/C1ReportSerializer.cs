using System;
using System.Collections.Generic;
using System.Xml;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Writes and reads report definitions (and pieces of them) as XML, with the options of one
    /// save or load: what to embed, the folder relative file names are resolved against, the
    /// version of the format being read and how subreports named in it are found.
    /// </summary>
    internal class C1ReportSerializer
    {
        /// <summary>
        /// Finds the XML of a subreport by its name (the "Report" element), or returns null.
        /// </summary>
        public delegate XmlNodeWrapperBase SubreportResolver(string name);

        public FontEmbedType EmbedFonts { get; set; }
        public bool EmbedImages { get; set; }
        public bool EmbedSubReports { get; set; }
        public string BasePath { get; set; }
        public C1FormatVersion FormatVersion { get; set; }

        /// <summary>
        /// The "Name" elements of all the reports of the file being read (subreports are looked for
        /// among them).
        /// </summary>
        public IList<XmlNodeWrapperBase> ReportNodes { get; set; }

        public SubreportResolver Resolver { get; set; }

        /// <summary>
        /// Writes an object as the element <paramref name="rootName"/>.
        /// </summary>
        public void Serialize(XmlWriter writer, IC1Serializable obj, string rootName)
        {
            new C1XmlWriter(writer).WriteRoot(rootName, obj);
        }

        /// <summary>
        /// Reads an object from the element that holds its properties.
        /// </summary>
        public void Deserialize(XmlNodeWrapperBase node, IC1Serializable obj)
        {
            obj.Deserialize(new C1XmlNodeReader(node));
        }
    }
}
