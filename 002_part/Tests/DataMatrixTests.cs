/*
 * Checks that DataMatrix text comes back from its image, that the image gets the requested symbol
 * size and shape, and that text it cannot encode raises BarCodeException. Read decodes an image
 * with ZXing's DataMatrixReader and returns null when no symbol is found. Each test builds its own
 * DataMatrix, so the tests share no state.
 */
using System.Drawing;
using C1.BarCode;
using Xunit;
using ZXing;
using ZXing.Common;

public class DataMatrixTests
{
    private static string Read(Bitmap image)
    {
        var reader = new ZXing.Datamatrix.DataMatrixReader();
        // Row-major gray buffer: pixel (x, y) sits at index y * Width + x. Only the red channel is
        // taken as the gray level, which equals the luminance for pixels whose three channels
        // match, as black and white modules do.
        var pixels = new byte[image.Width * image.Height];
        for (int y = 0; y < image.Height; y++)
            for (int x = 0; x < image.Width; x++)
                pixels[y * image.Width + x] = image.GetPixel(x, y).R;
        var source = new RGBLuminanceSource(pixels, image.Width, image.Height, RGBLuminanceSource.BitmapFormat.Gray8);
        // The reader returns null when it finds no symbol, so ?. makes Read return null and the
        // assertion fails instead of throwing NullReferenceException.
        return reader.decode(new BinaryBitmap(new HybridBinarizer(source)))?.Text;
    }

    [Fact]
    public void EncodesTextAsADataMatrixWithAQuietZone()
    {
        var barcode = new DataMatrix { Text = "CVSoil 0042", ModuleSize = 3 };
        using (Bitmap image = barcode.GetImage())
        {
            Assert.Equal("CVSoil 0042", Read(image));
            // a square symbol of 16 modules plus 4 modules of quiet zone on each side
            Assert.Equal((16 + 8) * 3, image.Width);
            Assert.Equal(image.Width, image.Height);
            // With 3-pixel modules the quiet zone covers x = 0..11, so x = 11 must be white. x =
            // 12 is the first module column, which belongs to the solid left edge of the ECC200
            // finder pattern and so is black at any row.
            Assert.Equal(Color.White.ToArgb(), image.GetPixel(4 * 3 - 1, image.Height / 2).ToArgb());
            Assert.Equal(Color.Black.ToArgb(), image.GetPixel(4 * 3, image.Height / 2).ToArgb());
        }
    }

    [Fact]
    public void SymbolSizeAndShape()
    {
        // Square24 at one pixel per module gives 24 + 8 = 32 pixels across.
        var fixedSize = new DataMatrix { Text = "1", ModuleSize = 1, SquareSymbolSize = DataMatrixEcc200SymbolSize.Square24 };
        using (Bitmap image = fixedSize.GetImage())
            Assert.Equal(24 + 8, image.Width);
        var rectangular = new DataMatrix { Text = "12345", ModuleSize = 1, SquareSymbolSize = DataMatrixEcc200SymbolSize.Rectangular8x18 };
        using (Bitmap image = rectangular.GetImage())
        {
            // Rectangular8x18 has 18 columns and 8 rows, each with 4 quiet modules on both sides,
            // giving 26 by 16 pixels.
            Assert.Equal(18 + 8, image.Width);
            Assert.Equal(8 + 8, image.Height);
        }
    }

    private class SmallBuffer : DataMatrix
    {
        /// <summary>
        /// A four-byte buffer is too small for the five bytes of "12345", which the third case
        /// below relies on.
        /// </summary>
        public override int BufferSize { get { return 4; } }
    }

    [Fact]
    public void TextThatCannotBeEncodedThrows()
    {
        // The cases are no text set, a mode other than ECC200, text longer than the buffer, and
        // 100 characters forced into a 10 x 10 symbol.
        Assert.Throws<BarCodeException>(() => new DataMatrix().GetImage());
        Assert.Throws<BarCodeException>(() => new DataMatrix { Text = "x", EccMode = DataMatrixEccMode.ECC140 }.GetImage());
        Assert.Throws<BarCodeException>(() => new SmallBuffer { Text = "12345" }.GetImage());
        Assert.Throws<BarCodeException>(() => new DataMatrix { Text = new string('a', 100), SquareSymbolSize = DataMatrixEcc200SymbolSize.Square10 }.GetImage());
    }
}
