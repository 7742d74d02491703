/*
 * Wraps one drawing element as a node of the RTF document tree, so that a shape can be read from
 * and written to an RTF shape group. The wrapped element holds geometry, line, fill and text,
 * while this wrapper keeps the flags the element has no place for and converts between the
 * element's integer units and float values twenty times smaller. On reading, ReadRtf gathers the
 * group's properties into a PropertyBag and assigns it to Properties, whose setter spreads each
 * key over the members. On writing, the Properties getter rebuilds a bag from the same members and
 * WriteRtf emits it. Changing ShapeType replaces the element with a new one of the matching class
 * and carries the common values across.
 */
using C1.C1Word.Canvas;
using C1.C1Word.Objects;
using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Xml;
using C1.C1Word.Shared;

/// <summary>
/// Most shape state lives in the wrapped element, and the fields below hold only what round-trips
/// through the property bag without a slot on that element. Nearly every member reads the element
/// without a null check, so it must exist before they are used.
/// </summary>
internal class WordShape : RtfNode, Canvas2{
    /// <summary>
    /// Replaced whole by the ShapeType setter, so any reference held elsewhere to the old element
    /// stops reflecting this shape after a kind change.
    /// </summary>
    private Element2 element;
    /// <summary>
    /// Cached picture, built lazily by the Picture getter from an ImageElement and overwritten when
    /// a pib entry is read.
    /// </summary>
    private Picture2 picture;
    /// <summary>
    /// Taken from the shared DrawingNode counter in Initialize, replaced by shplid in ReadRtf, and
    /// written back as shplid by WriteRtf.
    /// </summary>
    private int shapeId;
    /// <summary>
    /// Flip flags live only here and go out as fRelFlipH and fRelFlipV on every write.
    /// </summary>
    private bool flipH;
    private bool flipV;
    private int shapePath;
    /// <summary>
    /// fillOk, lineOk, shadowOk, threeDOk and noFillHitTest start false and are written only when
    /// true; arrowheadsOk and preferRelativeResize start true and are written only when false.
    /// </summary>
    private bool fillOk;
    private bool filled;
    private bool arrowheadsOk;
    private bool layoutInCell;
    private bool lineEndArrowhead;
    private bool recolorFillAsPicture;
    private bool useShapeAnchor;
    private bool hasLine;
    private bool lineOk;
    private bool lockText;
    private bool shadowOk;
    private bool threeDOk;
    private bool noFillHitTest;
    private bool preferRelativeResize;
    /// <summary>
    /// Set to 65535 by Initialize; Properties writes lTxid and the text block only for larger
    /// values or for text boxes.
    /// </summary>
    private int textId;
    private bool fitShapeToText;
    /// <summary>
    /// The geometry extents and the adjust value are written only when they pass the checks in the
    /// Properties getter: positive for geoRight and geoBottom, and not 200 for a round rectangle's
    /// adjustValue.
    /// </summary>
    private float geoRight;
    private float geoBottom;
    private float adjustValue;
    /// <summary>
    /// Fallback store for path points, used whenever the element is not a TableShape or holds no
    /// Content of its own.
    /// </summary>
    private int[,] vertices;
    private int[] segmentInfo;
    /// <summary>
    /// Link set directly on the shape; it takes precedence over the element's Text in the Hyperlink
    /// getter.
    /// </summary>
    private string hyperlink;

    /// <summary>
    /// Starts as a not-primitive shape, which the ShapeType switch maps to a new TableShape.
    /// </summary>
    internal WordShape(RtfNode parent) : this(parent, ShapeKind.NotPrimitive)
    {
    }

    /// <summary>
    /// The element is stored before Initialize runs because Initialize sets Reversed, which writes
    /// to the element when it is an RtfShape. Owner is then pointed back at this wrapper. A null
    /// element throws here at once instead of failing later in the many members that read it.
    /// </summary>
    internal WordShape(RtfNode parent, Element2 shape) : base(parent)
    {
        if (shape == null)
        {
            throw new ArgumentNullException("shape");
        }

        this.element = shape;
        this.Initialize();
        this.element.Owner = this;
    }

    /// <summary>
    /// Initialize runs while element is still null, so its Reversed step is skipped, and the
    /// ShapeType setter then builds the element with no previous one to copy from.
    /// </summary>
    internal WordShape(RtfNode parent, ShapeKind kind) : base(parent)
    {
        this.Initialize();
        this.ShapeType = kind;
    }

    /// <summary>
    /// The double assignment leaves DrawingNode._id one higher, not two, and the shape takes that
    /// new value as its id, so consecutive shapes get consecutive ids. The remaining lines restore
    /// the defaults that the Properties getter leaves out of its output: layout in cell, arrowheads
    /// allowed, line on, relative resize preferred, and text id 65535.
    /// </summary>
    private void Initialize()
    {
        this.shapeId = DrawingNode._id = ++DrawingNode._id;
        this.layoutInCell = true;
        this.arrowheadsOk = true;
        this.hasLine = true;
        this.preferRelativeResize = true;
        this.textId = 65535;
        this.Reversed = false;
    }

