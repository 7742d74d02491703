using System;
using System.Collections;
using System.Globalization;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Win.C1Chart3D;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// This is the Chart3DInteraction class, which determines mouse and keyboard actions for the Chart3D user interface 
	/// as the C1Chart 3D control.
	/// </summary>
	[EditorBrowsable( EditorBrowsableState.Never )]
    public class Chart3DInteraction
    {
		internal Chart3DArea Area;
		internal Chart3DView View;
		internal Keys ModifierKeys = Keys.None;
		internal ActionEnum ActiveAction = ActionEnum.Rotate;
		internal Point DragOrigin = new Point(0, 0);
		internal Point DragPoint = new Point(0, 0);
		internal AxisTypeEnum ActiveAxis;
		internal bool Dragging;
		internal Pen ZoomPen;

		internal EventMapCollection EventMaps
		{
			get
			{
				return Bindings;
			}
		}

		internal EventMapCollection Bindings = new EventMapCollection();

		internal Chart3DInteraction(Chart3DArea area, Chart3DView view)
		{
			Area = area;
			View = view;
			ZoomPen = new Pen(Color.Black);
			ZoomPen.DashStyle = DashStyle.Dash;
			InitBindings();
		}

        internal bool IsDragging
        {
            get { return Dragging; }
        }

		internal AxisTypeEnum CurrentAxis
		{
			get
			{
				return ActiveAxis;
			}
		}

		private void m_area_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Modifier state is captured from key events and passed on with later mouse and key
			// events. Keys pressed while another control has focus are not seen here.
			ModifierKeys = e.Modifiers;
		}

		private void m_area_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			ModifierKeys = e.Modifiers;
		}

		private void m_area_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			ActionEnum action = Bindings.Resolve(new InputContext(InputEventKind.KeyPress, e, ModifierKeys), Dragging);
			if (action != ActionEnum.None)
				DoAction(action, e);
		}

		private void m_area_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			ActionEnum action = Bindings.Resolve(new InputContext(InputEventKind.MouseDown, e, ModifierKeys), Dragging);
			if (action != ActionEnum.None)
				DoAction(action, e);
		}

		private void m_area_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			ActionEnum action = Bindings.Resolve(new InputContext(InputEventKind.MouseUp, e, ModifierKeys), Dragging);
			if (action != ActionEnum.None)
				DoAction(action, e);
		}

		private void m_area_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// DragPoint is updated before resolving, so key-started drags in Modify_Start can use
			// the last known pointer position.
			this.DragPoint.X = e.X;
			this.DragPoint.Y = e.Y;
			// Every mouse move goes through the bindings. A move with no matching map ends any
			// running drag, for example when the button or modifier changes in the middle of a
			// drag.
			ActionEnum action = Bindings.Resolve(new InputContext(InputEventKind.Move, e, ModifierKeys), Dragging);
			if (action != ActionEnum.None)
				DoAction(action, e);
			else
				Modify_End( e);
		}

		/// <summary>
		/// Adding and removing must be done in pairs. Calling this twice with true subscribes every
		/// handler twice, so each event would be processed twice.
		/// </summary>
		internal void AttachHandlers( bool enable)
		{
			if( enable)
			{
				Area.Chart.KeyPress += new KeyPressEventHandler( m_area_KeyPress );
				Area.Chart.KeyDown += new KeyEventHandler( m_area_KeyDown );
				Area.Chart.KeyUp += new KeyEventHandler( m_area_KeyUp );

				Area.Chart.MouseDown += new MouseEventHandler( m_area_MouseDown );
				Area.Chart.MouseUp += new MouseEventHandler( m_area_MouseUp );
				Area.Chart.MouseMove += new MouseEventHandler( m_area_MouseMove );
			}
			else
			{
				Area.Chart.KeyPress -= new KeyPressEventHandler( m_area_KeyPress );
				Area.Chart.KeyDown -= new KeyEventHandler( m_area_KeyDown );
				Area.Chart.KeyUp -= new KeyEventHandler( m_area_KeyUp );


				Area.Chart.MouseDown -= new MouseEventHandler( m_area_MouseDown );
				Area.Chart.MouseUp -= new MouseEventHandler( m_area_MouseUp );
				Area.Chart.MouseMove -= new MouseEventHandler( m_area_MouseMove );
			}
		}

		internal void DrawZoomRectangle(Graphics g)
		{
			if (this.ActiveAction == ActionEnum.ZoomUpdate)
			{
				Rectangle r1;
				r1		   = new Rectangle( Math.Min(DragOrigin.X,DragPoint.X),
																Math.Min(DragOrigin.Y,DragPoint.Y),
																Math.Abs(DragPoint.X-DragOrigin.X),
																Math.Abs(DragPoint.Y-DragOrigin.Y));
				g.DrawRectangle(ZoomPen,r1);
			}
		}

		private void DoAction( ActionEnum action, EventArgs e)
		{
			// All actions are ignored while the chart suspends the interaction, including ending a drag.
			if ( Area.Chart.interactionSuspended )
				return;

			// Any action other than a further ZoomUpdate ends a rubber-band zoom, and this applies
			// the rectangle before that action runs. A mouse-up that resolves to ModifyEnd is the
			// usual way this happens.
			if (this.ActiveAction == ActionEnum.ZoomUpdate && action != ActionEnum.ZoomUpdate)
			{
				ZoomModify();
			}
			switch( action)
			{
				case ActionEnum.None:
					return;

				case ActionEnum.ModifyStart:
					Modify_Start( e);
					break;

				case ActionEnum.ModifyEnd:
					Modify_End( e );
					break;

				case ActionEnum.Rotate:
					RotateUpdate( e );
					break;

				case ActionEnum.Reset:
					Reset();
					break;

				case ActionEnum.SetAxisNone:
					SetAxis( AxisTypeEnum.None );
					break;

				case ActionEnum.SetAxisX:
					SetAxis( AxisTypeEnum.AxisX );
					break;

				case ActionEnum.SetAxisY:
					SetAxis( AxisTypeEnum.AxisY );
					break;

				case ActionEnum.SetAxisZ:
					SetAxis( AxisTypeEnum.AxisZ );
					break;

				case ActionEnum.Translate:
					TranslateUpdate( e );
					break;

				case ActionEnum.Scale:
					ScaleUpdate( e );
					break;

				case ActionEnum.ZoomUpdate:
					ZoomUpdate( e );
					break;
			}
		}

		private void Modify_Start( EventArgs e )
		{
			MouseEventArgs args = null;
			if( e is MouseEventArgs )
			{
				args = (MouseEventArgs)e;
			}

			if( ! Dragging )
			{
				Dragging = true;
				if( args != null)
				{
					DragOrigin.X = args.X;
					DragOrigin.Y = args.Y;
				}
				else
				{
					// A drag started by a key has no pointer position in its event arguments, so
					// the last tracked mouse position is used instead.
					DragOrigin.X = DragPoint.X;
					DragOrigin.Y = DragPoint.Y;
				}
				ActiveAxis = AxisTypeEnum.None;
				Area.Invalidate();
			}
		}

		private void Modify_End( EventArgs e )
		{
			MouseEventArgs args = null;
			if( e is MouseEventArgs )
			{
				args = (MouseEventArgs)e;
			}

			if( Dragging)
			{
				if( args != null)
				{
					DragPoint.X = args.X;
					DragPoint.Y = args.Y;
				}
				Dragging = false;
				ActiveAxis = AxisTypeEnum.None;
				// Only the Normal preview method sets fullRedraw when a drag ends, before the final
				// repaint.
				if( Area.View.PreviewMethod == PreviewMethodEnum.Normal )
					Area.Chart.fullRedraw = true;
				Area.Chart.Invalidate();
			}
		}

		private void RotateUpdate( EventArgs e )
		{
			if( Dragging)
			{
				MouseEventArgs args = null;
				if( e is MouseEventArgs )
				{
					args = (MouseEventArgs)e;
				}

				if( args != null)
				{
					float difX,difY;
					float rotationX=0f,rotationY=0f,rotationZ=0f;

					difX =  args.X - DragOrigin.X;
					difY =  args.Y - DragOrigin.Y;
					if( difX != 0f || difY != 0f)
					{
						View.RotationForDrag(difX,difY,ActiveAxis,ref rotationX,ref rotationY,ref rotationZ);

						View.Rotate(new RotateEventArgs(rotationX, rotationY, rotationZ));

						// DragOrigin moves to the current point after each step, so every rotation
						// is incremental from the last move rather than from where the drag began.
						// It stays put when there is no movement.
						DragOrigin.X = args.X;
						DragOrigin.Y = args.Y;
					}
				}

			}
		}


		private void SetAxis( AxisTypeEnum type )
		{
			ActiveAxis = type;
		}

		private void Reset()
		{
			View.ResetTransformation();
		}

		private void TranslateUpdate( EventArgs e )
		{
			if( Dragging)
			{
				MouseEventArgs args = null;
				if( e is MouseEventArgs )
				{
					args = (MouseEventArgs)e;
				}

				if( args != null)
				{
					float difX,difY;

					difX =  args.X - DragOrigin.X;
					difY =  args.Y - DragOrigin.Y;
					// The pixel drag is divided by the area width and height to become a fraction of the
					// viewport, and it is subtracted so the content follows the pointer.
					View.SetViewport(new ViewportState(View.ViewportHorizontalShift - difX / Area.Width,
						View.ViewportVerticalShift - difY / Area.Height,
						View.ViewportScale ));

					DragOrigin.X = args.X;
					DragOrigin.Y = args.Y;
				}
			}
		}

		private void ScaleUpdate( EventArgs e )
		{
			double factor;

			if( Dragging)
			{
				MouseEventArgs args = null;
				if( e is MouseEventArgs )
				{
					args = (MouseEventArgs)e;
				}

				if( args != null)
				{
					float deltaY;

					deltaY = args.Y - DragOrigin.Y;
					// Scale changes exponentially with vertical drag. Moving up by one area height
					// (deltaY = -Height) multiplies the current scale by 10, and moving down by the
					// same amount divides it by 10.
					factor = Math.Pow(10,-deltaY  / Area.Height )* View.ViewportScale;

					RectangleF originalRect;
					RectangleF tempRect;
					RectangleF refreshedTempRect;

					originalRect = View.ViewRect;

					tempRect = new RectangleF(originalRect.X, originalRect.Y, originalRect.Width, originalRect.Height);
					tempRect.X += tempRect.Width * View.ViewportHorizontalShift;
					tempRect.Y += tempRect.Height* View.ViewportVerticalShift;
					tempRect.Width /= View.ViewportScale;
					tempRect.Height /= View.ViewportScale;

					refreshedTempRect = new RectangleF(originalRect.X, originalRect.Y, originalRect.Width, originalRect.Height);
					refreshedTempRect.X += refreshedTempRect.Width * View.ViewportHorizontalShift;
					refreshedTempRect.Y += refreshedTempRect.Height* View.ViewportVerticalShift;
					refreshedTempRect.Width /= (float)factor;
					refreshedTempRect.Height /= (float)factor;
					// Adjusts the shift so the viewport's center stays fixed while its size
					// changes from the old scale to the new factor. Y is adjusted in the opposite
					// direction to X.
					refreshedTempRect.X += (tempRect.Width-refreshedTempRect.Width)/2.0f;
					refreshedTempRect.Y -= (tempRect.Height-refreshedTempRect.Height)/2.0f;

					float newHorizShifter = (refreshedTempRect.X  - originalRect.X)/originalRect.Width;
					float newVertiShifter = (refreshedTempRect.Y  - originalRect.Y)/originalRect.Height;

					View.SetViewport(new ViewportState( newHorizShifter,
						newVertiShifter,
						(float)factor ));

					DragOrigin.X = args.X;
					DragOrigin.Y = args.Y;
				}
			}
		}

		private void ZoomUpdate( EventArgs e )
		{
			if( Dragging)
			{
				MouseEventArgs args = null;
				if( e is MouseEventArgs )
				{
					args = (MouseEventArgs)e;
				}

				if( args != null)
				{
					DragPoint.X = args.X;
					DragPoint.Y = args.Y;

					// Clamps the rubber-band corner to the LeftEdge..RightEdge-1 and TopEdge..BottomEdge-1 bounds, so
					// the drawn rectangle and the zoom computed from it stay inside that area.
					if (DragPoint.X > Area.RightEdge - 1)
						DragPoint.X = Area.RightEdge-1;
					if (DragPoint.X < Area.LeftEdge)
						DragPoint.X = Area.LeftEdge;
					if (DragPoint.Y < Area.TopEdge)
						DragPoint.Y = Area.TopEdge;
					if (DragPoint.Y > Area.BottomEdge-1)
						DragPoint.Y = Area.BottomEdge-1;
					this.ActiveAction = ActionEnum.ZoomUpdate;
					this.Area.Invalidate();
				}
			}
		}

		/// <summary>
		/// Turns the dragged screen rectangle into a new viewport shift and scale. ActiveAction is
		/// cleared before the zero-size check, so a click with no movement ends zoom mode without
		/// changing the view.
		/// </summary>
		private void ZoomModify()
		{
			if (this.ActiveAction != ActionEnum.ZoomUpdate)
				return;
			this.ActiveAction = ActionEnum.None;
			if (this.DragPoint.X == this.DragOrigin.X && this.DragPoint.Y == this.DragOrigin.Y)
				return;
			Matrix m = View.InverseScreenMatrix;
			Rectangle r1;
			r1 = Rectangle.Empty;
			RectangleF rmin = RectangleF.Empty;
			r1.X		= Math.Min(DragOrigin.X, DragPoint.X);
			r1.Y		= Math.Min(DragOrigin.Y, DragPoint.Y);
			r1.Width	= Math.Max(DragOrigin.X, DragPoint.X);
			r1.Height	= Math.Max(DragOrigin.Y, DragPoint.Y);
			r1.Width	= r1.Width - r1.X;
			r1.Height	= r1.Height - r1.Y;
			// Maps the rectangle through the view matrix using only scale (elements 0 and 3) and
			// offset (elements 4 and 5). Rotation and shear terms are ignored. Y takes the
			// rectangle's bottom edge because the scale in element 3 may flip the vertical axis.
			rmin.X = r1.X*m.Elements[0]+m.Elements[4];
			rmin.Y = m.Elements[5]+(r1.Y+r1.Height)*m.Elements[3];
			rmin.Width = r1.Width*m.Elements[0];
			rmin.Height = -r1.Height*m.Elements[3];

			float factorX = this.View.ViewRect.Width /rmin.Width;
			float factorY = this.View.ViewRect.Height/rmin.Height;
			// The smaller of the two ratios is used so the whole selected area fits. For example,
			// a ViewRect of 100×100 and an rmin of 20×50 give factors 5 and 2, so the scale is 2.
			float newfactor = Math.Min(factorX, factorY);
			float horizShifter = (rmin.X - this.View.ViewRect.X) / this.View.ViewRect.Width;
			float vertiShifter = (rmin.Y - this.View.ViewRect.Y) / this.View.ViewRect.Height;

			View.SetViewport(new ViewportState( horizShifter,
				vertiShifter,
				newfactor));

			DragOrigin.X = DragPoint.X;
			DragOrigin.Y = DragPoint.Y;
		}


		internal void InitBindings()
		{
			// Order matters to Resolve: the first matching map wins. The drag maps are given
			// MouseButtons.Right, so the Move case compares it with the
			// button of each move event.
			Bindings.Register(new MouseDownEventMap(MouseButtons.Right, ActionEnum.ModifyStart ) );

			Bindings.Register(new MouseUpEventMap(MouseButtons.Right, ActionEnum.ModifyEnd ) );

			Bindings.Register(new DragEventMap(MouseButtons.Right, Keys.None, ActionEnum.Rotate ) );

			Bindings.Register(new DragEventMap(MouseButtons.Right, Keys.Shift, ActionEnum.Translate ) );

			Bindings.Register(new DragEventMap(MouseButtons.Right, Keys.Control, ActionEnum.Scale ) );

			Bindings.Register(new DragEventMap(MouseButtons.Right, Keys.Alt, ActionEnum.ZoomUpdate ) );

			Bindings.Register(new KeyEventMap('r', ActionEnum.Reset ));

			Bindings.Register(new KeyEventMap('x', ActionEnum.SetAxisX));

			Bindings.Register(new KeyEventMap('y', ActionEnum.SetAxisY ));

			Bindings.Register(new KeyEventMap('z', ActionEnum.SetAxisZ));

			Bindings.Register(new KeyEventMap('n', ActionEnum.SetAxisNone));

		}
    }

	/// <summary>
	/// The RotateEventArgs class provides data for the ViewRotation event.
	/// </summary>
	public class RotateEventArgs: EventArgs
    {
		private float _rotationX_;
		private float _rotationY_;
		private float _rotationZ_;

		/// <summary>
		/// Read the rotation angle along X axis. 
		/// </summary>
		public float RotationX
		{
			get 
			{
				return _rotationX_;
			}
		}

		/// <summary>
		/// Read the rotation angle along Y axis. 
		/// </summary>
		public float RotationY
		{
			get
			{
				return _rotationY_;
			}
		}

		/// <summary>
		/// Read the rotation angle along Z axis. 
		/// </summary>
		public float RotationZ
		{
			get
			{
				return _rotationZ_;
			}
		}

		/// <summary>
		/// Default constructor.
		/// </summary>
		public RotateEventArgs()
		{
		}

		/// <summary>
		/// Constructor with rotation angle parameters.
		/// </summary>
		public RotateEventArgs( float x, float y, float z)
		{
			_rotationX_ = x;
			_rotationY_ = y;
			_rotationZ_ = z;
		}
    }
}

