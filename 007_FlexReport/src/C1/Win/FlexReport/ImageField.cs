using System.ComponentModel;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a field that shows a picture, aligned and scaled inside the field.
    /// </summary>
    public class ImageField : FieldBase
    {
        private PictureHolder picture;
        private PictureAlignEnum pictureAlign = PictureAlignEnum.CenterMiddle;
        private PictureScaleEnum pictureScale = PictureScaleEnum.Scale;

        /// <summary>
        /// Gets or sets the picture: an <see cref="System.Drawing.Image"/>, a file name (relative
        /// names are taken from the report's folder) or the bytes of an image.
        /// </summary>
        [C1Category("Appearance")]
        [C1Description("ImageField.Picture", "The picture shown by the field.")]
        [DefaultValue(null)]
        public object Picture
        {
            get { return picture; }
            set
            {
                if (PictureHolder.AreSame(picture, value))
                    return;
                picture = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(ParentReport));
                InvalidateCachedRenderObjects();
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets how the picture is aligned in the field.
        /// </summary>
        [C1Category("Appearance")]
        [DefaultValue(PictureAlignEnum.CenterMiddle)]
        public PictureAlignEnum PictureAlign
        {
            get { return pictureAlign; }
            set
            {
                if (pictureAlign == value)
                    return;
                pictureAlign = value;
                InvalidateCachedRenderObjects();
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets how the picture is scaled to the field.
        /// </summary>
        [C1Category("Appearance")]
        [DefaultValue(PictureScaleEnum.Scale)]
        public PictureScaleEnum PictureScale
        {
            get { return pictureScale; }
            set
            {
                if (pictureScale == value)
                    return;
                pictureScale = value;
                InvalidateCachedRenderObjects();
                OnPropertyChanged();
            }
        }

        protected internal override ReportObject CreateSame()
        {
            return new ImageField();
        }

        public override void AssignFrom(ReportObject source, bool assignName)
        {
            base.AssignFrom(source, assignName);
            ImageField f = source as ImageField;
            if (f == null)
                return;
            PictureHolder.Assign(ref picture, f.picture);
            pictureAlign = f.pictureAlign;
            pictureScale = f.pictureScale;
        }

        internal override void OnEndRun()
        {
            base.OnEndRun();
            picture?.ClearCache();
        }

        internal override FieldLayoutItem CreateRenderObject(SubSectionLayout section)
        {
            ImageLayoutItem item = new ImageLayoutItem(this);
            item.Image = new RenderImage();
            item.ImageFragment = new RenderImageFragment(item.Image);
            section.Area.ChildObjects.Add(item.Image);
            section.AreaFragment.ChildFragments.Add(item.ImageFragment);
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitVertBehavior;
            if (picture != null)
            {
                picture.Resolve(ParentReport, ParentReport.InternalDocument.Dictionary);
                if (!string.IsNullOrEmpty(picture.ImageName))
                    item.Image.ImageName = picture.ImageName;
                else if (picture.Image != null)
                    item.Image.Image = new C1Image(picture.Image);
            }
            ApplyRenderStyle(item);
            return item;
        }

        internal override void ApplyRenderStyle(FieldLayoutItem item)
        {
            if (StyleCache.Style == null)
            {
                ImageStyle style = new ImageStyle();
                style.pictureAlign = pictureAlign;
                style.pictureScale = pictureScale;
                ApplyStyle(style);
                StyleCache.SetRelevantStyle(style);
            }
            item.Render.Style.Parents = StyleCache.Style;
        }

        internal override void GetAutoSize(out double width, out double height)
        {
            System.Drawing.Image image = picture?.Image;
            if (image == null)
            {
                width = height = 0;
                return;
            }
            C1.Win.Interop.Size size = Utils.GetImageSize(image);
            width = size.Width;
            height = size.Height;
        }

        internal override double GetHeightForWidth(double width)
        {
            double w, h;
            GetAutoSize(out w, out h);
            return w > 0 ? h * width / w : 0;
        }

        internal override double GetWidthForHeight(double height)
        {
            double w, h;
            GetAutoSize(out w, out h);
            return h > 0 ? w * height / h : 0;
        }

        private static readonly ImageFieldProps props = new ImageFieldProps();

        internal override IC1PropsTable GetPropsTable()
        {
            return props;
        }

        private class ImageFieldProps : PropertyTableBase<ImageField>
        {
            public ImageFieldProps()
            {
                RegisterProp("Picture",
                    (w, o) => { if (o.picture != null && o.picture.ShouldSerialize()) w.WriteObject("Picture", o.picture, false, false); },
                    (r, o) => { o.picture = new PictureHolder(); r.ReadObject(o.picture, null); });
                RegisterProp("PictureAlign",
                    (w, o) => w.WriteEnum("PictureAlign", o.pictureAlign, PictureAlignEnum.CenterMiddle),
                    (r, o) => o.pictureAlign = r.ReadEnum<PictureAlignEnum>());
                RegisterProp("PictureScale",
                    (w, o) => w.WriteEnum("PictureScale", o.pictureScale, PictureScaleEnum.Scale),
                    (r, o) => o.pictureScale = r.ReadEnum<PictureScaleEnum>());
            }
        }

        /// <summary>
        /// The render style of a picture: the field's frame plus the picture's alignment and scaling.
        /// </summary>
        internal class ImageStyle : RenderStateBase
        {
            public PictureAlignEnum pictureAlign;
            public PictureScaleEnum pictureScale;

            public override void SetAttributesInto(Style style)
            {
                base.SetAttributesInto(style);
                style.ImageAlign = Utils.PicturePropsToImageAlign(pictureScale, pictureAlign);
            }

            public override bool Equals(object obj)
            {
                ImageStyle other = obj as ImageStyle;
                return other != null && base.Equals(obj) && pictureAlign == other.pictureAlign && pictureScale == other.pictureScale;
            }

            public override int GetHashCode()
            {
                return base.GetHashCode() ^ ((int)pictureAlign << 4) ^ (int)pictureScale;
            }
        }
    }
}