    /// <summary>
    /// The getter reads the element's kind, so it fails when no element is set. Assigning the
    /// current kind does nothing; any other kind builds a fresh element of the class chosen by the
    /// switch, copies the shared values from the old element and swaps it in.
    /// </summary>
    internal ShapeKind ShapeType
    {
        get
        {
            return this.element.Kind;
        }
        set
        {
            if (this.element != null && this.element.Kind == value)
            {
                return;
            }

            Element2 created = null;
            switch (value)
            {
                case ShapeKind.NotPrimitive:
                default: // a shape type with no element class of its own, e.g. 119, is not primitive
                    created = new TableShape();
                    break;
                case ShapeKind.Rectangle:
                    created = new SegmentAnnotation42();
                    break;
                case ShapeKind.RoundRectangle:
                    created = new SegmentAnnotation43();
                    break;
                case ShapeKind.Ellipse:
                    created = new SegmentAnnotation44();
                    break;
                case ShapeKind.e:
                    created = new SegmentAnnotation45();
                    break;
                case ShapeKind.IsoscelesTriangle:
                    created = new SegmentAnnotation46();
                    break;
                case ShapeKind.RightTriangle:
                    created = new SegmentAnnotation47();
                    break;
                case ShapeKind.h:
                    created = new SegmentAnnotation48();
                    break;
                case ShapeKind.i:
                    created = new SegmentAnnotation49();
                    break;
                case ShapeKind.Kind01:
                    created = new PointPairShape01();
                    break;
                case ShapeKind.Kind02:
                    created = new PointPairShape02();
                    break;
                case ShapeKind.Kind03:
                    created = new PointPairShape03();
                    break;
                case ShapeKind.Kind04:
                    created = new PointPairShape04();
                    break;
                case ShapeKind.Kind05:
                    created = new PointPairShape05();
                    break;
                case ShapeKind.Kind06:
                    created = new PointPairShape06();
                    break;
                case ShapeKind.Kind07:
                    created = new PointPairShape07();
                    break;
                case ShapeKind.Kind08:
                    created = new PointPairShape08();
                    break;
                case ShapeKind.Kind09:
                    created = new PointPairShape09();
                    break;
                case ShapeKind.Kind10:
                    created = new PointPairShape10();
                    break;
                case ShapeKind.Arc:
                    created = new PointPairShape11();
                    break;
                case ShapeKind.Line:
                    created = new PointPairShape12();
                    break;
                case ShapeKind.Kind13:
                    created = new PointPairShape13();
                    break;
                case ShapeKind.Kind14:
                    created = new PointPairShape14();
                    break;
                case ShapeKind.Kind15:
                    created = new PointPairShape15();
                    break;
                case ShapeKind.y:
                    created = new TextVariantOne();
                    break;
                case ShapeKind.z:
                    created = new TextVariantTwo();
                    break;
                case ShapeKind.aa:
                    created = new TextVariantThree();
                    break;
                case ShapeKind.ab:
                    created = new TextVariantFour();
                    break;
                case ShapeKind.ac:
                    created = new TextVariantFive();
                    break;
                case ShapeKind.ad:
                    created = new TextVariantSix();
                    break;
                case ShapeKind.ae:
                    created = new TextVariantSeven();
                    break;
                case ShapeKind.af:
                    created = new TextVariantEight();
                    break;
                case ShapeKind.ag:
                    created = new SegmentAnnotation04();
                    break;
                case ShapeKind.ah:
                    created = new SegmentAnnotation05();
                    break;
                case ShapeKind.ai:
                    created = new SegmentAnnotation06();
                    break;
                case ShapeKind.aj:
                    created = new SegmentAnnotation07();
                    break;
                case ShapeKind.ak:
                    created = new SegmentAnnotation08();
                    break;
                case ShapeKind.al:
                    created = new SegmentAnnotation09();
                    break;
                case ShapeKind.am:
                    created = new SegmentAnnotation10();
                    break;
                case ShapeKind.an:
                    created = new SegmentAnnotation11();
                    break;
                case ShapeKind.ao:
                    created = new SegmentAnnotation12();
                    break;
                case ShapeKind.ap:
                    created = new CurveShape();
                    break;
                case ShapeKind.aq:
                    created = new FreehandShape();
                    break;
                case ShapeKind.ar:
                    created = new TextBoxShape();
                    break;
                case ShapeKind.@as:
                    created = new ImageShape();
                    break;
                case ShapeKind.at:
                    created = new GroupShape();
                    break;
                case ShapeKind.au:
                    created = new ConnectorShape();
                    break;
                case ShapeKind.av:
                    created = new PictureShape2();
                    break;
                case ShapeKind.aw:
                    created = new ArrowShape();
                    break;
                case ShapeKind.ax:
                    created = new CalloutShape();
                    break;
                case ShapeKind.ay:
                    created = new StarShape();
                    break;
                case ShapeKind.az:
                    created = new BezierShape();
                    break;
                case ShapeKind.ba:
                    created = new TriangleShape();
                    break;
                case ShapeKind.bb:
                    created = new PointPairAlpha();
                    break;
                case ShapeKind.bc:
                    created = new PointPairBeta();
                    break;
                case ShapeKind.Kind16:
                    created = new PointPairShape16();
                    break;
                case ShapeKind.Kind17:
                    created = new PointPairShape17();
                    break;
                case ShapeKind.Kind18:
                    created = new PointPairShape18();
                    break;
                case ShapeKind.Kind19:
                    created = new PointPairShape19();
                    break;
                case ShapeKind.Kind20:
                    created = new PointPairShape20();
                    break;
                case ShapeKind.Kind21:
                    created = new PointPairShape21();
                    break;
                case ShapeKind.bj:
                    created = new DiamondShape();
                    break;
                case ShapeKind.bk:
                    created = new HexagonShape();
                    break;
                case ShapeKind.bl:
                    created = new CylinderShape();
                    break;
                case ShapeKind.Kind22:
                    created = new PointPairShape22();
                    break;
                case ShapeKind.Kind23:
                    created = new PointPairShape23();
                    break;
                case ShapeKind.bo:
                    created = new TwoPointShape13();
                    break;
                case ShapeKind.bp:
                    created = new TwoPointShape14();
                    break;
                case ShapeKind.bq:
                    created = new TwoPointShape15();
                    break;
                case ShapeKind.br:
                    created = new TwoPointShape16();
                    break;
                case ShapeKind.bs:
                    created = new TwoPointShape17();
                    break;
                case ShapeKind.Kind24:
                    created = new PointPairShape24();
                    break;
                case ShapeKind.Kind25:
                    created = new PointPairShape25();
                    break;
                case ShapeKind.Kind26:
                    created = new PointPairShape26();
                    break;
                case ShapeKind.Kind27:
                    created = new PointPairShape27();
                    break;
                case ShapeKind.PictureFrame:
                    created = new ImageElement();
                    break;
                case ShapeKind.by:
                    created = new TwoPointShape18();
                    break;
                case ShapeKind.bz:
                    created = new CloudShape();
                    break;
                case ShapeKind.ca:
                    created = new BannerShape();
                    break;
                case ShapeKind.cb:
                    created = new RibbonShape();
                    break;
                case ShapeKind.cc:
                    created = new ChevronShape();
                    break;
                case ShapeKind.cd:
                    created = new ArcRingShape();
                    break;
                case ShapeKind.ce:
                    created = new WedgeShape();
                    break;
                case ShapeKind.cf:
                    created = new NoteShape();
                    break;
                case ShapeKind.Kind28:
                    created = new PointPairShape28();
                    break;
                case ShapeKind.Kind29:
                    created = new PointPairShape29();
                    break;
                case ShapeKind.Kind30:
                    created = new PointPairShape30();
                    break;
                case ShapeKind.Kind31:
                    created = new PointPairShape31();
                    break;
                case ShapeKind.Kind32:
                    created = new PointPairShape32();
                    break;
                case ShapeKind.cl:
                    created = new TwoPointShape19();
                    break;
                case ShapeKind.cm:
                    created = new TwoPointShape20();
                    break;
                case ShapeKind.cn:
                    created = new TwoPointShape21();
                    break;
                case ShapeKind.Kind33:
                    created = new PointPairShape33();
                    break;
                case ShapeKind.cp:
                    created = new TwoPointShape22();
                    break;
                case ShapeKind.cq:
                    created = new TwoPointShape23();
                    break;
                case ShapeKind.Kind34:
                    created = new PointPairShape34();
                    break;
                case ShapeKind.Kind35:
                    created = new PointPairShape35();
                    break;
                case ShapeKind.Kind36:
                    created = new PointPairShape36();
                    break;
                case ShapeKind.Kind37:
                    created = new PointPairShape37();
                    break;
                case ShapeKind.cv:
                    created = new TwoPointShape24();
                    break;
                case ShapeKind.cw:
                    created = new TwoPointShape25();
                    break;
                case ShapeKind.cx:
                    created = new TwoPointShape26();
                    break;
                case ShapeKind.cy:
                    created = new LineShape2();
                    break;
                case ShapeKind.cz:
                    created = new RectangleShape2();
                    break;
                case ShapeKind.da:
                    created = new EllipseShape2();
                    break;
                case ShapeKind.db:
                    created = new ArcShape2();
                    break;
                case ShapeKind.dc:
                    created = new SymbolShape();
                    break;
                case ShapeKind.dd:
                    created = new PointPairGamma();
                    break;
                case ShapeKind.de:
                    created = new PointPairDelta();
                    break;
                case ShapeKind.df:
                    created = new SegmentAnnotation15();
                    break;
                case ShapeKind.dg:
                    created = new SegmentAnnotation16();
                    break;
                case ShapeKind.dh:
                    created = new SegmentAnnotation17();
                    break;
                case ShapeKind.di:
                    created = new SegmentAnnotation18();
                    break;
                case ShapeKind.dj:
                    created = new SegmentAnnotation19();
                    break;
                case ShapeKind.dk:
                    created = new SegmentAnnotation20();
                    break;
                case ShapeKind.dl:
                    created = new SegmentAnnotation21();
                    break;
                case ShapeKind.dm:
                    created = new SegmentAnnotation22();
                    break;
                case ShapeKind.dn:
                    created = new SegmentAnnotation23();
                    break;
                case ShapeKind.dp:
                    created = new SegmentAnnotation24();
                    break;
                case ShapeKind.dr:
                    created = new SegmentAnnotation13();
                    break;
                case ShapeKind.ds:
                    created = new SegmentAnnotation26();
                    break;
                case ShapeKind.dt:
                    created = new SegmentAnnotation27();
                    break;
                case ShapeKind.du:
                    created = new SegmentAnnotation28();
                    break;
                case ShapeKind.dv:
                    created = new SegmentAnnotation29();
                    break;
                case ShapeKind.dw:
                    created = new SegmentAnnotation30();
                    break;
                case ShapeKind.dx:
                    created = new SegmentAnnotation31();
                    break;
                case ShapeKind.dy:
                    created = new SegmentAnnotation32();
                    break;
                case ShapeKind.dz:
                    created = new SegmentAnnotation33();
                    break;
                case ShapeKind.ea:
                    created = new SegmentAnnotation34();
                    break;
                case ShapeKind.eb:
                    created = new SegmentAnnotation35();
                    break;
                case ShapeKind.ec:
                    created = new SegmentAnnotation36();
                    break;
                case ShapeKind.ed:
                    created = new SegmentAnnotation37();
                    break;
                case ShapeKind.ee:
                    created = new SegmentAnnotation38();
                    break;
                case ShapeKind.ef:
                    created = new SegmentAnnotation39();
                    break;
                case ShapeKind.eg:
                    created = new SegmentAnnotation40();
                    break;
                case ShapeKind.eh:
                    created = new TextVariantNine();
                    break;
                case ShapeKind.ei:
                    created = new TextVariantTen();
                    break;
                case ShapeKind.ej:
                    created = new TextVariantEleven();
                    break;
                case ShapeKind.ek:
                    created = new TextVariantTwelve();
                    break;
                case ShapeKind.el:
                    created = new TextVariantThirteen();
                    break;
                case ShapeKind.em:
                    created = new TextVariantFourteen();
                    break;
                case ShapeKind.en:
                    created = new TextVariantFifteen();
                    break;
                case ShapeKind.eo:
                    created = new TextVariantSixteen();
                    break;
                case ShapeKind.ep:
                    created = new TextVariantSeventeen();
                    break;
                case ShapeKind.eq:
                    created = new TextVariantEighteen();
                    break;
                case ShapeKind.er:
                    created = new TextVariantNineteen();
                    break;
                case ShapeKind.es:
                    created = new TextVariantTwenty();
                    break;
                case ShapeKind.et:
                    created = new TextVariantTwentyOne();
                    break;
                case ShapeKind.eu:
                    created = new TextVariantTwentyTwo();
                    break;
                case ShapeKind.ev:
                    created = new TextVariantTwentyThree();
                    break;
                case ShapeKind.ew:
                    created = new TextVariantTwentyFour();
                    break;
                case ShapeKind.ex:
                    created = new TextVariantTwentyFive();
                    break;
                case ShapeKind.ey:
                    created = new TextVariantTwentySix();
                    break;
                case ShapeKind.ez:
                    created = new TextVariantTwentySeven();
                    break;
                case ShapeKind.fa:
                    created = new TextVariantTwentyEight();
                    break;
                case ShapeKind.fb:
                    created = new TextVariantTwentyNine();
                    break;
                case ShapeKind.fc:
                    created = new TextVariantThirty();
                    break;
                case ShapeKind.fd:
                    created = new TextVariantThirtyOne();
                    break;
                case ShapeKind.fe:
                    created = new TextVariantThirtyTwo();
                    break;
                case ShapeKind.ff:
                    created = new lo();
                    break;
                case ShapeKind.fg:
                    created = new lp();
                    break;
                case ShapeKind.fh:
                    created = new lq();
                    break;
                case ShapeKind.fi:
                    created = new lr();
                    break;
                case ShapeKind.fj:
                    created = new ls();
                    break;
                case ShapeKind.fk:
                    created = new lt();
                    break;
                case ShapeKind.fl:
                    created = new lu();
                    break;
                case ShapeKind.fm:
                    created = new lv();
                    break;
                case ShapeKind.fn:
                    created = new lw();
                    break;
                case ShapeKind.fo:
                    created = new lx();
                    break;
                case ShapeKind.fp:
                    created = new ly();
                    break;
                case ShapeKind.fq:
                    created = new lz();
                    break;
                case ShapeKind.fr:
                    created = new ma();
                    break;
                case ShapeKind.fs:
                    created = new mb();
                    break;
                case ShapeKind.ft:
                    created = new mc();
                    break;
                case ShapeKind.fu:
                    created = new md();
                    break;
                case ShapeKind.fv:
                    created = new SegmentAnnotation41();
                    break;
                case ShapeKind.fw:
                    created = new SegmentAnnotation14();
                    break;
                case ShapeKind.fx:
                    created = new LabelShape();
                    break;
                case ShapeKind.fy:
                    created = new SegmentAnnotation01();
                    break;
                case ShapeKind.fz:
                    created = new SegmentAnnotation02();
                    break;
                case ShapeKind.ga:
                    created = new SegmentAnnotation03();
                    break;
                case ShapeKind.gb:
                    created = new PolygonShape2();
                    break;
                case ShapeKind.Kind38:
                    created = new PointPairShape38();
                    break;
                case ShapeKind.Kind39:
                    created = new PointPairShape39();
                    break;
                case ShapeKind.Kind40:
                    created = new PointPairShape40();
                    break;
                case ShapeKind.Kind41:
                    created = new PointPairShape41();
                    break;
                case ShapeKind.Kind42:
                    created = new PointPairShape42();
                    break;
                case ShapeKind.Kind43:
                    created = new PointPairShape43();
                    break;
                case ShapeKind.gi:
                    created = new TwoPointShape01();
                    break;
                case ShapeKind.gj:
                    created = new TwoPointShape02();
                    break;
                case ShapeKind.gk:
                    created = new TwoPointShape03();
                    break;
                case ShapeKind.gl:
                    created = new TwoPointShape04();
                    break;
                case ShapeKind.gm:
                    created = new TwoPointShape05();
                    break;
                case ShapeKind.gn:
                    created = new TwoPointShape06();
                    break;
                case ShapeKind.go:
                    created = new TwoPointShape07();
                    break;
                case ShapeKind.gp:
                    created = new TwoPointShape08();
                    break;
                case ShapeKind.gq:
                    created = new TwoPointShape09();
                    break;
                case ShapeKind.gr:
                    created = new TwoPointShape10();
                    break;
                case ShapeKind.gs:
                    created = new TwoPointShape11();
                    break;
                case ShapeKind.gt:
                    created = new TwoPointShape12();
                    break;
                case ShapeKind.gu:
                    // This kind throws before anything is replaced, so the old element and all its
                    // values stay in place.
                    throw new NotSupportedException();
                // Text boxes get a TextElement, the only class for which TextFlow and the four
                // text margins are stored instead of falling back to their defaults.
                case ShapeKind.TextBox:
                    created = new TextElement();
                    break;
            }

            // Only when an element is being replaced: bounds, text, line values, pattern, flags,
            // Thickness (which Rotation uses), Tag and Locked (which Hidden uses) move across, so
            // a kind change read from a bag keeps the geometry already set. Glow and shadow are
            // cloned with the new element as their target rather than shared with the old one.
            if (this.element != null)
            {
                created.Bounds = this.element.Bounds;
                created.Gradient = this.element.Gradient;
                created.Text = this.element.Text;
                created.LineColor = this.element.LineColor;
                created.Pattern = this.element.Pattern;
                created.LineWidth = (this.element).LineWidth;
                created.Flags = (this.element).Flags;
                created.Thickness = (this.element).Thickness;
                created.Tag = (this.element).Tag;
                created.Locked = (this.element).Locked;

                if ((this.element).HasGlow)
                {
                    created.Glow = (this.element).Glow.CloneFor(created);
                }

                if ((this.element).HasShadow)
                {
                    created.Shadow = (this.element).Shadow.CloneFor(created);
                }

                // Fill, visibility, Reversed and paragraph content move only between two RtfShape
                // elements; a change to or from another class drops them, so FillColor, FillImage
                // and TextContent then start from the new element's own state.
                if (created is RtfShape && this.element is RtfShape)
                {
                    if (((RtfShape)this.element).HasFill)
                    {
                        ((RtfShape)created).Fill2 = ((RtfShape)this.element).Fill2.CloneFor(created);
                    }

                    ((RtfShape)created).Hidden = ((RtfShape)this.element).Hidden;
                    ((RtfShape)created).Disabled = ((RtfShape)this.element).Disabled;
                    ((RtfShape)created).Reversed = ((RtfShape)this.element).Reversed;
                    ((RtfShape)created).Content = ((RtfShape)this.element).Content;
                }

                // In the same way, the TableShape path data (HasFill and Content, which
                // SegmentInfo and Vertices expose) moves only between two TableShape elements.
                if (created is TableShape && this.element is TableShape)
                {
                    ((TableShape)created).HasFill = ((TableShape)this.element).HasFill;
                    ((TableShape)created).Content = ((TableShape)this.element).Content;
                }
            }

            // Owner is set before the swap, so the new element already points at this wrapper by
            // the time element starts returning it.
            created.Owner = this;
            this.element = created;
        }
    }

