/*
 * AfterBuild turns Text into the Modules grid. It rejects any mode but ECC200 and copies the text
 * into the rl buffer as code page 28591 bytes. It then turns SquareSymbolSize and EncodingMode
 * into ZXing encode hints, encodes the buffered text and copies the resulting BitMatrix into
 * Modules. Failures surface as BarCodeException.
 */
using System.Collections.Generic;
using C1.BarCode;
using ZXing;
using ZXing.Datamatrix;
using ZXing.Datamatrix.Encoder;

/// <summary>
/// A DataMatrix ECC200 symbol: the text goes into the data buffer (ISO-8859-1, at most BufferSize bytes) and is
/// encoded by ZXing.Net with the chosen symbol size or shape and the first encodation mode.
/// </summary>
class DataMatrix : DataMatrixBase
{
    protected override void AfterBuild()
    {
        if (EccMode != DataMatrixEccMode.ECC200)
            throw new BarCodeException("Only ECC200 DataMatrix symbols can be encoded.");
        System.Text.Encoding latin1 = System.Text.Encoding.GetEncoding(28591);
        // The byte count is checked first, so text that does not fit gives a BarCodeException
        // before GetBytes can run out of room in rl. Code page 28591 gives one byte per character,
        // so the limit is effectively the character count.
        if (latin1.GetByteCount(Text) > rl.Length)
            throw new BarCodeException("The text is too long for the data buffer.");
        int count = latin1.GetBytes(Text, 0, Text.Length, rl, 0);

        var hints = new Dictionary<EncodeHintType, object>();
        string size = SquareSymbolSize.ToString();
        if (SquareSymbolSize == DataMatrixEcc200SymbolSize.SquareAuto)
        {
            hints[EncodeHintType.DATA_MATRIX_SHAPE] = SymbolShapeHint.FORCE_SQUARE;
        }
        else if (SquareSymbolSize == DataMatrixEcc200SymbolSize.RectangularAuto)
        {
            hints[EncodeHintType.DATA_MATRIX_SHAPE] = SymbolShapeHint.FORCE_RECTANGLE;
        }
        else
        {
            // "Square24" is 24 x 24 modules, "Rectangular8x18" is 8 rows of 18 modules
            string[] rowsColumns = size.Substring(size.StartsWith("Square") ? 6 : 11).Split('x');
            int rows = int.Parse(rowsColumns[0]);
            int columns = rowsColumns.Length > 1 ? int.Parse(rowsColumns[1]) : rows;
            // Dimension takes width first, so columns go first. Setting MIN_SIZE and MAX_SIZE to
            // the same value leaves the writer exactly one allowed size.
            hints[EncodeHintType.MIN_SIZE] = new Dimension(columns, rows);
            hints[EncodeHintType.MAX_SIZE] = new Dimension(columns, rows);
        }
        // Indexed by the integer value of EncodingMode, so this relies on the enum members after
        // Auto following this order. Slot 0 is never read, because Auto skips the hint.
        int[] modes = { -1, Encodation.ASCII, Encodation.C40, Encodation.TEXT, Encodation.X12, Encodation.EDIFACT, Encodation.BASE256 };
        if (EncodingMode != DataMatrixEcc200EncodingMode.Auto)
            hints[EncodeHintType.DATA_MATRIX_DEFAULT_ENCODATION] = modes[(int)EncodingMode];

        ZXing.Common.BitMatrix matrix;
        try
        {
            // The text is rebuilt from the bytes in rl, so the writer sees the text as stored in
            // the buffer.
            matrix = new DataMatrixWriter().encode(latin1.GetString(rl, 0, count), BarcodeFormat.DATA_MATRIX, 0, 0, hints);
        }
        catch (System.ArgumentException e)
        {
            // ZXing raises ArgumentException when, for example, the data fits no allowed symbol
            // size. Wrapping it gives callers the single BarCodeException type that the tests
            // expect.
            throw new BarCodeException(e.Message);
        }
        // BitMatrix is indexed [x, y] (column, row) while Modules is [row, column], hence the
        // swapped indices in the copy.
        Modules = new bool[matrix.Height, matrix.Width];
        for (int y = 0; y < matrix.Height; y++)
        {
            for (int x = 0; x < matrix.Width; x++)
                Modules[y, x] = matrix[x, y];
        }
    }
}
