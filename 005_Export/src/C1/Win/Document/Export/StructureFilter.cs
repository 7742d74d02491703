using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.Interop;

namespace C1.Win.Document.Export
{
    /// <summary>What a node of the render tree stands for, which decides how it is written.</summary>
    internal enum RtfNodeKind
    {
        Container,
        Header,
        Footer,
        Value,
        Paragraph,
        Rtf,
        Image,
        FragmentImage,
        Canvas,
        Table,
        Empty
    }

    /// <summary>One rendered object of a page, with its placement and the nodes inside it.</summary>
    internal class RtfRenderNode
    {
        private readonly List<RtfRenderNode> children = new List<RtfRenderNode>();

        internal RtfRenderNode(RtfRenderNode parent, RenderObject renderObject, RenderFragment fragment, Rect bounds, RtfNodeKind kind)
        {
            Parent = parent;
            RenderObject = renderObject;
            Fragment = fragment;
            Bounds = bounds;
            Kind = kind;
        }

        internal RtfRenderNode Parent { get; private set; }

        internal RenderObject RenderObject { get; private set; }

        internal RenderFragment Fragment { get; private set; }

        /// <summary>Placement in document units (twips), relative to the page.</summary>
        internal Rect Bounds { get; set; }

        internal RtfNodeKind Kind { get; private set; }

        internal List<RtfRenderNode> Children
        {
            get { return children; }
        }
    }

    /// <summary>A table: cells (RtfTableCellNode) row by row, with the grid's sizes in twips.</summary>
    internal class RtfTableNode : RtfRenderNode
    {
        internal RtfTableNode(RtfRenderNode parent, RenderObject renderObject, RenderFragment fragment, Rect bounds, int rowCount, int columnCount)
            : base(parent, renderObject, fragment, bounds, RtfNodeKind.Table)
        {
            RowCount = rowCount;
            ColumnCount = columnCount;
            ColumnWidths = new double[columnCount];
            RowHeights = new double[rowCount];
            RowStyles = new Style[rowCount];
        }

        internal int RowCount { get; private set; }

        internal int ColumnCount { get; private set; }

        internal double[] ColumnWidths { get; private set; }

        internal double[] RowHeights { get; private set; }

        internal Style[] RowStyles { get; private set; }

        internal Style Style
        {
            get { return RenderObject != null ? RenderObject.Style : null; }
        }

        /// <summary>A nested table written as a table of its own rather than into its parent cell.</summary>
        internal bool IsSeparate { get; set; }
    }

    internal class RtfTableCellNode : RtfRenderNode
    {
        internal RtfTableCellNode(RtfTableNode table, Rect bounds, int rowSpan, int columnSpan)
            : base(table, null, null, bounds, RtfNodeKind.Container)
        {
            RowSpan = rowSpan;
            ColumnSpan = columnSpan;
        }

        internal int RowSpan { get; private set; }

        internal int ColumnSpan { get; private set; }
    }

    /// <summary>The render objects of one page as a tree, built from the page's fragments.</summary>
    internal class RtfRenderTree
    {
        private RtfRenderTree(RtfRenderNode root)
        {
            Root = root;
        }

        internal RtfRenderNode Root { get; private set; }

        internal static RtfRenderTree Build(StructureFilter filter, C1Page page)
        {
            RtfRenderNode root = new RtfRenderNode(null, null, null, new Rect(0, 0, page.FullWidth, page.FullHeight), RtfNodeKind.Container);
            foreach (RenderFragment fragment in page.Fragments)
                Add(root, fragment);
            return new RtfRenderTree(root);
        }

        private static void Add(RtfRenderNode parent, RenderFragment fragment)
        {
            RtfRenderNode node = new RtfRenderNode(parent, fragment.RenderObject, fragment, fragment.Bounds, KindOf(fragment));
            parent.Children.Add(node);
            foreach (RenderFragment child in fragment.ChildFragments)
                Add(node, child);
        }

        // Text objects become paragraphs, pictures pictures, and what is only drawn (shapes, bar
        // codes, charts) a picture of its fragment.
        private static RtfNodeKind KindOf(RenderFragment fragment)
        {
            RenderObject renderObject = fragment.RenderObject;
            if (renderObject is RenderParagraph)
                return RtfNodeKind.Paragraph;
            if (renderObject is RenderValue)
                return RtfNodeKind.Value;
            if (renderObject is RenderRtf)
                return RtfNodeKind.Rtf;
            if (renderObject is RenderImage)
                return RtfNodeKind.Image;
            if (renderObject is RenderShape || renderObject is RenderBarCode || renderObject is RenderFlexChart || renderObject is RenderText)
                return RtfNodeKind.FragmentImage;
            if (renderObject != null && fragment.ChildFragments.Count == 0)
                return RtfNodeKind.Empty;
            return RtfNodeKind.Container;
        }
    }

