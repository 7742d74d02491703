/*
 * Models a toolbar button made of optional text, an image picked from an array by index, and an
 * optional drop-down arrow. MeasureSize computes and stores the size the button needs. Render
 * draws it into a given rectangle and records that rectangle for later hit tests. OnClick redraws
 * the button pushed, raises Clicked and opens the drop-down menu under it. The texts ">" and "<"
 * combined with an image show only the image, recolored when the system text color is not black.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.IO;

#region internal classes
internal class ToolbarButton
{
	private bool m_hasArrow = false;
	private System.Drawing.Size m_tsz = System.Drawing.Size.Empty;
	private string m_text = "";
	private Image[] m_images;
	private Size m_size = Size.Empty;
	private bool m_visible = true;
	private const int Spacing = 2;
	private Point m_pt = Point.Empty;
	private int m_image_index = 0;
	private const int FixedArrowWidth = 12;
	private ContextMenuStrip m_contextMenu = null;
	public bool Visible
	{
		get
		{
			return m_visible;
		}
		set
		{
			m_visible = value;
		}
	}

	private Image CurrentImage
	{
		get
		{
			// A null array or an index out of range gives no image, so the button then measures
			// and draws as text only.
			if (m_images != null && m_image_index >= 0 && m_image_index < m_images.Length)
			{
				return m_images[m_image_index];
			}
			return null;
		}
	}
	public int ImageIndex
	{
		get
		{
			return m_image_index;
		}
		set
		{
			m_image_index = value;
		}
	}
	public Image[] Images
	{
		get
		{
			return m_images;
		}
		set
		{
			if (m_images != value)
			{
				m_images = value;
			}
		}
	}
	public Size ImageSize
	{
		get
		{
			return m_size;
		}
		set
		{
			m_size = value;
		}
	}
	internal System.Drawing.Size ItemSize
	{
		get
		{
			return m_tsz;
		}
	}

	internal System.Drawing.Rectangle VisibleBounds
	{
		get
		{
			// A hidden button reports an empty rectangle, so nothing hits it.
			if (m_visible)
			{
				return m_buttonRect;
			}
			else
			{
				return System.Drawing.Rectangle.Empty;
			}
		}
	}
	internal Point Location
	{
		get
		{
			return m_pt;
		}
		set
		{
			m_pt = value;
		}
	}

	public event EventHandler Clicked;
	internal void OnClick(object sender, System.EventArgs e)
	{
		// Without a Control as sender the pushed redraw is skipped. The menu opens at the button's
		// bottom-left corner in the sender's client coordinates.
		Control ctrl = sender as Control;
		if (ctrl != null)
		{
			Graphics g = ctrl.CreateGraphics();
			Render(g, Control.DefaultFont, m_buttonRect, ButtonState.Flat | ButtonState.Pushed);
			g.Dispose();
		}
		if (Clicked != null)
			Clicked(this, e);

		if (m_contextMenu != null)
			m_contextMenu.Show(ctrl, new Point(m_buttonRect.Left, m_buttonRect.Bottom));
	}
	private string m_tooltip = "";
	private Rectangle m_buttonRect = Rectangle.Empty;
	public ToolbarButton(string txt)
	{
		m_text = txt;
	}
	public ToolbarButton(string txt, bool hasArrow)
	{
		m_text = txt;
		m_hasArrow = hasArrow;
	}

	public ToolbarButton(Image[] images, bool hasArrow)
	{
		m_images = images;
		m_hasArrow = hasArrow;

	}
	public string Text
	{
		get
		{
			return m_text;
		}
		set
		{
			m_text = value;
		}
	}
	public string ToolTipText
	{
		get
		{
			return m_tooltip;
		}
		set
		{
			m_tooltip = value;
		}
	}
	public bool HasDropDown
	{
		get
		{
			return m_hasArrow;
		}
		set
		{
			m_hasArrow = value;
		}
	}
	public ContextMenuStrip DropDownMenu
	{
		get
		{
			return m_contextMenu;
		}
		set
		{
			m_contextMenu = value;
		}
	}
	internal Size MeasureSize(Graphics g, Font ft)
	{

		Size size = Size.Empty;
		if (m_text.Length > 0)
		{
			// Arrow texts are measured only when there is no image to stand in for them.
			if (!(m_text == ">" || m_text == "<") || CurrentImage == null)
			{
				size = g.MeasureString(m_text, ft).ToSize();
				size.Width += 4;
				size.Height += 4;
			}
		}
		if (CurrentImage != null)
		{
			// ImageSize overrides the image's own size when set. Example: text measuring 20 × 13
			// gives 24 × 17, a 16 × 16 image widens it to 44 and raises it to 20, and the arrow
			// makes it 56 × 20.
			Size isz = m_size.IsEmpty ? CurrentImage.Size : m_size;
			size.Width += isz.Width + 4;
			if (isz.Height + 4 > size.Height)
			{
				size.Height = isz.Height + 4;
			}
		}
		if (m_hasArrow)
		{
			m_tsz = new Size(size.Width + FixedArrowWidth, size.Height);
		}
		else
			m_tsz = new Size(size.Width, size.Height);
		return m_tsz;
	}
	private Image ChangeForeColorForArrow(Image image)
	{
		ColorMap colorMap = new ColorMap();
		// Rebuilding the colors from their ARGB values drops their known-color identity, so the
		// comparison is by value alone.
		colorMap.OldColor = Color.FromArgb(Color.Black.ToArgb());
		colorMap.NewColor = Color.FromArgb(SystemColors.ControlText.ToArgb());
		if (colorMap.OldColor != colorMap.NewColor)
		{
			using (MemoryStream ms = new MemoryStream())
			{
				// Saving as BMP and reloading gives a Bitmap copy whatever the source image type,
				// which the cast for GetPixel needs.
				image.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
				image = new Bitmap(ms);
				Rectangle rect = new Rectangle(new Point(0), image.Size);
				Bitmap newImage = new Bitmap(rect.Width, rect.Height);
				Graphics g = Graphics.FromImage(newImage);
				// Pixel (3, 1) is taken as the background and made transparent by the color key,
				// so the image must be at least 4 × 2 pixels.
				Color backColor = ((Bitmap)image).GetPixel(3, 1);
				if (colorMap.NewColor == Color.FromArgb(backColor.ToArgb()))
				{
					// If the new arrow color equals the background, the low bit of each of red,
					// green and blue is flipped so the arrow stays visible.
					colorMap.NewColor = Color.FromArgb(backColor.ToArgb() ^ (65536 | 256 | 1));
				}
				ImageAttributes attributes = new ImageAttributes();
				attributes.SetRemapTable(new ColorMap[] { colorMap });
				attributes.SetColorKey(backColor, backColor);
				g.DrawImage(image, rect, rect.X, rect.Y, rect.Width, rect.Height, GraphicsUnit.Pixel, attributes);
				g.Dispose();
				ms.Close();
				image = newImage;
			}
		}
		return image;
	}

	internal void Render(Graphics g, Font ft, Rectangle rct, ButtonState state)
	{
		// Stored before the size check, so a zero-sized render still updates the rectangle used
		// for clicks.
		m_buttonRect = rct;
		if (rct.Width <= 0 || rct.Height <= 0)
			return;
		ControlPaint.DrawButton(g, rct, state);
		Rectangle rctLeft = rct;
		Image isz = CurrentImage;
		if (isz != null)
		{
			Size sz = m_size.IsEmpty ? isz.Size : m_size;
			int dy = 0;
			if (rct.Height > sz.Height + 4)
			{
				// Centers the image vertically inside the 2-pixel margin: a 30-pixel-high button
				// with a 16-pixel image gives dy 5, so the image top sits 7 pixels down.
				dy = (rct.Height - sz.Height) / 2 - 2;
			}
			if (m_text == ">" || m_text == "<")
			{
				if (System.Drawing.SystemColors.ControlText.ToArgb() != Color.Black.ToArgb())
				{
					isz = ChangeForeColorForArrow(CurrentImage);
				}
			}
			g.DrawImage(isz, rct.X + 2, rct.Y + 2 + dy, sz.Width, sz.Height);
			// Text is centered in what is left after the image with its 4-pixel gap and after the
			// 12-pixel arrow at the right edge.
			rctLeft.X += sz.Width + 4;
			rctLeft.Width -= sz.Width + 4;
		}

		if (m_hasArrow)
		{
			rctLeft.Width -= FixedArrowWidth;
			ControlPaint.DrawComboButton(g, rct.Right - FixedArrowWidth, rct.Y, FixedArrowWidth, rct.Height, state);
		}
		if (m_text.Length > 0)
		{
			if (!(m_text == ">" || m_text == "<") || CurrentImage == null)
			{
				StringFormat fmt = new StringFormat();
				fmt.Alignment = StringAlignment.Center;
				fmt.LineAlignment = StringAlignment.Center;
				g.DrawString(m_text, ft, SystemBrushes.ControlText, rctLeft, fmt);
				fmt.Dispose();
			}
		}
	}
}
#endregion
