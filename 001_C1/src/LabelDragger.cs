/*
 * Draws temporary line strokes over a control and later erases them. The constructor captures the
 * control's image as a snapshot, and strokes are collected while nothing is on screen.
 * CommitStrokes toggles: one call paints the strokes over a cropped copy of the snapshot and
 * records that rectangle in bounds, and the next call copies the rectangle back from the snapshot
 * and empties bounds.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Collections.Generic;

internal partial class LabelDragger : System.IDisposable {
  #region win32 api

  [DllImport("gdi32.dll", EntryPoint = "MoveToEx",
    CallingConvention = CallingConvention.StdCall)]
  static extern bool MoveToEx(IntPtr hdc, int x, int y, IntPtr lppt);

  [DllImport("gdi32.dll", EntryPoint = "LineTo",
    CallingConvention = CallingConvention.StdCall)]
  static extern bool LineTo(IntPtr hdc, int x, int y);

  [DllImport("gdi32.dll", EntryPoint = "CreateCompatibleDC", SetLastError = true)]
  static extern IntPtr CreateCompatibleDC(IntPtr hdc);

  [DllImport("gdi32.dll", EntryPoint = "SelectObject")]
  public static extern IntPtr SelectObject([In] IntPtr hdc, [In] IntPtr h);

  [DllImport("gdi32.dll", EntryPoint = "DeleteObject")]
  static extern bool DeleteObject(IntPtr ho);

  [DllImport("gdi32.dll", EntryPoint = "DeleteDC")]
  static extern bool DeleteDC(IntPtr hdc);

  [DllImport("gdi32.dll", EntryPoint = "SetGraphicsMode")]
  public static extern int SetGraphicsMode(IntPtr hdc, int iMode);

  [DllImport("gdi32.dll", EntryPoint = "SetROP2")]
  static extern int SetROP2(IntPtr hdc, int rop2);
  #endregion

  /// <summary>
  /// Area last painted by CommitStrokes; while it is empty, no strokes are on screen and AddStroke
  /// still collects.
  /// </summary>
  private System.Drawing.Rectangle bounds = Rectangle.Empty;

  private Control host;
  private System.Drawing.Graphics graphics;
  private System.Drawing.Bitmap snapshot;

  public LabelDragger(Control hostControl) {
    this.host = hostControl;
    this.graphics = host.CreateGraphics();
    this.graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
    // The snapshot is taken once, so later restores show the control as it looked when this object
    // was built.
    snapshot = new Bitmap(hostControl.Width, hostControl.Height, this.graphics);
    host.DrawToBitmap(snapshot, hostControl.DisplayRectangle);
  }

  ~LabelDragger() {
    this.Dispose();
  }

  public bool HasBounds {
    get {
      return !bounds.IsEmpty;
    }
  }

  /// <summary>
  /// Each field is nulled before disposal, so a second call, such as from the finalizer, skips work
  /// already done.
  /// </summary>
  public void Dispose() {
    if (this.graphics != null) {
      Graphics g = this.graphics;
      this.graphics = null;
      g.Dispose();
    }
    if (snapshot != null) {
      Bitmap bmp = snapshot;
      snapshot = null;
      bmp.Dispose();
    }
    this.ClearStrokes();
  }

  public void ClearStrokes() {
    if (strokes != null) {
      List<Point[]> a = strokes;
      strokes = null;
      a.Clear();
    }
  }

  Point[] RoundPoints(PointF[] points) {
    Point[] pts = new Point[points.Length];
    for (int i = 0; i < pts.Length; i++) {
      pts[i] = Point.Round(points[i]);
    }
    return pts;
  }

  /// <summary>
  /// Strokes given while a drawing is on screen (bounds set) are dropped, not queued.
  /// </summary>
  public void AddStroke(Point[] stroke) {
    if (this.bounds.IsEmpty) {
      if (this.strokes == null) {
        this.strokes = new List<Point[]>();
      }
      this.strokes.Add(stroke);
    }
  }

  public void AddFloatStroke(PointF[] stroke) {
    if (this.bounds.IsEmpty) {
      this.AddStroke(RoundPoints(stroke));
    }
  }

  private List<Point[]> strokes;

  public void CommitStrokes() {
    if (this.bounds.IsEmpty) {
      if (this.strokes == null || this.strokes.Count == 0) {
        return;
      }
      int MinX = System.Int32.MaxValue;
      int MaxX = System.Int32.MinValue;
      int MinY = System.Int32.MaxValue;
      int MaxY = System.Int32.MinValue;
      foreach (Point[] pts in strokes) {
        for (int alfa = 0; alfa < pts.Length; alfa++) {
          if (pts[alfa].X < MinX) {
            MinX = pts[alfa].X;
          }
          if (pts[alfa].X > MaxX) {
            MaxX = pts[alfa].X;
          }
          if (pts[alfa].Y < MinY) {
            MinY = pts[alfa].Y;
          }
          if (pts[alfa].Y > MaxY) {
            MaxY = pts[alfa].Y;
          }
        }
      }
      // Unchanged sentinels mean every stroke array was empty, so nothing is drawn.
      if ((MinX == System.Int32.MaxValue) && (MaxX == System.Int32.MinValue) &&
        (MinY == System.Int32.MaxValue) && (MaxY == System.Int32.MinValue)) {
        return;
      }
      // A single point in total gives no drawable area, so bounds stay empty and the strokes are
      // kept.
      if ((MinX == MaxX) && (MinY == MaxY)) {
        return;
      }
      // Example: X from 50 to 60 gives X 49 and width 12, so the rectangle spans pixels 49 through
      // 60.
      this.bounds = new Rectangle(MinX - 1, MinY - 1, MaxX - MinX + 2, MaxY - MinY + 2);
      using (Bitmap small = new Bitmap(this.bounds.Width, this.bounds.Height, this.graphics)) {
        using (Graphics g = Graphics.FromImage(small)) {
          g.DrawImage(snapshot, new Rectangle(Point.Empty, this.bounds.Size), this.bounds, GraphicsUnit.Pixel);
          // The offset moves control coordinates into the cropped bitmap: with bounds at (49, 29),
          // point (50, 30) lands at (1, 1).
          RenderStrokes(g, small, strokes, new Point(-this.bounds.X, -this.bounds.Y));
        }
        this.graphics.DrawImage(small, this.bounds, new Rectangle(Point.Empty, this.bounds.Size), GraphicsUnit.Pixel);
      }
      this.ClearStrokes();
    } else {
      // Second call: copying the saved pixels over the same rectangle erases the strokes.
      this.graphics.DrawImage(snapshot, this.bounds, this.bounds, GraphicsUnit.Pixel);
      this.bounds = System.Drawing.Rectangle.Empty;
    }
  }

  public static void RenderStrokes(Graphics gr, Bitmap bmp, List<Point[]> pActive, Point offset) {
    IntPtr dc;
    // start
    IntPtr hdc = gr.GetHdc();
    dc = CreateCompatibleDC(hdc);
    gr.ReleaseHdc(hdc);
    IntPtr hBitmap;
    // GetHbitmap yields a GDI bitmap holding bmp's pixels; the lines are drawn into it, not into
    // bmp.
    hBitmap = bmp.GetHbitmap();
    IntPtr hOldBitmap = SelectObject(dc, hBitmap);
    int nOldRop = SetROP2(dc, 10); // xor pen
    SetGraphicsMode(dc, 2);
    // draw
    foreach (Point[] path in pActive) {
      // Each path needs at least one point, since path[0] is read unconditionally.
      Point p = path[0];
      p.Offset(offset);
      MoveToEx(dc, p.X, p.Y, System.IntPtr.Zero);
      for (int i = 1; i < path.Length; i++) {
        p = path[i];
        p.Offset(offset);
        LineTo(dc, p.X, p.Y);
      }
    }
    // cleanup
    SetROP2(dc, nOldRop);
    // display 
    Bitmap newBmp;
    // The drawn result is read back into a new Bitmap and painted over gr, which is cleared first.
    newBmp = Bitmap.FromHbitmap(hBitmap);
    gr.Clear(Color.Transparent);
    gr.DrawImage(newBmp, 0, 0);
    // cleanup
    SelectObject(dc, hOldBitmap);
    DeleteObject(hBitmap);
    DeleteDC(dc);
  }
}
