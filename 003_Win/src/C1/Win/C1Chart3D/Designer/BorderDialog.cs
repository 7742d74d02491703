using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Chart3D.Designer
{
	/// <summary>
	/// The border dialog of the smart designer: line style, color and thickness, and the radii of
	/// the four corners (top left, top right, bottom right, bottom left).
	/// </summary>
	internal class BorderDialog : Form
	{
		private ComboBox _style;
		private Button _color;
		private NumericUpDown _thickness;
		private NumericUpDown[] _radii = new NumericUpDown[4];
		internal bool WaitForClose = true;

		internal BorderDialog(Control owner)
		{
			Text = LocalizationManager.GetString("Border");
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			ShowInTaskbar = false;
			Size = new Size(220, 230);
			TableLayoutPanel t = new TableLayoutPanel();
			t.Dock = DockStyle.Fill;
			t.ColumnCount = 2;
			_style = new ComboBox();
			_style.DropDownStyle = ComboBoxStyle.DropDownList;
			foreach (BorderStyleEnum b in Enum.GetValues(typeof(BorderStyleEnum)))
				_style.Items.Add(b);
			_style.SelectedIndex = 0;
			_color = new Button();
			_color.BackColor = Color.Black;
			_color.Click += new EventHandler(OnColorClick);
			_thickness = new NumericUpDown();
			Add(t, "Style", _style);
			Add(t, "Color", _color);
			Add(t, "Thickness", _thickness);
			string[] corners = { "Top left", "Top right", "Bottom right", "Bottom left" };
			for (int i = 0; i < 4; i++)
			{
				_radii[i] = new NumericUpDown();
				Add(t, corners[i], _radii[i]);
			}
			Button ok = new Button();
			ok.Text = LocalizationManager.GetString("OK");
			ok.DialogResult = DialogResult.OK;
			t.Controls.Add(ok);
			Controls.Add(t);
			AcceptButton = ok;
		}

		private static void Add(TableLayoutPanel t, string label, Control c)
		{
			Label l = new Label();
			l.Text = LocalizationManager.GetString(label);
			l.AutoSize = true;
			t.Controls.Add(l);
			t.Controls.Add(c);
		}

		private void OnColorClick(object sender, EventArgs e)
		{
			using (ColorDialog dlg = new ColorDialog())
			{
				dlg.Color = _color.BackColor;
				if (dlg.ShowDialog() == DialogResult.OK)
					_color.BackColor = dlg.Color;
			}
		}

		/// <summary>
		/// Sets the largest thickness and corner radius the dialog accepts.
		/// </summary>
		internal void SetBorderThicknesses(int thickness, int radius)
		{
			_thickness.Maximum = thickness;
			foreach (NumericUpDown r in _radii)
				r.Maximum = radius;
		}

		internal new BorderStyleEnum BorderStyle
		{
			get { return (BorderStyleEnum)_style.SelectedItem; }
			set { _style.SelectedItem = value; }
		}

		internal Color LineColor
		{
			get { return _color.BackColor; }
			set { _color.BackColor = value; }
		}

		internal int Thickness
		{
			get { return (int)_thickness.Value; }
			set { _thickness.Value = Math.Min(Math.Max(value, 0), (int)_thickness.Maximum); }
		}

		// The corner radii: top left, top right, bottom right and bottom left.
		internal int TopLeftRadius
		{
			get { return (int)_radii[0].Value; }
			set { _radii[0].Value = Clamp(_radii[0], value); }
		}

		internal int TopRightRadius
		{
			get { return (int)_radii[1].Value; }
			set { _radii[1].Value = Clamp(_radii[1], value); }
		}

		internal int BottomRightRadius
		{
			get { return (int)_radii[2].Value; }
			set { _radii[2].Value = Clamp(_radii[2], value); }
		}

		internal int BottomLeftRadius
		{
			get { return (int)_radii[3].Value; }
			set { _radii[3].Value = Clamp(_radii[3], value); }
		}

		private static decimal Clamp(NumericUpDown n, int value)
		{
			return Math.Min(Math.Max(value, n.Minimum), n.Maximum);
		}

		/// <summary>
		/// Shows the dialog; it waits for the user to close it when WaitForClose is set.
		/// </summary>
		internal DialogResult ShowBorderDialog()
		{
			if (WaitForClose)
				return ShowDialog();
			Show();
			return DialogResult.None;
		}

	}
}
