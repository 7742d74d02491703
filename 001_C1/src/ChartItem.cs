using System;

/// <summary>
/// One named entry (preset) of the visual effects painter: the values it draws an element with,
/// and the fixed list of light schemes the editor offers.
/// </summary>
internal class ChartItem
{
	// Slot of a full value array that holds the enabled flag (the painter's PathOutliner slot).
	const int EnabledSlot = 9;

	string _alias;
	string _name;
	float[] _params;
	bool _enabled;
	bool _isFixed;
	bool _canLoadLayout;

	public ChartItem(string alias, float[] parms)
	{
		_alias = alias;
		_params = parms;
	}

	/// <summary>The key the painter and the chart look the entry up by, such as "Header.Text".</summary>
	public string Alias
	{
		get { return _alias; }
	}

	/// <summary>The text shown for the entry in the editor.</summary>
	public string Name
	{
		get { return _name != null ? _name : _alias; }
		set { _name = value; }
	}

	/// <summary>The entry's own values, or null when it uses the values of its parent.</summary>
	public float[] Params
	{
		get { return _params; }
		set { _params = value; }
	}

	/// <summary>
	/// Whether the element is drawn with the effects. With values of its own the flag is kept in
	/// their enabled slot, so that it travels with them.
	/// </summary>
	public bool Enabled
	{
		get
		{
			if (_params != null && _params.Length > EnabledSlot)
				return _params[EnabledSlot] != 0;
			return _enabled;
		}
		set
		{
			_enabled = value;
			if (_params != null && _params.Length > EnabledSlot)
				_params[EnabledSlot] = value ? 1 : 0;
		}
	}

	/// <summary>Whether the entry is written out even when it has no values of its own.</summary>
	public bool IsFixed
	{
		get { return _isFixed; }
		set { _isFixed = value; }
	}

	/// <summary>Whether the entry was created from the defaults, and is rebuilt from them on a reset.</summary>
	public bool CanLoadLayout
	{
		get { return _canLoadLayout; }
		set { _canLoadLayout = value; }
	}

	/// <summary>
	/// The light schemes the editor offers, as base values: angle, radius, ambient, softness,
	/// offset, opacity, light shape, light gradient, edge width.
	/// </summary>
	public static readonly ChartItem[] Presets = new ChartItem[]
	{
		new ChartItem("0", new float[] { 45, 1, 0.6f, 0.1f, 0.5f, 0.9f, 0, 0, 0.15f }),
		new ChartItem("1", new float[] { 45, 1, 0.4f, 0.3f, 0.5f, 0.9f, 1, 0, 0.15f }),
		new ChartItem("2", new float[] { 90, 0.8f, 0.5f, 0.2f, 0.3f, 0.8f, 0, 1, 0.1f }),
		new ChartItem("3", new float[] { 135, 1, 0.7f, 0.1f, 0.6f, 1, 2, 0, 0.2f }),
		new ChartItem("4", new float[] { 0, 0.6f, 0.3f, 0.5f, 0.5f, 0.7f, 1, 1, 0.05f }),
		new ChartItem("5", new float[] { 270, 1, 0.8f, 0.05f, 0.4f, 1, 0, 0, 0.3f }),
		new ChartItem("6", new float[] { 225, 0.9f, 0.5f, 0.25f, 0.7f, 0.85f, 2, 1, 0.12f }),
		new ChartItem("7", new float[] { 60, 1, 0.2f, 0.4f, 0.5f, 0.6f, 1, 0, 0 }),
	};

	/// <summary>
	/// The index of the scheme whose base values equal the first values of <paramref name="values"/>,
	/// or -1 when none does.
	/// </summary>
	public static int PaletteToIndex(float[] values)
	{
		if (values == null)
			return -1;
		for (int i = 0; i < Presets.Length; i++)
		{
			float[] p = Presets[i]._params;
			if (values.Length < p.Length)
				continue;
			bool same = true;
			for (int j = 0; j < p.Length && same; j++)
				same = Math.Abs(values[j] - p[j]) < 1e-4f;
			if (same)
				return i;
		}
		return -1;
	}
}