    public Element2 Element
    {
        get { return this.element; }
    }

    /// <summary>
    /// Only a shape held directly by a ShapeCollection has an owning drawing: the collection's
    /// parent, or null when that parent is not a DrawingNode.
    /// </summary>
    public DrawingNode OwnerDrawing
    {
        get
        {
            if (!(this.Parent is ShapeCollection))
            {
                return null;
            }

            return ((ShapeCollection)this.Parent).Parent as DrawingNode;
        }
    }

    internal int Index
    {
        get
        {
            return this.element.Index;
        }
        set
        {
            this.element.Index = value;
        }
    }

    /// <summary>
    /// Every read re-parents the element's ParagraphCollection to this wrapper, so the paragraphs'
    /// parent is the wrapper rather than whatever was set before. Elements that are not RtfShape
    /// have no text and yield null, which ReadRtf and WriteRtf treat as nothing to read or write.
    /// </summary>
    internal C1.C1Word.Objects.IRtfContent TextContent
    {
        get
        {
            if (this.element is RtfShape)
            {
                ParagraphCollection paragraphs = ((RtfShape)this.element).Content;
                ((RtfNode)paragraphs).Parent = this;
                return paragraphs;
            }

            return null;
        }
    }

    /// <summary>
    /// The element stores integers twenty times the float values exposed here. Setting Left rounds
    /// and keeps the width, so the right edge moves with it: Left = 12.53 stores round(250.6) =
    /// 251, which reads back as 12.55.
    /// </summary>
    internal float Left
    {
        get { return this.element.Left / 20f; }
        set { this.element.Bounds = new Rectangle((int)Math.Round(value * 20f), this.element.Top, this.element.Width, this.element.Height); }
    }

