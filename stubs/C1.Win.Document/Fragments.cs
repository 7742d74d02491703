// Stand-in for the document engine's fragments (C1.Win.Document): the placed pieces of render objects on a page, and
// the GDI+ painting of each kind. Coordinates are twips; a child's bounds are relative to its parent's content box
// (its bounds less half the border and the padding on the sides that are edges of the object).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.Document.Util;
using C1.Win.Interop;

namespace C1.Win.Document
{
    public class RenderFragmentCollection : List<RenderFragment>
    {
        private readonly RenderFragment owner;
        private readonly C1Page page;

        internal RenderFragmentCollection(RenderFragment owner, C1Page page)
        {
            this.owner = owner;
            this.page = page;
        }

        public new void Add(RenderFragment fragment)
        {
            fragment.ParentFragment = owner;
            fragment.OwnerPage = page;
            base.Add(fragment);
        }

        public new bool Remove(RenderFragment fragment)
        {
            if (fragment.ParentFragment == owner)
                fragment.ParentFragment = null;
            return base.Remove(fragment);
        }

        /// <summary>The first fragment, here or below, whose object has the bookmark.</summary>
        public RenderFragment FindBookmark(string bookmark)
        {
            foreach (RenderFragment f in this)
            {
                if (f.RenderObject?.Bookmark == bookmark)
                    return f;
                RenderFragment found = f.ChildFragments.FindBookmark(bookmark);
                if (found != null)
                    return found;
            }
            return null;
        }
    }

    public abstract class RenderFragment
    {
        private const int LeftEdge = 1, TopEdge = 2, RightEdge = 4, BottomEdge = 8;

        private RenderFragmentCollection childFragments;

        protected RenderFragment(RenderObject renderObject)
        {
            RenderObject = renderObject;
            EdgeFlags = LeftEdge | TopEdge | RightEdge | BottomEdge;
        }

        public RenderObject RenderObject { get; }
        public Rect Bounds { get; set; }
        public RenderFragment ParentFragment { get; internal set; }
        internal C1Page OwnerPage { get; set; }
        public RenderFragmentCollection ChildFragments => childFragments ?? (childFragments = new RenderFragmentCollection(this, null));

        /// <summary>Which sides are edges of the whole object (a part cut off by a page break has open sides).</summary>
        public int EdgeFlags { get; set; }
        public bool IsLeftEdge { get => (EdgeFlags & LeftEdge) != 0; set => SetEdge(LeftEdge, value); }
        public bool IsTopEdge { get => (EdgeFlags & TopEdge) != 0; set => SetEdge(TopEdge, value); }
        public bool IsRightEdge { get => (EdgeFlags & RightEdge) != 0; set => SetEdge(RightEdge, value); }
        public bool IsBottomEdge { get => (EdgeFlags & BottomEdge) != 0; set => SetEdge(BottomEdge, value); }

        /// <summary>Where this part's background and content sit inside the whole, for objects split in parts.</summary>
        public Thickness BackgroundOffset { get; set; }
        public Thickness ContentOffset { get; set; }

        private void SetEdge(int flag, bool value)
        {
            EdgeFlags = value ? EdgeFlags | flag : EdgeFlags & ~flag;
        }

        /// <summary>The page this fragment is on.</summary>
        public C1Page Page
        {
            get
            {
                RenderFragment f = this;
                while (f.ParentFragment != null)
                    f = f.ParentFragment;
                return f.OwnerPage;
            }
        }

        /// <summary>A new fragment of the same kind for the same object.</summary>
        public RenderFragment CreateSame()
        {
            return (RenderFragment)Activator.CreateInstance(GetType(), RenderObject);
        }

        public virtual void AssignFrom(RenderFragment source)
        {
            Bounds = source.Bounds;
            EdgeFlags = source.EdgeFlags;
            BackgroundOffset = source.BackgroundOffset;
            ContentOffset = source.ContentOffset;
        }

        /// <summary>Bounds on the page.</summary>
        public Rect GetPageBounds()
        {
            Rect r = Bounds;
            for (RenderFragment p = ParentFragment; p != null; p = p.ParentFragment)
            {
                Thickness s = p.Spacing();
                r = new Rect(r.X + p.Bounds.X + s.Left, r.Y + p.Bounds.Y + s.Top, r.Width, r.Height);
            }
            return r;
        }

