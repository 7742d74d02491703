// Stand-in for C1.BarCode.BarCodeBase: a symbol of square modules (set by a subclass's encoder) drawn with its margins.
using System;
using System.Drawing;

namespace C1.BarCode
{
    public abstract class BarCodeBase
    {
        /// <summary>The text to encode.</summary>
        public string Text;

        /// <summary>The symbol, [row, column], true for a dark module; set by the encoder.</summary>
        protected bool[,] Modules;

        // the data buffer of the encoder
        protected byte[] rl;

        // the size of a module in pixels
        protected double m = 2;

        // the margins around the symbol in pixels
        protected BarCodeMargins af = new BarCodeMargins();

        public double ModuleSize
        {
            get { return m; }
            set { m = value; }
        }

        /// <summary>
        /// Checks the text before the symbol is built; a subclass builds the symbol after this.
        /// </summary>
        protected virtual void Prepare()
        {
            if (string.IsNullOrEmpty(Text))
                throw new BarCodeException();
        }

        /// <summary>
        /// Sets the margins (the quiet zone); none by default.
        /// </summary>
        protected virtual void ApplyMargins()
        {
            af.Left = af.Top = af.Right = af.Bottom = 0;
        }

        /// <summary>
        /// Builds the symbol and draws it, black on white, with its margins.
        /// </summary>
        public Bitmap GetImage()
        {
            Prepare();
            ApplyMargins();
            int rows = Modules.GetLength(0), columns = Modules.GetLength(1);
            int width = (int)Math.Ceiling(af.Left + columns * m + af.Right);
            int height = (int)Math.Ceiling(af.Top + rows * m + af.Bottom);
            var bitmap = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.White);
                for (int r = 0; r < rows; r++)
                {
                    for (int c = 0; c < columns; c++)
                    {
                        if (Modules[r, c])
                            g.FillRectangle(Brushes.Black, (float)(af.Left + c * m), (float)(af.Top + r * m), (float)m, (float)m);
                    }
                }
            }
            return bitmap;
        }
    }

    public class BarCodeMargins
    {
        public double Left;
        public double Top;
        public double Right;
        public double Bottom;
    }

    public class BarCodeException : Exception
    {
        public BarCodeException()
            : base("The text cannot be encoded as this barcode.")
        {
        }

        public BarCodeException(string message)
            : base(message)
        {
        }
    }
}