    internal float Top
    {
        get { return this.element.Top / 20f; }
        set { this.element.Bounds = new Rectangle(this.element.Left, (int)Math.Round(value * 20f), this.element.Width, this.element.Height); }
    }

    /// <summary>
    /// Setting Right keeps the left edge and derives the width instead: with the left stored as
    /// 200, Right = 15 stores a width of 300 - 200 = 100. A right edge left of the left edge
    /// produces a negative width.
    /// </summary>
    internal float Right
    {
        get => this.element.Right / 20f;
        set => this.element.Bounds = new Rectangle(this.element.Left, this.element.Top, (int)Math.Round(value * 20f) - this.element.Left, this.element.Height);
    }

    /// <summary>
    /// Bottom works like Right on the vertical axis: the top stays, and the height becomes the
    /// rounded bottom minus the stored top.
    /// </summary>
    internal float Bottom
    {
        get { return this.element.Bottom / 20f; }
        set { this.element.Bounds = new Rectangle(this.element.Left, this.element.Top, this.element.Width, (int)Math.Round(value * 20f) - this.element.Top); }
    }

    /// <summary>
    /// Width and Height change only the size; the left and top edges stay put, so the right or
    /// bottom edge moves.
    /// </summary>
    internal float Width
    {
        get { return this.element.Width / 20f; }
        set { this.element.Bounds = new Rectangle(this.element.Left, this.element.Top, (int)Math.Round(value * 20f), this.element.Height); }
    }

    internal float Height
    {
        get { return this.element.Height / 20f; }
        set { this.element.Bounds = new Rectangle(this.element.Left, this.element.Top, this.element.Width, (int)Math.Round(value * 20f)); }
    }

    /// <summary>
    /// Each of the four values is rounded on its own, and Math.Round rounds halves to even, so the
    /// stored right edge can differ from the rounded float right edge. For example, left 0.025 and
    /// width 0.025 both store 0, although the right edge 0.05 alone would round to 1.
    /// </summary>
    internal RectangleF Bounds
    {
        get
        {
            return new RectangleF(this.element.Left / 20f, this.element.Top / 20f, this.element.Width / 20f, this.element.Height / 20f);
        }
        set
        {
            this.element.Bounds = new Rectangle((int)Math.Round(value.Left * 20f), (int)Math.Round(value.Top * 20f), (int)Math.Round(value.Width * 20f), (int)Math.Round(value.Height * 20f));
        }
    }

    public bool FlipH
    {
        get { return this.flipH; }
        set { this.flipH = value; }
    }

    public bool FlipV
    {
        get { return this.flipV; }
        set { this.flipV = value; }
    }

    internal int ShapePath
    {
        get { return this.shapePath; }
        set { this.shapePath = value; }
    }

    /// <summary>
    /// Built the first time it is read from the picture data of an ImageElement, when that data is
    /// not null, and kept until the setter replaces it; later changes to the element's data do not
    /// rebuild it.
    /// </summary>
    internal Picture2 Picture
    {
        get
        {
            if (this.picture == null && (this.element is ImageElement) && ((ImageElement)this.element).HasFill != null)
            {
                this.picture = new Picture2(this, ((ImageElement)this.element).HasFill);
            }

            return this.picture;
        }
        set { this.picture = value; }
    }

    /// <summary>
    /// Rotation lives in the element's Thickness value, which the ShapeType copy carries over.
    /// Properties writes it only when positive, and the setter divides the incoming integer by 20.
    /// </summary>
    internal float Rotation
    {
        get { return this.element.Thickness; }
        set { this.element.Thickness = value; }
    }

    internal bool FillOk
    {
        get { return this.fillOk; }
        set { this.fillOk = value; }
    }

    /// <summary>
    /// Reads true when either the local flag is set or the element carries a fill, so assigning
    /// false cannot hide a fill the element already has; the setter only changes the flag.
    /// </summary>
    internal bool Filled
    {
        get => this.filled || (this.element is RtfShape && ((RtfShape)this.element).HasFill);
        set => this.filled = value;
    }

    internal bool ArrowheadsOk
    {
        get { return this.arrowheadsOk; }
        set { this.arrowheadsOk = value; }
    }

    internal bool LayoutInCell
    {
        get { return this.layoutInCell; }
        set { this.layoutInCell = value; }
    }

    internal Color LineColor
    {
        get { return this.element.LineColor; }
        set { this.element.LineColor = value; }
    }

    /// <summary>
    /// Converts between the element's integer width and the value written as lineWidth by scaling
    /// with 12700/18 in integer arithmetic. Both directions truncate, so a round trip can lose
    /// precision: setting 9525 stores 171450 / 12700 = 13, and reading then gives 165100 / 18 =
    /// 9172, which Properties writes because it differs from 9525. An element width of 18 reads as
    /// exactly 12700.
    /// </summary>
    internal int LineWidth
    {
        get
        {
            return ((12700 * this.element.LineWidth) / 18);
        }
        set
        {
            this.element.LineWidth = ((18 * value) / 12700);
        }
    }

    /// <summary>
    /// Exposes the element's Gradient value as a plain integer; Properties writes it as lineDashing
    /// only when it is non-zero and a line is drawn.
    /// </summary>
    internal int LineDashing
    {
        get { return (int)this.element.Gradient; }
        set { this.element.Gradient = (DashStyle2)value; }
    }

    internal bool LineEndArrowhead
    {
        get { return this.lineEndArrowhead; }
        set { this.lineEndArrowhead = value; }
    }

    /// <summary>
    /// Without a fill the getter reports fully transparent white, which Properties never writes
    /// because fillColor goes out only for filled shapes. The setter targets Fill2 whenever the
    /// element is an RtfShape.
    /// </summary>
    internal Color FillColor
    {
        get
        {
            if (this.element is RtfShape && ((RtfShape)this.element).HasFill)
            {
                return ((RtfShape)this.element).Fill2.FillColor;
            }
            return Color.FromArgb(0, 255, 255, 255);
        }
        set
        {
            if (this.element is RtfShape)
            {
                ((RtfShape)this.element).Fill2.FillColor = value;
            }
        }
    }

    /// <summary>
    /// 0x10000 is both what the getter reports without a fill and the value Properties treats as
    /// not worth writing, so fillOpacity appears only when an actual fill holds a different scale.
    /// </summary>
    internal int FillOpacity
    {
        get
        {
            if (this.element is RtfShape && ((RtfShape)this.element).HasFill)
            {
                return ((RtfShape)this.element).Fill2.Scale;
            }
            return 0x10000;
        }
        set
        {
            if (this.element is RtfShape)
            {
                ((RtfShape)this.element).Fill2.Scale = value;
            }
        }
    }

    internal bool RecolorFillAsPicture
    {
        get { return this.recolorFillAsPicture; }
        set { this.recolorFillAsPicture = value; }
    }

    internal bool UseShapeAnchor
    {
        get { return this.useShapeAnchor; }
        set { this.useShapeAnchor = value; }
    }

    /// <summary>
    /// True when the local flag is set or the element has a positive line width. Initialize turns
    /// the flag on, so a line is reported until an fLine of false is read and the element's width
    /// is zero.
    /// </summary>
    internal bool HasLine
    {
        get
        {
            return (this.hasLine || (this.element != null && (this.element).LineWidth > 0));
        }
        set
        {
            this.hasLine = value;
        }
    }

    internal bool LineOk
    {
        get { return this.lineOk; }
        set { this.lineOk = value; }
    }

    internal bool LockText
    {
        get { return this.lockText; }
        set { this.lockText = value; }
    }

    internal bool ShadowOk
    {
        get { return this.shadowOk; }
        set { this.shadowOk = value; }
    }

    internal bool ThreeDOk
    {
        get { return this.threeDOk; }
        set { this.threeDOk = value; }
    }

    internal bool NoFillHitTest
    {
        get { return this.noFillHitTest; }
        set { this.noFillHitTest = value; }
    }