/// <summary>
/// The ViewportState class provides information 
/// of the changed viewport attributes.
/// </summary>
internal class ViewportState : EventArgs
{
	private float _horiz_shifter_;
	private float _verti_shifter_;
	private float _scale_;

	public float HorizontalShift
	{
		get 
		{
			return _horiz_shifter_;
		}
	}

	public float VerticalShift
	{
		get 
		{
			return _verti_shifter_;
		}
	}

	public float Scale
	{
		get 
		{
			return _scale_;
		}
	}

	public ViewportState(float horiz_shifter,float verti_shifter,float scale)
	{
		_horiz_shifter_ = horiz_shifter;
		_verti_shifter_ = verti_shifter;
		_scale_ = scale;
	}

	public ViewportState(double horiz_shifter,double verti_shifter,double scale)
	{
		_horiz_shifter_ = (float)horiz_shifter;
		_verti_shifter_ = (float)verti_shifter;
		_scale_ = (float)scale;
	}
}

/// <summary>
/// The InputContext class contains the current status 
/// of mouse and keyboard.
/// </summary>
internal class InputContext
{
	protected InputEventKind kind;
	protected EventArgs args;
	protected Keys modifiers;

	internal InputContext( InputEventKind type, EventArgs arg, Keys state )
	{
		kind = type;
		args = arg;
		modifiers = state;
	}

