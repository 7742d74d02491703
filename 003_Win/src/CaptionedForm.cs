using System;
using System.Windows.Forms;
using System.Drawing;

/// <summary>
/// The form without title bar and border.
/// </summary>
internal class CaptionedForm : System.Windows.Forms.Form
{
	#region Ctor

	/// <summary>
	/// Initializes a new instance of the <see cref="CaptionedForm"/> class.
	/// </summary>
	public CaptionedForm()
	{}

	#endregion

	#region Public properties

	/// <summary>
	/// Gets or sets whether resizing frame is active.
	/// </summary>
	protected bool IsToolWindow
	{
		get{ return _ResizingFrame; }
		set{ _ResizingFrame = value; }
	}

	/// <summary>
	/// Gets or sets whether the form's icon is drawn in the caption bar.
	/// </summary>
	protected bool HasIcon
	{
		get{ return _ImageFrame; }
		set{ _ImageFrame = value; }
	}

	#endregion

	#region Public methods
	
	/// <summary>
	/// Removes the system border and makes room for the custom caption bar.
	/// </summary>
	protected internal void ApplyToolWindowStyle()
	{
		// Without either flag the caption bar would not be painted, so the resizing frame is
		// forced on to keep the added caption space drawn.
		if(!_ImageFrame && !_ResizingFrame)
			_ResizingFrame = true;

		this.FormBorderStyle = FormBorderStyle.None;
		// Grows the form by the caption height plus 2 so the client area keeps its size; with
		// ImageSpace 17 a 248-pixel form becomes 267.
		this.Size = new Size( this.Width, this.Height + data.ImageSpace + 2 );

		foreach( Control c in this.Controls )
		{
			// Controls at X 0 are nudged one pixel right so they clear the one-pixel black border
			// drawn in OnPaint.
			int ofset = c.Location.X==0 ? 1 : 0; //adjust shadowless button left position
			c.Location = new Point( c.Location.X + ofset, c.Location.Y + data.ImageSpace + 1);
		}
	}
	
	/// <summary>
	/// Sets the Dialog's <see cref="Text"/> property.
	/// </summary>
	/// <param name="text">The text to set.</param>
	protected void SetCaption(string text)
	{
		if(text!=null)
		{
			string caption = text.Replace("&", "");
			// Only a colon after the first character cuts the caption; a leading colon keeps the
			// whole text, so "Fill:" gives "Fill" and ":x" stays ":x".
			if(caption.IndexOf(':')>0)
				this.Text = caption.Substring(0, caption.IndexOf(':'));
			else this.Text = caption;
		}
	}

	#endregion

	#region Private members

	#region Data class
	/// <summary>
	/// Data class defines all fields grouped together.
	/// </summary>
	class Data
	{
		/// <summary>
		/// The closing button size.
		/// </summary>
		public Size ImageSize = new Size(14, 14);

		/// <summary>
		/// The height of the frame.
		/// </summary>
		public int ImageSpace = 17;

	}

	#endregion

	private bool _Hot;
	private bool _ResizingFrame, _ImageFrame;

	private Data data = new Data();

	private Rectangle MinimizeButtonBounds
	{
		get
		{
			// The button sits 2 pixels from the right edge and is centered vertically in the
			// caption: (17 - 14) / 2 = 1 pixel from the top.
			return new Rectangle(new Point(this.Width - data.ImageSize.Width - 2,
				(data.ImageSpace-data.ImageSize.Height)/2), data.ImageSize);
		}
	}

	private Color GetBrightColor(Color color, float perc)
	{
		// perc is a percentage of 255 added to each channel and clamped to 0..255; +40 adds 102,
		// so 200 becomes 255 and 100 becomes 202. Alpha is kept.
		int add = (int)(255 * perc/100);
		int r = Math.Min(255, Math.Max(0, color.R + add));
		int g = Math.Min(255, Math.Max(0, color.G + add));
		int b = Math.Min(255, Math.Max(0, color.B + add));

		return Color.FromArgb(color.A, r, g, b);
	}

