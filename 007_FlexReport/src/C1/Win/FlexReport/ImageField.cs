using C1.Win.Document;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Holds the render style of pictures (<see cref="ImageStyle"/>), which the legacy
    /// <see cref="Field"/> uses for its picture content.
    /// </summary>
    internal static class ImageField
    {
        /// <summary>
        /// The render style of a picture: the field's frame plus the picture's alignment and scaling.
        /// </summary>
        internal class ImageStyle : FieldBase.RenderStateBase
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
