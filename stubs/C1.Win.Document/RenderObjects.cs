// Stand-in for the document engine's render objects (C1.Win.Document): what a document shows. Where each piece lands
// on a page is given by fragments (see Fragments.cs), which the report engine places itself.
using System;
using System.Collections.Generic;
using System.Drawing;
using C1.Win.Document.Util;

namespace C1.Win.Document
{
    /// <summary>An object of a document that has a style.</summary>
    public abstract class DocumentObject
    {
        protected DocumentObject()
        {
            Style = new Style();
        }

        public Style Style { get; }
    }

    public abstract class RenderObject : DocumentObject
    {
        private RenderObjectCollection childObjects;


        /// <summary>The object, section or document that holds this object.</summary>
        public object Owner { get; internal set; }

        public RenderObjectCollection ChildObjects => childObjects ?? (childObjects = new RenderObjectCollection(this));

        public BordersSplitMode BordersSplitVertMode { get; set; }
        public BordersSplitMode BordersSplitHorzMode { get; set; }

        /// <summary>A page break kind kept for the layout code that places this object.</summary>
        public int LayoutBreak { get; set; }

        public string Bookmark { get; set; }
        public object Tag { get; set; }
        /// <summary>Where the object was placed (a <see cref="C1Position"/>), or null.</summary>
        public object Position { get; set; }
        /// <summary>The render object holding this one, or null.</summary>
        public RenderObject Parent => Owner as RenderObject;
        /// <summary>Drawing order among siblings; 0 is the bottom.</summary>
        public int ZOrder { get; set; }
        public C1Hyperlink Hyperlink { get; set; }
        /// <summary>Extra information for the exporters, such as page numbering.</summary>
        public object SpecialInfo { get; set; }

        /// <summary>The document this object belongs to, found through its owners.</summary>
        public C1Document Document
        {
            get
            {
                for (object o = Owner; o != null;)
                {
                    if (o is C1Document d)
                        return d;
                    if (o is RenderObject ro)
                        o = ro.Owner;
                    else
                        return null;
                }
                return null;
            }
        }
    }

    public class RenderObjectCollection : List<RenderObject>
    {
        private readonly object owner;

        internal RenderObjectCollection(object owner)
        {
            this.owner = owner;
        }

        public new void Add(RenderObject ro)
        {
            ro.Owner = owner;
            base.Add(ro);
        }
    }

    public class RenderArea : RenderObject
    {
    }

    /// <summary>The page layout parts of a section: header, footer and watermark shown on each of its pages.</summary>
    public class PageLayout
    {
        private readonly RenderSection owner;
        private RenderObject pageHeader, pageFooter, watermark;

        internal PageLayout(RenderSection owner)
        {
            this.owner = owner;
        }

        private RenderObject Attach(RenderObject value)
        {
            if (value != null)
                value.Owner = owner;
            return value;
        }

        public RenderObject PageHeader { get => pageHeader; set => pageHeader = Attach(value); }
        public RenderObject PageFooter { get => pageFooter; set => pageFooter = Attach(value); }
        public RenderObject Watermark { get => watermark; set => watermark = Attach(value); }
    }

    public class PageLayouts
    {
        internal PageLayouts(RenderSection owner)
        {
            Default = new PageLayout(owner);
        }

        public PageLayout Default { get; }
    }

    /// <summary>A section of the document body.</summary>
    public class RenderSection : RenderObject
    {
        public RenderSection()
        {
            PageLayouts = new PageLayouts(this);
        }

        public PageLayouts PageLayouts { get; }
    }

    /// <summary>An object that shows text.</summary>
    public abstract class RenderTextBase : RenderObject
    {
        /// <summary>The text shown.</summary>
        public abstract string Text { get; }

        /// <summary>The runs of text with their styles (one run with this object's style unless overridden).</summary>
        internal virtual IEnumerable<KeyValuePair<string, Style>> GetRuns()
        {
            yield return new KeyValuePair<string, Style>(Text, Style);
        }
    }

    public class RenderText : RenderTextBase
    {
        public override string Text => string.Empty;
    }

    /// <summary>A value shown formatted.</summary>
    public class RenderValue : RenderTextBase
    {
        private object value;
        private string formatted;

        public object Value
        {
            get => value;
            set
            {
                this.value = value;
                formatted = null;
            }
        }

        public string Format { get; set; }

        /// <summary>Sets the value together with its formatted text.</summary>
        public void SetValue(object value, string formattedText, string format)
        {
            this.value = value;
            formatted = formattedText;
            Format = format;
        }