	/// <summary>
	/// Read the type of Event.
	/// </summary>
	public InputEventKind Kind
	{
		get{ return kind; }
	}

	/// <summary>
	/// Read the event arguments.
	/// </summary>
	public EventArgs Args
	{
		get{ return args; }
	}

	/// <summary>
	/// Read the current state of Modifier keys.
	/// </summary>
	public Keys ModifierKeys
	{
		get{ return modifiers; }
	}
}

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The abstract class EventMap provides attributes of a mouse/keyboard 
	/// event and translate them into an action
	/// </summary>
	[EditorBrowsable( EditorBrowsableState.Never )]
	public abstract class EventMap
    {
		internal InputEventKind EventKind;
		internal ActionEnum ActionKind;
		protected internal MouseButtons m_button;
        protected internal Keys m_modifiers;
        protected internal char m_keychar;
        protected internal bool isCaseSensitive;
        internal bool Enabled = true;

		internal EventMap()
		{
		}

		internal EventMap(  InputEventKind type, MouseButtons button, ActionEnum action )
		{
			EventKind = type;
			ActionKind = action;
			m_button = button;
		}

        internal EventMap(InputEventKind type, MouseButtons button, Keys modifiers, ActionEnum action)
		{
			EventKind = type;
			ActionKind = action;
			m_button = button;
			m_modifiers = modifiers;
		}

        internal EventMap(InputEventKind type, Keys modifiers, ActionEnum action)
		{
			EventKind = type;
			ActionKind = action;
			m_modifiers = modifiers;
		}

        internal EventMap(InputEventKind type, char keychar, ActionEnum action)
		{
			EventKind = type;
			ActionKind = action;
            // isCaseSensitive is still false here because no constructor sets it first, so keys
            // from this constructor are always stored in upper case.
            if (isCaseSensitive)
            {
                this.m_keychar = keychar;
            }
            else
            {
                this.m_keychar = char.ToUpper(keychar, CultureInfo.CurrentCulture);
            }
		}

		/// <summary>
		/// Test if the modifier keys of this map match a current mouse or keyboard status 
		/// </summary>
		private bool IsMatch(InputContext estatus)
		{
			// A map with no modifiers accepts any modifier state. A map with modifiers needs the
			// exact combination, so Ctrl+Shift does not match a Shift-only map.
			return (m_modifiers == Keys.None || m_modifiers == estatus.ModifierKeys);
		}

		/// <summary>
		/// Override. Test equality of two objects.  
		/// </summary>
		public override bool Equals( Object o )
		{
			EventMap em = o as EventMap;
			return  em != null &&
				em.EventKind == this.EventKind &&
				em.m_button == this.m_button &&
				em.m_modifiers == this.m_modifiers &&
				em.Enabled == this.Enabled &&
				em.ActionKind == this.ActionKind &&
				em.m_keychar == this.m_keychar &&
				em.isCaseSensitive == this.isCaseSensitive;
		}

		/// <summary>
		/// Override. return hash code of object  
		/// </summary>
		public override int GetHashCode()
		{
			// Packs every field that Equals compares into one int by shifting, so maps that are
			// equal always hash alike. Fields wider than their slot can overlap, which only adds
			// collisions.
			return ((((((m_keychar << 1  |(isCaseSensitive? 1:0)) << 1 | (Enabled? 1:0)) << 4 | (int)ActionKind) << 2 |
				(int)m_modifiers )<<2 | (int)m_button) << 3  | (int)EventKind);
		}

		internal ActionEnum Match( InputContext estatus )
		{
			if( Enabled && EventKind == estatus.Kind )
			{
				switch( EventKind )
				{
					case InputEventKind.MouseDown:
					case InputEventKind.MouseUp:
						MouseEventArgs mouse = null;
						if( estatus.Args is MouseEventArgs )
						{
							mouse = (MouseEventArgs)estatus.Args;
						}

						if( mouse != null &&
							m_button == mouse.Button &&
							IsMatch(estatus))
						{
							return ActionKind;
						}
						break;

					case InputEventKind.Move:
						mouse = null;
						if( estatus.Args is MouseEventArgs )
						{
							mouse = (MouseEventArgs)estatus.Args;
						}

						// Drag maps require an exact modifier match, unlike the mouse down and up
						// cases, so Shift, Control and Alt drags never fall through to the plain
						// Rotate map bound to Keys.None.
						if( mouse != null &&
							m_modifiers == estatus.ModifierKeys &&
							m_button == mouse.Button)
						{
							return ActionKind;
						}
						break;

					case InputEventKind.KeyPress:
						KeyPressEventArgs key = null;
						if( estatus.Args is KeyPressEventArgs )
						{
							key = (KeyPressEventArgs)estatus.Args;
						}

						if( key != null)
						{
                            if (isCaseSensitive)
                            {
                                if (this.m_keychar == key.KeyChar)
                                {
                                    return ActionKind;
                                }
                            }
                            else
                            {
                                // Without case sensitivity the typed character is upper-cased with
                                // the current culture, so 'r' and 'R' both match a map stored as
                                // 'R'.
                                if (this.m_keychar == char.ToUpper(key.KeyChar, CultureInfo.CurrentCulture))
                                {
                                    return ActionKind;
                                }
                            }
						}
						break;
				}
			}
			return ActionEnum.None;
		}

	}
}