    internal bool PreferRelativeResize
    {
        get { return this.preferRelativeResize; }
        set { this.preferRelativeResize = value; }
    }

    internal int TextId
    {
        get { return this.textId; }
        set { this.textId = value; }
    }

    /// <summary>
    /// Only a TextElement stores text flow; other elements report Horizontal and ignore
    /// assignments, so a txflTextFlow value read for any other class is dropped. The setter skips
    /// the write when the value is already equal.
    /// </summary>
    internal RtfTextDirection TextFlow
    {
        get
        {
            if (!(this.element is TextElement))
            {
                return RtfTextDirection.Horizontal;
            }

            return ((TextElement)this.element).TextDirection;
        }
        set
        {
            if ((this.element is TextElement) && this.TextFlow != value)
            {
                ((TextElement)this.element).TextDirection = value;
            }
        }
    }

    /// <summary>
    /// Left and right margins default to 4500 and top and bottom to 2340 for elements without them.
    /// Properties compares against these same numbers to decide what to write, so the defaults here
    /// and there must stay in step, or default margins would start appearing in the output.
    /// </summary>
    internal int TextLeft
    {
        get
        {
            if (!(this.element is TextElement))
            {
                return 4500;
            }

            return ((TextElement)this.element).LeftIndent;
        }
        set
        {
            if ((this.element is TextElement) && this.TextLeft != value)
            {
                ((TextElement)this.element).LeftIndent = value;
            }
        }
    }

    internal int TextTop
    {
        get
        {
            if (!(this.element is TextElement))
            {
                return 2340;
            }

            return ((TextElement)this.element).TopIndent;
        }
        set
        {
            if ((this.element is TextElement) && this.TextTop != value)
            {
                ((TextElement)this.element).TopIndent = value;
            }
        }
    }

    internal int TextRight
    {
        get
        {
            if (!(this.element is TextElement))
            {
                return 4500;
            }

            return ((TextElement)this.element).RightIndent;
        }
        set
        {
            if ((this.element is TextElement) && this.TextRight != value)
            {
                ((TextElement)this.element).RightIndent = value;
            }
        }
    }

    internal int TextBottom
    {
        get
        {
            if (!(this.element is TextElement))
            {
                return 2340;
            }

            return ((TextElement)this.element).BottomIndent;
        }
        set
        {
            if ((this.element is TextElement) && this.TextBottom != value)
            {
                ((TextElement)this.element).BottomIndent = value;
            }
        }
    }

    /// <summary>
    /// Only RtfShape elements keep Reversed; for any other class it reads false and assignments do
    /// nothing. It steers which of WrapText and fFitShapeToText the Properties getter writes.
    /// </summary>
    internal bool Reversed
    {
        get
        {
            if (!(this.element is RtfShape))
            {
                return false;
            }

            return ((RtfShape)this.element).Reversed;
        }
        set
        {
            if ((this.element is RtfShape) && this.Reversed != value)
            {
                ((RtfShape)this.element).Reversed = value;
            }
        }
    }

    /// <summary>
    /// Hidden is kept in the element's Locked value, so the ShapeType copy of Locked carries it
    /// over to a new element.
    /// </summary>
    internal bool Hidden
    {
        get
        {
            return this.element.Locked;
        }
        set
        {
            this.element.Locked = value;
        }
    }

    internal bool FitShapeToText
    {
        get { return this.fitShapeToText; }
        set { this.fitShapeToText = value; }
    }

    internal float GeoRight
    {
        get { return this.geoRight; }
        set { this.geoRight = value; }
    }

    internal float GeoBottom
    {
        get { return this.geoBottom; }
        set { this.geoBottom = value; }
    }

    internal float AdjustValue
    {
        get { return this.adjustValue; }
        set { this.adjustValue = value; }
    }

    /// <summary>
    /// Prefers the path points held by a TableShape element and falls back to the local copy, which
    /// covers every other element class. Assignments go to both, so the points survive a change of
    /// kind that leaves the TableShape class.
    /// </summary>
    internal int[,] Vertices
    {
        get
        {
            if (this.element is TableShape && ((TableShape)this.element).Content != null)
            {
                return ((TableShape)this.element).Content;
            }
            return this.vertices;
        }
        set
        {
            if (this.element is TableShape)
            {
                ((TableShape)this.element).Content = value;
            }
            this.vertices = value;
        }
    }

    /// <summary>
    /// Same fallback as Vertices, except that the element is updated only when it already holds
    /// segment data; on a TableShape whose HasFill is null only the local field changes, and the
    /// getter then returns that field.
    /// </summary>
    internal int[] SegmentInfo
    {
        get
        {
            if (this.element is TableShape && ((TableShape)this.element).HasFill != null)
            {
                return ((TableShape)this.element).HasFill;
            }
            return this.segmentInfo;
        }
        set
        {
            if (this.element is TableShape && ((TableShape)this.element).HasFill != null)
            {
                ((TableShape)this.element).HasFill = value;
            }
            this.segmentInfo = value;
        }
    }

    /// <summary>
    /// Never null: the local link wins, then the element's Text, otherwise the empty string. One
    /// leading '#' is removed, so '#top' reads as 'top'. Properties writes a hyperlink record only
    /// when the result is non-empty.
    /// </summary>
    internal string Hyperlink
    {
        get
        {
            string link = string.Empty;
            if (!string.IsNullOrEmpty(this.hyperlink))
            {
                link = this.hyperlink;
            }
            else if (this.element != null && !string.IsNullOrEmpty(this.element.Text))
            {
                link = this.element.Text;
            }

            if (link.StartsWith("#"))
            {
                return link.Substring(1);
            }

            return link;
        }
        set { this.hyperlink = value; }
    }

    /// <summary>
    /// Stored in the element's Fill value; without an element it reads Inline and assignments are
    /// dropped.
    /// </summary>
    internal WrapType2 WrapType
    {
        get
        {
            if (this.element == null)
            {
                return WrapType2.Inline;
            }

            return this.element.Fill;
        }
        set
        {
            if (this.element != null)
            {
                this.element.Fill = value;
            }
        }
    }

    /// <summary>
    /// Stored in the element's DashStyle value; without an element it reads DashStyle3.d.
    /// Properties writes it as dhgt when its numeric value is non-zero.
    /// </summary>
    internal DashStyle3 ZOrder
    {
        get
        {
            if (this.element == null)
            {
                return DashStyle3.d;
            }

            return this.element.DashStyle;
        }
        set
        {
            if (this.element != null)
            {
                this.element.DashStyle = value;
            }
        }
    }

    /// <summary>
    /// Setting an image also switches the fill mode to Picture, and setting null switches it to
    /// Solid, so the fillType written by Properties follows the image. The getter returns null
    /// unless the element is an RtfShape that has a fill.
    /// </summary>
    internal Image FillImage
    {
        get
        {
            if (!(this.element is RtfShape) || !((RtfShape)this.element).HasFill)
            {
                return null;
            }

            return ((RtfShape)this.element).Fill2.Image;
        }
        set
        {
            if (this.element is RtfShape)
            {
                ((RtfShape)this.element).Fill2.FillMode = (value != null) ? FillType.Picture : FillType.Solid;
                ((RtfShape)this.element).Fill2.Image = value;
            }
        }
    }

    // Members the drawing calls use that the shape has under no other name: the record flags of a
    // group's root shape, the dash of a merged path, the description, a shape drawn without fill,
    // a text box flag and the shape id.
    internal bool isGroup, hasAnchor, hasShapeType, isPatriarch, isRoot, isContainer, isChild;
    internal string dashPattern = string.Empty;

    internal string Description { get; set; }

    internal bool IsStrokeOnly { get; set; }

    internal bool IsTextBox { get; set; }

    /// <summary>
    /// Read-only from outside: the id changes only through Initialize and through the shplid word
    /// in ReadRtf.
    /// </summary>
    internal int ShapeId
    {
        get { return this.shapeId; }
    }

    /// <summary>
    /// Compares against the shape's current float Bounds, edge by edge.
    /// </summary>
    internal bool MatchesBounds(RectangleF bounds)
    {
        return this.MatchesBounds(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom);
    }

    /// <summary>
    /// Each edge must lie strictly within 1 of the given one: a left of 10 matches 10.95 but not
    /// 11.
    /// </summary>
    internal bool MatchesBounds(float left, float top, float right, float bottom)
    {
        RectangleF rectangle = this.Bounds;
        if (Math.Abs(rectangle.Left - left) < 1f && Math.Abs(rectangle.Top - top) < 1f && Math.Abs(rectangle.Right - right) < 1f && Math.Abs(rectangle.Bottom - bottom) < 1f)
        {
            return true;
        }

        return false;
    }

