using System;
using System.ComponentModel;

namespace C1.Util.VisualEffects
{
	/// <summary>
	/// The settings of the visual effects the chart draws its data elements and titles with, as
	/// the property grid and the editor see them. The settings act on the selected element when it
	/// has values of its own, else on the default values.
	/// </summary>
	public class SmartPainter
	{
		SmartPainterCore _res;
		string _selected;
		bool _fromBaseElement;

		internal SmartPainter(SmartPainterCore res)
		{
			_res = res;
		}

		/// <summary>Raised after a setting was changed through this object.</summary>
		public event EventHandler PropertyChanged;

		/// <summary>Raised when the selected element changes, to ask which settings to hide.</summary>
		internal event StyleChangedHandler NotifyStylesChanged;

		/// <summary>The painter the settings are kept in.</summary>
		[Browsable(false)]
		internal SmartPainterCore Res
		{
			get { return _res; }
		}

		/// <summary>The name of the element whose values are edited, or null for the defaults.</summary>
		[Browsable(false)]
		internal string SelectedProperty
		{
			get { return _selected; }
			set
			{
				_selected = value;
				_fromBaseElement = false;
				if (NotifyStylesChanged != null)
					NotifyStylesChanged(this, new StyleListEventArgs());
			}
		}

		/// <summary>The selected element's name, or null when the defaults are edited.</summary>
		[Browsable(false)]
		internal string Active
		{
			get { return _selected; }
		}

		/// <summary>Whether the selected element has values of its own, which the settings edit.</summary>
		[Browsable(false)]
		internal bool IsElementSelected
		{
			get { return SelectedValues != null; }
		}

		/// <summary>Whether the values shown belong to the base element of a ".Text" element.</summary>
		[Browsable(false)]
		internal bool FromBaseElement
		{
			get { return _fromBaseElement; }
			set { _fromBaseElement = value; }
		}

		float[] SelectedValues
		{
			get
			{
				ChartItem item = _selected != null ? _res.GetPreset(_selected) : null;
				return item != null ? item.Params : null;
			}
		}

		/// <summary>The angle of the light, in degrees.</summary>
		[Description("The angle of the light, in degrees.")]
		public float Angle
		{
			get { return Read(delegate { return _res.Angle; }); }
			set { Write(delegate { _res.Angle = value; }); }
		}

		/// <summary>The shift of the hue of the light.</summary>
		[Description("The shift of the hue of the light.")]
		public int HueShift
		{
			get { return (int)Read(delegate { return _res.Hue; }); }
			set { Write(delegate { _res.Hue = value; }); }
		}

		/// <summary>The correction of the brightness of the light.</summary>
		[Description("The correction of the brightness of the light.")]
		public int Brightness
		{
			get { return (int)Read(delegate { return _res.Brightness; }); }
			set { Write(delegate { _res.Brightness = value; }); }
		}

		/// <summary>The correction of the saturation of the light.</summary>
		[Description("The correction of the saturation of the light.")]
		public int Saturation
		{
			get { return (int)Read(delegate { return _res.Saturation; }); }
			set { Write(delegate { _res.Saturation = value; }); }
		}

		delegate float Getter();
		delegate void Setter();

		// The selected element's values are loaded into the painter for the read or write, and
		// the painter's own values are put back afterwards.
		float Read(Getter get)
		{
			float[] values = SelectedValues;
			if (values == null)
				return get();
			bool notify = _res.notifyEnabled;
			_res.notifyEnabled = false;
			float[] saved = _res.GetAllValues();
			_res.SetAllValues(values);
			float result = get();
			_res.SetAllValues(saved);
			_res.notifyEnabled = notify;
			return result;
		}

		void Write(Setter set)
		{
			ChartItem item = _selected != null ? _res.GetPreset(_selected) : null;
			if (item != null && item.Params != null)
			{
				bool notify = _res.notifyEnabled;
				_res.notifyEnabled = false;
				float[] saved = _res.GetAllValues();
				_res.SetAllValues(item.Params);
				set();
				item.Params = _res.GetAllValues();
				_res.SetAllValues(saved);
				_res.notifyEnabled = notify;
			}
			else
				set();
			if (PropertyChanged != null)
				PropertyChanged(this, EventArgs.Empty);
		}

		/// <summary>All settings, the elements' values included, as one string.</summary>
		public string SaveToString()
		{
			return _res.GetFullString();
		}

		/// <summary>Restores the settings from a string made by <see cref="SaveToString"/>.</summary>
		public void LoadFromString(string value)
		{
			_res.SetFullString(value);
			_res.NotifyChanges();
		}
	}

	/// <summary>
	/// Carries the names of the settings to hide for the selected element.
	/// </summary>
	internal class StyleListEventArgs : EventArgs
	{
		string[] _hidden = new string[0];

		public string[] Hidden
		{
			get { return _hidden; }
			set { _hidden = value; }
		}
	}

	internal delegate void StyleChangedHandler(object sender, StyleListEventArgs e);
}