/// <summary>
/// The KeyEventMap class inherits from EventMap class to map 
/// a keyboard action with an action 
/// </summary>
[EditorBrowsable( EditorBrowsableState.Never )]
internal class KeyEventMap : EventMap
{
	/// <summary>
	/// Default constructor.
	/// </summary>
	public KeyEventMap()
	{
		EventKind = InputEventKind.KeyPress;
	}

	/// <summary>
	/// Constructor with the input keychar and an action.
	/// </summary>
    public KeyEventMap(char keychar, ActionEnum action)
        : base(InputEventKind.KeyPress, keychar, action)
	{
	}
}

/// <summary>
/// The DragEventMap class inherits from EventMap class to map 
/// a mouse move action with an action 
/// </summary>
[EditorBrowsable( EditorBrowsableState.Never )]
internal class DragEventMap : EventMap
{
	/// <summary>
	/// Respond to mouse move
	/// </summary>
	public DragEventMap()
	{
		EventKind = InputEventKind.Move;
	}

	/// <summary>
	/// Respond to mouse move with modifier keys
	/// </summary>
    public DragEventMap(Keys modifiers, ActionEnum action)
        : base(InputEventKind.Move, modifiers, action)
	{
	}

    public DragEventMap(ActionEnum action)
        : base(InputEventKind.Move, Keys.None, action)
    {
    }