    /// <summary>
    /// Reads the body of an RTF shape group. The reader depth at entry marks the group, and tokens
    /// are handled until a closing group brings the depth below that mark. Every sp group is read
    /// into one bag, which is applied through the Properties setter only at that end, after the
    /// text has been read. A shape whose group never closes keeps none of its properties.
    /// </summary>
    internal override void ReadRtf(RtfReader reader)
    {
        int depth = reader.Depth;
        ParagraphCollection paragraphs;
        PropertyBag properties = new PropertyBag(this);
        while (reader.Read(false, false))
        {
            switch (reader.CurrentKind)
            {
                case TokenKind.Text:
                    continue;

                case TokenKind.ControlWord:
                    switch (reader.CurrentText)
                    {
                        // shpinst only opens the property list, so the loop goes straight on to
                        // its contents.
                        case "shpinst":
                            continue;

                        // The bag reads each sp group itself; keys accumulate there and do not
                        // touch the shape until the group closes.
                        case "sp":
                            properties.ReadRtf(reader);
                            continue;

                        // The result of reading the token after shptxt is passed to ThrowIfNotRtf.
                        // The text goes into whatever element exists at this point, because
                        // shapeType from the bag is applied only at the end; the ShapeType copy
                        // later moves this content to the new element when both are RtfShape.
                        // Existing paragraphs are cleared first, and when ReadContent returns
                        // false the remainder is skipped.
                        case "shptxt":
                            DocumentContext.ThrowIfNotRtf(reader.Read(false, false));
                            paragraphs = this.TextContent as ParagraphCollection;
                            if (paragraphs == null)
                            {
                                continue;
                            }
                            paragraphs.Clear();
                            if (RtfContentBlock.ReadContent(reader, paragraphs))
                            {
                                continue;
                            }
                            WordDocument.SkipUnknown(reader);
                            continue;

                        // A paragraph outside shptxt is appended unless it reads as empty. A shape
                        // without text ignores the pard word, and the loop carries on with the
                        // tokens after it.
                        case "pard":
                            paragraphs = this.TextContent as ParagraphCollection;
                            if (paragraphs == null)
                            {
                                continue;
                            }
                            Paragraph2 paragraph = new Paragraph2(this);
                            paragraph.ReadRtf(reader);
                            if (paragraph.IsEmpty)
                            {
                                continue;
                            }
                            paragraphs.Add(paragraph);
                            continue;

                        default:
                            WordDocument.SkipUnknown(reader);
                            continue;
                    }

                case TokenKind.Integer:
                    {
                        RtfNumberedControlWord number = (RtfNumberedControlWord)reader.Current;
                        // shplid replaces the id drawn from the shared counter, so the id read
                        // from the file is the one written back out.
                        if (reader.CurrentText == "shplid")
                        {
                            this.shapeId = number.Value;
                            continue;
                        }
                        WordDocument.SkipUnknown(reader);
                        continue;
                    }

                // Groups opening, or closing at or above the entry depth, are stepped over; only
                // the closing group that ends this shape applies the bag and returns.
                case TokenKind.Group:
                    {
                        RtfGroup group = (RtfGroup)reader.Current;
                        if (depth <= reader.Depth || !group.IsClosing)
                        {
                            continue;
                        }
                        this.Properties = properties;
                        return;
                    }

                case TokenKind.LineBreak:
                    continue;

                case TokenKind.IgnorableGroup:
                    continue;

                default:
                    WordDocument.SkipUnknown(reader);
                    continue;
            }
        }
    }

