/*
 * Measures and renders rich text through a hidden RichTextBox by filling a FORMATRANGE-style
 * structure and sending it to the control with SendMessage. Callers set RtfText, and optionally
 * BackgroundColor, then measure with MeasureTextHeight, draw directly with PrintRange, or draw
 * through an intermediate metafile with DrawAsImage. All three rewrite the shared tFormatRange
 * field's rectangles and device contexts on each call. Pixel positions are converted to twips, at
 * 1440 per inch, using the device DPI.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Runtime.InteropServices;

internal class RichTextFormatter : IDisposable
{
	#region Private members

	/// <summary>
	/// Sent with wParam 0 to only measure, and with 1 to render into the given device context.
	/// </summary>
	internal const int EmFormatRange = 1081;
	RichTextBox _txtBox;

	#region nested structures
	private struct CharRange {
		public int StartPosition;
		public int EndPosition;
	};

	/// <summary>
	/// Field order and types mirror the native layout passed by reference to SendMessage, so
	/// reordering or retyping any field breaks marshaling.
	/// </summary>
	private struct FormatRangeData {
        public IntPtr Hdc;
        public IntPtr HdcTarget;
        public TwipRect Area;
		public TwipRect PageArea; 
		public CharRange Range; 
	};

	private struct TwipRect {
		public int Left, Top, Right, Bottom;
	}
	#endregion nested structures

    [DllImport("user32.dll", CharSet = CharSet.Auto)]
    private static extern int SendMessage(IntPtr hWnd, int msg, int wp, ref FormatRangeData lp);

    [DllImport("user32.dll", CharSet = CharSet.Auto)]
    private static extern int SendMessage(IntPtr hWnd, int msg, int wp, IntPtr lp);

    private FormatRangeData tFormatRange;

    public RichTextFormatter()
    {
        // Start 0 and end -1 select the whole text for every format call.
        tFormatRange.Range.StartPosition = 0;
        tFormatRange.Range.EndPosition = -1;
    }
            
	/// <summary>
	/// The control is created on first access, including after Dispose has cleared it.
	/// </summary>
	private RichTextBox TxtBox {
		get {
			if(_txtBox == null) {
				_txtBox = new RichTextBox();
			}

			return _txtBox;
		}
	}
	#endregion

	#region Public members
	public System.Drawing.Color BackgroundColor {
		get { return TxtBox.BackColor; }
		set {
			// Transparent is ignored, and translucent colors are made opaque with the same RGB,
			// e.g. alpha 128 red becomes alpha 255 red.
			if(value != System.Drawing.Color.Transparent) {
				if(value.A != 255)
					TxtBox.BackColor = Color.FromArgb(255, value);
				else if(TxtBox.BackColor != value)
					TxtBox.BackColor = value;
			}
		}
	}

	public string RtfText {
		get { return TxtBox.Rtf; }
		set {
			if(TxtBox.Rtf != value) {
				TxtBox.Rtf = value;
			}
		}
	}

	public int MeasureTextHeight(Graphics graphicsDevice, int calculateWidth) {
		Graphics destGraphics=null;
		int calculateHeight=0;
		try {
			destGraphics = this.TxtBox.CreateGraphics();
			tFormatRange.Area.Left=0;
			tFormatRange.Area.Top=0;
			// Width becomes twips, so 480 px at 96 dpi gives 7200; the bottom of 14400 twips caps
			// the layout at ten inches.
			tFormatRange.Area.Right=(int)((1440*calculateWidth)/destGraphics.DpiX);
			tFormatRange.Area.Bottom=14400;
			tFormatRange.PageArea = tFormatRange.Area; 

            IntPtr hwnd = destGraphics.GetHdc();
            tFormatRange.Hdc = hwnd; 
            tFormatRange.HdcTarget = hwnd; 

			SendMessage(this.TxtBox.Handle, EmFormatRange, 0, ref tFormatRange);
			destGraphics.ReleaseHdc(hwnd);
			// Area.Bottom is read back after the message and converted to pixels, so 1440 twips at
			// 96 dpi yields 96.
			calculateHeight= (int)((tFormatRange.Area.Bottom*destGraphics.DpiY)/1440);
		}
		finally
		{
			if(destGraphics != null)
			{
				destGraphics.Dispose();
			}
		}

		return calculateHeight;
	}

	public void PrintRange(Graphics g,int x,int y,int width,int height){
		// Each axis uses its own DPI, so x 96 with width 192 at 96 dpi maps to Left 1440 and Right
		// 4320 twips.
		tFormatRange.Area.Left   = (int)((1440*x)/g.DpiX);
		tFormatRange.Area.Right  = (int)((1440*(x+width))/g.DpiX);
		tFormatRange.Area.Top    = (int)((1440*y)/g.DpiY);
		tFormatRange.Area.Bottom = (int)((1440*(y+height))/g.DpiY);
		tFormatRange.PageArea = tFormatRange.Area; 

        IntPtr hwnd = g.GetHdc();
        tFormatRange.Hdc = hwnd; 
        tFormatRange.HdcTarget = hwnd; 

		// The HDC taken from g is released right after rendering, before g is used again.
		SendMessage(this.TxtBox.Handle, EmFormatRange, 1, ref tFormatRange);
		g.ReleaseHdc(hwnd);
	}

    /// <summary>
    /// Draw the image to the given graphics with specified location and size.
    /// </summary>
    public void DrawAsImage(Graphics g, int x, int y, int width, int height) 
    {
        Graphics graphicsControl = null;
        Graphics graphicsTarget = null;
        Metafile metafile = null;
        IntPtr graphicsTargethDC = IntPtr.Zero;
        IntPtr graphicsControlhDC = IntPtr.Zero;

        try
        {
            // Non-positive sizes return before any GDI object is created.
            if (width <= 0 || height <= 0)
            {
                return;
            }

            // Dummy metafile and create a Graphics using given width and height
            // The width and height here construct a canvas to stor the infomation of rich text, the graphics creates a drawing surface
            // in this canvas, any drawing operations with this Graphics will be stored in canvas.
            // This BMP surface is only a viritual one, not displayed.
            graphicsControl = TxtBox.CreateGraphics();
            graphicsControlhDC = graphicsControl.GetHdc();
            // The control's HDC serves as the reference device for a pixel frame of width by
            // height. The control graphics is then released and nulled, so the finally block does
            // not release it twice.
            metafile = new Metafile(graphicsControlhDC, new Rectangle(0, 0, width, height), MetafileFrameUnit.Pixel, EmfType.EmfOnly);
            if (graphicsControl != null)
            {
                if (graphicsControlhDC != IntPtr.Zero)
                {
                    graphicsControl.ReleaseHdc(graphicsControlhDC);
                    graphicsControlhDC = IntPtr.Zero;
                }
                graphicsControl.Dispose();
                graphicsControl = null;
            }
            
            graphicsTarget = Graphics.FromImage(metafile);
			
			// Draw rich text to the metafile
			tFormatRange.Area.Left = (int)((0) / graphicsTarget.DpiX);
			// The rectangle starts at the metafile origin; x and y are applied only when the
			// metafile is drawn into g.
			tFormatRange.Area.Right = (int)((1440 * width) / graphicsTarget.DpiX);
			tFormatRange.Area.Top = (int)((0) / g.DpiY);
			tFormatRange.Area.Bottom = (int)((1440 * height) / graphicsTarget.DpiY);
			tFormatRange.PageArea = tFormatRange.Area;

			graphicsTargethDC = graphicsTarget.GetHdc();
            tFormatRange.Hdc = graphicsTargethDC;
            tFormatRange.HdcTarget = graphicsTargethDC;

            SendMessage(this.TxtBox.Handle, EmFormatRange, 1, ref tFormatRange);
            graphicsTarget.ReleaseHdc(graphicsTargethDC);

            // The target graphics is disposed before the metafile is drawn, which completes the
            // recording.
            if (graphicsTarget != null)
            {
                graphicsTarget.Dispose();
                graphicsTarget = null;
            }
            
            // Finally draw the metafile to the destination graphics directly
            g.DrawImage(metafile, x, y, width, height);
        }
        catch 
        {
        }
        finally
        {
            // Exceptions from any step are swallowed; this cleanup disposes whichever objects are
            // still held.
            if (graphicsControl != null)
            {
                if (graphicsControlhDC != IntPtr.Zero)
                {
                    graphicsControl.ReleaseHdc(graphicsControlhDC);
                    graphicsControlhDC = IntPtr.Zero;
                }
                graphicsControl.Dispose();
            }
			if(graphicsTarget !=null)
			{
				graphicsTarget.Dispose();
			}
			if (metafile != null)
            {
                metafile.Dispose();
            }
        }
    }

	//Need to do this if the hdc hasn't been released for some reasons,eg.,print job was aborted.
    public void FlushFormatCache()
    {
        // A null lParam tells the control to free its cached formatting information.
        SendMessage(this.TxtBox.Handle, EmFormatRange, 0, IntPtr.Zero);
    }
	#endregion

	/// <summary>
	/// Each HDC stored in tFormatRange is already released after use, so only the control needs
	/// disposing.
	/// </summary>
	public void Dispose() {
		if(_txtBox != null) {
			_txtBox.Dispose();
			_txtBox = null;
		}
	}
}