	/// <summary>
	/// Respond to mouse move with a button and modifier keys
	/// </summary>
    public DragEventMap(MouseButtons button, Keys modifiers, ActionEnum action)
        : base(InputEventKind.Move, button, modifiers, action)
	{
	}

}

/// <summary>
/// The MouseDownEventMap class inherits from EventMap class to map 
/// a mouse down action with an action 
/// </summary>
[EditorBrowsable( EditorBrowsableState.Never )]
internal class MouseDownEventMap : EventMap
{
	/// <summary>
	/// Respond to mouse down event
	/// </summary>
	public MouseDownEventMap()
	{
		EventKind = InputEventKind.MouseDown;
	}

	/// <summary>
	/// Respond to mouse down event with modifier keys
	/// </summary>
    public MouseDownEventMap(MouseButtons button, Keys modifiers, ActionEnum action)
        : base(InputEventKind.MouseDown, button, modifiers, action)
	{
	}

	/// <summary>
	/// Respond to mouse down event without modifier keys
	/// </summary>
    public MouseDownEventMap(MouseButtons button, ActionEnum action)
        : base(InputEventKind.MouseDown, button, action)
	{
	}
}

/// <summary>
/// The MouseUpEventMap class inherits from EventMap class to map 
/// a mouse up action with an action 
/// </summary>
[EditorBrowsable( EditorBrowsableState.Never )]
internal class MouseUpEventMap : EventMap
{
	/// <summary>
	/// Respond to mouse up event
	/// </summary>
	public MouseUpEventMap()
	{
		EventKind = InputEventKind.MouseUp;
	}

