using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using System.Text;
using System.Windows.Forms;
using C1.Pdf;
using C1.Util;

/// <summary>
/// A subclass of <see cref="RichTextBox"/> adding possibility to measure text height.
/// </summary>
class RtfTextBox : System.Windows.Forms.RichTextBox
{
    /// <summary>
    /// Disposes the reference DC and frees the RichEdit library.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        base.Dispose(disposing);
        _refdc.Dispose();

        // Free richedit control library, if loaded.
        if (hLibrary != IntPtr.Zero)
        {
            FreeLibrary(hLibrary);
            hLibrary = IntPtr.Zero;
        }
    }

    /// <summary>
    /// If true then the RichEdit 5.0 control could not be used and the default control is used instead.
    /// </summary>
    static bool _useDefaultControl = false;

    const int WM_USER = 0x0400;
    const int WS_EX_TRANSPARENT = 0x0020;
    const int EM_FORMATRANGE = 1081;
    const int EM_SETTYPOGRAPHYOPTIONS = 1226;
    const int TO_ADVANCEDTYPOGRAPHY = 1;

    [StructLayout(LayoutKind.Sequential)]
    struct NativeRect
    {
        internal int Left;
        internal int Top;
        internal int Right;
        internal int Bottom;
    };

    [StructLayout(LayoutKind.Sequential)]
    struct FormatRange
    {
        internal IntPtr Hdc;
        internal IntPtr HdcTarget;
        internal NativeRect Bounds;
        internal NativeRect PageBounds;
        internal int CharRangeMin;
        internal int CharRangeMax;
    };

    [DllImport("USER32.DLL", CharSet = CharSet.Auto)]
    static extern int SendMessage(IntPtr hwnd, int wMsg, int wParam, ref FormatRange lp);

    [DllImport("USER32.DLL", CharSet = CharSet.Auto)]
    static extern int SendMessage(IntPtr hwnd, int wMsg, int wParam, int lp);

    [DllImport("Kernel32.dll", CharSet = CharSet.Auto)]
    private static extern IntPtr LoadLibrary(string lpLibFileName);

    [DllImport("Kernel32.dll", CharSet = CharSet.Auto)]
    private static extern bool FreeLibrary(IntPtr hLibModule);

    IntPtr hLibrary = IntPtr.Zero;

    protected override CreateParams CreateParams
    {
        get
        {
            CreateParams createParams = base.CreateParams;
            createParams.ExStyle |= WS_EX_TRANSPARENT;
            if (!_useDefaultControl)
            {
                hLibrary = LoadLibrary("msftedit.dll");
                if (hLibrary != IntPtr.Zero)
                {
                    createParams.ClassName = "RichEdit50W";
                }
            }

            return createParams;
        }
    }
    protected override void OnHandleCreated(EventArgs e)
    {
        // Turn on advanced typography
        SendMessage(Handle, EM_SETTYPOGRAPHYOPTIONS, TO_ADVANCEDTYPOGRAPHY, TO_ADVANCEDTYPOGRAPHY);
        base.OnHandleCreated(e);
    }

    private int Render(ref FormatRange fmt, bool measureOnly, out int nextChar)
    {
        // wParam 0 only measures; nonzero also draws into the DC.
        nextChar = SendMessage(Handle, EM_FORMATRANGE, measureOnly ? 0 : 1, ref fmt);
        // A format call with a zero lParam frees the formatting data the control caches after
        // EM_FORMATRANGE, so it has to follow every render or measure.
        SendMessage(Handle, EM_FORMATRANGE, 0, 0);
        // The control shrinks Bounds.Bottom to the area actually filled, so this difference is the
        // used height in twips, not the requested one.
        return fmt.Bounds.Bottom - fmt.Bounds.Top;
    }

    private ReferenceDC _refdc = new ReferenceDC(true);

    /// <summary>
    /// Creates the RtfTextBox control instance with specified rtf text, font and brush.
    /// </summary>
    /// <param name="text">RTF text to be displayed.</param>
    /// <param name="font">Font used to show text.</param>
    /// <param name="brush">Brush used to show text.</param>
    /// <returns>The RtfTextBox control instance.</returns>
    public static RtfTextBox CreateRichText(string text, Font font, Brush brush)
    {
        RtfTextBox rtb = new RtfTextBox();
        try
        {
            // Check that the RichEdit 5.0 control can be used.
            if(!_useDefaultControl)
            {
                rtb.SelectAll();
            }
        }
        catch
        {
            // The RichEdit 5.0 control failed.
            // Create a new RtfTextBox using the default control.
            _useDefaultControl = true;
            rtb = new RtfTextBox();
        }

        var actualText = EscapeUnicode(text);

        // Only text starting with an RTF header is loaded as RTF; anything else is treated as
        // plain text.
        if (actualText.StartsWith("{\\rtf1"))
        {
            rtb.Rtf = actualText;
        }
        else
        {
            rtb.Clear();
            if (brush is SolidBrush sBrush)
                rtb.ForeColor = sBrush.Color;
            if (font != null)
                rtb.Font = font;
            // A placeholder is written as plain text so the control produces RTF with the chosen
            // font and colour. Its spot in that RTF is then swapped for the escaped text.
            rtb.Text = "<X>";
            rtb.SelectAll();
            // actualText goes into the RTF as is, so any RTF control words it holds take effect.
            rtb.SelectedRtf = rtb.SelectedRtf.Replace("<X>", actualText);
        }
        return rtb;
    }

    /// <summary>
    /// Replaces non-ASCII characters with RTF unicode escapes.
    /// </summary>
    /// <param name="text">The text to escape.</param>
    /// <returns>The escaped text.</returns>
    private static string EscapeUnicode(string text)
    {
        // When this check fails, the text is used unchanged with no escaping.
        if (!C1PdfDocumentBase.NeedsUnicode(text))
        {
            return text;
        }
        bool afterBackslash = false;
        StringBuilder sb = new StringBuilder();
        for (int i = 0; i < text.Length; i++)
        {
            int ch = text[i];
            if (ch > 126)
            {
                if (afterBackslash)
                {
                    sb.AppendFormat("u{0}?", ch);
                    afterBackslash = false;
                }
                else
                {
                    // The trailing '?' is the fallback character that RTF readers without Unicode
                    // support show instead.
                    sb.AppendFormat("\\u{0}?", ch);
                }
            }
            else
            {
                sb.Append((char)ch);
                afterBackslash = ch == '\\' && !afterBackslash;
            }
        }
        return sb.ToString();
    }

    /// <summary>
    /// Measure text height for given width.
    /// </summary>
    /// <param name="width">The text width.</param>
    /// <returns>The text height.</returns>
    internal float GetTextHeight(float width)
    {
        RectangleF rc = RectangleF.Empty;
        rc.Width = width;
        rc.Height = MeasureText(_refdc.Hdc, rc, true);
        return rc.Height;
    }

    /// <summary>
    /// Creates metafile for rendering control's text at specific area.
    /// </summary>
    /// <param name="rc">Drawing area size.</param>
    /// <param name="firstChar">The index of the first character to render.</param>
    /// <param name="nextChar">The index of the first character that did not fit, or int.MaxValue if none fitted.</param>
    /// <returns>Generated metafile ready to be rendered.</returns>
    internal Metafile CreateMetafile(SizeF rc, int firstChar, out int nextChar)
    {
        Metafile mf = null;
        RectangleF rcFull = new RectangleF(0, 0, rc.Width, rc.Height);
        try
        {
            // Point frame units match the point sizes passed in, so the metafile area is rcFull in
            // points.
            mf = new Metafile(_refdc.Hdc, rcFull, MetafileFrameUnit.Point, EmfType.EmfOnly);
            RenderToMetafile(mf, rcFull, firstChar, out nextChar);
        }
        catch(Exception)
        {
            //Fall back to a bitmap compatible DC if the reference DC cannot be used
            using (var bmp = new Bitmap(1, 1))
            {
                using(var graphic = Graphics.FromImage(bmp))
                {
                    var hdc = graphic.GetHdc();
                    mf = new Metafile(hdc, rcFull, MetafileFrameUnit.Point, EmfType.EmfOnly);
                    RenderToMetafile(mf, rcFull, firstChar, out nextChar);
                    // The DC is released only after RenderToMetafile has finished drawing with it.
                    graphic.ReleaseHdc(hdc);
                }
            }
        }
        return mf;
    }

    private void RenderToMetafile(Metafile mf, RectangleF rcFull, int firstChar, out int nextChar)
    {
        using (var gr = Graphics.FromImage(mf))
        {
            IntPtr hdc = gr.GetHdc();
            FormatText(hdc, rcFull, false, firstChar, out nextChar);
            gr.ReleaseHdc(hdc);
        }
    }

    internal float MeasureText(IntPtr hdc, RectangleF rc, bool measureOnly)
    {
        int nPage;
        return FormatText(hdc, rc, measureOnly, 0, out nPage);
    }

    internal float FormatText(IntPtr hdc, RectangleF rc, bool measureOnly, int firstChar, out int nextChar)
    {
        //Convert to twips
        rc.X *= 20;
        rc.Y *= 20;
        rc.Width *= 20;
        rc.Height *= 20;

        NativeRect rc0 = new NativeRect();
        rc0.Left = (int)rc.X;
        rc0.Top = (int)rc.Y;
        rc0.Right = (int)rc.Right;
        // When measuring, the bottom is 720000 twips (36000 pt) so the whole text fits and the
        // full height is reported.
        rc0.Bottom = measureOnly ? 720000 : (int)rc.Bottom;
        FormatRange fmt = new FormatRange();
        fmt.Hdc = fmt.HdcTarget = hdc;
        fmt.Bounds.Left = (int)rc.X;
        fmt.Bounds.Top = (int)rc.Y;
        fmt.Bounds.Right = (int)rc.Right;
        fmt.Bounds.Bottom = measureOnly ? 720000 : (int)rc.Bottom;
        fmt.PageBounds = rc0;
        fmt.CharRangeMin = firstChar;
        // -1 as the end means format up to the last character.
        fmt.CharRangeMax = -1;
        int height = Render(ref fmt, measureOnly, out nextChar);
        // When the first character does not fit, nothing was laid out, and int.MaxValue is
        // reported as the documented "none fitted" value.
        if (nextChar == firstChar)
        {
            nextChar = int.MaxValue;
        }
        return height / 20f;
    }
}
