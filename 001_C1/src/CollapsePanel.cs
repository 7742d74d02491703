/*
 * Docks a panel at the left of its parent, with an arrow button that toggles it between its full
 * width and a strip as wide as the button. OnSizeChanged records, once, the panel's share of the
 * parent width and the parent sizes for both states. Collapsed hides or reveals the other child
 * controls and resizes the panel, then has AdjustSizeW change the parent by the same amount and
 * swap its minimum size. GetImage picks the arrow image for each state, recolored to the system
 * text color.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;

// Arrow-button linked to a panel: hides and shows the panel
internal class CollapsePanel : Panel
{
	private Button m_button;
	private double m_arrowPos;
	private bool m_isHidden;
	private bool m_ownerResize;
	private Size m_oldSize = Size.Empty;
	private Size m_newSize = Size.Empty;

	// ctor
	public CollapsePanel()
	{
		// Create Button-component
		m_button = new Button();
		this.Controls.Add(m_button);

        //code to replace arrow icons

        System.Drawing.Image[] arrowImage = FillImages.ArrowImageList;
        if (arrowImage != null)
        {
            // The arrows are added twice so GetImage can overwrite the copy at pos + 2 while the
            // first set stays unaltered as its source.
            ImageList imgeList = new ImageList();
            imgeList.Images.AddRange(arrowImage);
            imgeList.Images.AddRange(arrowImage);
            imgeList.ImageSize = arrowImage[0].Size;
            m_button.ImageList = imgeList;
            m_button.ImageAlign = ContentAlignment.MiddleCenter;
        }

        if (arrowImage == null)
            m_button.FlatStyle = FlatStyle.System;

		
		m_button.Location =  new Point(1, 0);
		m_button.Size = new Size(15, 24);
        if (m_button.ImageList == null)
            m_button.Text = "<";
        else m_button.ImageIndex = GetImage(m_button.ImageList, 1);
		m_button.Click += new System.EventHandler(this.changeState);

		this.DockPadding.Bottom = 4;

		this.Dock = DockStyle.Left;
	}

	// Indicates whether the arrow button is shown
	public bool ButtonVisible
	{
		get { return m_button.Visible; }
		set { m_button.Visible = value; }
	}
	
	// Indicates to whether or not to resize owner
	public bool Resizing
	{
		get { return m_ownerResize; }
		set { m_ownerResize = value; }
	}

	// width of the button
	public int ButtonWidth
	{
		get { return m_button.Width+1; }
	}

	// Hide or show the panel
	public bool Collapsed
	{
		get { return m_isHidden; }
		set 
		{
			if (value != m_isHidden)
			{
				m_isHidden = value;
				Size size;
				int sizeChangedX;
				
				// The old width is subtracted here and the new width added later, so the result is
				// the change passed to AdjustSizeW.
				sizeChangedX = -this.Size.Width;
				// Hide
				if (m_isHidden)
				{
					// Change arrow direction
                    if (m_button.ImageList == null)
                        m_button.Text = ">";
                    else m_button.ImageIndex = GetImage(m_button.ImageList, 0);
					// Stash away any controls!
					foreach (Control ctl in Controls)
					{
						if (ctl != m_button)
							ctl.Visible = false;	
					}
					// Set the buttonpanel size to the visible part only
					size = m_button.Size;
					this.Size = new Size(size.Width+1, this.Size.Height);

				}
				// Show
				else
				{
                    if (m_button.ImageList == null)
                        m_button.Text = "<";
                    else m_button.ImageIndex = GetImage(m_button.ImageList, 1);
					// Reveal the controls
					foreach (Control ctl in Controls)
					{
						if (ctl != m_button)
							ctl.Visible = true;	
					}
					// Set the buttonpanel size according to parent size
					double w = (m_arrowPos * Parent.ClientSize.Width) - this.Size.Width;

                    if (!this.IsMaximized)
						w = w / (1-m_arrowPos);

					this.Size = new Size(this.Size.Width + (int)Math.Round(w), this.Size.Height);
				}
				
				sizeChangedX += this.Size.Width;
				AdjustSizeW(sizeChangedX);
			}
		}
	}

	public void RefreshMinimumSize()
	{
		if (Parent!=null)
			Parent.MinimumSize = m_isHidden ? m_newSize : m_oldSize;
	}



    private bool IsMaximized
    {
        get
        {
            return ((Parent != null) && (Parent is Form) && ((Form)Parent).WindowState == FormWindowState.Maximized);
        }
    }

    //get the image position of a color optimized image as per the palettes
    private int GetImage(ImageList imgList, int pos)
    {
        ColorMap colorMap = new ColorMap();
        // Colors are rebuilt from their ARGB values so the comparisons below match by value rather
        // than by known-color identity.
        colorMap.OldColor = Color.FromArgb(Color.Black.ToArgb());
        colorMap.NewColor = Color.FromArgb(SystemColors.ControlText.ToArgb());

        // If the system text color is black, the original image index is returned unchanged.
        if (colorMap.OldColor != colorMap.NewColor)
        {
            Image image = imgList.Images[pos];
            Rectangle imgRectangle = new Rectangle(new Point(0), image.Size);

            // Create a bitmap to hold the recolored image.
            var recoloredbitmap = new Bitmap(imgRectangle.Width, imgRectangle.Height);
            var graphics = System.Drawing.Graphics.FromImage(recoloredbitmap);

            // Keep the arrow distinguishable from the background pixel.
            Color background = ((Bitmap)image).GetPixel(3, 1);
            // XOR 0x010101 flips the lowest bit of each RGB channel and leaves alpha as is, e.g.
            // 0xFF808080 becomes 0xFF818181.
            if (colorMap.NewColor == Color.FromArgb(background.ToArgb()))
                colorMap.NewColor = Color.FromArgb(background.ToArgb() ^ 0x010101);

            var attributes = new System.Drawing.Imaging.ImageAttributes();
            attributes.SetRemapTable(new ColorMap[] { colorMap });

            graphics.DrawImage(image, imgRectangle, imgRectangle.X, imgRectangle.Y, imgRectangle.Width, imgRectangle.Height, GraphicsUnit.Pixel, attributes);
            graphics.Dispose();
            pos = pos + 2;
            imgList.Images[pos] = recoloredbitmap;
        }

        return pos;
    }

	// Adjust Parent-size according to #position
	private void AdjustSizeW(int position)
	{
		// A maximized parent keeps its width, and only the collapsed minimum size is applied.
		if (IsMaximized)
		{
			Parent.MinimumSize = m_newSize;
		}
		else
		{
			Control ctlParent = Parent;
		
			if (ctlParent != null)
			{
				int offsetX = position;
			
				// Lowering the minimum first lets the parent shrink; when expanding, the larger
				// minimum is set only after the width has grown.
				if (m_isHidden)
				{
					ctlParent.MinimumSize = m_newSize;
				}
			
				if (offsetX != 0)
				{
					// Resizing reads true only during this width change.
					m_ownerResize = true;
					ctlParent.Width = ctlParent.Width + offsetX;
					m_ownerResize = false;
				}
				
				if (!m_isHidden)
				{
					ctlParent.MinimumSize = m_oldSize;
				}
				
				ctlParent.ResumeLayout(true);
			}
		}
	}

	private void changeState(object o, System.EventArgs e)
	{
		m_button.Visible = false;
		this.Collapsed = !m_isHidden;
		m_button.Visible = true;
	}

	protected override  void OnSizeChanged(EventArgs e)
	{
		base.OnSizeChanged (e);
		// This runs only while m_arrowPos is zero and a parent is attached. A 100-wide panel in a
		// 400-wide parent (client 400) with a 15-wide button gives 0.25 and a collapsed parent
		// width of 400 - 100 + 16 = 316.
		if (m_arrowPos==0)
		{
			if (Parent!=null)
			{
				m_arrowPos = (double)(Size.Width)/(double)(Parent.ClientSize.Width);
				m_oldSize = Parent.Size;
				m_newSize = new Size(Parent.Width-Size.Width + m_button.Width + 1, Parent.Height);
			}
			
		}
	}
}
