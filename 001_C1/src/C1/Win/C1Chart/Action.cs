namespace C1.Win.C1Chart
{
	using System;
	using System.Windows.Forms;
	using System.Drawing.Design;
	using System.ComponentModel;

	/// <summary>
	/// Base class for the transformation actions of <see cref="Interaction"/>.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public abstract class Action : ICloneable
	{
		// name to search for specific actions
		internal string actionName;
		
		internal ActionResult actionKind;

		// activation:
		/// <summary>
		/// the mouse button that starts the action
		/// </summary>
		protected MouseButtons m_button;
		
		/// <summary>
        /// and/or the modifier key [alt, ctrl, shift..]
        /// </summary>
        protected Keys m_modifier;

		// what chart axes will be changed?
		/// <summary>
		///  which axes will be changed by this action
		/// </summary>
		protected AxisFlagEnum m_axis = AxisFlagEnum.AxesXY;


		// constructor is internal
		internal Action()
		{
		}
		/// <summary>
		/// Creates a new instance of <see cref="Action"/> class.
		/// </summary>
		/// <param name="name">The Action name.</param>
		/// <param name="button">The mouse button.</param>
		/// <param name="action">The action kind.</param>
		internal Action(string name, MouseButtons button, ActionResult action)
		{
			actionName = name;
			actionKind = action;
			m_button = button;
		}
		/// <summary>
		/// Creates a new instance of <see cref="Action"/> class.
		/// </summary>
		/// <param name="name">The Action name.</param>
		/// <param name="button">The mouse button.</param>
		/// <param name="modifier">The key modifier.</param>
		/// <param name="action">The action kind.</param>
		internal Action(string name, MouseButtons button, Keys modifier, ActionResult action)
		{
			actionName = name;
			actionKind = action;
			m_button = button;
			m_modifier = modifier;
		}

		#region clone

		object ICloneable.Clone()
		{
			Action obj = null;
			// The clone type is chosen by name, and a name outside the four clones to null. Axis
			// is copied separately because the constructors do not take it.
			switch (actionName)
			{
				case "Translate":
					obj = new TranslateAction(m_button, m_modifier);
					break;
				case "Scale":
					obj = new ScaleAction(m_button, m_modifier);
					break;
				case "Zoom":
					obj = new ZoomAction(m_button, m_modifier);
					break;
				case "Rotate":
					obj = new RotateAction(m_button, m_modifier);
					break;
				default:
					return null;
			}
			obj.m_axis = m_axis;
			return obj;
		}
		#endregion

		private bool TestModifier()
		{
			// The modifier must match exactly. With Ctrl+Shift held, an action bound to Control
			// does not start, and Keys.None requires that no modifier is held.
			return m_modifier == Control.ModifierKeys;
		}

		internal ActionResult GetActionKind(EventArgs e)
		{
			MouseEventArgs mea = null;

			if (e is MouseEventArgs)
				mea = (MouseEventArgs)e;

			// Non-mouse event arguments never activate an action.
			if (mea != null && m_button == mea.Button && TestModifier())
				return actionKind;
			else
				return ActionResult.None;
		}

		/// <summary>
		/// Gets the name of the action.
		/// </summary>
		[LocalizedDescription("Gets the name of the action.")]
		public string Name
		{
			get
			{
				return actionName;
			}
		}

		/// <summary>
        /// Gets/sets the mouse button that starts this action.
        /// </summary>
		[LocalizedDescription("Gets or sets the mouse button that starts this action.")]
		public MouseButtons MouseButton
		{
			set
			{
				m_button = value;
			}
			get
			{
				return m_button;
			}
		}

		/// <summary>
		/// Gets/sets the key modifier.
		/// </summary>
		[LocalizedDescription("Gets or sets the key modifier."), TypeConverter(typeof(ModifierKeysConverter)),
			Editor(typeof(AppearanceEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public Keys Modifier
		{
			set
			{
				m_modifier = value;
			}
			get
			{
				return m_modifier;
			}
		}

		/// <summary>
		/// Gets or sets the axis or axes that will be used in transformation action.
		/// </summary>
		[LocalizedDescription("Gets or sets the axis or axes that will be used in transformation action.")]
		public AxisFlagEnum Axis
		{
			get
			{
				return m_axis;
			}
			set
			{
				m_axis = value;
			}
		}

		/// <summary>
		/// Overloaded. Converts this transformation action to a string.
		/// </summary>
		/// <returns>A string.</returns>
		public override string ToString()
		{
			// The format is Axis;Modifier;Button. Combined flags print comma-separated, which
			// Enum.Parse reads back, so ';' stays the only separator.
			return string.Format("{0};{1};{2}", Axis, Modifier, MouseButton);
		}

		/// <summary>
		/// Sets this transformation action to be settings from string.
		/// </summary>
		/// <param name="index"></param>
		internal void LoadState(string index)
		{
			try
			{
				// Fields are assigned in order and errors are swallowed. A missing or bad part
				// leaves that field and later ones unchanged, while earlier ones keep their new
				// values. Parsing ignores case.
				string[] res = index.Split(';');
				m_axis = (AxisFlagEnum)Enum.Parse(typeof(AxisFlagEnum), res[0], true);
				m_modifier = (Keys)Enum.Parse(typeof(Keys), res[1], true);
				m_button = (MouseButtons)Enum.Parse(typeof(MouseButtons), res[2], true);
			}
			catch
			{ }
		}
	}
}