        /// <summary>Half the border plus the padding, on the sides that are edges.</summary>
        internal Thickness Spacing()
        {
            if (RenderObject == null)
                return new Thickness(0, 0, 0, 0);
            Border b = RenderObject.Style.GetBorder();
            Thickness p = RenderObject.Style.Padding;
            bool all = RenderObject.BordersSplitHorzMode != BordersSplitMode.None;
            bool allVert = RenderObject.BordersSplitVertMode != BordersSplitMode.None;
            return new Thickness(
                IsLeftEdge || all ? b.Left.ActualWidth / 2 + p.Left : 0,
                IsTopEdge || allVert ? b.Top.ActualWidth / 2 + p.Top : 0,
                IsRightEdge || all ? b.Right.ActualWidth / 2 + p.Right : 0,
                IsBottomEdge || allVert ? b.Bottom.ActualWidth / 2 + p.Bottom : 0);
        }

        /// <summary>Paints this fragment and its children; <paramref name="x"/>, <paramref name="y"/> is the parent's content origin.</summary>
        public void Draw(Graphics g, double x, double y)
        {
            var box = new RectangleF((float)(x + Bounds.X), (float)(y + Bounds.Y), (float)Bounds.Width, (float)Bounds.Height);
            Thickness s = Spacing();
            var content = new RectangleF(box.X + (float)s.Left, box.Y + (float)s.Top,
                Math.Max(0, box.Width - (float)(s.Left + s.Right)), Math.Max(0, box.Height - (float)(s.Top + s.Bottom)));
            if (RenderObject != null)
            {
                C1Brush background = RenderObject.Style.GetBackground();
                if (background.IsVisible && box.Width > 0 && box.Height > 0)
                    using (Brush brush = background.CreateBrush(box))
                        g.FillRectangle(brush, box);
                DrawContent(g, content);
            }
            if (childFragments != null)
                foreach (RenderFragment child in childFragments)
                    child.Draw(g, content.X, content.Y);
            if (RenderObject != null)
                DrawBorders(g, box);
        }

        private void DrawBorders(Graphics g, RectangleF b)
        {
            Border border = RenderObject.Style.Borders;
            if (border == null || border.IsEmpty)
                return;
            bool all = RenderObject.BordersSplitHorzMode != BordersSplitMode.None;
            bool allVert = RenderObject.BordersSplitVertMode != BordersSplitMode.None;
            DrawLine(g, border.Left, IsLeftEdge || all, b.Left, b.Top, b.Left, b.Bottom);
            DrawLine(g, border.Top, IsTopEdge || allVert, b.Left, b.Top, b.Right, b.Top);
            DrawLine(g, border.Right, IsRightEdge || all, b.Right, b.Top, b.Right, b.Bottom);
            DrawLine(g, border.Bottom, IsBottomEdge || allVert, b.Left, b.Bottom, b.Right, b.Bottom);
        }

        private static void DrawLine(Graphics g, Line line, bool show, float x1, float y1, float x2, float y2)
        {
            if (!show || line.ActualWidth <= 0)
                return;
            using (var pen = new Pen(line.Color, (float)line.ActualWidth))
            {
                pen.DashStyle = ToGdi(line.Style);
                g.DrawLine(pen, x1, y1, x2, y2);
            }
        }

        internal static System.Drawing.Drawing2D.DashStyle ToGdi(DashStyle style)
        {
            switch (style)
            {
                case DashStyle.Dash: return System.Drawing.Drawing2D.DashStyle.Dash;
                case DashStyle.Dot: return System.Drawing.Drawing2D.DashStyle.Dot;
                case DashStyle.DashDot: return System.Drawing.Drawing2D.DashStyle.DashDot;
                case DashStyle.DashDotDot: return System.Drawing.Drawing2D.DashStyle.DashDotDot;
                default: return System.Drawing.Drawing2D.DashStyle.Solid;
            }
        }

        /// <summary>Paints what the object shows inside <paramref name="content"/>.</summary>
        protected virtual void DrawContent(Graphics g, RectangleF content)
        {
        }
    }

    public class RenderAreaFragment : RenderFragment
    {
        public RenderAreaFragment(RenderArea area) : base(area) { }

        /// <summary>When set, the children are drawn clipped to this rectangle (relative to the fragment).</summary>
        public Rect? ClipRectangle { get; set; }
    }

    public class RenderSectionFragment : RenderFragment
    {
        public RenderSectionFragment(RenderSection section) : base(section) { }
    }

    /// <summary>A fragment showing the characters from FirstCharIndex (Length -1 for the rest) of a text object.</summary>
    public class RenderTextFragment : RenderFragment
    {
        public RenderTextFragment(RenderTextBase text) : base(text)
        {
            Length = -1;
        }