        public override string Text => formatted ?? Utils.ValueToString(value, Style.Culture ?? System.Globalization.CultureInfo.CurrentCulture);
    }

    /// <summary>Page numbering to be resolved by an exporter.</summary>
    public class PageNumberingInfo
    {
        public string FormatString { get; set; }
    }

    /// <summary>A part of a paragraph.</summary>
    public abstract class RenderParagraphObject
    {
        protected RenderParagraphObject()
        {
            Style = new Style();
        }

        public Style Style { get; }
        public C1Hyperlink Hyperlink { get; set; }
        /// <summary>The text of the part (setting it is meaningful for plain text parts only).</summary>
        public string Text
        {
            get => GetText();
            set => SetText(value);
        }

        protected abstract string GetText();

        public virtual void SetText(string value)
        {
        }

        /// <summary>Extra information for the exporters, such as page numbering.</summary>
        public object SpecialInfo { get; set; }
    }

    public class RenderParagraphText : RenderParagraphObject
    {
        private string text;

        public RenderParagraphText() { }

        public RenderParagraphText(string text)
        {
            this.text = text;
        }

        protected override string GetText() => text ?? string.Empty;

        public override void SetText(string value) => text = value;
    }

    public class RenderParagraphValue : RenderParagraphObject
    {
        private object value;
        private string formatted;

        public string Format { get; set; }

        public void SetValue(object value, string formattedText, string format)
        {
            this.value = value;
            formatted = formattedText;
            Format = format;
        }

        protected override string GetText() => formatted ?? Utils.ValueToString(value, System.Globalization.CultureInfo.CurrentCulture);
    }

    public class RenderParagraphContent : List<RenderParagraphObject>
    {
    }

    /// <summary>Text made of runs with their own styles.</summary>
    public class RenderParagraph : RenderTextBase
    {
        public RenderParagraphContent Content { get; } = new RenderParagraphContent();

        public override string Text => string.Concat(Content.ConvertAll(c => c.Text));

        internal override IEnumerable<KeyValuePair<string, Style>> GetRuns()
        {
            foreach (RenderParagraphObject o in Content)
            {
                if (o.Style.Parents == null)
                    o.Style.Parents = Style;
                yield return new KeyValuePair<string, Style>(o.Text, o.Style);
            }
        }
    }

    /// <summary>An image held by the document.</summary>
    public class C1Image
    {
        public C1Image(Image image)
        {
            Image = image == null ? null : (Image)image.Clone();
        }

        public Image Image { get; }

        public static implicit operator C1Image(Image image) => image == null ? null : new C1Image(image);

        /// <summary>The image's bytes (its own format, PNG for a bitmap made in memory).</summary>
        public System.IO.Stream GetData()
        {
            var ms = new System.IO.MemoryStream();
            if (Image == null)
                return ms;
            var format = Image.RawFormat;
            if (format.Equals(System.Drawing.Imaging.ImageFormat.MemoryBmp) || System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders().Length == 0)
                format = System.Drawing.Imaging.ImageFormat.Png;
            try { Image.Save(ms, format); }
            catch (Exception) { ms.SetLength(0); Image.Save(ms, System.Drawing.Imaging.ImageFormat.Png); }
            ms.Position = 0;
            return ms;
        }
    }

    public class RenderImage : RenderObject
    {
        public C1Image Image { get; set; }

        /// <summary>Name of an image in the document's dictionary, used when <see cref="Image"/> is null.</summary>
        public string ImageName { get; set; }

        internal Image GetImage()
        {
            if (Image?.Image != null)
                return Image.Image;
            if (!string.IsNullOrEmpty(ImageName))
                return Document?.Dictionary.Find(ImageName)?.Image?.Image;
            return null;
        }
    }

    public class RenderRtf : RenderObject
    {
        public string Rtf { get; set; }
        public bool DetectUrls { get; set; }
    }

    public class RenderShape : RenderObject
    {
        public ShapeBase Shape { get; set; }
        public ShapeType ShapeType => Shape != null ? Shape.ShapeType : ShapeType.Rectangle;
    }

    public class RenderBarCode : RenderObject
    {
        public BarCodeEnum BarCodeType { get; set; }
        public BarcodeOptions Options { get; } = new BarcodeOptions();
        public string Text { get; set; }
    }

    /// <summary>A chart drawn from its description.</summary>
    public class RenderFlexChart : RenderObject
    {
        public FlexChart.ChartModel Chart { get; set; } = new FlexChart.ChartModel();
    }
}
