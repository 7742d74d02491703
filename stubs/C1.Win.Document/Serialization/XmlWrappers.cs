// Stand-in for the document engine's XML wrappers (C1.Win.Document.Serialization): one node/document API over System.Xml.
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Linq;

namespace C1.Win.Document.Serialization
{
    /// <summary>A node of a parsed XML definition.</summary>
    public abstract class XmlNodeWrapperBase
    {
        public abstract string Name { get; }
        public abstract XmlNodeWrapperBase SelectSingleNode(string xpath);
        public abstract IList<XmlNodeWrapperBase> SelectNodes(string xpath);
        public abstract string GetInnerText();
        public abstract string GetAttr(string name);
        public abstract XmlNodeWrapperBase GetParent();
        public abstract XmlNodeWrapperBase GetFirstChild();
        public abstract IList<XmlNodeWrapperBase> Children { get; }

        /// <summary>The document the node belongs to.</summary>
        public abstract XmlDocumentWrapperBase GetOwnerDocument();
    }

    /// <summary>A node of an <see cref="XmlDocument"/>.</summary>
    public class XmlNodeWrapper : XmlNodeWrapperBase
    {
        public XmlNodeWrapper(XmlNode node)
        {
            Node = node;
        }

        public XmlNode Node { get; }

        internal static XmlNodeWrapper Wrap(XmlNode node)
        {
            return node == null ? null : new XmlNodeWrapper(node);
        }

        public override string Name => Node.Name;

        public override XmlNodeWrapperBase SelectSingleNode(string xpath) => Wrap(Node.SelectSingleNode(xpath));

        public override IList<XmlNodeWrapperBase> SelectNodes(string xpath)
        {
            var result = new List<XmlNodeWrapperBase>();
            foreach (XmlNode n in Node.SelectNodes(xpath))
                result.Add(new XmlNodeWrapper(n));
            return result;
        }

        public override string GetInnerText() => Node.InnerText;

        public override XmlDocumentWrapperBase GetOwnerDocument()
        {
            XmlDocument doc = Node as XmlDocument ?? Node.OwnerDocument;
            return doc == null ? null : XmlDocumentWrapper.FromXmlDocument(doc);
        }

        public override string GetAttr(string name) => (Node as XmlElement)?.GetAttribute(name);

        public override XmlNodeWrapperBase GetParent() => Wrap(Node.ParentNode);

        public override XmlNodeWrapperBase GetFirstChild()
        {
            // Only elements count: text and comments are skipped.
            for (XmlNode n = Node.FirstChild; n != null; n = n.NextSibling)
                if (n.NodeType == XmlNodeType.Element)
                    return new XmlNodeWrapper(n);
            return null;
        }

        public override IList<XmlNodeWrapperBase> Children
        {
            get
            {
                var result = new List<XmlNodeWrapperBase>();
                foreach (XmlNode n in Node.ChildNodes)
                    if (n.NodeType == XmlNodeType.Element)
                        result.Add(new XmlNodeWrapper(n));
                return result;
            }
        }
    }

    /// <summary>A parsed XML document.</summary>
    public abstract class XmlDocumentWrapperBase
    {
        /// <summary>The document node; its child is the root element.</summary>
        public abstract XmlNodeWrapperBase Root { get; }
        public abstract XmlDocument Document { get; }
        public string FileName { get; protected set; }
        public string BaseURI => Document.BaseURI;
    }

    public class XmlDocumentWrapper : XmlDocumentWrapperBase
    {
        private readonly XmlDocument document;

        protected XmlDocumentWrapper(XmlDocument document, string fileName)
        {
            this.document = document;
            FileName = fileName;
        }

        public override XmlNodeWrapperBase Root => new XmlNodeWrapper(document);
        public override XmlDocument Document => document;

        public static XmlDocumentWrapper FromXmlDocument(XmlDocument doc)
        {
            return new XmlDocumentWrapper(doc, null);
        }

        public static XmlDocumentWrapper FromStream(Stream stream)
        {
            var doc = new XmlDocument();
            doc.Load(stream);
            return new XmlDocumentWrapper(doc, (stream as FileStream)?.Name);
        }

        public static XmlDocumentWrapper FromString(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            return new XmlDocumentWrapper(doc, null);
        }

        public static XmlDocumentWrapper FromFile(string path)
        {
            var doc = new XmlDocument();
            doc.Load(path);
            return new XmlDocumentWrapper(doc, Path.GetFullPath(path));
        }
    }

    /// <summary>An <see cref="XDocument"/>, read through the same node API.</summary>
    public class XDocumentWrapper : XmlDocumentWrapper
    {
        private XDocumentWrapper(XmlDocument document) : base(document, null)
        {
        }

        public static XDocumentWrapper FromXDocument(XDocument doc)
        {
            var xml = new XmlDocument();
            using (var reader = doc.CreateReader())
                xml.Load(reader);
            return new XDocumentWrapper(xml);
        }

        public static new XDocumentWrapper FromString(string xml)
        {
            return FromXDocument(XDocument.Parse(xml));
        }
    }
}
