// Stand-in for the document engine's barcode support (C1.Win.Document): the barcode options a RenderBarCode carries,
// and the painting of barcodes, whose encoding is handed on to ZXing.Net.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using C1.BarCode;
using C1.Win.Document.Serialization;
using ZXing;
using ZXing.Common;

namespace C1.Win.Document
{
    public class BarcodeSizeOptions
    {
        public double ModuleSize { get; set; }
        public double NarrowWideRatio { get; set; } = 3;
        public BarCodeSizeMode SizeMode { get; set; }
        public double BarHeight { get; set; }
        public double SupplementSpacing { get; set; }
    }

    /// <summary>The options of a barcode: common settings and one group per symbology.</summary>
    public class BarcodeOptions : IC1Serializable
    {
        private INotify notify;

        public BarcodeOptions()
        {
            Reset();
        }

        /// <summary>Receives every change of an option, including those of the groups.</summary>
        public INotify Notify
        {
            get => notify;
            set
            {
                notify = value;
                foreach (BarCodeOptionsBase g in Groups)
                    g.Notify = value;
            }
        }

        public BarDirection BarCodeDirection { get; set; }
        public bool CaptionGrouping { get; set; }
        public BarCodeCaptionPosition CaptionPosition { get; set; }
        public bool CheckSumEnabled { get; set; }
        public BarCodeCaptionAlignment TextAlign { get; set; }
        public string SupplementNumber { get; set; }
        public BarcodeSizeOptions SizeOptions { get; private set; }
        public QRCodeOptions QRCode { get; private set; }
        public DataMatrixOptions DataMatrix { get; private set; }
        public PDF417Options PDF417 { get; private set; }
        public MicroPDF417Options MicroPDF417 { get; private set; }
        public Code49Options Code49 { get; private set; }
        public GS1CompositeOptions GS1Composite { get; private set; }
        public RssExpandedStackedOptions RssExpandedStacked { get; private set; }

        private IEnumerable<BarCodeOptionsBase> Groups
        {
            get
            {
                yield return QRCode;
                yield return DataMatrix;
                yield return PDF417;
                yield return MicroPDF417;
                yield return Code49;
                yield return GS1Composite;
                yield return RssExpandedStacked;
            }
        }

        private IEnumerable<object> Parts
        {
            get
            {
                yield return SizeOptions;
                foreach (BarCodeOptionsBase g in Groups)
                    yield return g;
            }
        }

        public void Reset()
        {
            BarCodeDirection = BarDirection.LeftToRight;
            CaptionGrouping = false;
            CaptionPosition = BarCodeCaptionPosition.None;
            CheckSumEnabled = true;
            TextAlign = BarCodeCaptionAlignment.Center;
            SupplementNumber = null;
            SizeOptions = new BarcodeSizeOptions();
            QRCode = new QRCodeOptions();
            DataMatrix = new DataMatrixOptions();
            PDF417 = new PDF417Options();
            MicroPDF417 = new MicroPDF417Options();
            Code49 = new Code49Options();
            GS1Composite = new GS1CompositeOptions();
            RssExpandedStacked = new RssExpandedStackedOptions();
            Notify = notify;
        }

        /// <summary>True when any option differs from a new instance's.</summary>
        public bool ShouldSerialize()
        {
            var fresh = new BarcodeOptions();
            if (BarCodeDirection != fresh.BarCodeDirection || CaptionGrouping != fresh.CaptionGrouping || CaptionPosition != fresh.CaptionPosition
                || CheckSumEnabled != fresh.CheckSumEnabled || TextAlign != fresh.TextAlign || SupplementNumber != fresh.SupplementNumber)
                return true;
            using (IEnumerator<object> a = Parts.GetEnumerator(), b = fresh.Parts.GetEnumerator())
                while (a.MoveNext() && b.MoveNext())
                    foreach (PropertyInfo p in Settable(a.Current.GetType()))
                        if (!Equals(p.GetValue(a.Current, null), p.GetValue(b.Current, null)))
                            return true;
            return false;
        }

        public void AssignFrom(BarcodeOptions source)
        {
            BarCodeDirection = source.BarCodeDirection;
            CaptionGrouping = source.CaptionGrouping;
            CaptionPosition = source.CaptionPosition;
            CheckSumEnabled = source.CheckSumEnabled;
            TextAlign = source.TextAlign;
            SupplementNumber = source.SupplementNumber;
            using (IEnumerator<object> a = Parts.GetEnumerator(), b = source.Parts.GetEnumerator())
                while (a.MoveNext() && b.MoveNext())
                    foreach (PropertyInfo p in Settable(a.Current.GetType()))
                        p.SetValue(a.Current, p.GetValue(b.Current, null), null);
        }

