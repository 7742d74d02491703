using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using System.Text;
using System.Windows.Forms;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The mouse and key bindings of the chart interaction, one <see cref="Action"/> for each
	/// kind of action.
	/// </summary>
	public class ActionCollection : ReadOnlyCollectionBase
	{
		private Chart3DView _view;

		internal ActionCollection(Chart3DView view)
		{
			_view = view;
			AddDefaults();
		}

		/// <summary>
		/// Gets the action at the specified index.
		/// </summary>
		public Action this[int index]
		{
			get { return (Action)InnerList[index]; }
		}

		/// <summary>
		/// Gets the action with the specified name, or null.
		/// </summary>
		public Action this[string name]
		{
			get
			{
				foreach (Action a in InnerList)
					if (a.Name == name)
						return a;
				return null;
			}
		}

		// The view whose interaction the actions drive.
		internal Chart3DView View
		{
			get { return _view; }
		}

		// True once the view has an interaction to pass the bindings to.
		internal bool HasInteraction
		{
			get { return _view != null && _view.Interaction != null; }
		}

		private void AddDefaults()
		{
			Add(ActionEnum.Rotate, MouseButtons.Right, Keys.None, '\0');
			Add(ActionEnum.Scale, MouseButtons.Right, Keys.Control, '\0');
			Add(ActionEnum.Translate, MouseButtons.Right, Keys.Shift, '\0');
			Add(ActionEnum.ZoomUpdate, MouseButtons.Right, Keys.Alt, '\0');
			Add(ActionEnum.Reset, MouseButtons.None, Keys.None, 'R');
			Add(ActionEnum.SetAxisX, MouseButtons.None, Keys.None, 'X');
			Add(ActionEnum.SetAxisY, MouseButtons.None, Keys.None, 'Y');
			Add(ActionEnum.SetAxisZ, MouseButtons.None, Keys.None, 'Z');
			Add(ActionEnum.SetAxisNone, MouseButtons.None, Keys.None, 'N');
		}

		private Action Add(ActionEnum kind, MouseButtons button, Keys modifier, char keychar)
		{
			Action a = new Action(this, kind.ToString(), kind, button, modifier, keychar);
			InnerList.Add(a);
			return a;
		}

		/// <summary>
		/// Passes the bindings of all actions on to the interaction.
		/// </summary>
		internal void Sync()
		{
			foreach (Action a in InnerList)
				a.SyncWithMap(false);
		}

		// A binding changed: the chart is told so that the new bindings are kept.
		internal void OnBindingChanged()
		{
			if (_view != null && _view.m_chartGroups != null)
				_view.m_chartGroups.NotifyChanges(new ChangeArgs());
		}

		/// <summary>
		/// Removes all actions.
		/// </summary>
		public void Clear()
		{
			InnerList.Clear();
		}

		/// <summary>
		/// Returns the bindings as text, one action after another separated by ';'.
		/// </summary>
		public string Save()
		{
			StringBuilder sb = new StringBuilder();
			foreach (Action a in InnerList)
			{
				if (sb.Length > 0)
					sb.Append(';');
				sb.Append(a.Serialize());
			}
			return sb.ToString();
		}

		/// <summary>
		/// Adds the actions described by text made by <see cref="Save"/>.
		/// </summary>
		public void Load(string text)
		{
			if (string.IsNullOrEmpty(text))
				return;
			foreach (string item in text.Split(';'))
			{
				string[] f = item.Split(',');
				if (f.Length < 3)
					continue;
				ActionEnum kind = (ActionEnum)Enum.Parse(typeof(ActionEnum), f[0]);
				Action a;
				if (f.Length == 3)
					a = Add(kind, MouseButtons.None, Keys.None, f[2].Length > 0 ? f[2][0] : '\0');
				else
					a = Add(kind, (MouseButtons)Enum.Parse(typeof(MouseButtons), f[2]), (Keys)Enum.Parse(typeof(Keys), f[3]), '\0');
				a.Enabled = bool.Parse(f[1]);
				a.SyncWithMap(false);
			}
		}

		/// <summary>
		/// Returns the collection as text.
		/// </summary>
		public override string ToString()
		{
			return "(Collection)";
		}
	}
}