    /// <summary>
    /// An export filter that writes the structure of the rendered document: its render objects
    /// with their styles, walked page by page. It holds what its filters share: the output mode,
    /// unit conversion, fragment pictures and the render tree helpers.
    /// </summary>
    public abstract class StructureFilter : ExportFilter
    {
        internal const string ErrMsg_WrongFragment = "The fragment does not belong to the render object.";

        /// <summary>True writes each page as positioned shapes; false writes the flowing text.</summary>
        public bool Paged { get; set; } = true;

        /// <summary>True writes Office Open XML (DOCX); false writes RTF.</summary>
        public bool OpenXml { get; set; }

        /// <summary>True writes shapes that Word 2007 reads (VML) instead of drawing shapes.</summary>
        public bool ShapesWord2007Compatible { get; set; }

        public override bool IsPaginated()
        {
            return Paged;
        }

        /// <summary>A length in document units (twips) in points.</summary>
        internal float ToInch(double value, double defaultValue)
        {
            if (double.IsNaN(value))
                return (float)defaultValue;
            return (float)(value / 20d);
        }

        /// <summary>A length in points; an unset length gives the default.</summary>
        internal float ToInch(Unit value, double defaultValue)
        {
            return Offset2Point(value, defaultValue);
        }

        /// <summary>
        /// A null offset yields the given default. Otherwise the unit is converted to points.
        /// </summary>
        internal static float Offset2Point(C1.Win.Document.Unit offset, double defOffset)
        {
            return offset != null ? (float)(double)offset.Convert(UnitTypeEnum.Point) : (float)defOffset;
        }

        /// <summary>The fragment drawn on a bitmap at the given resolution.</summary>
        internal C1Image GetFragmentImage(RenderFragment fragment, C1.Win.Interop.Point dpi)
        {
            if (fragment == null)
                return null;
            Rect bounds = fragment.Bounds;
            int width = Math.Max(1, (int)Math.Ceiling(bounds.Width * dpi.X / 1440d));
            int height = Math.Max(1, (int)Math.Ceiling(bounds.Height * dpi.Y / 1440d));
            using (Bitmap bitmap = new Bitmap(width, height))
            {
                bitmap.SetResolution((float)dpi.X, (float)dpi.Y);
                using (Graphics graphics = Graphics.FromImage(bitmap))
                {
                    graphics.PageUnit = GraphicsUnit.Pixel;
                    graphics.SmoothingMode = SmoothingMode.AntiAlias;
                    graphics.ScaleTransform((float)(dpi.X / 1440d), (float)(dpi.Y / 1440d));
                    graphics.TranslateTransform((float)-bounds.Left, (float)-bounds.Top);
                    fragment.Draw(graphics, 0, 0);
                }
                return new C1Image(bitmap);
            }
        }

        internal static Image ToImage(C1Image image)
        {
            return image != null ? image.Image : null;
        }

        internal static bool IsEmptyColor(Color color)
        {
            return color.IsEmpty || color.A == 0;
        }

        /// <summary>The colour of a brush: a solid brush's colour, the first colour of a gradient.</summary>
        internal static Color GetBrushColor(C1Brush brush)
        {
            C1SolidBrush solid = brush as C1SolidBrush;
            if (solid != null)
                return solid.Color;
            C1LinearBrush linear = brush as C1LinearBrush;
            if (linear != null)
                return linear.StartColor;
            return Color.Empty;
        }

        internal static Font GetFont(Style style)
        {
            return style.CreateFont();
        }

        /// <summary>True for a node that only holds other nodes.</summary>
        internal static bool IsContainerNode(RtfRenderNode node)
        {
            return node.Kind == RtfNodeKind.Container;
        }

        /// <summary>Moves a node and the nodes inside it.</summary>
        internal static void OffsetNode(RtfRenderNode node, double dx, double dy)
        {
            Rect bounds = node.Bounds;
            node.Bounds = new Rect(bounds.Left + dx, bounds.Top + dy, bounds.Width, bounds.Height);
            foreach (RtfRenderNode child in node.Children)
                OffsetNode(child, dx, dy);
        }

