/*
 * Picture box that rolls up into a small captioned bar and rolls back out when clicked. Expanded,
 * it occupies RolledBounds and shows a 16-pixel down-arrow button in its top-right corner while
 * the mouse is over it. Collapsed, it moves to NormalBounds, gets a single border, and shows
 * Caption centered with an up-arrow button. Mouse move, hover and leave re-run hit testing, which
 * drives the button's look. A click on the button, or anywhere while collapsed, swaps the bounds
 * and raises RollStateChanged. Setting RollEnabled to false leaves plain PictureBox painting and
 * clicks.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

internal class RollPictureBox : PictureBox
{
	public event System.EventHandler RollStateChanged;

	private RollState _rollState = RollState.Expanded;
	private Rectangle _rolledBounds = Rectangle.Empty;
	private Rectangle _normalBounds = Rectangle.Empty;
	private BorderStyle _borderStyle;
	string _rollText;
	private bool _showButton = true;

	public string Caption
	{
		get
		{
			return _rollText;
		}
		set
		{
			_rollText = value;
		}
	}

	public Rectangle RolledBounds
	{
		get
		{
			return _rolledBounds;
		}
		set
		{
			_rolledBounds = value;
		}
	}

	public Rectangle NormalBounds
	{
		get
		{
			return _normalBounds;
		}
		set
		{
			_normalBounds = value;
		}
	}

	public bool RollEnabled
	{
		get
		{
			return _showButton;
		}
		set
		{
			_showButton = value;
		}
	}

	public BorderStyle RollBorderStyle
	{
		get
		{
			// While collapsed, the real border is forced to FixedSingle, so the stored style is
			// reported instead; a new style set then only takes effect on the next expand.
			if (_rollState == RollState.Expanded)
				return base.BorderStyle;
			else
				return _borderStyle;
		}
		set
		{
			_borderStyle = value;

			if (_rollState == RollState.Expanded)
				base.BorderStyle = value;
		}
	}

	enum RollState
	{
		Collapsed,
		Expanded
	}

	enum HitArea
	{
		Outside,
		Body,
		ScrollButton
	}

	HitArea _buttonState;

	protected override void OnPaint(PaintEventArgs pe)
	{
		if (!_showButton)
		{
			base.OnPaint (pe);
			return;
		}

		// The collapsed view draws its own border and skips the picture.
		if (_rollState == RollState.Collapsed)
			ControlPaint.DrawBorder(pe.Graphics, Bounds, SystemColors.ControlText, ButtonBorderStyle.Solid);
		else
			base.OnPaint (pe);

		Rectangle r = ClientRectangle;

		// Moving the mouse over the collapsed bar highlights its whole client area.
		if (_rollState == RollState.Collapsed && _buttonState != HitArea.Outside)
			pe.Graphics.FillRectangle(SystemBrushes.ControlLightLight, r);

		if (_buttonState != HitArea.Outside || _rollState == RollState.Collapsed)
		{
			Rectangle buttonRect = Rectangle.Empty;

			// Collapsed, the button is drawn as tall as NormalBounds less one pixel instead of 16.
			if (_rollState == RollState.Expanded)
				buttonRect = new Rectangle(r.Right - 16, 0, 16, 16);
			else
				buttonRect = new Rectangle(r.Right - 16, 0, 16, _normalBounds.Height - 1);

			System.Windows.Forms.ScrollButton sb = _rollState == RollState.Expanded ? System.Windows.Forms.ScrollButton.Down : System.Windows.Forms.ScrollButton.Up;

			// Shows a pressed look while the left mouse button is down over the button, and a
			// checked look while the mouse only hovers.
			if (_buttonState == HitArea.ScrollButton)
			{
				if ((System.Windows.Forms.Control.MouseButtons & MouseButtons.Left) > 0)
					ControlPaint.DrawScrollButton(pe.Graphics, buttonRect, sb, System.Windows.Forms.ButtonState.Flat | System.Windows.Forms.ButtonState.Pushed);
				else
					ControlPaint.DrawScrollButton(pe.Graphics, buttonRect, sb, System.Windows.Forms.ButtonState.Flat | System.Windows.Forms.ButtonState.Checked);
			}
			else
				ControlPaint.DrawScrollButton(pe.Graphics, buttonRect, sb, System.Windows.Forms.ButtonState.Flat);
		}

		if (_rollState == RollState.Collapsed)
		{
			StringFormat sf = new StringFormat();
			sf.Alignment = sf.LineAlignment = StringAlignment.Center;
			pe.Graphics.DrawString(_rollText, System.Windows.Forms.Control.DefaultFont, SystemBrushes.ControlText, r, sf);
		}
	}

	protected override void OnMouseMove(MouseEventArgs e)
	{
		base.OnMouseMove (e);
		CheckButtonState();
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		base.OnMouseDown (e);
		if (_buttonState == HitArea.ScrollButton)
			Invalidate();
	}

	protected override void OnMouseHover(System.EventArgs e)
	{
		base.OnMouseHover (e);
		CheckButtonState();
	}

	protected override void OnMouseLeave(System.EventArgs e)
	{
		base.OnMouseLeave (e);
		CheckButtonState();
	}

	private void ScaleRect(ref Rectangle fromR, ref Rectangle toR)
	{
		// Runs only when the source rectangle is set with a positive height and the control has
		// moved away from the source's stored location. The source then becomes the current
		// bounds, and the target keeps its height ratio, aligned to the current bottom edge.
		// Example: current bounds (10, 300, 100, 20), source height 20 and target height 150 give
		// the target (10, 170, 100, 150).
		if (!fromR.IsEmpty && fromR.Location != Location && fromR.Height > 0)
		{
			RectangleF r = new RectangleF(Left, Top, Width, Height);

			float height = ((float)Height / fromR.Height * (float)toR.Height);

			fromR = Rectangle.Round(r);

			r.Y = r.Bottom - height;
			r.Height = height;

			toR = Rectangle.Round(r);
		}
	}

	protected override void OnClick(System.EventArgs e)
	{
		// A toggle returns before base.OnClick, so Click is raised only for clicks that do not
		// roll the control.
		if (_showButton && (_buttonState == HitArea.ScrollButton || _rollState == RollState.Collapsed))
		{
			// Before toggling, the bounds stored for the current state are refreshed from the
			// actual position, so a moved control rolls relative to where it now is.
			if (ScaleChildren)
			{
				if (_rollState == RollState.Collapsed)
					ScaleRect(ref _normalBounds, ref _rolledBounds);
				else
					ScaleRect(ref _rolledBounds, ref _normalBounds);
			}
			
			if (_rollState == RollState.Collapsed)
				Expand();
			else
				Collapse();

			OnRollChanged();

			return;
		}

		base.OnClick (e);
	}

	protected void Expand()
	{
		// Does nothing unless the control is collapsed and RolledBounds is set; if NormalBounds is
		// still empty, the current bounds are stored as it first.
		if (_rollState == RollState.Collapsed && !_rolledBounds.IsEmpty)
		{
			if (_normalBounds.IsEmpty)
				_normalBounds = new Rectangle(Location, Size);
			
			base.BorderStyle = _borderStyle;

			Location = _rolledBounds.Location;
			Size = _rolledBounds.Size;

			_rollState = RollState.Expanded;
			CheckButtonState();
			Invalidate();
		}
	}

	protected void Collapse()
	{
		// Does nothing unless the control is expanded and NormalBounds is set; an empty
		// RolledBounds first captures the current expanded bounds so the control can return to
		// them.
		if (_rollState == RollState.Expanded && !_normalBounds.IsEmpty)
		{
			if (_rolledBounds.IsEmpty)
				_rolledBounds = new Rectangle(Location, Size);

			// Saves the current border style so Expand can restore it after the forced single
			// border.
			_borderStyle = base.BorderStyle;
			
			base.BorderStyle = BorderStyle.FixedSingle;
			Location = _normalBounds.Location;
			Size = _normalBounds.Size;
			_rollState = RollState.Collapsed;
			CheckButtonState();
			Invalidate();
		}
	}

	protected virtual void OnRollChanged()
	{
		if (RollStateChanged != null)
			RollStateChanged(this, EventArgs.Empty);
	}

	void CheckButtonState()
	{
		HitArea newButtonState = DetectButtonState();

		// Repaints only when the hit area changes, not on every mouse move.
		if (newButtonState != _buttonState)
		{
			_buttonState = newButtonState;
			Invalidate();
		}
	}

	HitArea DetectButtonState()
	{
		// Uses the live cursor position rather than event coordinates, so the same test serves
		// mouse move, hover and leave.
		System.Drawing.Point p = System.Windows.Forms.Control.MousePosition;
		p = PointToClient(p);
		Rectangle r = ClientRectangle;

		if (r.Contains(p))
		{
			// The button's hit area is always the 16x16 top-right square, in either state.
			Rectangle rButton = new Rectangle(r.Right - 16, 0, 16, 16);

			if (rButton.Contains(p))
				return HitArea.ScrollButton;

			return HitArea.Body;
		}

		return HitArea.Outside;
	}

	protected override void ScaleCore(float dx, float dy)
	{
		base.ScaleCore (dx, dy);

		// Both stored rectangles are scaled with the control so they stay in step after
		// auto-scaling; dx = 1.25 turns X = 8 into 10.
		_normalBounds.X = (int)System.Math.Round(dx * _normalBounds.X);
		_normalBounds.Width = (int)System.Math.Round(dx * _normalBounds.Width);
		_normalBounds.Y = (int)System.Math.Round(dy * _normalBounds.Y);
		_normalBounds.Height = (int)System.Math.Round(dy * _normalBounds.Height);

		_rolledBounds.X = (int)System.Math.Round(dx * _rolledBounds.X);
		_rolledBounds.Width = (int)System.Math.Round(dx * _rolledBounds.Width);
		_rolledBounds.Y = (int)System.Math.Round(dy * _rolledBounds.Y);
		_rolledBounds.Height = (int)System.Math.Round(dy * _rolledBounds.Height);
	}
}
