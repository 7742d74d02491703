/*
 * Prints a control's drawing on one page through a caller-supplied paint callback, and shows the
 * page setup and print dialogs that edit the shared settings. PrintManager owns lazily created
 * printer and page settings, the optional image attributes and the dialog switch; each Print
 * overload builds a fresh PrintPageRenderer, which reads those back from its owner. The renderer
 * creates a PrintDocument, optionally shows the print dialog, and in its PrintPage handler scales
 * the control's size into the page bounds before calling the callback once.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Globalization;
using System.Windows.Forms;
using Microsoft.Win32;

/// <summary>
/// Prints the drawing of a control and shows the page setup and printer dialogs.
/// </summary>
internal class PrintManager
{
    /// <summary>
    /// Draw callback declaration
    /// </summary>
    internal delegate void PrintDrawDelegate(Graphics g, Rectangle bounds, SizeF scale);

    /// <summary>
    /// Created on first use by Printer and Page; null until then or after a reset, which is what
    /// CurrentPrinterSettings and CurrentPageSettings expose.
    /// </summary>
    protected PrinterSettings printerSettings;
    protected PageSettings pageSettings;
    protected Control ownerControl;
    /// <summary>
    /// Called by the renderer with the page graphics, the control's bounds in hundredths of an inch
    /// at the origin, and a scale of 1 by 1; when it is null nothing is drawn.
    /// </summary>
    internal PrintDrawDelegate paintCallback;
    private ImageAttributes imageAttributes;
    /// <summary>
    /// When true, PrintInternal shows a print dialog and prints only if it returns OK.
    /// </summary>
    protected bool usePrintDialog = true;
    protected bool enabled = true;

    internal PrintManager(Control control, PrintDrawDelegate callback)
    {
        this.ownerControl = control;
        this.paintCallback = callback;
    }

    internal PrinterSettings Printer
    {
        get
        {
            if (printerSettings == null)
                printerSettings = new PrinterSettings();
            return printerSettings;
        }
    }

    internal PageSettings Page
    {
        get
        {
            // Built from the same PrinterSettings instance that Printer returns, so the page and
            // printer settings start out paired.
            if (pageSettings == null)
                pageSettings = new PageSettings(this.Printer);
            return pageSettings;
        }
    }

    internal ImageAttributes Attributes
    {
        get { return imageAttributes; }
        set { imageAttributes = value; }
    }

    /// <summary>
    /// useBuffer makes the renderer draw to a bitmap the size of the control first and then copy it
    /// onto the page.
    /// </summary>
    internal virtual void Print(PrintScaleMode scale, Rectangle bounds, PageSettings page, bool useBuffer)
    {
        PrintPageRenderer renderer = new PrintPageRenderer(this, this.ownerControl);
        renderer.PrintInternal(scale, bounds, page, useBuffer);
    }

    internal virtual void Print(PrintScaleMode scale, Rectangle bounds, PageSettings page)
    {
        PrintPageRenderer renderer = new PrintPageRenderer(this, this.ownerControl);
        renderer.Print(scale, bounds, page);
    }

    internal virtual void Print(PrintScaleMode scale, Rectangle bounds)
    {
        PrintPageRenderer renderer = new PrintPageRenderer(this, this.ownerControl);
        renderer.Print(scale, bounds);
    }

    internal virtual void Print(PrintScaleMode scale)
    {
        // An empty rectangle means the page's margin bounds are used.
        this.Print(scale, Rectangle.Empty);
    }

    internal virtual void Print()
    {
        this.Print(PrintScaleMode.ScaleToFit, Rectangle.Empty);
    }

    [DefaultValue(true)]
    internal virtual bool UsePrintDialog
    {
        get { return usePrintDialog; }
        set { usePrintDialog = value; }
    }

    internal virtual void ShowPageSetup()
    {
        PageSetupDialog dlg = new PageSetupDialog();
        bool isMetric = false;
        try
        {
            // An iMeasure value of "0" marks metric measurement; if the key or value is missing or
            // not a string, the call or cast throws and the current region decides instead.
            object measure = Registry.CurrentUser.OpenSubKey("Control Panel\\International").GetValue("iMeasure");
            if (((string)measure).Equals("0"))
                isMetric = true;
        }
        catch
        {
            isMetric = RegionInfo.CurrentRegion.IsMetric;
        }
        // Saved so a cancelled dialog leaves the margins as they were before the metric
        // conversion.
        Margins savedMargins = (Margins)this.Page.Margins.Clone();
        if (isMetric)
        {
            // Margins are in hundredths of an inch; times 2.54 gives tenths of a millimetre, so a
            // one-inch margin of 100 becomes 254.
            this.Page.Margins.Left = (int)Math.Round(this.Page.Margins.Left * 2.54);
            this.Page.Margins.Right = (int)Math.Round(this.Page.Margins.Right * 2.54);
            this.Page.Margins.Bottom = (int)Math.Round(this.Page.Margins.Bottom * 2.54);
            this.Page.Margins.Top = (int)Math.Round(this.Page.Margins.Top * 2.54);
        }
        dlg.PageSettings = this.Page;
        if (dlg.ShowDialog() != DialogResult.OK && isMetric)
            this.Page.Margins = savedMargins;
        dlg.Dispose();
    }

    internal virtual void ShowPrintDialog()
    {
        PrintDialog dlg = new PrintDialog();
        // A pointer size of 8 bytes means a 64-bit process, where the extended dialog is used.
        if (IntPtr.Size == 8)
            dlg.UseEXDialog = true;
        dlg.PrinterSettings = this.Printer;
        dlg.ShowDialog();
        dlg.Dispose();
    }

    internal void ResetPageSettings()
    {
        // The next Page access creates new settings from Printer.
        pageSettings = null;
    }

    internal void ResetPrinterSettings()
    {
        printerSettings = null;
    }

    /// <summary>
    /// Unlike Page, returns the field as is, so it can be null.
    /// </summary>
    internal PageSettings CurrentPageSettings
    {
        get { return pageSettings; }
        set { pageSettings = value; }
    }

    internal PrinterSettings CurrentPrinterSettings
    {
        get { return printerSettings; }
        set { printerSettings = value; }
    }

    internal bool IsEnabled
    {
        get { return enabled; }
        set { enabled = value; }
    }

    /// <summary>
    /// Prints one page with the drawing of the control.
    /// </summary>
    private class PrintPageRenderer
    {
        private Control control;
        private PrintManager owner;
        private bool useBuffer;
        private PrintScaleMode scaleMode = PrintScaleMode.ScaleToFit;
        private RectangleF printBounds = RectangleF.Empty;
        private SizeF controlSize = SizeF.Empty;
        private SizeF drawScale = SizeF.Empty;

        public PrintPageRenderer(PrintManager owner, Control control)
        {
            this.owner = owner;
            this.control = control;
            Graphics g = control.CreateGraphics();
            // Starts in pixels; at 96 DPI a 300-pixel width becomes 312.5 after the conversion
            // below.
            controlSize = new SizeF(this.control.Size.Width, this.control.Size.Height);
            drawScale = new SizeF(1f, 1f);

            // control size in hundredths of an inch
            controlSize.Width *= 100f / g.DpiX;
            controlSize.Height *= 100f / g.DpiY;
            g.Dispose();
        }

        public virtual void OnPrintPage(object sender, PrintPageEventArgs args)
        {
            // Returns early if the callback is missing or the control was already cleared by an
            // earlier page on this renderer.
            if (control == null || owner.paintCallback == null)
                return;

            RectangleF rcPage;
            // When no bounds were given, printBounds has no width or height and counts as empty,
            // so the margin bounds are used.
            if (printBounds.IsEmpty)
                rcPage = new RectangleF(args.MarginBounds.X, args.MarginBounds.Y, args.MarginBounds.Width, args.MarginBounds.Height);
            else
                rcPage = printBounds;

            float scaleX = 1f;
            float scaleY = 1f;
            Matrix transform = new Matrix();
            // Scale is prepended to this translation, so the callback's coordinates are scaled
            // first and then moved to the page rectangle's top-left corner.
            transform.Translate(rcPage.X, rcPage.Y);
            switch (scaleMode)
            {
                case PrintScaleMode.ActualSize:
                    // Only the size changes here; both scales stay 1, so the drawing keeps the
                    // control's physical size.
                    rcPage.Size = controlSize;
                    break;
                case PrintScaleMode.ScaleToHeight:
                    scaleX = rcPage.Height / controlSize.Height;
                    scaleY = scaleX;
                    break;
                case PrintScaleMode.ScaleToWidth:
                    scaleX = rcPage.Width / controlSize.Width;
                    scaleY = scaleX;
                    break;
                case PrintScaleMode.Stretch:
                    scaleX = rcPage.Width / controlSize.Width;
                    scaleY = rcPage.Height / controlSize.Height;
                    break;
                default:
                    // fit into the page and keep the aspect ratio
                    scaleX = rcPage.Width / controlSize.Width;
                    scaleY = rcPage.Height / controlSize.Height;
                    // Example: a 650 by 900 page and a 312.5 by 208 control give 2.08 and 4.33, so
                    // both scales become 2.08 and the drawing fits the width.
                    if (scaleX < scaleY)
                        scaleY = scaleX;
                    else
                        scaleX = scaleY;
                    break;
            }
            if (scaleX != 1f || scaleY != 1f)
                transform.Scale(scaleX, scaleY);

            Rectangle rcControl = new Rectangle(new Point(0), Size.Round(controlSize));
            Graphics g = args.Graphics;
            GraphicsState state = g.Save();
            // The existing page transform is combined with this one, and the saved state restores
            // it at the end.
            g.MultiplyTransform(transform, MatrixOrder.Append);

            // optionally draw to a bitmap first
            Graphics gPage = null;
            Bitmap buffer = null;
            if (useBuffer)
            {
                gPage = g;
                // The bitmap has the control's hundredths-of-an-inch size, and the copy back is
                // drawn through the page transform.
                buffer = new Bitmap(rcControl.Width, rcControl.Height);
                g = Graphics.FromImage(buffer);
            }

            // Image attributes are applied only when the page prints in colour; the callback draws
            // into a metafile based on the control's device context, which is then drawn through
            // the attributes.
            if (owner.Attributes != null && args.PageSettings.Color)
            {
                // draw to a metafile, then render it with the image attributes
                Graphics gControl = control.CreateGraphics();
                Metafile meta = new Metafile(gControl.GetHdc(), rcControl, MetafileFrameUnit.Pixel, EmfType.EmfPlusDual);
                Graphics gMeta = Graphics.FromImage(meta);
                owner.paintCallback(gMeta, rcControl, drawScale);
                gMeta.Dispose();
                g.DrawImage(meta, rcControl, rcControl.X, rcControl.Y, rcControl.Width, rcControl.Height,
                    GraphicsUnit.Pixel, owner.Attributes);
                meta.Dispose();
                gControl.Dispose();
            }
            else
                owner.paintCallback(g, rcControl, drawScale);

            if (useBuffer)
            {
                // The bitmap graphics are finished before the buffer is drawn onto the page
                // graphics, which then take back the role of g.
                g.Flush();
                g.Dispose();
                g = gPage;
                g.DrawImage(buffer, rcControl);
                buffer.Dispose();
                buffer = null;
            }

            transform.Dispose();
            // Restores the page graphics' transform; only one page is printed, and the control is
            // repainted and dropped afterwards.
            g.Restore(state);
            args.HasMorePages = false;
            control.Invalidate();
            control = null;
        }

        public void Print(PrintScaleMode scale, Rectangle bounds)
        {
            this.Print(scale, bounds, null);
        }

        public void Print(PrintScaleMode scale, Rectangle bounds, PageSettings page)
        {
            this.PrintInternal(scale, bounds, page, false);
        }

        public void PrintInternal(PrintScaleMode scale, Rectangle bounds, PageSettings page, bool buffered)
        {
            scaleMode = scale;
            useBuffer = buffered;
            printBounds = new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height);
            // Any exception from building, showing or printing is swallowed, so a failure prints
            // nothing without notice.
            try
            {
                PrintDocument doc = new PrintDocument();
                doc.PrintPage += new PrintPageEventHandler(this.OnPrintPage);
                // Given settings bring their own printer; otherwise the owner's Page and Printer
                // are created on demand.
                if (page != null)
                {
                    doc.DefaultPageSettings = page;
                    doc.PrinterSettings = page.PrinterSettings;
                }
                else
                {
                    doc.DefaultPageSettings = owner.Page;
                    doc.PrinterSettings = owner.Printer;
                }

                DialogResult result = DialogResult.OK;
                if (owner.usePrintDialog)
                {
                    PrintDialog dlg = new PrintDialog();
                    if (IntPtr.Size == 8)
                        dlg.UseEXDialog = true;
                    dlg.Document = doc;
                    result = dlg.ShowDialog();
                    dlg.Dispose();
                }
                if (result == DialogResult.OK)
                    doc.Print();
                doc.Dispose();
            }
            catch (Exception)
            {
            }
        }
    }
}