        private static IEnumerable<PropertyInfo> Settable(Type t)
        {
            foreach (PropertyInfo p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (p.CanWrite && p.Name != nameof(Notify))
                    yield return p;
        }

        void IC1Serializable.Serialize(C1WriterBase writer)
        {
            writer.WriteEnum(nameof(BarCodeDirection), BarCodeDirection, BarDirection.LeftToRight);
            writer.WriteBool(nameof(CaptionGrouping), CaptionGrouping, false);
            writer.WriteEnum(nameof(CaptionPosition), CaptionPosition, BarCodeCaptionPosition.None);
            writer.WriteBool(nameof(CheckSumEnabled), CheckSumEnabled, true);
            writer.WriteEnum(nameof(TextAlign), TextAlign, BarCodeCaptionAlignment.Center);
            writer.WriteIfNotNullOrEmpty(nameof(SupplementNumber), SupplementNumber);
            foreach (object part in Parts)
                writer.WriteObject(part.GetType().Name, new PartSerializer(part));
        }

        void IC1Serializable.Deserialize(C1ReaderBase reader)
        {
            INotify saved = notify;
            Notify = null;
            while (reader.ReadProp())
            {
                switch (reader.PropName)
                {
                    case nameof(BarCodeDirection): BarCodeDirection = reader.ReadEnum<BarDirection>(); break;
                    case nameof(CaptionGrouping): CaptionGrouping = reader.ReadBool(); break;
                    case nameof(CaptionPosition): CaptionPosition = reader.ReadEnum<BarCodeCaptionPosition>(); break;
                    case nameof(CheckSumEnabled): CheckSumEnabled = reader.ReadBool(); break;
                    case nameof(TextAlign): TextAlign = reader.ReadEnum<BarCodeCaptionAlignment>(); break;
                    case nameof(SupplementNumber): SupplementNumber = reader.ReadString(); break;
                    default:
                        foreach (object part in Parts)
                            if (part.GetType().Name == reader.PropName)
                                reader.ReadObject(new PartSerializer(part), null);
                        break;
                }
            }
            Notify = saved;
        }

        void IC1Serializable.ReadProp(C1ReaderBase reader)
        {
        }

        /// <summary>Writes and reads the settable properties of an option group (encodings as code pages).</summary>
        private sealed class PartSerializer : IC1Serializable
        {
            private readonly object part;

            public PartSerializer(object part)
            {
                this.part = part;
            }

            public void Serialize(C1WriterBase writer)
            {
                foreach (PropertyInfo p in Settable(part.GetType()))
                {
                    object v = p.GetValue(part, null);
                    if (v is System.Text.Encoding e)
                        writer.WriteInt(p.Name, e.CodePage);
                    else if (v != null)
                        writer.WriteString(p.Name, SerializationFormat.ToText(v));
                }
            }

            public void Deserialize(C1ReaderBase reader)
            {
                while (reader.ReadProp())
                {
                    PropertyInfo p = part.GetType().GetProperty(reader.PropName);
                    if (p == null || !p.CanWrite)
                        continue;
                    if (p.PropertyType == typeof(System.Text.Encoding))
                        p.SetValue(part, System.Text.Encoding.GetEncoding(reader.ReadInt()), null);
                    else
                        p.SetValue(part, SerializationFormat.FromText(reader.ReadString(), p.PropertyType), null);
                }
            }

            public void ReadProp(C1ReaderBase reader)
            {
            }
        }
    }

    /// <summary>The size of a barcode symbol in modules (the narrowest bar or cell).</summary>
    public static class BarCodeMeasure
    {
        /// <summary>
        /// The number of modules across the symbol of <paramref name="text"/>, and whether the code is
        /// two-dimensional; 0 when the text cannot be encoded.
        /// </summary>
        public static int GetModuleCount(BarCodeEnum type, string text, out bool twoD)
        {
            BitMatrix m = BarCodePainter.Encode(type, text, null);
            twoD = m != null && m.Height > 1;
            return m == null ? 0 : m.Width;
        }
    }