	/// <summary>
	/// Respond to mouse up event with modifier keys
	/// </summary>
    public MouseUpEventMap(MouseButtons button, Keys modifiers, ActionEnum action)
        : base(InputEventKind.MouseUp, button, modifiers, action)
	{
	}

	/// <summary>
	/// Respond to mouse up event without modifier keys
	/// </summary>
    public MouseUpEventMap(MouseButtons button, ActionEnum action)
        : base(InputEventKind.MouseUp, button, action)
	{
	}
}

/// <summary>
/// The EventMapCollection class inherits from the CollectionBase class 
/// and implements a collection of type EventMap.
/// </summary>
[EditorBrowsable( EditorBrowsableState.Never )]
internal class EventMapCollection : CollectionBase
{
	internal EventMapCollection()
	{
	}

	/// <summary>
	/// Default Indexer property. 
	/// </summary>
	[System.Runtime.CompilerServices.IndexerName( "Item" )]
	public EventMap this[int i]
	{
		get{ return (EventMap) this.List[i]; }
	}

	/// <summary>
	/// Register a new EventMap. 
	/// </summary>
    internal void Register(EventMap em)
	{
		this.List.Add( em );
	}

	/// <summary>
	/// Parse the event status and return the first eligible action if
	/// one is found. 
	/// </summary>
    internal ActionEnum Resolve(InputContext es, bool modifying)
	{
		for( int i=0; i<this.List.Count; i++ )
		{
			ActionEnum action = ((EventMap)this.List[i]).Match(es);

			// A ModifyStart match is skipped while a drag is already running, so the scan goes on
			// to later maps. Otherwise the first matching map wins, which makes registration order
			// the priority.
			if( !(action == ActionEnum.ModifyStart && modifying) &&
				action != ActionEnum.None)
			{
				return action;
			}
		}

		return ActionEnum.None;
	}

