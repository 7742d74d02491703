/*
 * Renders rich text through a hidden RichTextBox by sending it the Win32 EM_FORMATRANGE message.
 * The editor is created on first use. The message is used to measure the height the text needs at
 * a given pixel width, to draw the text straight onto a Graphics, or to record it into an EMF+
 * metafile that is then drawn scaled. Every method fills the one shared FormatRange with a twip
 * rectangle (1440 twips per inch, converted with the DPI of the device in use) and a device
 * context, so calls must not overlap. Callers set Rtf and BackColor first, and Dispose releases
 * the editor.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Windows.Forms;

#region internal classes
internal class RichTextFormatter : IDisposable
{
	private RichTextBox m_richTextBox;
	private FormatRange m_formatRange;
	/// <summary>
	/// EM_FORMATRANGE: wParam 1 draws the text, 0 only measures it, and a zero lParam frees the
	/// control's cached formatting data.
	/// </summary>
	internal const int EmFormatRange = 1081;

	[DllImport("user32.dll", EntryPoint = "SendMessage", CharSet = CharSet.Auto)]
	private static extern int SendMessage(IntPtr hWnd, int msg, int wParam, ref FormatRange lParam);

	[DllImport("user32.dll", EntryPoint = "SendMessage", CharSet = CharSet.Auto)]
	private static extern int SendMessage(IntPtr hWnd, int msg, int wParam, IntPtr lParam);

	public RichTextFormatter()
	{
		// Min 0 with Max -1 selects the whole text, and no method changes Range afterwards, so
		// every call formats all of it.
		m_formatRange.Range.Min = 0;
		m_formatRange.Range.Max = -1;
	}

	public void Dispose()
	{
		if (m_richTextBox != null)
		{
			m_richTextBox.Dispose();
			m_richTextBox = null;
		}
	}

	private RichTextBox Editor
	{
		get
		{
			if (m_richTextBox == null)
			{
				m_richTextBox = new RichTextBox();
			}
			return m_richTextBox;
		}
	}

	public Color BackColor
	{
		get
		{
			return Editor.BackColor;
		}
		set
		{
			// Transparent is ignored and any other partial alpha is forced opaque, so ARGB(128,
			// 255, 0, 0) is stored as ARGB(255, 255, 0, 0).
			if (value != Color.Transparent)
			{
				if (value.A != 255)
				{
					Editor.BackColor = Color.FromArgb(255, value);
					return;
				}
				if (Editor.BackColor != value)
				{
					Editor.BackColor = value;
				}
			}
		}
	}

	public string Rtf
	{
		get
		{
			return Editor.Rtf;
		}
		set
		{
			// Skips the assignment when the text is unchanged, so the control does not reparse it.
			if (Editor.Rtf != value)
			{
				Editor.Rtf = value;
			}
		}
	}

	public int MeasureTextHeight(Graphics g, int width)
	{
		Graphics editorGraphics = null;
		int height = 0;
		try
		{
			editorGraphics = Editor.CreateGraphics();
			m_formatRange.RenderArea.Left = 0;
			// Pixel width becomes twips at the editor's DPI: 300 px at 96 DPI gives 4500 twips.
			// The bottom limit of 14400 twips (10 inches) caps the measured height at 960 px at 96
			// DPI.
			m_formatRange.RenderArea.Right = (int)(1440 * width / editorGraphics.DpiX);
			m_formatRange.RenderArea.Top = 0;
			m_formatRange.RenderArea.Bottom = 14400;
			m_formatRange.PageArea = m_formatRange.RenderArea;
			IntPtr hdc = editorGraphics.GetHdc();
			m_formatRange.Hdc = hdc;
			m_formatRange.HdcTarget = hdc;
			// With wParam 0 the control lays the text out without drawing and writes back the
			// bottom it used, which the next lines convert to pixels: 2880 twips at 96 DPI is 192
			// px.
			SendMessage(Editor.Handle, EmFormatRange, 0, ref m_formatRange);
			editorGraphics.ReleaseHdc(hdc);
			height = (int)(m_formatRange.RenderArea.Bottom * editorGraphics.DpiY / 1440f);
		}
		finally
		{
			if (editorGraphics != null)
			{
				editorGraphics.Dispose();
			}
		}
		return height;
	}

	public void RenderRange(Graphics g, int x, int y, int width, int height)
	{
		// Pixel coordinates are converted with the target Graphics' own DPI, so x = 96 at 96 DPI
		// starts 1440 twips from the left.
		m_formatRange.RenderArea.Left = (int)(1440 * x / g.DpiX);
		m_formatRange.RenderArea.Right = (int)(1440 * (x + width) / g.DpiX);
		m_formatRange.RenderArea.Top = (int)(1440 * y / g.DpiY);
		m_formatRange.RenderArea.Bottom = (int)(1440 * (y + height) / g.DpiY);
		m_formatRange.PageArea = m_formatRange.RenderArea;
		IntPtr hdc = g.GetHdc();
		m_formatRange.Hdc = hdc;
		m_formatRange.HdcTarget = hdc;
		SendMessage(Editor.Handle, EmFormatRange, 1, ref m_formatRange);
		g.ReleaseHdc(hdc);
	}

	public void DrawMetafile(Graphics g, int x, int y, int width, int height)
	{
		Metafile metafile = null;
		Graphics metaGraphics = null;
		Graphics refGraphics = null;
		IntPtr refHdc = IntPtr.Zero;
		if (width <= 0 || height <= 0)
		{
			return;
		}
		try
		{
			refGraphics = Editor.CreateGraphics();
			refHdc = refGraphics.GetHdc();
			// The metafile takes its reference device from the editor and covers width × height
			// pixels. The reference DC is released before Graphics.FromImage so the metafile can
			// be drawn into.
			metafile = new Metafile(refHdc, new Rectangle(0, 0, width, height), MetafileFrameUnit.Pixel, EmfType.EmfPlusOnly);
			refGraphics.ReleaseHdc(refHdc);
			refHdc = IntPtr.Zero;
			refGraphics.Dispose();
			refGraphics = null;

			metaGraphics = Graphics.FromImage(metafile);
			m_formatRange.RenderArea.Left = 0;
			m_formatRange.RenderArea.Right = (int)(1440 * width / metaGraphics.DpiX);
			m_formatRange.RenderArea.Top = 0;
			m_formatRange.RenderArea.Bottom = (int)(1440 * height / metaGraphics.DpiY);
			m_formatRange.PageArea = m_formatRange.RenderArea;
			IntPtr hdc = metaGraphics.GetHdc();
			m_formatRange.Hdc = hdc;
			m_formatRange.HdcTarget = hdc;
			// Renders into the metafile's DC, which is released and disposed before DrawImage so
			// the recording is complete when it is drawn at x, y.
			SendMessage(Editor.Handle, EmFormatRange, 1, ref m_formatRange);
			metaGraphics.ReleaseHdc(hdc);
			metaGraphics.Dispose();
			metaGraphics = null;

			g.DrawImage(metafile, x, y, width, height);
		}
		catch
		{
		}
		finally
		{
			// Any failure is swallowed; this block releases only what the try block had not
			// already released and set to null.
			if (refGraphics != null)
			{
				if (refHdc != IntPtr.Zero)
				{
					refGraphics.ReleaseHdc(refHdc);
					refHdc = IntPtr.Zero;
				}
				refGraphics.Dispose();
			}
			if (metaGraphics != null)
			{
				metaGraphics.Dispose();
			}
			if (metafile != null)
			{
				metafile.Dispose();
			}
		}
	}

	public void ResetFormat()
	{
		// A zero lParam makes the control drop its cached formatting after a series of render
		// calls.
		SendMessage(Editor.Handle, EmFormatRange, 0, IntPtr.Zero);
	}

	/// <summary>
	/// Field order matches the Win32 FORMATRANGE layout (hdc, hdcTarget, rc, rcPage, chrg) and must
	/// not change, because the struct is passed by reference to the control.
	/// </summary>
	private struct FormatRange
	{
		public IntPtr Hdc;
		public IntPtr HdcTarget;
		public TwipsRect RenderArea;
		public TwipsRect PageArea;
		public CharRange Range;
	}

	private struct TwipsRect
	{
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;
	}

	private struct CharRange
	{
		public int Min;
		public int Max;
	}
}
#endregion