    /// <summary>Draws a barcode in a box: ZXing.Net encodes the text, and the modules are scaled into the box.</summary>
    internal static class BarCodePainter
    {
        private static BarcodeFormat? ToZXing(BarCodeEnum type)
        {
            switch (type)
            {
                case BarCodeEnum.QRCode: return BarcodeFormat.QR_CODE;
                case BarCodeEnum.DataMatrix: return BarcodeFormat.DATA_MATRIX;
                case BarCodeEnum.Pdf417: return BarcodeFormat.PDF_417;
                case BarCodeEnum.Code_2_of_5:
                case BarCodeEnum.Interleaved2of5: return BarcodeFormat.ITF;
                case BarCodeEnum.Ansi39:
                case BarCodeEnum.Ansi39x:
                case BarCodeEnum.Code39:
                case BarCodeEnum.Code39x: return BarcodeFormat.CODE_39;
                case BarCodeEnum.Code93:
                case BarCodeEnum.Code93x: return BarcodeFormat.CODE_93;
                case BarCodeEnum.Code_128_A:
                case BarCodeEnum.Code_128_B:
                case BarCodeEnum.Code_128_C:
                case BarCodeEnum.Code_128auto: return BarcodeFormat.CODE_128;
                case BarCodeEnum.EAN_8: return BarcodeFormat.EAN_8;
                case BarCodeEnum.EAN_13: return BarcodeFormat.EAN_13;
                case BarCodeEnum.UPC_A: return BarcodeFormat.UPC_A;
                case BarCodeEnum.UPC_E0:
                case BarCodeEnum.UPC_E1: return BarcodeFormat.UPC_E;
                case BarCodeEnum.Codabar: return BarcodeFormat.CODABAR;
                case BarCodeEnum.PostNet: return BarcodeFormat.PLESSEY;
                case BarCodeEnum.RSS14: return BarcodeFormat.RSS_14;
                // Symbologies without a case here, such as Code49, MicroPDF417 or the GS1
                // composites, give null, so this stub measures them as 0 modules and draws nothing
                // for them, while the C1 barcode engine renders them.
                default: return null;
            }
        }

        /// <summary>The modules of the symbol, or null when the text cannot be encoded.</summary>
        public static BitMatrix Encode(BarCodeEnum type, string text, BarcodeOptions options)
        {
            BarcodeFormat? format = ToZXing(type);
            if (format == null || string.IsNullOrEmpty(text))
                return null;
            try
            {
                // The text is encoded by ZXing.Net with no quiet zone rather than by the C1
                // encoder, so the module count and the symbol come from ZXing's matrix.
                var hints = new Dictionary<EncodeHintType, object> { { EncodeHintType.MARGIN, 0 } };
                if (format == BarcodeFormat.QR_CODE && options != null)
                {
                    // Only the QR error level and version reach the encoder; this stub ignores the
                    // option groups of the other symbologies, CheckSumEnabled, SupplementNumber
                    // and BarCodeDirection, which the C1 engine applies when it builds the symbol.
                    hints[EncodeHintType.ERROR_CORRECTION] = new[] { ZXing.QrCode.Internal.ErrorCorrectionLevel.L, ZXing.QrCode.Internal.ErrorCorrectionLevel.M, ZXing.QrCode.Internal.ErrorCorrectionLevel.Q, ZXing.QrCode.Internal.ErrorCorrectionLevel.H }[(int)options.QRCode.ErrorLevel];
                    if (options.QRCode.Version > 0)
                        hints[EncodeHintType.QR_VERSION] = options.QRCode.Version;
                }
                return new MultiFormatWriter().encode(text, format.Value, 0, 0, hints);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// This stub paints only the dark modules in the style's ForeColor and leaves out the
        /// caption text that C1 draws where CaptionPosition says. It also ignores SizeOptions: 1D
        /// bars stretch to the full box height, and 2D symbols get the largest square modules that
        /// fit, centred in the box.
        /// </summary>
        public static void Draw(Graphics g, RenderBarCode barCode, RectangleF box)
        {
            BitMatrix m = Encode(barCode.BarCodeType, barCode.Text, barCode.Options);
            if (m == null || box.Width <= 0 || box.Height <= 0)
                return;
            bool twoD = m.Height > 1;
            float mw = box.Width / m.Width;
            float mh = twoD ? box.Height / m.Height : box.Height;
            if (twoD)
                mw = mh = Math.Min(mw, mh);
            float x0 = box.X + (box.Width - mw * m.Width) / 2, y0 = box.Y + (box.Height - (twoD ? mh * m.Height : box.Height)) / 2;
            using (var brush = new SolidBrush(barCode.Style.ForeColor))
            {
                for (int y = 0; y < m.Height; y++)
                    for (int x = 0; x < m.Width; x++)
                        if (m[x, y])
                            g.FillRectangle(brush, x0 + x * mw, y0 + y * mh, mw, mh);
            }
        }
    }
}