	/// <summary>
	/// Check Whether a certain EventMap exists. 
	/// </summary>
	public bool Contains(EventMap value)
	{
		return List.Contains(value);
	}

	/// <summary>
	/// Copy to an EventMap array.  
	/// </summary>
	public void CopyTo(EventMap[] array, 
		int index)
	{
		List.CopyTo(array, index);
	}

	/// <summary>
	/// Returns the index of a particular EventMap in the collection. 
	/// </summary>
	public int IndexOf(EventMap value)
	{
		return(List.IndexOf(value));
	}

	/// <summary>
	/// Inserts a new EventMap to a specific index. 
	/// </summary>
	public void Insert(int index, EventMap value)
	{
		List.Insert(index, value);
	}

	/// <summary>
	/// Adds a new EventMap at the end of the collection.  
	/// </summary>
	public int Add(EventMap value)
	{
		return(List.Add(value));
	}

	/// <summary>
	/// Removes a particular EventMap. 
	/// </summary>
	public void Remove(EventMap value)
	{
		List.Remove(value);
	}
}

[EditorBrowsable( EditorBrowsableState.Never )]
internal class ActionTypeConverter : TypeConverter
{
	public override bool GetPropertiesSupported(ITypeDescriptorContext context) 
	{
		return true;
	}
	

	public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value,Attribute[] filter)
	{
		C1.Win.C1Chart3D.Action action = value as C1.Win.C1Chart3D.Action;
		if (action != null)
		{
			PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(typeof(C1.Win.C1Chart3D.Action), filter);
			// The array holds every property except one: "Keychar" for mouse actions, or both
			// "MouseButton" and "Modifier" for key actions. This assumes each of those names
			// appears exactly once, or the array indexing overflows.
			PropertyDescriptor[] array = new PropertyDescriptor[action.HasNoMouseButton?properties.Count-2:properties.Count -1];
			int n = 0;
			for (int i = 0;i < properties.Count; i++)
			{
				if(action.HasNoMouseButton && properties[i].Name == "MouseButton")
					continue;
				if(action.HasNoMouseButton && properties[i].Name == "Modifier")
					continue;
				if(!action.HasNoMouseButton && properties[i].Name == "Keychar")
					continue;
				array[n++] = properties[i];
			}
			properties = new PropertyDescriptorCollection(array);
			return properties.Sort( new string[]{"Name","Enabled"});
		}
		return base.GetProperties(context, value, filter);
	}
}

/// <summary>
/// The KeysConverter class converts Modifier key into a string ,and vice versa.
/// </summary>
[Browsable(false), EditorBrowsable( EditorBrowsableState.Never )]
internal class KeysConverter : EnumConverter
{
	public KeysConverter() : base( typeof(Keys) )
	{
	}

