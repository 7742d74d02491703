// Stand-in for the document engine's shape descriptors (C1.Win.Document): what a RenderShape draws in its box.
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using C1.Win.Document.Serialization;

namespace C1.Win.Document
{
    public abstract class ShapeBase : INotifyPropertyChanged, IC1Serializable
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        public abstract ShapeType ShapeType { get; }

        public static ShapeBase CreateShape(ShapeType type)
        {
            switch (type)
            {
                case ShapeType.Ellipse: return new EllipseShape();
                case ShapeType.Line: return new LineShape();
                case ShapeType.Arc: return new ArcShape();
                case ShapeType.Pie: return new PieShape();
                case ShapeType.Polygon: return new PolygonShape();
                case ShapeType.IsoscelesTriangle: return new IsoscelesTriangleShape();
                case ShapeType.RightTriangle: return new RightTriangleShape();
                default: return new RectangleShape();
            }
        }

        public ShapeBase Clone()
        {
            ShapeBase s = CreateShape(ShapeType);
            s.AssignFrom(this);
            return s;
        }

        public virtual void AssignFrom(ShapeBase source)
        {
        }

        /// <summary>The outline of the shape in <paramref name="box"/>; null for shapes drawn as lines only.</summary>
        public abstract GraphicsPath GetPath(RectangleF box);

        public virtual void Serialize(C1WriterBase writer)
        {
        }

        public virtual void Deserialize(C1ReaderBase reader)
        {
            while (reader.ReadProp())
                ReadProp(reader);
        }

        public virtual void ReadProp(C1ReaderBase reader)
        {
        }
    }

    public class RectangleShape : ShapeBase
    {
        public override ShapeType ShapeType => ShapeType.Rectangle;

        public override GraphicsPath GetPath(RectangleF box)
        {
            var p = new GraphicsPath();
            p.AddRectangle(box);
            return p;
        }
    }

    public class EllipseShape : ShapeBase
    {
        public override ShapeType ShapeType => ShapeType.Ellipse;

        public override GraphicsPath GetPath(RectangleF box)
        {
            var p = new GraphicsPath();
            p.AddEllipse(box);
            return p;
        }
    }

    /// <summary>A line across the box: horizontal (no slant) or along a diagonal.</summary>
    public class LineShape : ShapeBase
    {
        private LineSlantEnum lineSlant;

        public override ShapeType ShapeType => ShapeType.Line;

        public LineSlantEnum LineSlant { get => lineSlant; set { lineSlant = value; OnPropertyChanged(); } }

        public override GraphicsPath GetPath(RectangleF b)
        {
            var p = new GraphicsPath();
            switch (lineSlant)
            {
                case LineSlantEnum.Up: p.AddLine(b.Left, b.Bottom, b.Right, b.Top); break;
                case LineSlantEnum.Down: p.AddLine(b.Left, b.Top, b.Right, b.Bottom); break;
                default: p.AddLine(b.Left, b.Top + b.Height / 2, b.Right, b.Top + b.Height / 2); break;
            }
            return p;
        }

        public override void AssignFrom(ShapeBase source)
        {
            if (source is LineShape l)
                lineSlant = l.lineSlant;
        }

        public override void Serialize(C1WriterBase writer) => writer.WriteEnum("LineSlant", lineSlant, LineSlantEnum.None);

        public override void ReadProp(C1ReaderBase reader)
        {
            if (reader.PropName == "LineSlant")
                lineSlant = reader.ReadEnum<LineSlantEnum>();
        }
    }

    /// <summary>An arc of the ellipse inscribed in the box; angles in degrees, clockwise from the x axis.</summary>
    public class ArcShape : ShapeBase
    {
        private float startAngle, sweepAngle = 90;
        private bool closed;

        public override ShapeType ShapeType => ShapeType.Arc;

        public float StartAngle { get => startAngle; set { startAngle = value; OnPropertyChanged(); } }
        public float SweepAngle { get => sweepAngle; set { sweepAngle = value; OnPropertyChanged(); } }
        public bool Closed { get => closed; set { closed = value; OnPropertyChanged(); } }

        public override GraphicsPath GetPath(RectangleF box)
        {
            var p = new GraphicsPath();
            p.AddArc(box, startAngle, sweepAngle);
            if (closed)
                p.CloseFigure();
            return p;
        }

        public override void AssignFrom(ShapeBase source)
        {
            if (source is ArcShape a)
            {
                startAngle = a.startAngle;
                sweepAngle = a.sweepAngle;
                closed = a.closed;
            }
        }

        public override void Serialize(C1WriterBase writer)
        {
            writer.WriteFloat("StartAngle", startAngle, 0f);
            writer.WriteFloat("SweepAngle", sweepAngle, 90f);
            writer.WriteBool("Closed", closed, false);
        }

        public override void ReadProp(C1ReaderBase reader)
        {
            switch (reader.PropName)
            {
                case "StartAngle": startAngle = reader.ReadFloat(); break;
                case "SweepAngle": sweepAngle = reader.ReadFloat(); break;
                case "Closed": closed = reader.ReadBool(); break;
            }
        }
    }

    public class PieShape : ArcShape
    {
        public override ShapeType ShapeType => ShapeType.Pie;

        public override GraphicsPath GetPath(RectangleF box)
        {
            var p = new GraphicsPath();
            p.AddPie(box.X, box.Y, box.Width, box.Height, StartAngle, SweepAngle);
            return p;
        }
    }

    /// <summary>A polygon whose points are fractions of the box.</summary>
    public class PolygonShape : ShapeBase
    {
        public override ShapeType ShapeType => ShapeType.Polygon;

        public PointF[] Points { get; set; } = { new PointF(0.5f, 0), new PointF(1, 1), new PointF(0, 1) };
        public float Angle { get; set; }
        public EditModeEnum EditMode => EditModeEnum.None;
        /// <summary>The size the points are given in: the unit square, as they are fractions of the box.</summary>
        public C1.Win.Interop.Size BaseSize => new C1.Win.Interop.Size(1, 1);

        /// <summary>The points in <see cref="BaseSize"/> units for a box (fractions do not depend on it).</summary>
        public C1.Win.Interop.Point[] GetUpdatedPoints(C1.Win.Interop.Rect box)
        {
            var result = new C1.Win.Interop.Point[Points.Length];
            for (int i = 0; i < result.Length; i++)
                result[i] = new C1.Win.Interop.Point(Points[i].X, Points[i].Y);
            return result;
        }

        public override GraphicsPath GetPath(RectangleF b)
        {
            var pts = new PointF[Points.Length];
            for (int i = 0; i < pts.Length; i++)
                pts[i] = new PointF(b.X + Points[i].X * b.Width, b.Y + Points[i].Y * b.Height);
            var p = new GraphicsPath();
            if (pts.Length > 1)
                p.AddPolygon(pts);
            return p;
        }

        public override void AssignFrom(ShapeBase source)
        {
            if (source is PolygonShape s)
                Points = (PointF[])s.Points.Clone();
        }
    }

    public abstract class TriangleShapeBase : PolygonShape
    {
        public bool FlipHorizontal { get; set; }
        public bool FlipVertical { get; set; }
    }

    public class IsoscelesTriangleShape : TriangleShapeBase
    {
        public override ShapeType ShapeType => ShapeType.IsoscelesTriangle;
    }

    public class RightTriangleShape : TriangleShapeBase
    {
        public RightTriangleShape()
        {
            Points = new[] { new PointF(0, 0), new PointF(1, 1), new PointF(0, 1) };
        }

        public override ShapeType ShapeType => ShapeType.RightTriangle;
    }
}