        public int FirstCharIndex { get; set; }
        public int Length { get; set; }
        public bool? VerticalLines { get; set; }

        public new RenderTextBase RenderObject => (RenderTextBase)base.RenderObject;

        public override void AssignFrom(RenderFragment source)
        {
            base.AssignFrom(source);
            if (source is RenderTextFragment t)
            {
                FirstCharIndex = t.FirstCharIndex;
                Length = t.Length;
                VerticalLines = t.VerticalLines;
            }
        }

        public bool HasText()
        {
            string text = RenderObject.Text;
            return !string.IsNullOrEmpty(text) && FirstCharIndex < text.Length && Length != 0;
        }

        /// <summary>
        /// Fills <paramref name="layout"/> with this fragment's text and style, limited to <paramref name="width"/> and
        /// <paramref name="height"/> (in <paramref name="unit"/>, null for no limit).
        /// </summary>
        public void BuildTextLayout(IC1TextMeasurementContext context, C1TextLayout layout, double? width, double? height, Style style, bool measureOnly, UnitTypeEnum unit)
        {
            style = style ?? RenderObject.Style;
            layout.Clear();
            layout.MaxWidth = width.HasValue ? context.ToPixelsX(width.Value, unit) : (double?)null;
            layout.MaxHeight = height.HasValue ? context.ToPixelsY(height.Value, unit) : (double?)null;
            layout.WordWrap = style.WordWrap;
            layout.LineSpacing = style.LineSpacing > 0 ? style.LineSpacing / 100 : 1;
            layout.TextAlign = style.TextAlignHorz;
            layout.LinesAlign = style.TextAlignVert;
            layout.TextAngle = style.TextAngle;
            layout.WritingMode = style.WritingMode;
            layout.RightToLeft = style.RightToLeft;
            int pos = 0;
            int end = Length < 0 ? int.MaxValue : FirstCharIndex + Length;
            foreach (var run in RenderObject.GetRuns())
            {
                string text = run.Key ?? string.Empty;
                int from = Math.Max(FirstCharIndex, pos), to = Math.Min(end, pos + text.Length);
                if (to > from)
                {
                    using (Font font = run.Value.CreateFont())
                        layout.AddText(text.Substring(from - pos, to - from), new C1TextFormat(font, run.Value.ForeColor));
                }
                pos += text.Length;
            }
        }

        protected override void DrawContent(Graphics g, RectangleF content)
        {
            if (!HasText() || content.Width <= 0)
                return;
            C1DXTextMeasurementContext twips = C1DXTextMeasurementContext.Twips;
            float angle = RenderObject.Style.TextAngle;
            bool turned = Math.Abs(Math.IEEERemainder(angle, 180)) > 45;
            RectangleF box = turned ? new RectangleF(0, 0, content.Height, content.Width) : content;
            C1TextLayout layout = twips.TextLayout;
            BuildTextLayout(twips, layout, box.Width, null, null, false, UnitTypeEnum.Twip);
            layout.MeasureAutoSize();
            GraphicsState state = g.Save();
            g.IntersectClip(content);
            if (angle != 0)
            {
                g.TranslateTransform(content.X + content.Width / 2, content.Y + content.Height / 2);
                g.RotateTransform(-angle);
                box = new RectangleF(-box.Width / 2, -box.Height / 2, box.Width, box.Height);
            }
            layout.Draw(g, box);
            g.Restore(state);
        }
    }

    public class RenderValueFragment : RenderTextFragment
    {
        public RenderValueFragment(RenderValue value) : base(value) { }

        public new RenderValue RenderObject => (RenderValue)base.RenderObject;
    }

    public class RenderParagraphFragment : RenderTextFragment
    {
        public RenderParagraphFragment(RenderParagraph paragraph) : base(paragraph) { }
    }

    public class RenderImageFragment : RenderFragment
    {
        public RenderImageFragment(RenderImage image) : base(image) { }

        public new RenderImage RenderObject => (RenderImage)base.RenderObject;

        protected override void DrawContent(Graphics g, RectangleF content)
        {
            Image image = RenderObject.GetImage();
            if (image != null)
                DrawImage(g, image, content, RenderObject.Style.ImageAlign);
        }