    /// <summary>
    /// Writes the shape as a shp group holding an ignorable shpinst group: the id first, then every
    /// entry of a freshly built property bag, then the paragraph text in its own group when there
    /// is any. The last two group ends close shpinst and shp in that order.
    /// </summary>
    internal override void WriteRtf(RtfWriter writer)
    {
        writer.WriteGroupStart();
        writer.WriteControlWord("shp");
        writer.WriteIgnorableGroupStart();
        writer.WriteControlWord("shpinst");
        writer.WriteControlWord("shplid", this.shapeId);
        // Reading Properties builds the bag and, as a side effect, registers picture colors with
        // the document.
        this.Properties.WriteRtf(writer);
        if (this.element is RtfShape)
        {
            ParagraphCollection paragraphs = this.TextContent as ParagraphCollection;
            if (paragraphs != null && paragraphs.Count > 0)
            {
                writer.WriteGroupStart();
                writer.WriteControlWord("");
                writer.WriteSeparator();
                paragraphs.WriteRtf(writer);
                writer.WriteGroupEnd();
            }
        }

        writer.WriteGroupEnd();
        writer.WriteGroupEnd();
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    internal override void WriteXml(XmlWriter writer)
    {
    }

    internal override void ReadText(TextReader reader)
    {
    }

    /// <summary>
    /// Plain-text output covers only the paragraphs of an RtfShape; other elements write nothing.
    /// </summary>
    internal override void WriteText(TextWriter writer)
    {
        if (this.element is RtfShape shape)
        {
            shape.Content.WriteText(writer);
        }
    }

    /// <summary>
    /// Switches back to a not-primitive element, copying the shared values as any kind change does,
    /// then reruns Initialize, which draws a new id from the shared counter and restores the flag
    /// defaults. Fields Initialize does not touch, such as the fill flags, flips, geometry extents
    /// and hyperlink, keep their values.
    /// </summary>
    internal override void Reset()
    {
        base.Reset();
        this.ShapeType = ShapeKind.NotPrimitive;
        this.Initialize();
    }

    /// <summary>
    /// Registers only the colors of the text paragraphs; picture colors are registered by the
    /// Properties getter when it adds pib or fillBlip.
    /// </summary>
    internal override void RegisterColors(DocumentContext context)
    {
        if (this.element is RtfShape)
        {
            ((RtfShape)this.element).Content.RegisterColors(context);
        }
    }

    /// <summary>
    /// The getter builds a new bag from the current member values on every read, writing most keys
    /// only when they differ from the defaults set by Initialize or reported for missing parts. The
    /// setter applies a bag read from RTF and leaves members for absent keys untouched. fRelFlipH,
    /// fRelFlipV, shapeType, fFilled, fLine and fLayoutInCell are always written.
    /// </summary>
    internal virtual PropertyBag Properties
    {
        get
        {
            PropertyBag properties = new PropertyBag(this);
            // Positions are written relative to the enclosing DrawingNode's Left and Top; without
            // such an ancestor no position keys are written at all.
            DrawingNode drawing = this.FindAncestor(typeof(DrawingNode)) as DrawingNode;
            if (drawing != null)
            {
                float offsetX = drawing.Left;
                float offsetY = drawing.Top;
                // A line is placed by its start and end points, divided by 20, instead of by its
                // bounding box, so a line drawn right to left keeps its direction: start (400, 0)
                // and end (0, 200) at offset 0 give relLeft 20, relTop 0, relRight 0 and relBottom
                // 10.
                if (this.ShapeType == ShapeKind.Line)
                {
                    Point start = this.Element.StartPoint;
                    Point end = this.Element.EndPoint;
                    properties["relLeft"] = offsetX + (start.X / 20.0);
                    properties["relTop"] = offsetY + (start.Y / 20.0);
                    properties["relRight"] = offsetX + (end.X / 20.0);
                    properties["relBottom"] = offsetY + (end.Y / 20.0);
                }
                else
                {
                    properties["relLeft"] = offsetX + this.Left;
                    properties["relTop"] = offsetY + this.Top;
                    properties["relRight"] = offsetX + this.Right;
                    properties["relBottom"] = offsetY + this.Bottom;
                }
            }
            properties["fRelFlipH"] = this.FlipH;
            properties["fRelFlipV"] = this.FlipV;
            properties["shapeType"] = this.ShapeType;
            if (this.GeoRight > 0f)
            {
                properties["geoRight"] = this.GeoRight;
            }

            if (this.GeoBottom > 0f)
            {
                properties["geoBottom"] = this.GeoBottom;
            }

            if (this.ShapePath > 0)
            {
                properties["shapePath"] = this.ShapePath;
            }

            if (this.Rotation > 0f)
            {
                properties["rotation"] = this.Rotation;
            }

            // The text block is written for text boxes and for shapes whose text id exceeds
            // 0xffff; the 65535 set by Initialize keeps it out for everything else.
            if (this.TextId > 0xffff || this.ShapeType == ShapeKind.TextBox)
            {
                if (this.TextId > 0xffff)
                {
                    properties["lTxid"] = this.TextId;
                }

                if ((int)this.TextFlow != 0)
                {
                    properties["txflTextFlow"] = (int)this.TextFlow;
                }

                if (this.LockText)
                {
                    properties["fLockText"] = this.LockText;
                }

                // Margins go out as twenty times the stored value, so a left margin of 4572
                // becomes 91440, which the setter's division by 20 turns back into 4572. The
                // defaults 4500 and 2340 are left out.
                if (this.TextLeft != 4500f)
                {
                    properties["dxTextLeft"] = 20 * this.TextLeft;
                }

                if (this.TextTop != 2340f)
                {
                    properties["dyTextTop"] = 20 * this.TextTop;
                }

                if (this.TextRight != 4500f)
                {
                    properties["dxTextRight"] = 20 * this.TextRight;
                }

                if (this.TextBottom != 2340f)
                {
                    properties["dyTextBottom"] = 20 * this.TextBottom;
                }

                // When Reversed is false, WrapText is written, forced to Tight whenever the shape
                // fits itself to its text and otherwise taken from WrapType. fFitShapeToText
                // appears when Reversed is set or fitting is on.
                if (!this.Reversed)
                {
                    properties["WrapText"] = (int)(this.FitShapeToText ? WrapType2.Tight : this.WrapType);
                }

                if (this.Reversed || this.FitShapeToText)
                {
                    properties["fFitShapeToText"] = this.FitShapeToText;
                }
            }

            if (this.ShapeType == ShapeKind.RoundRectangle && this.AdjustValue != 200f)
            {
                properties["adjustValue"] = this.AdjustValue;
            }

            // Every picture frame gets cxk 0, whatever else it holds.
            if (this.ShapeType == ShapeKind.PictureFrame)
            {
                properties["cxk"] = 0;
            }

            // Reading Picture here may build the cached Picture2 from an ImageElement; its colors
            // are registered with the document before it goes into the bag.
            if (this.Picture != null)
            {
                this.Picture.RegisterColors(this.Document);
                properties["pib"] = this.Picture;
                properties["pibFlags"] = 2;
            }

            // The fill image is wrapped in a new Picture2 on every read of Properties rather than
            // a cached one.
            if (this.FillImage != null)
            {
                Picture2 fillBlip = new Picture2(this.FillImage);
                fillBlip.RegisterColors(this.Document);
                properties["fillBlip"] = fillBlip;
            }

            if (this.Vertices != null)
            {
                properties["pVerticies"] = this.Vertices;
            }

            if (this.SegmentInfo != null)
            {
                properties["pSegmentInfo"] = this.SegmentInfo;
            }

            if (this.ShadowOk)
            {
                properties["fShadowOK"] = this.ShadowOk;
            }

            if (this.ThreeDOk)
            {
                properties["f3DOK"] = this.ThreeDOk;
            }

            if (this.LineOk)
            {
                properties["fLineOK"] = this.LineOk;
            }

            if (this.Filled)
            {
                properties["fillColor"] = this.FillColor;
            }

            if (this.FillOpacity != 0x10000)
            {
                properties["fillOpacity"] = this.FillOpacity;
            }

            // fRecolorFillAsPicture goes out when the opacity differs from 0x10000 or the shape is
            // a text box, even when the flag is false; fUseShapeAnchor below likewise goes out for
            // a Reversed text box whatever its value.
            if (this.FillOpacity != 0x10000 || this.ShapeType == ShapeKind.TextBox)
            {
                properties["fRecolorFillAsPicture"] = this.RecolorFillAsPicture;
            }

            if (this.UseShapeAnchor || (this.ShapeType == ShapeKind.TextBox && this.Reversed))
            {
                properties["fUseShapeAnchor"] = this.UseShapeAnchor;
            }

            if (this.FillOk)
            {
                properties["fFillOK"] = this.FillOk;
            }

            // fFilled is always written. fillType is the FillMode's numeric value written as a
            // decimal string, so a mode whose byte value is 2 is written as "2".
            properties["fFilled"] = this.Filled;
            if (this.Filled && this.element is RtfShape && ((RtfShape)this.element).Fill2 != null)
            {
                properties["fillType"] = ((byte)((RtfShape)this.element).Fill2.FillMode).ToString();
            }

            bool drawLine;
            // A line counts only when HasLine is true and its color is not transparent, and the
            // same result is written as fLine, so a transparent line goes out as no line even
            // though HasLine was set. A black color, width 9525, zero dashing and allowed
            // arrowheads are left out as defaults.
            drawLine = this.HasLine && !ThemeColor.IsTransparent(this.LineColor);
            if (drawLine)
            {
                if (!ThemeColor.IsBlack(this.LineColor))
                {
                    properties["lineColor"] = this.LineColor;
                }

                if (this.LineEndArrowhead)
                {
                    properties["lineEndArrowhead"] = this.LineEndArrowhead;
                }

                if (!this.ArrowheadsOk)
                {
                    properties["fArrowheadsOK"] = this.ArrowheadsOk;
                }

                if (this.LineWidth != 9525)
                {
                    properties["lineWidth"] = this.LineWidth;
                }

                if (this.LineDashing != 0)
                {
                    properties["lineDashing"] = this.LineDashing;
                }
            }

            if (this.NoFillHitTest)
            {
                properties["fNoFillHitTest"] = this.NoFillHitTest;
            }

            properties["fLine"] = drawLine;
            if (!this.PreferRelativeResize)
            {
                properties["fPreferRelativeResize"] = this.PreferRelativeResize;
            }

            // A non-empty hyperlink is serialized as a small RTF fragment in memory and stored
            // under pihlShape as a byte array, with fIsButton set to 1. The fragment is an
            // ignorable hl group holding the link twice: once under hlfr, and once under hlsrc for
            // file paths or hlloc otherwise.
            if (this.Hyperlink.Length > 0)
            {
                using (MemoryStream stream = new MemoryStream())
                {
                    using (RtfWriter writer = new RtfWriter(this.Document, stream))
                    {
                        string link = this.Hyperlink;
                        bool isFile = HyperlinkField.IsFilePath(link);
                        // 47 is the character code of '/': a link that IsFilePath accepts and that
                        // ends in any other character gets a '/' appended, and the extended link
                        // is used in both copies.
                        if (isFile && link[link.Length - 1] != 47)
                        {
                            link += "/";
                        }

                        writer.WriteIgnorableGroupStart();
                        writer.WriteControlWord("hl");
                        writer.WriteGroupStart();
                        writer.WriteControlWord("hlfr");
                        writer.WriteText(link, true, false);
                        writer.WriteGroupEnd();
                        writer.WriteGroupStart();
                        writer.WriteControlWord(isFile ? "hlsrc" : "hlloc");
                        writer.WriteText(link, true, false);
                        writer.WriteGroupEnd();
                        writer.WriteGroupEnd();
                        properties["pihlShape"] = stream.ToArray();
                        properties["fIsButton"] = 1;
                    }
                }
            }

            // dhgt holds the ZOrder's integer value widened to long.
            if (this.ZOrder != 0)
            {
                properties["dhgt"] = (long)(int)this.ZOrder;
            }

            if (this.Hidden)
            {
                properties["fHidden"] = this.Hidden;
            }

            // fLayoutInCell is always written, so the true set by Initialize goes out too.
            properties["fLayoutInCell"] = this.LayoutInCell;
            return properties;
        }
        set
        {
            // A null or empty bag changes nothing, not even the bounds.
            if (value == null || value.IsEmpty)
            {
                return;
            }

            // Edges missing from the bag keep their current values. Each present edge is converted
            // to an integer, divided by 20 and shifted by the drawing's offset: relLeft 2400 with
            // the drawing's Left at 100 gives 2400 / 20 - 100 = 20. Without a DrawingNode ancestor
            // the position keys are ignored.
            DrawingNode drawing = this.FindAncestor(typeof(DrawingNode)) as DrawingNode;
            if (drawing != null)
            {
                float offsetX = drawing.Left;
                float offsetY = drawing.Top;
                float left = this.Left;
                float top = this.Top;
                float right = this.Right;
                float bottom = this.Bottom;
                if (value.Contains2("relLeft"))
                {
                    left = Convert.ToInt32(value["relLeft"]) / 20f - offsetX;
                }

                if (value.Contains2("relTop"))
                {
                    top = Convert.ToInt32(value["relTop"]) / 20f - offsetY;
                }

                if (value.Contains2("relRight"))
                {
                    right = Convert.ToInt32(value["relRight"]) / 20f - offsetX;
                }

                if (value.Contains2("relBottom"))
                {
                    bottom = Convert.ToInt32(value["relBottom"]) / 20f - offsetY;
                }

                // Width and height come from the edge differences, so a right edge left of the
                // left edge, or a bottom above the top, yields a negative size.
                this.Bounds = new RectangleF(left, top, right - left, bottom - top);
            }

            if (value.Contains2("fRelFlipH"))
            {
                this.FlipH = (bool)value["fRelFlipH"];
            }

            if (value.Contains2("fRelFlipV"))
            {
                this.FlipV = (bool)value["fRelFlipV"];
            }

            // shapeType is applied after the bounds and before every other key: the kind change
            // copies the just-set bounds to the new element, and the fill, text, line and
            // visibility keys below then land on the new element instead of the discarded one.
            if (value.Contains2("shapeType"))
            {
                this.ShapeType = (ShapeKind)value["shapeType"];
            }

            // The geometry extents, path type and rotation are read with Convert.ToInt32, so any
            // numeric type in the bag is accepted; the extents and rotation are divided by 20.
            if (value.Contains2("geoRight"))
            {
                this.GeoRight = Convert.ToInt32(value["geoRight"]) / 20f;
            }

            if (value.Contains2("geoBottom"))
            {
                this.GeoBottom = Convert.ToInt32(value["geoBottom"]) / 20f;
            }

            if (value.Contains2("shapePath"))
            {
                this.ShapePath = Convert.ToInt32(value["shapePath"]);
            }

            if (value.Contains2("rotation"))
            {
                this.Rotation = Convert.ToInt32(value["rotation"]) / 20f;
            }

            // The text keys are read only when lTxid is present or the kind just applied is
            // TextBox. Margins use integer division, so 91445 becomes 4572, and they stick only on
            // a TextElement.
            if (value.Contains2("lTxid") || this.ShapeType == ShapeKind.TextBox)
            {
                if (value.Contains2("lTxid"))
                {
                    this.TextId = (int)value["lTxid"];
                }

                if (value.Contains2("txflTextFlow"))
                {
                    this.TextFlow = (RtfTextDirection)value["txflTextFlow"];
                }

                if (value.Contains2("fLockText"))
                {
                    this.LockText = (bool)value["fLockText"];
                }

                if (value.Contains2("dxTextLeft"))
                {
                    this.TextLeft = Convert.ToInt32(value["dxTextLeft"]) / 20;
                }

                if (value.Contains2("dyTextTop"))
                {
                    this.TextTop = Convert.ToInt32(value["dyTextTop"]) / 20;
                }

                if (value.Contains2("dxTextRight"))
                {
                    this.TextRight = Convert.ToInt32(value["dxTextRight"]) / 20;
                }

                if (value.Contains2("dyTextBottom"))
                {
                    this.TextBottom = Convert.ToInt32(value["dyTextBottom"]) / 20;
                }

                // Only a WrapText of 2 has an effect here, and that effect is to clear Reversed;
                // WrapType is not set from this key.
                if (value.Contains2("WrapText") && ((int)value["WrapText"]) == 2)
                {
                    this.Reversed = false;
                }

                if (value.Contains2("fFitShapeToText"))
                {
                    this.FitShapeToText = (bool)value["fFitShapeToText"];
                }
            }

            // The value is unboxed as float, so it must be stored in the bag as exactly that type,
            // unlike the integer-converted keys around it.
            if (value.Contains2("adjustValue"))
            {
                this.AdjustValue = (float)value["adjustValue"] / 20f;
            }

            // A pib entry that is not a Picture2 is ignored and the current picture kept.
            if (value.Contains2("pib"))
            {
                Picture2 pib = value["pib"] as Picture2;
                if (pib != null)
                {
                    this.Picture = pib;
                }
            }

            if (value.Contains2("pVerticies"))
            {
                this.Vertices = (int[,])value["pVerticies"];
            }

            if (value.Contains2("pSegmentInfo"))
            {
                this.SegmentInfo = (int[])value["pSegmentInfo"];
            }

            if (value.Contains2("fShadowOK"))
            {
                this.ShadowOk = (bool)value["fShadowOK"];
            }

            if (value.Contains2("f3DOK"))
            {
                this.ThreeDOk = (bool)value["f3DOK"];
            }

            if (value.Contains2("fLineOK"))
            {
                this.LineOk = (bool)value["fLineOK"];
            }

            // Applied after shapeType, so the color reaches the new element's Fill2.
            if (value.Contains2("fillColor"))
            {
                this.FillColor = (Color)value["fillColor"];
            }

            if (value.Contains2("fillOpacity"))
            {
                this.FillOpacity = (int)value["fillOpacity"];
            }

            if (value.Contains2("fRecolorFillAsPicture"))
            {
                this.RecolorFillAsPicture = (bool)value["fRecolorFillAsPicture"];
            }

            if (value.Contains2("fUseShapeAnchor"))
            {
                this.UseShapeAnchor = (bool)value["fUseShapeAnchor"];
            }

            if (value.Contains2("fFillOK"))
            {
                this.FillOk = (bool)value["fFillOK"];
            }

            // Only the local flag changes; Filled still reads true while the element keeps a fill.
            if (value.Contains2("fFilled"))
            {
                this.Filled = (bool)value["fFilled"];
            }

            if (value.Contains2("lineColor"))
            {
                this.LineColor = (Color)value["lineColor"];
            }

            // The value is read as an integer, and any non-zero value turns the arrowhead on.
            if (value.Contains2("lineEndArrowhead"))
            {
                this.LineEndArrowhead = (int)value["lineEndArrowhead"] != 0;
            }

            if (value.Contains2("fArrowheadsOK"))
            {
                this.ArrowheadsOk = (bool)value["fArrowheadsOK"];
            }

            // Goes through the LineWidth conversion, so the element receives 18 × value / 12700,
            // truncated.
            if (value.Contains2("lineWidth"))
            {
                this.LineWidth = (int)value["lineWidth"];
            }

            if (value.Contains2("fNoFillHitTest"))
            {
                this.NoFillHitTest = (bool)value["fNoFillHitTest"];
            }

            // false clears only the local flag; HasLine stays true while the element has a
            // positive line width.
            if (value.Contains2("fLine"))
            {
                this.HasLine = (bool)value["fLine"];
            }

            if (value.Contains2("fPreferRelativeResize"))
            {
                this.PreferRelativeResize = (bool)value["fPreferRelativeResize"];
            }

            // The pihlShape value is taken as a string, encoded as UTF-8 and parsed with a fresh
            // RtfReader over that memory. Every text token overwrites Hyperlink, so the last text
            // in the fragment wins.
            if (value.Contains2("pihlShape"))
            {
                using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes((string)value["pihlShape"])))
                {
                    using (RtfReader reader = new RtfReader(this.Document, stream))
                    {
                        while (reader.Read(false, false))
                        {
                            switch (reader.CurrentKind)
                            {
                                case TokenKind.Text:
                                    this.Hyperlink = reader.CurrentValue;
                                    break;

                                case TokenKind.ControlWord:
                                    {
                                        string word = reader.CurrentText;
                                        // The four hyperlink words are stepped over so that their
                                        // text is reached; any other control word is passed to
                                        // SkipUnknown.
                                        if (!(word == "hl" || word == "hlfr" || word == "hlsrc" || word == "hlloc"))
                                        {
                                            WordDocument.SkipUnknown(reader);
                                        }

                                        break;
                                    }

                                case TokenKind.Integer:
                                    {
                                        // The discard cast throws InvalidCastException if the
                                        // current token is not a numbered control word; otherwise
                                        // the word is skipped.
                                        _ = (RtfNumberedControlWord)reader.Current;
                                        WordDocument.SkipUnknown(reader);
                                        break;
                                    }

                                case TokenKind.LineBreak:
                                    break;

                                case TokenKind.Group:
                                    break;

                                case TokenKind.IgnorableGroup:
                                    break;

                                default:
                                    WordDocument.SkipUnknown(reader);
                                    break;
                            }
                        }
                    }
                }
            }

            if (value.Contains2("dhgt"))
            {
                // Convert.ToInt32 accepts the long written by the getter as long as it fits in an
                // int.
                this.ZOrder = (DashStyle3)Convert.ToInt32(value["dhgt"]);
            }

            if (value.Contains2("fHidden"))
            {
                // Sets the element's Locked value through Hidden, so it also survives a later kind
                // change.
                this.Hidden = (bool)value["fHidden"];
            }

            if (value.Contains2("fLayoutInCell"))
            {
                this.LayoutInCell = (bool)value["fLayoutInCell"];
            }
        }
    }
}
