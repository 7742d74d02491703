// Stand-in for the document engine's styles (C1.Win.Document): cascading styles, borders, lines and brushes.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Runtime.CompilerServices;
using C1.Win.Document.Serialization;
using C1.Win.Interop;

namespace C1.Win.Document
{
    /// <summary>Base of lines, borders and brushes: value objects that can be compared and cloned.</summary>
    public abstract class VisualPrimitive : INotifyPropertyChanged, IC1Serializable
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        public abstract object Clone();

        /// <summary>Hash of the value (not of the instance).</summary>
        public abstract int GetHashCodeInt();

        protected abstract bool ValueEquals(VisualPrimitive other);

        public static bool Compare(VisualPrimitive a, VisualPrimitive b)
        {
            if (ReferenceEquals(a, b))
                return true;
            if (a == null || b == null || a.GetType() != b.GetType())
                return false;
            return a.ValueEquals(b);
        }

        public abstract void Serialize(C1WriterBase writer);
        public abstract void Deserialize(C1ReaderBase reader);
        public virtual void ReadProp(C1ReaderBase reader) { }
    }

    /// <summary>One line: width in document units, colour and dash style.</summary>
    public class Line : VisualPrimitive, ILine
    {
        public static readonly Line Empty = new Line(0, Color.Transparent, DashStyle.None);

        private double width;
        private Color color;
        private DashStyle style;

        public Line() : this(0, Color.Black, DashStyle.None) { }

        public Line(double width, Color color, DashStyle style)
        {
            this.width = width;
            this.color = color;
            this.style = style;
        }

        public double Width { get => width; set { width = value; OnPropertyChanged(); } }
        public Color Color { get => color; set { color = value; OnPropertyChanged(); } }
        public DashStyle Style { get => style; set { style = value; OnPropertyChanged(); } }

        /// <summary>The width actually drawn: zero for an invisible line.</summary>
        public double ActualWidth => style == DashStyle.None || color.A == 0 ? 0 : width;

        public override object Clone() => new Line(width, color, style);

        public override int GetHashCodeInt() => width.GetHashCode() ^ color.ToArgb() ^ (int)style;

        protected override bool ValueEquals(VisualPrimitive other)
        {
            var l = (Line)other;
            return l.width == width && l.color.ToArgb() == color.ToArgb() && l.style == style;
        }

        public override void Serialize(C1WriterBase writer)
        {
            writer.WriteDouble("Width", width, 0);
            writer.WriteColor("Color", color, Color.Black);
            writer.WriteEnum("Style", style, DashStyle.None);
        }

        public override void Deserialize(C1ReaderBase reader)
        {
            while (reader.ReadProp())
            {
                switch (reader.PropName)
                {
                    case "Width": width = reader.ReadDouble(); break;
                    case "Color": color = reader.ReadColor(); break;
                    case "Style": style = reader.ReadEnum<DashStyle>(); break;
                }
            }
        }
    }

    /// <summary>Radii of rounded corners: one value for all, or x and y radius per corner.</summary>
    public struct CornerRadius
    {
        public static readonly CornerRadius Default = new CornerRadius();

        public double TopLeftX, TopLeftY, TopRightX, TopRightY, BottomRightX, BottomRightY, BottomLeftX, BottomLeftY;

        public CornerRadius(double all) : this(all, all, all, all, all, all, all, all) { }

        public CornerRadius(double topLeftX, double topLeftY, double topRightX, double topRightY, double bottomRightX, double bottomRightY, double bottomLeftX, double bottomLeftY)
        {
            TopLeftX = topLeftX;
            TopLeftY = topLeftY;
            TopRightX = topRightX;
            TopRightY = topRightY;
            BottomRightX = bottomRightX;
            BottomRightY = bottomRightY;
            BottomLeftX = bottomLeftX;
            BottomLeftY = bottomLeftY;
        }

        public bool IsEmpty => TopLeftX == 0 && TopLeftY == 0 && TopRightX == 0 && TopRightY == 0 && BottomRightX == 0 && BottomRightY == 0 && BottomLeftX == 0 && BottomLeftY == 0;
    }

    /// <summary>Four border lines and rounded corners.</summary>
    public class Border : VisualPrimitive
    {
        private Line left, top, right, bottom;
        private CornerRadius cornerRadius;

        public Border() : this(0, System.Drawing.Color.Black, DashStyle.None) { }

        public Border(double width, Color color, DashStyle style)
        {
            SetAll(new Line(width, color, style));
        }

        public Border(Line left, Line top, Line right, Line bottom)
        {
            Left = left;
            Top = top;
            Right = right;
            Bottom = bottom;
        }

        private void SetAll(Line line)
        {
            Left = (Line)line.Clone();
            Top = (Line)line.Clone();
            Right = (Line)line.Clone();
            Bottom = (Line)line.Clone();
        }

        private void Attach(ref Line field, Line value)
        {
            if (field != null)
                field.PropertyChanged -= OnLineChanged;
            field = value ?? new Line();
            field.PropertyChanged += OnLineChanged;
        }

        private void OnLineChanged(object sender, PropertyChangedEventArgs e) => OnPropertyChanged(e.PropertyName);

        public Line Left { get => left; set { Attach(ref left, value); OnPropertyChanged(); } }
        public Line Top { get => top; set { Attach(ref top, value); OnPropertyChanged(); } }
        public Line Right { get => right; set { Attach(ref right, value); OnPropertyChanged(); } }
        public Line Bottom { get => bottom; set { Attach(ref bottom, value); OnPropertyChanged(); } }

        public CornerRadius CornerRadius { get => cornerRadius; set { cornerRadius = value; OnPropertyChanged(); } }

        /// <summary>The width of all four sides, or null when they differ. Setting it sets all four.</summary>
        public double? Width
        {
            get => Same(l => l.Width);
            set { if (value.HasValue) foreach (var l in Sides) l.Width = value.Value; }
        }

        public Color? Color
        {
            get { var c = Same(l => l.Color.ToArgb()); return c.HasValue ? left.Color : (Color?)null; }
            set { if (value.HasValue) foreach (var l in Sides) l.Color = value.Value; }
        }

        public DashStyle? Style
        {
            get => Same(l => l.Style);
            set { if (value.HasValue) foreach (var l in Sides) l.Style = value.Value; }
        }

        private IEnumerable<Line> Sides
        {
            get
            {
                yield return left;
                yield return top;
                yield return right;
                yield return bottom;
            }
        }

        private T? Same<T>(Func<Line, T> get) where T : struct
        {
            T v = get(left);
            foreach (var l in Sides)
                if (!EqualityComparer<T>.Default.Equals(get(l), v))
                    return null;
            return v;
        }

        public bool IsEmpty => left.ActualWidth == 0 && top.ActualWidth == 0 && right.ActualWidth == 0 && bottom.ActualWidth == 0;

        public bool ShouldSerialize() => !IsEmpty || !cornerRadius.IsEmpty;

        public void Reset()
        {
            SetAll(new Line());
            cornerRadius = new CornerRadius();
            OnPropertyChanged();
        }

        public void AssignFrom(Border source)
        {
            Left = (Line)source.left.Clone();
            Top = (Line)source.top.Clone();
            Right = (Line)source.right.Clone();
            Bottom = (Line)source.bottom.Clone();
            CornerRadius = source.cornerRadius;
        }

        public override object Clone()
        {
            var b = new Border((Line)left.Clone(), (Line)top.Clone(), (Line)right.Clone(), (Line)bottom.Clone());
            b.cornerRadius = cornerRadius;
            return b;
        }

        public override int GetHashCodeInt() => left.GetHashCodeInt() ^ (top.GetHashCodeInt() << 1) ^ (right.GetHashCodeInt() << 2) ^ (bottom.GetHashCodeInt() << 3);

        protected override bool ValueEquals(VisualPrimitive other)
        {
            var b = (Border)other;
            return Compare(left, b.left) && Compare(top, b.top) && Compare(right, b.right) && Compare(bottom, b.bottom) && cornerRadius.Equals(b.cornerRadius);
        }

        public override void Serialize(C1WriterBase writer)
        {
            writer.WriteObject("Left", left);
            writer.WriteObject("Top", top);
            writer.WriteObject("Right", right);
            writer.WriteObject("Bottom", bottom);
            if (!cornerRadius.IsEmpty)
                writer.WriteStruct("CornerRadius", cornerRadius);
        }

        public override void Deserialize(C1ReaderBase reader)
        {
            while (reader.ReadProp())
            {
                switch (reader.PropName)
                {
                    case "Left": left = (Line)reader.ReadObject(left, null); break;
                    case "Top": top = (Line)reader.ReadObject(top, null); break;
                    case "Right": right = (Line)reader.ReadObject(right, null); break;
                    case "Bottom": bottom = (Line)reader.ReadObject(bottom, null); break;
                    case "CornerRadius": reader.ReadStruct(ref cornerRadius); break;
                }
            }
            OnPropertyChanged();
        }
    }

    /// <summary>A fill.</summary>
    public abstract class C1Brush : VisualPrimitive
    {
        /// <summary>A GDI+ brush filling <paramref name="bounds"/> (in pixels).</summary>
        public abstract Brush CreateBrush(RectangleF bounds);

        public abstract bool IsVisible { get; }
    }

    public class C1SolidBrush : C1Brush
    {
        private Color color;

        public C1SolidBrush() : this(System.Drawing.Color.Transparent) { }

        public C1SolidBrush(Color color)
        {
            this.color = color;
        }

        public Color Color { get => color; set => SetColor(value); }

        public void SetColor(Color value)
        {
            color = value;
            OnPropertyChanged(nameof(Color));
        }

        public override bool IsVisible => color.A != 0;

        public override Brush CreateBrush(RectangleF bounds) => new SolidBrush(color);

        public override object Clone() => new C1SolidBrush(color);

        public override int GetHashCodeInt() => color.ToArgb();

        protected override bool ValueEquals(VisualPrimitive other) => ((C1SolidBrush)other).color.ToArgb() == color.ToArgb();

        public override void Serialize(C1WriterBase writer) => writer.WriteColor("Color", color);

        public override void Deserialize(C1ReaderBase reader)
        {
            while (reader.ReadProp())
                if (reader.PropName == "Color")
                    color = reader.ReadColor();
        }
    }

    /// <summary>A linear gradient; its points are fractions of the filled bounds.</summary>
    public class C1LinearBrush : C1Brush
    {
        private Color startColor = System.Drawing.Color.White, endColor = System.Drawing.Color.Black;
        private C1.Win.Interop.Point startPoint = new C1.Win.Interop.Point(0, 0), endPoint = new C1.Win.Interop.Point(1, 0);

        public Color StartColor { get => startColor; set { startColor = value; OnPropertyChanged(); } }
        public Color EndColor { get => endColor; set { endColor = value; OnPropertyChanged(); } }
        public C1.Win.Interop.Point StartPoint { get => startPoint; set { startPoint = value; OnPropertyChanged(); } }
        public C1.Win.Interop.Point EndPoint { get => endPoint; set { endPoint = value; OnPropertyChanged(); } }

        public override bool IsVisible => startColor.A != 0 || endColor.A != 0;

        public override Brush CreateBrush(RectangleF b)
        {
            var p1 = new PointF(b.X + (float)(startPoint.X * b.Width), b.Y + (float)(startPoint.Y * b.Height));
            var p2 = new PointF(b.X + (float)(endPoint.X * b.Width), b.Y + (float)(endPoint.Y * b.Height));
            if (p1 == p2)
                p2 = new PointF(p1.X + 1, p1.Y);
            return new LinearGradientBrush(p1, p2, startColor, endColor);
        }

        public override object Clone() => new C1LinearBrush { startColor = startColor, endColor = endColor, startPoint = startPoint, endPoint = endPoint };

        public override int GetHashCodeInt() => startColor.ToArgb() ^ (endColor.ToArgb() << 1) ^ startPoint.X.GetHashCode() ^ endPoint.Y.GetHashCode();

        protected override bool ValueEquals(VisualPrimitive other)
        {
            var o = (C1LinearBrush)other;
            return o.startColor.ToArgb() == startColor.ToArgb() && o.endColor.ToArgb() == endColor.ToArgb()
                && o.startPoint.X == startPoint.X && o.startPoint.Y == startPoint.Y && o.endPoint.X == endPoint.X && o.endPoint.Y == endPoint.Y;
        }

        public override void Serialize(C1WriterBase writer)
        {
            writer.WriteColor("StartColor", startColor);
            writer.WriteColor("EndColor", endColor);
            writer.WriteStruct("StartPoint", startPoint);
            writer.WriteStruct("EndPoint", endPoint);
        }

        public override void Deserialize(C1ReaderBase reader)
        {
            while (reader.ReadProp())
            {
                switch (reader.PropName)
                {
                    case "StartColor": startColor = reader.ReadColor(); break;
                    case "EndColor": endColor = reader.ReadColor(); break;
                    case "StartPoint": reader.ReadStruct(ref startPoint); break;
                    case "EndPoint": reader.ReadStruct(ref endPoint); break;
                }
            }
        }
    }

    /// <summary>How an image is placed in its box.</summary>
    public class ImageAlign : IImageAlign
    {
        public ImageAlign() : this(ImageAlignHorzEnum.Center, ImageAlignVertEnum.Center) { }

        public ImageAlign(ImageAlignHorzEnum horz, ImageAlignVertEnum vert)
        {
            AlignHorz = horz;
            AlignVert = vert;
            KeepAspectRatio = true;
        }

        public ImageAlignHorzEnum AlignHorz { get; set; }
        public ImageAlignVertEnum AlignVert { get; set; }
        public bool KeepAspectRatio { get; set; }
        public bool StretchHorz { get; set; }
        public bool StretchVert { get; set; }
        public bool TileHorz { get; set; }
        public bool TileVert { get; set; }
    }

    /// <summary>The child styles of a style (or the root styles of a document).</summary>
    public class StyleCollection : List<Style>
    {
    }

    /// <summary>
    /// A style: each property holds its own value once set, else the value of <see cref="Parents"/>, else a default.
    /// </summary>
    public class Style
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>();
        private StyleCollection owner;

        public StyleCollection Children { get; } = new StyleCollection();

        /// <summary>The collection holding this style; setting it moves the style there.</summary>
        public StyleCollection Owner
        {
            get => owner;
            set
            {
                owner?.Remove(this);
                owner = value;
                owner?.Add(this);
            }
        }

        /// <summary>The style this one takes unset values from.</summary>
        public Style Parents { get; set; }

        private T Get<T>(T defaultValue, [CallerMemberName] string name = null)
        {
            for (Style s = this; s != null; s = s.Parents)
                if (s.values.TryGetValue(name, out object v))
                    return (T)v;
            return defaultValue;
        }

        private void Set(object value, [CallerMemberName] string name = null) => values[name] = value;

        public Color BackColor { get => Get(System.Drawing.Color.Transparent); set => Set(value); }
        public Color ForeColor { get => Get(System.Drawing.Color.Black); set => Set(value); }
        public C1Brush Brush { get => Get<C1Brush>(null); set => Set(value); }
        public Border Borders { get => Get<Border>(null); set => Set(value); }
        public Thickness Padding { get => Get(new Thickness(0, 0, 0, 0)); set => Set(value); }
        public CultureInfo Culture { get => Get<CultureInfo>(null); set => Set(value); }
        public bool RightToLeft { get => Get(false); set => Set(value); }
        public string FontName { get => Get("Arial"); set => Set(value); }
        public float FontSize { get => Get(10f); set => Set(value); }
        public byte[] FontData { get => Get<byte[]>(null); set => Set(value); }
        public C1FontStyle FontStyle { get => Get(C1FontStyle.Normal); set => Set(value); }
        public C1FontWeight FontWeight { get => Get(C1FontWeight.Normal); set => Set(value); }
        public C1TextDecoration TextDecoration { get => Get(C1TextDecoration.None); set => Set(value); }
        public AlignHorzEnum TextAlignHorz { get => Get(AlignHorzEnum.Left); set => Set(value); }
        public AlignVertEnum TextAlignVert { get => Get(AlignVertEnum.Top); set => Set(value); }
        public float TextAngle { get => Get(0f); set => Set(value); }
        /// <summary>Line spacing in percent of the normal line height.</summary>
        public float LineSpacing { get => Get(100f); set => Set(value); }
        public bool WordWrap { get => Get(true); set => Set(value); }
        public WritingMode WritingMode { get => Get(WritingMode.Horizontal); set => Set(value); }
        public TextFitMode TextFitMode { get => Get(TextFitMode.None); set => Set(value); }
        public TextPositionEnum TextPosition { get => Get(TextPositionEnum.Normal); set => Set(value); }
        public ImageAlign ImageAlign { get => Get(new ImageAlign()); set => Set(value); }
        public Image BackgroundImage { get => Get<Image>(null); set => Set(value); }
        public ImageAlign BackgroundImageAlign { get => Get(new ImageAlign()); set => Set(value); }
        public Line ShapeLine { get => Get(new Line(1, System.Drawing.Color.Black, DashStyle.Solid)); set => Set(value); }
        public Color ShapeFillColor { get => Get(System.Drawing.Color.Transparent); set => Set(value); }
        public C1Brush ShapeFillBrush { get => Get<C1Brush>(null); set => Set(value); }
        public string BackgroundImageName { get => Get<string>(null); set => Set(value); }
        public Unit TextIndent { get => Get<Unit>(null); set => Set(value); }
        /// <summary>Space around the object (outside its borders).</summary>
        public Thickness Spacing { get => Get(new Thickness(0, 0, 0, 0)); set => Set(value); }
        /// <summary>Rotation of the object in degrees.</summary>
        public float Rotation { get => Get(0f); set => Set(value); }
        public C1HyperlinkAttrs HyperlinkAttrs { get => Get<C1HyperlinkAttrs>(null); set => Set(value); }
        public C1HyperlinkAttrs ActiveHyperlinkAttrs { get => Get<C1HyperlinkAttrs>(null); set => Set(value); }
        public C1HyperlinkAttrs HoverHyperlinkAttrs { get => Get<C1HyperlinkAttrs>(null); set => Set(value); }
        public C1HyperlinkAttrs VisitedHyperlinkAttrs { get => Get<C1HyperlinkAttrs>(null); set => Set(value); }

        /// <summary>The border in effect: the set one or an empty border.</summary>
        public Border GetBorder() => Borders ?? new Border();

        /// <summary>The background in effect: the brush, or a solid brush of the back colour.</summary>
        public C1Brush GetBackground() => Brush ?? new C1SolidBrush(BackColor);

        /// <summary>A GDI+ font for this style at <paramref name="scale"/> times its size.</summary>
        public Font CreateFont(double scale = 1.0)
        {
            var fs = System.Drawing.FontStyle.Regular;
            if (FontWeight == C1FontWeight.Bold)
                fs |= System.Drawing.FontStyle.Bold;
            if (FontStyle != C1FontStyle.Normal)
                fs |= System.Drawing.FontStyle.Italic;
            if ((TextDecoration & C1TextDecoration.Underline) != 0)
                fs |= System.Drawing.FontStyle.Underline;
            if ((TextDecoration & C1TextDecoration.LineThrough) != 0)
                fs |= System.Drawing.FontStyle.Strikeout;
            float size = (float)Math.Max(0.5, FontSize * scale);
            try
            {
                return new Font(FontName ?? "Arial", size, fs, GraphicsUnit.Point);
            }
            catch (ArgumentException)
            {
                return new Font(FontFamily.GenericSansSerif, size, fs, GraphicsUnit.Point);
            }
        }
    }
}