        /// <summary>The space between the node's right edge and its parent's.</summary>
        internal static double GetRightIndent(RtfRenderNode node)
        {
            if (node.Parent == null)
                return 0d;
            return Math.Max(0d, node.Parent.Bounds.Left + node.Parent.Bounds.Width - (node.Bounds.Left + node.Bounds.Width));
        }

        /// <summary>The space between the node's top and the bottom of the node before it.</summary>
        internal static double GetSpaceBefore(RtfRenderNode node)
        {
            if (node.Parent == null)
                return 0d;
            int index = node.Parent.Children.IndexOf(node);
            double previousBottom = index > 0 ? node.Parent.Children[index - 1].Bounds.Top + node.Parent.Children[index - 1].Bounds.Height : node.Parent.Bounds.Top;
            return Math.Max(0d, node.Bounds.Top - previousBottom);
        }

        /// <summary>Nodes of embedded PDF pages are kept inside their parent's bounds.</summary>
        internal static void ClipRenderedPdf(RtfRenderNode node)
        {
            foreach (RtfRenderNode child in node.Children)
            {
                if (child.RenderObject is RenderPdf)
                {
                    Rect outer = node.Bounds, inner = child.Bounds;
                    double left = Math.Max(outer.Left, inner.Left), top = Math.Max(outer.Top, inner.Top);
                    double right = Math.Min(outer.Left + outer.Width, inner.Left + inner.Width), bottom = Math.Min(outer.Top + outer.Height, inner.Top + inner.Height);
                    child.Bounds = new Rect(left, top, Math.Max(0d, right - left), Math.Max(0d, bottom - top));
                }
                ClipRenderedPdf(child);
            }
        }
    }

    /// <summary>
    /// The structure filter of RTF and DOCX output: it walks a page's render tree and hands each
    /// node to the Render method of its kind, between the bookmark marks of its object.
    /// </summary>
    public abstract class RtfStructureFilter : StructureFilter
    {
        internal virtual void GenerateNode(RtfRenderNode node)
        {
            string bookmark = node.RenderObject != null ? node.RenderObject.Bookmark : null;
            if (!string.IsNullOrEmpty(bookmark))
                RenderBookmarkBegin(bookmark);
            switch (node.Kind)
            {
                case RtfNodeKind.Value:
                    RenderValueHeader(node);
                    break;
                case RtfNodeKind.Paragraph:
                    RenderParagraphHeader(node);
                    break;
                case RtfNodeKind.Rtf:
                    RenderRtfNode(node);
                    break;
                case RtfNodeKind.Image:
                    RenderImageNode(node);
                    break;
                case RtfNodeKind.FragmentImage:
                    RenderFragmentImage(node);
                    break;
                case RtfNodeKind.Canvas:
                    RenderCanvasNode(node);
                    break;
                case RtfNodeKind.Table:
                    RenderTableNode(node);
                    break;
                case RtfNodeKind.Empty:
                    RenderEmptyNode(node);
                    break;
                default:
                    RenderEmbeddingStart(node);
                    GenerateChildren(node);
                    RenderEmbeddingEnd(node);
                    break;
            }
            if (!string.IsNullOrEmpty(bookmark))
                RenderBookmarkEnd(bookmark);
        }

        internal virtual void GenerateChildren(RtfRenderNode node)
        {
            foreach (RtfRenderNode child in node.Children)
                GenerateNode(child);
        }

        internal abstract void DrawShapeInternal(RenderShape renderObject, Rect rect, RenderFragment renderFragment = null);

        internal abstract void RenderBookmarkBegin(string name);

        internal abstract void RenderBookmarkEnd(string name);

        internal abstract void RenderPageStart();

        internal abstract void RenderEmbeddingStart(RtfRenderNode node);

        internal abstract void RenderEmbeddingEnd(RtfRenderNode node);

        internal abstract void RenderValueHeader(RtfRenderNode node);

        internal abstract void RenderParagraphHeader(RtfRenderNode node);

        internal abstract void RenderEmptyNode(RtfRenderNode node);

        internal abstract void RenderRtfNode(RtfRenderNode node);

        internal abstract void RenderImageNode(RtfRenderNode node);

        internal abstract void RenderFragmentImage(RtfRenderNode node);

        internal abstract void RenderCanvasNode(RtfRenderNode node);

        internal abstract void RenderTableNode(RtfRenderNode node);
    }
}
