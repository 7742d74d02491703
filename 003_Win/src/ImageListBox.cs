/*
 * A list box that owner-draws each row as the image at the same index in its ImageList, inset by a
 * 4-pixel padding, followed by the item's text centered vertically in the remaining width. The
 * list box disposes the assigned ImageList with itself.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

/// <summary>
/// A list box that draws an image in front of each item's text.
/// </summary>
internal class ImageListBox : ListBox
{
	#region Fields
	private ImageList _imageList;
	private Size _padding = new System.Drawing.Size(4, 4);
	private bool _showContent = true;
	#endregion

	#region Public properties

	internal bool ShowImages
	{
		get { return _showContent; }
		set { _showContent = value; }
	}

	/// <summary>
	/// Gets or sets the images drawn for the items.
	/// </summary>
	public ImageList Images
	{
		get{ return _imageList; }
		// Assigning a list whose image count differs from the item count replaces the items with
		// the indices 0 to n-1, so that every image gets a row. This is not done in design mode. A
		// same-count assignment keeps the existing items.
		set
		{
			if(_imageList == value)
				return;

			_imageList = value;

			// fixup items
			if(_imageList!=null && _imageList.Images.Count !=  Items.Count && !DesignMode)
			{
				BeginUpdate();
				Items.Clear();
				for(int i=0; i < _imageList.Images.Count; i++)
					Items.Add(i);
				EndUpdate();
			}
			Invalidate();
		}
	}
	#endregion

	#region Ctor
	public ImageListBox():base()
	{
		this.DrawMode = DrawMode.OwnerDrawFixed;
		this.DrawItem += new System.Windows.Forms.DrawItemEventHandler(DrawImageItem);
	}
	#endregion

	#region Protected methods
	
	protected virtual void DrawImageItem(object sender, DrawItemEventArgs e)
	{
		e.DrawBackground();
		if (this.ShowImages)
		{
			// draw image
			Rectangle r = Rectangle.Empty;
			Rectangle rs = e.Bounds;
			if (_imageList != null && _imageList.Images.Count > 0 && e.Index >= 0 && e.Index < _imageList.Images.Count)
			{
				r = new Rectangle( e.Bounds.X + _padding.Width, e.Bounds.Y + _padding.Height, 
					_imageList.Images[e.Index].Width, _imageList.Images[e.Index].Height);
				e.Graphics.DrawImage( _imageList.Images[e.Index], r );

				// The text area starts one padding after the image. For example, a 72-wide row
				// with a 64-wide image gets a text width of 72 - 64 - 8 = 0, so the check below
				// skips the text.
				rs = new Rectangle( r.Right + _padding.Width, e.Bounds.Y, 
					e.Bounds.Width - r.Width - _padding.Width*2, e.Bounds.Height );
			}
			// draw text
			if ( rs.Width > 0 && e.Index >= 0 && e.Index < Items.Count)
			{
				SolidBrush foreBrush = new SolidBrush( e.ForeColor );
				StringFormat format = new StringFormat();
		
				format.LineAlignment = StringAlignment.Center;

				e.Graphics.DrawString( Items[e.Index].ToString(), Font, foreBrush, rs, format);
		
				foreBrush.Dispose();
			}
			if( e.State == DrawItemState.Selected )
			{
				e.DrawFocusRectangle();
			}
		}
	}

	#endregion

	#region Private members

	/// <summary>
	/// Disposing with disposing true also disposes the ImageList and clears the reference to it.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if (_imageList != null)
			{
				_imageList.Dispose();
				_imageList = null;
			}
		}
		base.Dispose( disposing );
	}
	#endregion
}