	private void DrawMinimizeButton(Graphics g, int hatchPenX, int hatchPenY, Brush hatch)
	{
		hatchPenX+=4; hatchPenY+=4;	// hack adjust
		
		// Draws two crossing diagonals of 2x1 cells over a 7-pixel span, forming the X glyph.
		for( int i=0; i<7; i++)
		{
			g.FillRectangle (hatch, new Rectangle(hatchPenX + i, hatchPenY + i, 2, 1));
			g.FillRectangle (hatch, new Rectangle(hatchPenX + 6 - i, hatchPenY + i, 2, 1));
		}
	}

	private void DrawNonHotMinimizeButton(Graphics g)
	{
		Rectangle r = MinimizeButtonBounds;
		g.FillRectangle(SystemBrushes.ActiveCaption, r);
		g.DrawRectangle(SystemPens.ActiveCaption, r);

		DrawMinimizeButton(g, r.X, r.Y, SystemBrushes.ActiveCaptionText);
	}

	private void DrawHotMinimizeButton(Graphics g)
	{
		Rectangle r = MinimizeButtonBounds;
		using (SolidBrush brush = new SolidBrush(GetBrightColor(SystemColors.ActiveCaption, +40)))
			g.FillRectangle (brush, r);
		g.DrawRectangle(SystemPens.ButtonFace, r);

		DrawMinimizeButton(g, r.X, r.Y, SystemBrushes.ControlText);
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint (e);
		if(_ResizingFrame || _ImageFrame )
		{
			Graphics g = e.Graphics;

			// When hot, only the button is repainted, matching the small invalidated rectangle
			// from OnMouseMove.
			if (!_Hot)
			{
				g.DrawRectangle(Pens.Black, new Rectangle( new Point(0), new Size(this.Width-1, this.Height-1)));
				g.FillRectangle(SystemBrushes.ActiveCaption, new Rectangle( new Point(0), new Size(this.Width, data.ImageSpace)));

				if(_ImageFrame)
				{
					g.DrawIcon(this.Icon, new Rectangle(new Point(1,1), new Size(20, 20)));
				}

				if (this.Text != null && this.Text.Length > 0)
				{
					Font font = null;
					font = SystemFonts.CaptionFont;

					SizeF size = g.MeasureString(this.Text, font);
					PointF origin = new PointF(_ImageFrame?24:2, (data.ImageSpace - size.Height) / 2);

					g.DrawString(this.Text, font, SystemBrushes.ActiveCaptionText, origin);
				}

				DrawNonHotMinimizeButton(g);
			}

			if (_Hot)
				DrawHotMinimizeButton(g);
		}
	}

	protected override void OnMouseMove( MouseEventArgs e)
	{
		base.OnMouseMove(e);
		if(_ResizingFrame || _ImageFrame)
		{
			Rectangle r = MinimizeButtonBounds;
			if(r.Contains(new Point(e.X, e.Y)) != _Hot)
			{
				_Hot = !_Hot;
				// Grows the invalidated area by one pixel because DrawRectangle paints one pixel
				// past the bounds' right and bottom edges.
				r = new Rectangle( r.Location, new Size(r.Width+1, r.Height+1) ); //hack to invalidate hot background
				Invalidate(r);
			}
		}
	}

	protected override void OnMouseUp( MouseEventArgs e)
	{
		base.OnMouseUp(e);
		if(_ResizingFrame||_ImageFrame)
		{
			if(e.Clicks>0)
			{
				// Updates the hot state from the release point so the click only counts when
				// released over the button.
				this.OnMouseMove(e);
				if(_Hot)
				{
					// Clicking the button goes through the deactivate path, which closes the popup
					// when CanClose allows it.
					this.OnDeactivate(new EventArgs());
				}
			}
		}
	}

	#endregion
}