	public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
	{
		// The list offers only single modifiers. Combinations can still be set through the flags
		// editor.
		return new StandardValuesCollection(new object[] { Keys.None, Keys.Alt, Keys.Control, Keys.Shift});
	}
}

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The Action class describes an atomic action associated with a key combination.
	/// </summary>
	[ TypeConverter(typeof(ActionTypeConverter)) ]
	public class Action
	{
        private Keys m_modifier = Keys.None;
        private char m_keychar;
        private MouseButtons m_mouseButton = MouseButtons.None;
        private ActionEnum m_action;
		private bool _bsimplified = false;
        private string m_name = "";
        private bool m_enabled = true;
        private ActionCollection m_collection;

		internal Action(ActionCollection ac,string name,ActionEnum action,MouseButtons mouseButton,Keys modifier,char keychar)
		{
            
            this.m_collection = ac;
			m_name = name;
			m_action = action;
			m_mouseButton = mouseButton;
			m_modifier = modifier;
			m_keychar = keychar;
            
			// An action created with no mouse button is a key action for its whole life. Setting
			// MouseButton later does not change HasNoMouseButton.
			if(m_mouseButton == MouseButtons.None)
				_bsimplified = true;
		}

		internal bool HasNoMouseButton
		{
			get
			{
				return _bsimplified;
			}
		}

		/// <summary>
		/// Gets the name of this action. 
		/// </summary>
		[LocalizedDescription( "Gets the name of the action." )]
		public string Name
		{
			get
			{
				return m_name;
			}
		}

		/// <summary>
		/// Gets or sets if this action is enabled. 
		/// </summary>
		[LocalizedDescription( "Gets or sets whether the action is enabled." )]
		[DefaultValue(true)]
		public bool Enabled
		{
			get
			{
				return m_enabled;
			}
			set
			{
				if (m_enabled != value)
				{
					m_enabled = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the mouse button associated with this action. 
		/// </summary>
		[LocalizedDescription( "Gets or sets the mouse button that starts this action." )]
		[DefaultValue(System.Windows.Forms.MouseButtons.None)]
		public MouseButtons MouseButton
		{
			get
			{
				return m_mouseButton;
			}
			set
			{
				if(m_mouseButton != value)
				{
					m_mouseButton = value;
					NotifyChanges();
					if(m_collection != null)
					{
						m_collection.OnBindingChanged();
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the key character associated with this action. 
		/// </summary>
        [DefaultValue('\0')]
        [LocalizedDescription("Gets or sets the key character.")]
		public char Keychar
		{
			get
			{
				return m_keychar;
			}
			set
			{
				if(m_keychar != value)
				{
					m_keychar = value;
					NotifyChanges();
					if(m_collection != null)
					{
						m_collection.OnBindingChanged();
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the modifier key associated with this action. 
		/// </summary>
		[LocalizedDescription( "Gets or sets the key modifier." )]
		[DefaultValue(System.Windows.Forms.Keys.None)]
		[TypeConverter(typeof(KeysConverter))]
        [Editor(typeof(CheckedListFlagsEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public Keys Modifier
		{
			get
			{
				return m_modifier;
			}
			set
			{
				if(m_modifier != value)
				{
					m_modifier = value;
					NotifyChanges();
					if(m_collection != null)
					{
						m_collection.OnBindingChanged();
					}
				}
			}
		}

		private void NotifyChanges()
		{
			SyncWithMap(false);
		}

		/// <summary>
		/// With isReset true, values are copied from the first event map that has the same action
		/// into this Action. Otherwise this Action's values are written to that map. Nothing
		/// happens until the collection's HasInteraction is true.
		/// </summary>
		internal void SyncWithMap(bool isReset)
		{
			if(m_collection != null && m_collection.HasInteraction)
			{
				Chart3DView view = m_collection.View;
				if(view != null)
				{
					EventMap map = null;
					EventMapCollection chartmap = view.Interaction.EventMaps;
					// Only the first map with a matching ActionKind is synchronized. ModifyStart
					// and ModifyEnd each have their own map.
					for (int i = 0;i < chartmap.Count; i++)
					{
						if(chartmap[i].ActionKind == this.m_action)
						{
							map = chartmap[i] ;
							break;
						}

					}

					if(map != null)
					{
						if(isReset)
						{
							m_modifier = map.m_modifiers;
							m_keychar = map.m_keychar;
							m_enabled = map.Enabled;
							m_mouseButton = map.m_button;
						}
						else
						{
							map.m_modifiers = m_modifier;
							map.m_keychar = m_keychar;
							map.Enabled = m_enabled;
							map.m_button = m_mouseButton;
						}
					}
				}
			}
		}

		internal bool IsDefaultBinding()
		{
            if (!Enabled)
                return false;
            switch (m_action)
            {
                case ActionEnum.ZoomUpdate:
                    return (m_mouseButton == MouseButtons.Right && m_modifier == Keys.Alt);
                case ActionEnum.Scale:
                    return (m_mouseButton == MouseButtons.Right && m_modifier == Keys.Control);
                case ActionEnum.Rotate:
                    return (m_mouseButton == MouseButtons.Right && m_modifier == Keys.None);
                case ActionEnum.Translate:
                    return (m_mouseButton == MouseButtons.Right && m_modifier == Keys.Shift);
                case ActionEnum.Reset:
                    // Compared in upper case because key maps store characters upper-cased.
                    return (m_keychar == 'R');
                case ActionEnum.SetAxisNone:
                    return (m_keychar == 'N');
                case ActionEnum.SetAxisX:
                    return (m_keychar == 'X');
                case ActionEnum.SetAxisY:
                    return (m_keychar == 'Y');
                case ActionEnum.SetAxisZ:
                    return (m_keychar == 'Z');
            }
            // Actions not listed above always count as default while enabled.
            return true;
		}

		internal string Serialize()
		{
			// Key actions serialize as name, enabled and character. Mouse actions serialize as
			// name, enabled, button and modifier.
			if( this.HasNoMouseButton )
				return string.Format("{0},{1},{2}",this.Name,this.Enabled,this.Keychar);
			else
				return string.Format("{0},{1},{2},{3}",this.Name,this.Enabled,this.MouseButton,this.Modifier);
		}
	}
}
