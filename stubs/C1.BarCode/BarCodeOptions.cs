// Stand-in for the option classes of C1.BarCode that 007's barcode fields keep and save (QR code, DataMatrix, PDF417,
// MicroPDF417, Code49, GS1 composite, RSS expanded stacked), their enumerations, and the change callback INotify.
using System.Text;

namespace C1.BarCode
{
    /// <summary>Receives a change of a barcode option.</summary>
    public interface INotify
    {
        void ChangeValue(object value);
    }

    public enum BarDirection
    {
        LeftToRight,
        RightToLeft,
        TopToBottom,
        BottomToTop,
    }

    public enum BarCodeCaptionPosition
    {
        None,
        Above,
        Below,
    }

    public enum BarCodeCaptionAlignment
    {
        Left,
        Center,
        Right,
    }

    public enum BarCodeSizeMode
    {
        Default,
        Stretch,
        Fit,
    }

    public enum QRCodeModel
    {
        Model1,
        Model2,
    }

    public enum QRCodeErrorLevel
    {
        Low,
        Medium,
        Quality,
        High,
    }

    public enum QRCodeMask
    {
        Auto,
        Mask000,
        Mask001,
        Mask010,
        Mask011,
        Mask100,
        Mask101,
        Mask110,
        Mask111,
    }

    public enum PDF417Type
    {
        Normal,
        Simple,
    }

    public enum MicroPDF417CompactionMode
    {
        Auto,
        TextCompactionMode,
        NumericCompactionMode,
        ByteCompactionMode,
    }

    public enum MicroPDF417Version
    {
        ColumnPriorAuto,
        RowPriorAuto,
    }

    public enum GS1CompositeType
    {
        None,
        CCA,
    }

    /// <summary>Base of the option groups: each change is passed to the owner's callback.</summary>
    public abstract class BarCodeOptionsBase
    {
        public INotify Notify { get; set; }

        protected void Changed(object value) => Notify?.ChangeValue(value);
    }

    public class QRCodeOptions : BarCodeOptionsBase
    {
        private QRCodeModel model = QRCodeModel.Model2;
        private QRCodeErrorLevel errorLevel = QRCodeErrorLevel.Low;
        private int version = -1;
        private QRCodeMask mask;
        private bool connection;
        private int connectionNumber;
        private Encoding encoding = Encoding.UTF8;

        public QRCodeModel Model { get => model; set { model = value; Changed(value); } }
        public QRCodeErrorLevel ErrorLevel { get => errorLevel; set { errorLevel = value; Changed(value); } }
        /// <summary>Symbol version 1-40, or -1 to choose it from the data.</summary>
        public int Version { get => version; set { version = value; Changed(value); } }
        public QRCodeMask Mask { get => mask; set { mask = value; Changed(value); } }
        public bool Connection { get => connection; set { connection = value; Changed(value); } }
        public int ConnectionNumber { get => connectionNumber; set { connectionNumber = value; Changed(value); } }
        public Encoding Encoding { get => encoding; set { encoding = value; Changed(value); } }
    }

    public class DataMatrixOptions : BarCodeOptionsBase
    {
        private DataMatrixEccMode eccMode = DataMatrixEccMode.ECC200;
        private DataMatrixEcc200SymbolSize ecc200SymbolSize;
        private DataMatrixEcc200EncodingMode ecc200EncodingMode;
        private DataMatrixEcc000_140SymbolSize ecc000_140SymbolSize;
        private bool structuredAppend;
        private int structureNumber;
        private byte fileIdentifier;

        public DataMatrixEccMode EccMode { get => eccMode; set { eccMode = value; Changed(value); } }
        public DataMatrixEcc200SymbolSize Ecc200SymbolSize { get => ecc200SymbolSize; set { ecc200SymbolSize = value; Changed(value); } }
        public DataMatrixEcc200EncodingMode Ecc200EncodingMode { get => ecc200EncodingMode; set { ecc200EncodingMode = value; Changed(value); } }
        public DataMatrixEcc000_140SymbolSize Ecc000_140SymbolSize { get => ecc000_140SymbolSize; set { ecc000_140SymbolSize = value; Changed(value); } }
        public bool StructuredAppend { get => structuredAppend; set { structuredAppend = value; Changed(value); } }
        public int StructureNumber { get => structureNumber; set { structureNumber = value; Changed(value); } }
        public byte FileIdentifier { get => fileIdentifier; set { fileIdentifier = value; Changed(value); } }
    }

    public class PDF417Options : BarCodeOptionsBase
    {
        private int column = -1, row = -1, errorLevel = -1;
        private PDF417Type type;

        public int Column { get => column; set { column = value; Changed(value); } }
        public int Row { get => row; set { row = value; Changed(value); } }
        public int ErrorLevel { get => errorLevel; set { errorLevel = value; Changed(value); } }
        public PDF417Type Type { get => type; set { type = value; Changed(value); } }
    }

    public class MicroPDF417Options : BarCodeOptionsBase
    {
        private MicroPDF417CompactionMode compactionMode;
        private int fileID, segmentCount, segmentIndex;
        private MicroPDF417Version version;

        public MicroPDF417CompactionMode CompactionMode { get => compactionMode; set { compactionMode = value; Changed(value); } }
        public int FileID { get => fileID; set { fileID = value; Changed(value); } }
        public int SegmentCount { get => segmentCount; set { segmentCount = value; Changed(value); } }
        public int SegmentIndex { get => segmentIndex; set { segmentIndex = value; Changed(value); } }
        public MicroPDF417Version Version { get => version; set { version = value; Changed(value); } }
    }

    public class Code49Options : BarCodeOptionsBase
    {
        private bool grouping;
        private int group;

        public bool Grouping { get => grouping; set { grouping = value; Changed(value); } }
        public int Group { get => group; set { group = value; Changed(value); } }
    }

    public class GS1CompositeOptions : BarCodeOptionsBase
    {
        private GS1CompositeType type;
        private string value;

        public GS1CompositeType Type { get => type; set { type = value; Changed(value); } }
        public string Value { get => value; set { this.value = value; Changed(value); } }
    }

    public class RssExpandedStackedOptions : BarCodeOptionsBase
    {
        private int rowCount = 2;

        public int RowCount { get => rowCount; set { rowCount = value; Changed(value); } }
    }
}
