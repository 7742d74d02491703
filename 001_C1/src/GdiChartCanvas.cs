/*
 * Keeps an off-screen GDI copy of the chart's rendered image so that chosen regions can later be
 * copied back onto another surface. The constructor snapshots the chart into a bitmap selected
 * into a memory DC. ChartGraphics draws onto that copy, and BlitRegionTo copies scan rectangles of
 * a region from it with BitBlt. Dispose frees everything and nulls each handle, so a second call
 * does nothing.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using C1.Win.C1Chart;

internal class GdiChartCanvas : IDisposable
{
	[DllImport("gdi32.dll", ExactSpelling = true, SetLastError = true)]
	public static extern IntPtr CreateCompatibleDC(IntPtr hDC);

	[DllImport("gdi32.dll", ExactSpelling = true, SetLastError = true)]
	public static extern bool DeleteDC(IntPtr hDC);

	[DllImport("gdi32.dll", ExactSpelling = true)]
	public static extern IntPtr SelectObject(IntPtr hDC, IntPtr hObject);

	[DllImport("gdi32.dll", ExactSpelling = true, SetLastError = true)]
	public static extern bool DeleteObject(IntPtr hObject);

	public const int SRCCOPY = 0x00CC0020;

	[DllImport("GDI32.dll")]
	public static extern bool BitBlt(IntPtr hdcDest, int xDest,
		int yDest, int wDest, int hDest, IntPtr hdcSource,
		int xSrc, int ySrc, int RasterOp);

	/// <summary>
	/// Named integer constants; GetScreenScaleFactor passes two of them as GetDeviceCaps indices.
	/// </summary>
	internal class RecordOffsets
	{
		public const int Offset0 = 0;
		public const int Offset2 = 2;
		public const int Offset4 = 4;
		public const int Offset6 = 6;
		public const int Offset8 = 8;
		public const int Offset10 = 10;
		public const int Offset12 = 12;
		public const int Offset14 = 14;
		public const int Offset16 = 16;
		public const int Offset18 = 18;
		public const int Offset20 = 20;
		public const int Offset22 = 22;
		public const int Offset24 = 24;
		public const int Offset26 = 26;
		public const int Offset28 = 28;
		public const int Offset30 = 30;
		public const int Offset32 = 32;
		public const int Offset34 = 34;
		public const int Offset36 = 36;
		public const int Offset38 = 38;
		public const int Offset40 = 40;
		public const int Offset42 = 42;
		public const int Offset44 = 44;
		public const int Offset88 = 88;
		public const int Offset90 = 90;
		public const int Offset110 = 110;
		public const int Offset111 = 111;
		public const int Offset112 = 112;
		public const int Offset113 = 113;
		public const int Offset114 = 114;
		public const int Offset115 = 115;
		public const int Offset116 = 116;
		public const int Offset117 = 117;
		public const int Offset118 = 118;
	}

	Bitmap m_cachedImage;
	Graphics m_graphics;
	Matrix m_matrix;
	/// <summary>
	/// Memory DC, the GDI bitmap selected into it, and the bitmap it held before, which is kept so
	/// Dispose can put it back.
	/// </summary>
	IntPtr m_hDC = IntPtr.Zero;
	IntPtr m_hBmp = IntPtr.Zero;
	IntPtr m_hOldBmp = IntPtr.Zero;

	public GdiChartCanvas(C1Chart chart)
	{
		// The snapshot is taken once, so later chart changes do not reach this cache.
		m_cachedImage = (Bitmap)chart.GetImage(ImageFormat.Bmp);
		using (Graphics g = chart.CreateGraphics())
		{
			IntPtr tempDC = g.GetHdc();

			// create DC
			m_hDC = CreateCompatibleDC(tempDC);

			// bitmap
			m_hBmp = m_cachedImage.GetHbitmap();

			// SelectObject returns the DC's previous bitmap, saved for restoring in Dispose.
			m_hOldBmp = SelectObject(m_hDC, m_hBmp);

			// Create graphics from this hDC
			m_graphics = Graphics.FromHdc(m_hDC);

			// The window DC is only a compatibility template for the memory DC, so it is released
			// before leaving the using block.
			g.ReleaseHdc(tempDC);
		}

		m_matrix = new Matrix();
	}

	public void Dispose()
	{
		if (m_graphics != null)
		{
			// The Graphics wraps m_hDC, so it is disposed before the DC is deleted.
			m_graphics.Dispose();
			m_graphics = null;
		}

		if (m_hDC != IntPtr.Zero)
		{
			if (m_hBmp != IntPtr.Zero)
			{
				if (m_hOldBmp != IntPtr.Zero)
				{
					// A bitmap still selected into a DC cannot be deleted, so the old one is
					// selected back first.
					SelectObject(m_hDC, m_hOldBmp);
					m_hOldBmp = IntPtr.Zero;
				}
				DeleteObject(m_hBmp);
				m_hBmp = IntPtr.Zero;
			}

			DeleteDC(m_hDC);
			m_hDC = IntPtr.Zero;
		}
		if (m_matrix != null)
		{
			m_matrix.Dispose();
			m_matrix = null;
		}
		
		if (m_cachedImage != null)
		{
			// The managed bitmap is separate from the GDI bitmap made by GetHbitmap, so both are
			// freed.
			m_cachedImage.Dispose();

			m_cachedImage = null;
		}
	}

	// Get the cache image as a graphics
	public System.Drawing.Graphics ChartGraphics
	{
		get
		{
			return m_graphics;
		}
	}

	/// <summary>
	/// Copies the cached image onto the given graphics within the given region.
	/// </summary>
	public void BlitRegionTo(Graphics graphics, Region region)
	{
		// The identity matrix leaves the scans in the region's own coordinates.
		RectangleF[] rects = region.GetRegionScans(m_matrix);

		// An empty region returns before any HDC is taken.
		if (rects == null || rects.Length == 0)
		{
			return;
		}

		IntPtr hdcBackbuffer = graphics.GetHdc();
		// While these HDCs are held, neither Graphics can be used for GDI+ drawing, so both are
		// released only after the loop.
		IntPtr hdc = m_graphics.GetHdc();

		for (int i = 0; i < rects.Length; i++)
		{
			Rectangle r = Rectangle.Round(rects[i]);
			// Source and destination use the same X and Y, so each pixel lands where it sat in the
			// cache.
			BitBlt(hdcBackbuffer, r.X, r.Y, r.Width, r.Height,
				hdc, r.X, r.Y, SRCCOPY);
		}

		graphics.ReleaseHdc(hdcBackbuffer);
		m_graphics.ReleaseHdc(hdc);
	}

	// Retrieves device-specific information about a specified device.
	[DllImport("Gdi32.DLL", CharSet = CharSet.Auto)]
	public static extern int GetDeviceCaps(IntPtr hDC, int iCapabilitiy);

	// get DPI Scale
	public static float GetScreenScaleFactor()
	{
		using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
		{

			IntPtr desktop = g.GetHdc();
			float LogicalScreenHeight, PhysicalScreenHeight;
			try
			{
				LogicalScreenHeight = (float)GetDeviceCaps(desktop, RecordOffsets.Offset10);
				PhysicalScreenHeight = (float)GetDeviceCaps(desktop, RecordOffsets.Offset117);
			}
			catch (EntryPointNotFoundException)
			{
				// Without gdi32 (on Mono) the screen is taken as unscaled.
				return 1f;
			}
			catch (DllNotFoundException)
			{
				return 1f;
			}
			finally
			{
				// Runs on both the normal path and the early returns of 1f, so the desktop HDC is
				// always released.
				g.ReleaseHdc(desktop);
			}

			return PhysicalScreenHeight/LogicalScreenHeight;
		}
	}
}