        /// <summary>Places an image in a box: stretched, tiled, or scaled to fit (keeping its shape) and aligned.</summary>
        internal static void DrawImage(Graphics g, Image image, RectangleF box, ImageAlign align)
        {
            if (box.Width <= 0 || box.Height <= 0)
                return;
            align = align ?? new ImageAlign();
            // Image size in twips from its resolution.
            float w = image.Width * 1440f / (image.HorizontalResolution > 0 ? image.HorizontalResolution : 96f);
            float h = image.Height * 1440f / (image.VerticalResolution > 0 ? image.VerticalResolution : 96f);
            GraphicsState state = g.Save();
            g.IntersectClip(box);
            if (align.TileHorz || align.TileVert)
            {
                for (float y = box.Y; y < box.Bottom; y += h)
                {
                    for (float x = box.X; x < box.Right; x += w)
                    {
                        g.DrawImage(image, x, y, w, h);
                        if (!align.TileHorz)
                            break;
                    }
                    if (!align.TileVert)
                        break;
                }
            }
            else
            {
                if (align.StretchHorz || align.StretchVert)
                {
                    float sx = align.StretchHorz ? box.Width / w : 1, sy = align.StretchVert ? box.Height / h : 1;
                    if (align.KeepAspectRatio)
                        sx = sy = Math.Min(align.StretchHorz ? sx : float.MaxValue, align.StretchVert ? sy : float.MaxValue);
                    w *= sx;
                    h *= sy;
                }
                float x = box.X, y = box.Y;
                if (align.AlignHorz == ImageAlignHorzEnum.Center) x += (box.Width - w) / 2;
                else if (align.AlignHorz == ImageAlignHorzEnum.Right) x += box.Width - w;
                if (align.AlignVert == ImageAlignVertEnum.Center) y += (box.Height - h) / 2;
                else if (align.AlignVert == ImageAlignVertEnum.Bottom) y += box.Height - h;
                g.DrawImage(image, x, y, w, h);
            }
            g.Restore(state);
        }
    }

    public class RenderRtfFragment : RenderFragment
    {
        public RenderRtfFragment(RenderRtf rtf) : base(rtf)
        {
            Length = -1;
        }

        public int FirstCharIndex { get; set; }
        public int Length { get; set; }

        public new RenderRtf RenderObject => (RenderRtf)base.RenderObject;

        public override void AssignFrom(RenderFragment source)
        {
            base.AssignFrom(source);
            if (source is RenderRtfFragment r)
            {
                FirstCharIndex = r.FirstCharIndex;
                Length = r.Length;
            }
        }

        protected override void DrawContent(Graphics g, RectangleF content)
        {
            if (Length == 0)
                return;
            using (var rich = new C1RichText())
            using (Font font = RenderObject.Style.CreateFont())
            {
                rich.SetRtf(RenderObject.Rtf);
                rich.DrawOrMeasure(g, new Rect(content.X, content.Y, content.Width, content.Height), FirstCharIndex, Length, false, font, RenderObject.Style.ForeColor);
            }
        }
    }

    public class RenderShapeFragment : RenderFragment
    {
        public RenderShapeFragment(RenderShape shape) : base(shape) { }

        public new RenderShape RenderObject => (RenderShape)base.RenderObject;

        protected override void DrawContent(Graphics g, RectangleF content)
        {
            ShapeBase shape = RenderObject.Shape;
            if (shape == null)
                return;
            Style style = RenderObject.Style;
            using (GraphicsPath path = shape.GetPath(content))
            {
                C1Brush fill = style.ShapeFillBrush ?? new C1SolidBrush(style.ShapeFillColor);
                if (fill.IsVisible && !(shape is LineShape))
                    using (Brush b = fill.CreateBrush(content))
                        g.FillPath(b, path);
                Line line = style.ShapeLine;
                if (line != null && line.ActualWidth > 0)
                    using (var pen = new Pen(line.Color, (float)line.ActualWidth) { DashStyle = ToGdi(line.Style) })
                        g.DrawPath(pen, path);
            }
        }
    }

    public class RenderBarCodeFragment : RenderFragment
    {
        public RenderBarCodeFragment(RenderBarCode barCode) : base(barCode) { }

        public new RenderBarCode RenderObject => (RenderBarCode)base.RenderObject;

        protected override void DrawContent(Graphics g, RectangleF content)
        {
            BarCodePainter.Draw(g, RenderObject, content);
        }
    }

    public class RenderFlexChartFragment : RenderFragment
    {
        public RenderFlexChartFragment(RenderFlexChart chart) : base(chart) { }

        public new RenderFlexChart RenderObject => (RenderFlexChart)base.RenderObject;

        protected override void DrawContent(Graphics g, RectangleF content)
        {
            RenderObject.Chart?.Draw(g, content);
        }
    }
}
