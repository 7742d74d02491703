/*
 * Holds the lighting, edge, shadow and color-adjustment settings and uses them to paint chart
 * shapes and text with GDI+. Each fill is layered in order: an optional offset shadow, a lightened
 * linear gradient, a light overlay chosen by shape, and an outset edge pen. The settings flatten
 * to a 20-float array whose first 9 entries are the base values; it is saved as comma-separated
 * invariant-culture text. Named presets in a hashtable hold other arrays, which the WithPreset
 * methods apply for one draw and then restore. Setters clamp their input and raise Changed2 unless
 * notifyEnabled is false.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

#region ** class SmartPainterCore
internal class SmartPainterCore
{
	#region ** fields
	/// <summary>
	/// Light direction in degrees. It is the angle of every linear gradient and sets the direction
	/// in which shadows are offset.
	/// </summary>
	private float _angle = 45;
	private float _radius = 1;
	private float _ambient = 0.6f;
	private float _softness = 0.1f;
	private float _offset = 0.5f;
	private float _opacity = 0.9f;
	/// <summary>
	/// _shape picks the light brush in GetBrushStyle; _gradient picks the blend curve used by the
	/// rectangle and ellipse brushes.
	/// </summary>
	private C1.Util.VisualEffects.LightShape _shape;
	private C1.Util.VisualEffects.LightGradient _gradient;

	/// <summary>
	/// True draws shadows with PaintSmartShadow's soft layered edge; false fills the offset path
	/// with a plain solid color.
	/// </summary>
	private bool _shadowEnabled;
	private float _shadowDistance = 1;
	private int _shadowAlpha = 64;

	/// <summary>
	/// Relative sizes. DrawItems turns them into 1% of the shorter side of its base rect: edge
	/// width 0.15 on a 400x300 rect gives 0.15*0.01*300 = 0.45 px.
	/// </summary>
	private float _edgeWidth = 0.15f;
	private float _edgeBlur = 1;

	private bool _pathOutliner;
	private bool _outline;
	private bool _useRelativeSize = true;

	/// <summary>
	/// Reference rectangle for relative sizing. When it is empty, the primary screen's working area
	/// is used instead.
	/// </summary>
	private RectangleF _bounds = RectangleF.Empty;
	/// <summary>
	/// Stores the real multiplier, 10^(-3+2*Scale), so it runs from 0.001 to 0.1. The default 0.01
	/// matches Scale 0.5.
	/// </summary>
	private float _scale = 0.01f;

	/// <summary>
	/// Each of these three is a percentage in [-100,100] (hue in degrees), applied in AdjustColor
	/// before any fill. The default -25 moves brightness 25% of the way toward zero.
	/// </summary>
	private int _brightness = -25;	// 光の明るさを補正する係数
	private int _saturation;	// 光の彩度を補正する係数
	private int _hue;			// 光の色相を補正する係数

	private SmoothingMode _sm = SmoothingMode.AntiAlias;

	private bool _GammaCorrection = true;

	/// <summary>
	/// Only the RGB part is used; the LightColor getter takes its alpha from _opacity.
	/// </summary>
	private Color _lightColor = Color.White;
	private Color _shadowColor = Color.Black;

	/// <summary>
	/// Maps each alias string to its ChartItem. The Aliases property creates it on first use.
	/// </summary>
	private Hashtable _values;

	/// <summary>
	/// SetBaseValues ignores arrays shorter than 9, and SetAllValues ignores arrays shorter than
	/// 20; neither reports the rejection.
	/// </summary>
	private const int _MaxCount = 9;        // 旧バージョンが持つパラメータの個数
	private const int _ExtendedCount = 20;  // 新バージョンが持つパラメータの個数

	/// <summary>
	/// Static and shared by every instance. The first constructor fills it from its own initial
	/// values, and it is never replaced after that.
	/// </summary>
	private static float[] _DefaultParams;

	/// <summary>
	/// When false, NotifyChanges raises nothing. SetAllValues clears it for a moment while it
	/// assigns Scale.
	/// </summary>
	internal bool notifyEnabled = true;

	public event EventHandler Changed2;
	#endregion

	#region ** utilities
	/// <summary>
	/// Returns false when any preset is fixed or carries parameters. Otherwise it compares the
	/// current values with the defaults, element by element, over the shorter of the two lengths.
	/// </summary>
	internal bool IsDefault()
	{
		float[] dparams;
		//  エイリアスが存在しているならデフォルトではない。
		if (_values != null && _values.Count > 0)
		{
			foreach (DictionaryEntry de in _values)
			{
				ChartItem item = de.Value as ChartItem;
				if (item != null)
				{
					if (item.IsFixed || item.Params != null)
					{
						return false;
					}
				}
			}
		}
		dparams = GetAllValues();
		if (_DefaultParams != null && dparams != null)
		{
			for (int i = Math.Min(dparams.Length, _DefaultParams.Length), j = 0; j < i; j++)
			{
				if (dparams[j] != _DefaultParams[j])
				{
					return false;
				}
			}
		}
		return true;
	}

	#region ** aliases

	/// <summary>
	/// Creates the hashtable on first access, so writers never see null. Readers such as
	/// GetPresetNames use _values directly and treat null as no presets.
	/// </summary>
	private Hashtable Aliases
	{
		get
		{
			if (_values == null)
			{
				_values = new Hashtable();
			}
			return _values;
		}
	}
	/// <summary>
	/// Keys come back in the hashtable's enumeration order. The result is null, not an empty array,
	/// if no preset was ever stored.
	/// </summary>
	public string[] GetPresetNames()
	{
		if (_values != null)
		{
			string[] strs = new string[_values.Count];
			_values.Keys.CopyTo(strs, 0);
			return strs;
		}
		return null;
	}
	/// <summary>
	/// Returns null for a null or empty alias, and for an alias that was never stored, because the
	/// Hashtable indexer yields null for a missing key.
	/// </summary>
	public ChartItem GetPreset(string alias)
	{
		if ((_values != null) && (alias != null) && (alias.Length > 0))
		{
			return (ChartItem)_values[alias];
		}
		return null;
	}
	public void SetPreset(string alias, float[] parms)
	{
		this.SetPresetFull(alias, parms, null);
	}
	/// <summary>
	/// An empty array (not null) marks the preset as fixed: it is replaced by a copy of the
	/// defaults and CanLoadLayout becomes true. Any other array, including null, is stored as given
	/// and resets CanLoadLayout to false. The name is changed only when it is non-null.
	/// </summary>
	public void SetPresetFull(string alias, float[] parms, string name)
	{
		ChartItem ainfo = (ChartItem)Aliases[alias];
		bool bfixed = false;
		if (parms != null && parms.Length == 0)
		{
			bfixed = true;
			// _DefaultParams is always set here, because this instance's constructor filled it.
			parms = new float[_DefaultParams.Length];
			Array.Copy(_DefaultParams, parms, _DefaultParams.Length);
		}

		if (ainfo == null)
		{
			ainfo = new ChartItem(alias, parms);
			Aliases.Add(alias, ainfo);
		}
		else
		{
			ainfo.Params = parms;
		}
		if (name != null)
		{
			ainfo.Name = name;
		}
		ainfo.CanLoadLayout = bfixed;
	}
	public void RemovePreset(string alias)
	{
		Aliases.Remove(alias);
	}

	protected void OnChanged(object sender, EventArgs e)
	{
		if (Changed2 != null)
			Changed2(sender, e);
	}
	#endregion
	#region ** parameters
	/// <summary>
	/// Index order: 0 angle, 1 radius, 2 ambient, 3 softness, 4 offset, 5 opacity, 6 shape, 7
	/// gradient, 8 edge width. Enum values are stored as their integer codes.
	/// </summary>
	internal float[] GetBaseValues()
	{
		return new float[] {
		_angle,
		_radius,
		_ambient,
		_softness,
		_offset,
		_opacity,
		(int)_shape,
		(int)_gradient,
		_edgeWidth,
		};
	}

	/// <summary>
	/// Indexes 9 to 11 and 16 hold booleans as 1 or 0. Index 12 is the normalized Scale from 0 to
	/// 1, not the raw _scale multiplier.
	/// </summary>
	internal float[] GetAllValues()
	{
		return new float[] {
		_angle,
		_radius,
		_ambient,
		_softness,
		_offset,
		_opacity,
		(int)_shape,
		(int)_gradient,
		_edgeWidth,

		_pathOutliner ? (float)1 : (float)0,
		_outline ? (float)1 : (float)0,
		_useRelativeSize ? (float)1 : (float)0,
		this.Scale,
		_brightness,
		_saturation,
		_hue,
		_shadowEnabled ? (float)1:(float)0,
		_shadowDistance,
		_shadowAlpha,
		_edgeBlur,
		};
	}

	/// <summary>
	/// Writes the fields directly, so it skips the property clamps and raises no Changed2. Values
	/// come back unchanged even if out of range, and enum codes are truncated to int.
	/// </summary>
	public void SetBaseValues(float[] parms)
	{
		if (parms == null || parms.Length < _MaxCount) return;
		this._angle = parms[0];
		this._radius = parms[1];
		this._ambient = parms[2];
		this._softness = parms[3];
		this._offset = parms[4];
		this._opacity = parms[5];
		this._shape = (C1.Util.VisualEffects.LightShape)(int)parms[6];
		this._gradient = (C1.Util.VisualEffects.LightGradient)(int)parms[7];
		this._edgeWidth = parms[8];
	}

	/// <summary>
	/// Writes fields directly like SetBaseValues, except Scale. Scale goes through its property, so
	/// it is clamped to [0,1] and turned back into the multiplier. No notification is raised at any
	/// point.
	/// </summary>
	public void SetAllValues(float[] parms)
	{
		if(parms==null||parms.Length<_ExtendedCount) return;

		this.SetBaseValues(parms);

		this._pathOutliner = (parms[9] != 0);
		this._outline = (parms[10] != 0);
		this._useRelativeSize = (parms[11] != 0);
		// Saves the caller's flag instead of setting it back to true, so a caller that had already
		// disabled notifications stays disabled.
		bool ch = notifyEnabled;
		notifyEnabled = false;//prevent the notification
		this.Scale = parms[12];
		notifyEnabled = ch;
		this._brightness = (int)parms[13];
		this._saturation = (int)parms[14];
		this._hue = (int)parms[15];
		this._shadowEnabled = (parms[16] != 0);
		this._shadowDistance = parms[17];
		this._shadowAlpha = (int)parms[18];
		this._edgeBlur = parms[19];
	}
	#region ** persistance
	/// <summary>
	/// Formats with the invariant culture so the decimal separator is always '.', and the output
	/// never collides with the ',' delimiter: {45, 1, 0.6} becomes "45,1,0.6". Null or empty input
	/// gives "".
	/// </summary>
	string ConvertToString(float[] parms)
	{
		if(parms==null) return "";
		int count = parms.Length;
		if(count==0) return "";

		System.Text.StringBuilder sb = new System.Text.StringBuilder();
		sb.Append(parms[0].ToString(System.Globalization.CultureInfo.InvariantCulture));
		for(int i=1; i<count; i++)
		{
			sb.Append(',');
			sb.Append(parms[i].ToString(System.Globalization.CultureInfo.InvariantCulture));
		}
		return sb.ToString();
	}
	/// <summary>
	/// Null or empty input gives null, which both setters then ignore. An entry that fails to parse
	/// stays 0 because its exception is swallowed: "45,x,2" becomes {45, 0, 2}.
	/// </summary>
	float[] ConvertToArray(string srcString)
	{
		float[] array = null;
		if(srcString!=null && srcString.Length>0)
		{
			string[] strs = srcString.Split(',');
			int count = strs.Length;
			array = new float[count];
			for(int i=0; i<count; i++)
			{
				try
				{
					array[i] = float.Parse(strs[i], System.Globalization.CultureInfo.InvariantCulture);
				}
				catch { }
			}
		}
		return array;
	}
	#endregion
	#endregion
	#endregion

	#region ** properties
	[Browsable(false)]
	public RectangleF Bounds
	{
		get { return _bounds; }
		set
		{
			if (_bounds != value)
			{
				_bounds = value;
				NotifyChanges();
			}
		}
	}

	public bool PathOutliner
	{
		get { return _pathOutliner; }
		set
		{
			if (_pathOutliner != value)
			{
				_pathOutliner = value;
				NotifyChanges();
			}
		}
	}

	public bool Outline
	{
		get { return _outline; }
		set
		{
			if (_outline != value)
			{
				_outline = value;
				NotifyChanges();
			}
		}
	}

	[Category("Light")]
	public C1.Util.VisualEffects.LightGradient Gradient
	{
		get { return _gradient; }
		set
		{
			if (_gradient != value)
			{
				_gradient = value;
				NotifyChanges();
			}
		}
	}

	[Category("Light")]
	public float Ambient
	{
		get { return _ambient; }
		// The comparison uses the raw value before clamping. Setting 5 when the stored value is
		// already 1 stores 1 again and still raises Changed2.
		set
		{
			if (_ambient != value)
			{
				if (value < 0) value = 0;
				else if (value > 1) value = 1;
				_ambient = value;
				NotifyChanges();
			}
		}
	}

	[Category("Light")]
	public float Offset
	{
		get { return _offset; }
		set
		{
			if (_offset != value)
			{
				if (value < 0) value = 0;
				else if (value > 1) value = 1;
				_offset = value;
				NotifyChanges();
			}
		}
	}

	[Category("Light")]
	public float Opacity
	{
		get { return _opacity; }
		set
		{
			if (_opacity != value)
			{
				if (value < 0) value = 0;
				else if (value > 1) value = 1;
				_opacity = value;
				NotifyChanges();
			}
		}
	}

	[Browsable(false)]
	public bool UseRelativeSize
	{
		get { return _useRelativeSize; }
		set
		{
			if (_useRelativeSize != value)
			{
				_useRelativeSize = value;
				NotifyChanges();
			}
		}
	}

	/// <summary>
	/// The getter inverts the setter and rounds to 5 digits: _scale 0.01 gives (log10(0.01)+3)*0.5
	/// = (-2+3)*0.5 = 0.5. In the setter, 1 maps to 10^-1 = 0.1 and 0 maps to 10^-3 = 0.001.
	/// </summary>
	public float Scale
	{
		get
		{
			return (float)Math.Round((Math.Log10(_scale) + 3) * 0.5, 5);
		}
		set
		{
			if (value > 1) value = 1;
			else if (value < 0) value = 0;
			float scale = (float)Math.Pow(10, -3f + value * 2f);
			if (_scale != scale)
			{
				_scale = scale;
				NotifyChanges();
			}
		}
	}

	[Browsable(false)]
	public Color LightColor
	{
		get
		{
			// Alpha is built from opacity and truncated: opacity 0.9 gives 255*0.9 = 229.5, which
			// becomes 229.
			return Color.FromArgb((int)(255f * _opacity), _lightColor.R, _lightColor.G, _lightColor.B);
		}
		set
		{
			// Compared with the composed getter color. The full color is then stored and opacity
			// is taken from its alpha, so alpha 128 gives opacity about 0.502.
			if (value != this.LightColor)
			{
				_lightColor = value;
				_opacity = _lightColor.A / 255f;
				NotifyChanges();
			}
		}
	}

	/// <summary>
	/// Clamped to [0.1, 1]. It sets what fraction of the fill bounds the rectangle light gradient
	/// spans.
	/// </summary>
	[Category("Light")]
	public float Radius
	{
		get { return _radius; }
		set
		{
			if (value != _radius)
			{
				if (value < 0.1f) value = 0.1f;
				else if (value > 1) value = 1;
				_radius = value;
				NotifyChanges();
			}
		}
	}

	[Category("Light")]
	public float Softness
	{
		get { return _softness; }
		set
		{
			if (value != _softness)
			{
				if (value < 0) value = 0;
				else if (value > 1) value = 1;
				_softness = value;
				NotifyChanges();
			}
		}
	}

	[Category("Light")]
	public float Angle
	{
		get { return _angle; }
		set
		{
			if (value != _angle)
			{
				if (value < -180) value = -180;
				else if (value > 180) value = 180;
				_angle = value;
				NotifyChanges();
			}
		}
	}

	private float CurrentEdgeWidth
	{
		get { return _edgeWidth; }
	}

	/// <summary>
	/// The setter clamps to [0, 2].
	/// </summary>
	[Category("Edge")]
	[Description("[0,5]")]
	public float EdgeWidth
	{
		get { return _edgeWidth; }
		set
		{
			if (value != _edgeWidth)
			{
				if (value < 0) value = 0;
				else if (value > 2) value = 2;
				_edgeWidth = value;
				NotifyChanges();
			}
		}
	}

	/// <summary>
	/// Clamped to [0, 5]. After scaling it becomes the corner radius of rounded rectangles.
	/// </summary>
	[Category("Edge")]
	[Description("[0,10]")]
	public float EdgeBlur
	{
		get { return _edgeBlur; }
		set
		{
			if (value != _edgeBlur)
			{
				if (value < 0) value = 0;
				else if (value > 5) value = 5;
				_edgeBlur = value;
				NotifyChanges();
			}
		}
	}

	[Browsable(false)]
	public bool GammaCorrection
	{
		get { return _GammaCorrection; }
		set
		{
			if (_GammaCorrection != value)
			{
				_GammaCorrection = value;
				NotifyChanges();
			}
		}
	}

	[Category("Light")]
	public C1.Util.VisualEffects.LightShape Shape
	{
		get { return _shape; }
		set
		{
			if (_shape != value)
			{
				_shape = value;
				NotifyChanges();
			}
		}
	}

	[Category("Shadow")]
	public bool ShadowEnabled
	{
		get { return _shadowEnabled; }
		set
		{
			if (_shadowEnabled != value)
			{
				_shadowEnabled = value;
				NotifyChanges();
			}
		}
	}

	[Category("Shadow")]
	public float ShadowDistance
	{
		get { return _shadowDistance; }
		set
		{
			// Unlike most setters, this one clamps before comparing, so an out-of-range value that
			// clamps to the current value raises nothing.
			if (value < 0) value = 0;
			else if (value > 5) value = 5;
			if (_shadowDistance != value)
			{
				_shadowDistance = value;
				NotifyChanges();
			}
		}
	}

	[Category("Shadow")]
	[Browsable(false)]
	public Color ShadowColor
	{
		// The getter joins the stored RGB with _shadowAlpha. The setter takes the new alpha from
		// the value's own A.
		get { return Color.FromArgb(_shadowAlpha, _shadowColor); }
		set
		{
			if (value != _shadowColor)
			{
				_shadowColor = value;
				_shadowAlpha = _shadowColor.A;
				NotifyChanges();
			}
		}
	}

	[Category("Shadow")]
	public int ShadowAlpha
	{
		get { return _shadowAlpha; }
		set
		{
			if (_shadowAlpha != value)
			{
				if (value < 0) value = 0;
				else if (value > 255) value = 255;
				_shadowAlpha = value;
				NotifyChanges();
			}
		}
	}

	[Category("Colors")]
	[Description("[-100,100]")]
	public int Saturation
	{
		get { return _saturation; }
		set
		{
			if (value != _saturation)
			{
				if (value < -100) value = -100;
				else if (value > 100) value = 100;
				_saturation = value;
				NotifyChanges();
			}
		}
	}

	[Category("Colors")]
	[Description("[-100,100]")]
	public int Brightness
	{
		get { return _brightness; }
		set
		{
			if (value != _brightness)
			{
				if (value < -100) value = -100;
				else if (value > 100) value = 100;
				_brightness = value;
				NotifyChanges();
			}
		}
	}

	[Category("Colors")]
	[Description("[0,360]")]
	public int Hue
	{
		get { return _hue; }
		set
		{
			if (value != _hue)
			{
				// C# '%' keeps the sign of the dividend, so a second step is needed: -30 % 360 =
				// -30, then +360 gives 330; 370 gives 10.
				value %= 360;
				if (value < 0) value += 360;
				_hue = value;
				NotifyChanges();
			}
		}
	}
	#endregion

	#region ** constractor
	/// <summary>
	/// Only the first instance ever created sets the shared defaults, using the field initializers
	/// above.
	/// </summary>
	public SmartPainterCore()
	{
		if (_DefaultParams == null)
		{
			_DefaultParams = this.GetAllValues();
		}
	}
	#endregion

	#region ** cremental persisitance
	/// <summary>
	/// by default, it rasies change processing. so if you don't need, you can suppress this processing.
	/// </summary>
	public virtual void NotifyChanges()
	{
		if (this.notifyEnabled)
		{
			OnChanged(this, EventArgs.Empty);
		}
	}
	#endregion

	/// <summary>
	/// A negative amount scales num toward 0 by that percentage, and a positive amount moves it
	/// toward 1. For example, 0.8 with -25 gives 0.8 - 0.2 = 0.6, and 0.4 with 50 gives 0.4 + 0.3 =
	/// 0.7.
	/// </summary>
	private static double AppendToRatio(double num, int amount)
	{
		if (amount != 0)
		{
			if (amount < 0)
			{
				num += ((num) * (0.01 * amount));
			}
			else
			{
				num += ((1 - num) * (0.01 * amount));
			}
		}
		return num;
	}
	
	private Color GetBlendedColor(Color clr)
	{
		return SmartPainterCore.AdjustColor(clr, this._brightness, this._saturation, this._hue);
	}

	/// <summary>
	/// Works in HSB from System.Drawing.Color: brightness and saturation are shifted by percentage,
	/// and hue is offset in degrees. The alpha of the result is not relied on; FillPathWithGradient
	/// puts the original alpha back.
	/// </summary>
	internal static Color AdjustColor(Color clr, int lightness, int saturation, int hue)
	{
		double h = clr.GetHue();    // 0... 360
		double b = clr.GetBrightness();   // 0.0 ... 1.0
		double s = clr.GetSaturation();   // 0.0 ... 1.0
		b = SmartPainterCore.AppendToRatio(b, lightness);
		s = SmartPainterCore.AppendToRatio(s, saturation);
		return ColorUtil.FromAhsb(h + hue, s, b);
	}

	/// <summary>
	/// Multiplies the value by _scale and the shorter side of baseRect. With 0.15, _scale 0.01 and
	/// a 400x300 rect, the result is 0.45.
	/// </summary>
	private float GetScaledHalfAngle(float angle, RectangleF baseRect)
	{
		if (baseRect.IsEmpty)
		{
			baseRect = Screen.PrimaryScreen.WorkingArea;
		}
		float baseLen = Math.Min(baseRect.Width, baseRect.Height);
		return angle * this._scale * baseLen;
	}
	/// <summary>
	/// Same scaling as GetScaledHalfAngle, always based on _bounds. It applies only when both
	/// PathOutliner and UseRelativeSize are on; otherwise the value comes back unchanged.
	/// </summary>
	internal float ScaleIfEnabled(float angle)
	{
		if (this.PathOutliner && this.UseRelativeSize)
		{
			RectangleF baseRect = this._bounds;
			if (baseRect.IsEmpty)
			{
				baseRect = Screen.PrimaryScreen.WorkingArea;
			}
			float baseLen = Math.Min(baseRect.Width, baseRect.Height);
			return angle * this._scale * baseLen;
		}
		else
		{
			return angle;
		}
	}

	internal void Draw(Graphics gx, ClipBatch shapes)
	{
		this.DrawItems(gx, shapes, this._bounds, PaintOptions.None);
	}
	/// <summary>
	/// Runs two passes over the batch. The first draws every item's shadow and the second every
	/// fill, so a shadow never lands on top of a neighbor's fill. Sizes here are 1% of baseRect's
	/// shorter side and ignore _scale.
	/// </summary>
	internal void DrawItems(Graphics gx, ClipBatch shapes, RectangleF baseRect, PaintOptions stypes)
	{
		if (shapes == null)
		{
			throw new ArgumentNullException();
		}
		float baseLen = Math.Min(baseRect.Width, baseRect.Height);
		float radius = this._edgeBlur * 0.01f * baseLen;
		float edgeWidth = this._edgeWidth * 0.01f * baseLen;
		float shadowDistance = this._shadowDistance * 0.01f * baseLen;
		int count = shapes.Count;
		// Setting the Shadow bit in stypes skips the whole shadow pass.
		if ((stypes & PaintOptions.Shadow) == 0)
		{
			for (int i = 0; i < count; i++)
			{
				// Clipping is taken from the item's bound rect first, then its clip path, or
				// cleared if it has neither. The last item's clip stays on gx after the method
				// returns.
				PaintItem pshape = shapes[i];
				if (!pshape.bound.IsEmpty)
				{
					gx.SetClip(pshape.bound);
				}
				else if (pshape.clippath != null)
				{
					gx.SetClip(pshape.clippath, CombineMode.Replace);
				}
				else
				{
					gx.ResetClip();
				}
				ItemKind type = pshape.Type;
				switch (type)
				{
					case ItemKind.Rect:
						RectItem rp = (RectItem)pshape;
						if (rp.size.Width > 0 && rp.size.Height > 0)
						{
							GraphicsPath gpth = PathFactory.GetRoundedPath(rp.size, radius);
							this.DrawPathShadowCore(gx, this.ShadowColor, gpth, shadowDistance);
						}
						break;
					case ItemKind.Pie:
						{
							PieItem sp = (PieItem)pshape;
							RectangleF sz = sp.size;
							if (sp.size.Width > 0 && sp.size.Height > 0)
							{
								GraphicsPath gpth = new GraphicsPath();
								gpth.AddPie(sz.X, sz.Y, sz.Width, sz.Height, sp.start, sp.sweep);
								this.DrawPathShadowCore(gx, this.ShadowColor, gpth, shadowDistance);
							}
						}
						break;
					case ItemKind.Donut:
						{
							ArcItem dp = (ArcItem)pshape;
							RectangleF s1 = dp.size;
							if (dp.size.Width > 0 && dp.size.Height > 0)
							{
								RectangleF s2 = dp.innersize;
								GraphicsPath gpth = new GraphicsPath();
								gpth.AddArc(s1.X, s1.Y, s1.Width, s1.Height, dp.start, dp.sweep);
								// The outer arc is drawn forward and the inner arc backward, so
								// closing the figure produces a ring segment rather than two
								// crossing arcs.
								gpth.AddArc(s2.X, s2.Y, s2.Width, s2.Height, dp.start + dp.sweep, -dp.sweep);
								gpth.CloseFigure();
								this.DrawPathShadowCore(gx, this.ShadowColor, gpth, shadowDistance);
							}
						}
						break;
					case ItemKind.Line:
					case ItemKind.Axis:
						{
							ColoredPath ap = (ColoredPath)pshape;
							if (ap.gpath != null)
							{
								// A line path is turned into its lined form only once. The flag is
								// cleared and the new path replaces the old one, which is
								// disposed, so later draws reuse the converted path.
								if (ap.linepath)
								{
									ap.linepath = false;
									GraphicsPath line = PathUtil.CreateLinedPath(ap.gpath);
									if (line != null)
									{
										ap.gpath.Dispose();
										ap.gpath = line;
									}
								}
								this.DrawPathShadowCore(gx, this.ShadowColor, ap.gpath, shadowDistance);
							}
						}
						break;
				}
			}
		}

		for (int i = 0; i < count; i++)
		{
			PaintItem pshape = shapes[i];
			if (!pshape.bound.IsEmpty)
			{
				gx.SetClip(pshape.bound);
			}
			else if (pshape.clippath != null)
			{
				gx.SetClip(pshape.clippath, CombineMode.Replace);
			}
			else
			{
				gx.ResetClip();
			}
			ItemKind type = pshape.Type;
			switch (type)
			{
				case ItemKind.Rect:
					RectItem rp = (RectItem)pshape;
					// Passes shadow false, since the first pass already drew the shadows.
					this.DrawRectangleCore(gx, rp.brushcolor, rp.size, radius, edgeWidth, false);
					break;
				case ItemKind.Pie:
					PieItem sp = (PieItem)pshape;
					this.DrawPieCore(gx, sp.brushcolor, sp.size, sp.start, sp.sweep, edgeWidth, false);
					break;
				case ItemKind.Donut:
					ArcItem dp = (ArcItem)pshape;
					this.DrawArcCore(gx, dp.brushcolor, dp.size, dp.innersize, dp.start, dp.sweep, edgeWidth, false);
					break;
				case ItemKind.Line:
					ColoredPath ap = (ColoredPath)pshape;
					if (ap.gpath != null)
					{
						// A failing line fill is swallowed so the remaining items still draw.
						try
						{
							this.FillPathWithEdge(gx, ap.brushcolor, ap.gpath, edgeWidth, false);
						}
						catch { }
					}
					break;

				case ItemKind.Axis:
					GradientPath xp = (GradientPath)pshape;
					if (xp.gpath != null)
					{
						try
						{
							// Axis items get a plain solid fill, with no lighting, edge or color
							// adjustment.
							this.FillPathSolid(gx, xp.brushcolor, xp.gpath);
						}
						catch { }
					}
					break;
			}
		}
	}

	/// <summary>
	/// Builds a light-to-transparent gradient at _angle over the top-left part of rc scaled by
	/// _radius: a 200x100 rc with radius 0.5 gives a 100x50 gradient rect. Softness sets the blend
	/// focus for the two curved gradient kinds. This method also raises the _radius field to 0.1 if
	/// it was lower.
	/// </summary>
	private Brush GetBrushRect(RectangleF rc)
	{
		if (this._radius < 0.1f)
		{
			this._radius = 0.1f;
		}
		LinearGradientBrush lgb = new LinearGradientBrush(
			new RectangleF(rc.X, rc.Y, rc.Width * this._radius, rc.Height * this._radius),
			this.LightColor,
			Color.Transparent, this._angle);
		lgb.GammaCorrection = this._GammaCorrection;
		switch (this._gradient)
		{
			case C1.Util.VisualEffects.LightGradient.Triangle:
				lgb.SetBlendTriangularShape(this._softness, 1);
				break;
			case C1.Util.VisualEffects.LightGradient.SigmeBell:
				lgb.SetSigmaBellShape(this._softness, 1);
				break;
		}
		return lgb;
	}
	private Brush GetBrushEllipse(RectangleF rc)
	{
		using (GraphicsPath gp = new GraphicsPath())
		{
			// Grows the ellipse by the ambient fraction of its half-size: 200x100 with ambient 0.6
			// is inflated by 60 and 30, giving 320x160.
			float dx = rc.Width * 0.5f, dy = rc.Height * 0.5f;
			rc.Inflate(this._ambient * dx, this._ambient * dy);
			dx = rc.Width * 0.5f; dy = rc.Height * 0.5f;
			double rad = this._angle * Math.PI / 180.0;
			float nx = (float)(dx * Math.Cos(rad)), ny = (float)(dy * Math.Sin(rad));
			// Moves the light center along _angle. Offset 0.5 gives nx*1-nx = 0, so the light sits
			// in the center; offset 1 puts it on the ellipse rim, and offset 0 puts it on the
			// opposite rim.
			nx = this._offset * nx * 2 - nx;
			ny = this._offset * ny * 2 - ny;
			PointF pt = new PointF(rc.X + dx + nx, rc.Y + dy + ny);
			gp.AddEllipse(rc);
			PathGradientBrush pgb = new PathGradientBrush(gp);
			pgb.CenterColor = this.LightColor;
			pgb.SurroundColors = new Color[] { Color.Transparent };
			pgb.CenterPoint = pt;
			switch (this._gradient)
			{
				case C1.Util.VisualEffects.LightGradient.Triangle:
					pgb.SetBlendTriangularShape(this._softness, 1);
					break;
				case C1.Util.VisualEffects.LightGradient.SigmeBell:
					pgb.SetSigmaBellShape(this._softness, 1);
					break;
			}
			return pgb;
		}
	}
	private Brush GetBrushEdge(RectangleF rc)
	{
		RectangleF irc = rc;
		// emax is 10% of the shorter side, and the light shapes are drawn inside rc shrunk by emax
		// on each side.
		float emax = Math.Min(rc.Width, rc.Height) * 0.1f;
		irc.Inflate(-emax, -emax);
		using (GraphicsPath gp = new GraphicsPath())
		{
			// Folds the angle into 0..360 and rounds to one of eight 45-degree sectors by integer
			// division. 45 gives 67.5/45 = 1; -10 gives 372.5/45 = 8, which falls to the default
			// branch shared with case 7.
			int i = (int)((this._angle >= 0 ? this._angle : this._angle + 360) + 22.5) / 45;
			switch (i)
			{
				// Even sectors make an emax-thick strip along one side: 0 left, 2 top, 4 right, 6
				// bottom. Odd sectors make a 5*emax corner triangle between those sides.
				case 0:
					gp.AddClosedCurve(new PointF[] { 
			irc.Location, 
			new PointF(irc.X+emax, irc.Y), 
			new PointF(irc.X+emax, irc.Bottom), 
			new PointF(irc.X, irc.Bottom),
		}, 1);
					break;
				case 1:
					gp.AddClosedCurve(new PointF[] { 
			irc.Location, 
			new PointF(irc.X+5*emax, irc.Y), 
			new PointF(irc.X, irc.Y+5*emax),
		}, 1);
					break;
				case 2:
					gp.AddClosedCurve(new PointF[] { 
			irc.Location, 
			new PointF(irc.Right, irc.Y), 
			new PointF(irc.Right, irc.Y+emax),
			new PointF(irc.X, irc.Y+emax),
		}, 1);
					break;
				case 3:
					gp.AddClosedCurve(new PointF[] { 
			new PointF(irc.Right-5*emax, irc.Y), 
			new PointF(irc.Right, irc.Y), 
			new PointF(irc.Right, irc.Y+5*emax),
		}, 1);
					break;
				case 4:
					gp.AddClosedCurve(new PointF[] { 
			new PointF(irc.Right-emax, irc.Y), 
			new PointF(irc.Right, irc.Y), 
			new PointF(irc.Right, irc.Bottom), 
			new PointF(irc.Right-emax, irc.Bottom), 
		}, 1);
					break;
				case 5:
					gp.AddClosedCurve(new PointF[] { 
			new PointF(irc.Right-5*emax, irc.Bottom), 
			new PointF(irc.Right, irc.Bottom-5*emax), 
			new PointF(irc.Right, irc.Bottom), 
		}, 1);
					break;
				case 6:
					gp.AddClosedCurve(new PointF[] { 
			new PointF(irc.Left, irc.Bottom-emax), 
			new PointF(irc.Right, irc.Bottom-emax), 
			new PointF(irc.Right, irc.Bottom), 
			new PointF(irc.Left, irc.Bottom), 
		}, 1);
					break;
				case 7:
				default:
					gp.AddClosedCurve(new PointF[] { 
			new PointF(irc.Left, irc.Bottom-5*emax), 
			new PointF(irc.Left+5*emax, irc.Bottom), 
			new PointF(irc.Left, irc.Bottom), 
		}, 1);
					break;
			}
			PathGradientBrush pgb = new PathGradientBrush(gp);
			pgb.CenterColor = this.LightColor;
			pgb.SurroundColors = new Color[] { Color.Transparent };
			return pgb;
		}
	}

	/// <summary>
	/// Returns null for any shape value other than the three handled.
	/// </summary>
	private Brush GetBrushStyle(RectangleF rc)
	{
		switch (this._shape)
		{
			case C1.Util.VisualEffects.LightShape.Rectangle:
				return this.GetBrushRect(rc);
			case C1.Util.VisualEffects.LightShape.Ellipse:
				return this.GetBrushEllipse(rc);
			case C1.Util.VisualEffects.LightShape.Edge:
				return this.GetBrushEdge(rc);
		}
		return null;
	}

	/// <summary>
	/// Fills the path, then excludes it from the clip and strokes ten outset pens of width 10 down
	/// to 1. Each pen is more opaque than the last, so the overlapping strokes give a soft edge
	/// outside the path. The closing ResetClip also removes any clip the caller had set.
	/// </summary>
	private void PaintSmartShadow(Graphics gx, GraphicsPath path, Color edgeColor)
	{
		using (SolidBrush sb = new SolidBrush(edgeColor))
		{
			gx.FillPath(sb, path);
		}
		gx.SetClip(path, CombineMode.Exclude);
		float dens = edgeColor.A * 0.1f / 10;
		Pen penD = null;
		using (penD = new Pen(edgeColor, 10))
		{
			penD.Alignment = PenAlignment.Outset;
			penD.LineJoin = LineJoin.Round;
			penD.StartCap = LineCap.Round;
			penD.EndCap = LineCap.Round;
			for (int i = 10; i > 0; i--)
			{
				// Alpha for width i is 0.1A-(i-1)*0.01A. For A=64, width 10 gives 0.64, truncated
				// to 0, and width 1 gives 6.4, truncated to 6.
				Color shadecolor = Color.FromArgb(
					(int)(0.1f * edgeColor.A - (i - 1) * dens),
					(int)edgeColor.R,
					(int)edgeColor.G,
					(int)edgeColor.B);
				penD.Color = shadecolor;
				penD.Width = (float)i;
				gx.DrawPath(penD, path);
			}
		}
		gx.ResetClip();
	}

	// １枚の図形を色付きライトで光らせる
	/// <summary>
	/// プリセットを切り替えるが、呼び出し時にliteral値に対するparameters設定は壊さない。
	/// </summary>
	/// <param name="gx"></param>
	/// <param name="brushcolor"></param>
	/// <param name="rect"></param>
	/// <param name="preset"></param>
	public void DrawWithPreset(Graphics gx, Color brushcolor, RectangleF rect, string preset)
	{
		// If the preset is missing, nothing is changed and nothing is restored. A preset whose
		// array has fewer than 20 values is ignored by SetAllValues, so the current settings
		// apply.
		ChartItem ai = this.GetPreset(preset);
		float[] parms = null;
		if (ai != null)
		{
			parms = this.GetAllValues();
			this.SetAllValues(ai.Params);
		}
		this.DrawRectangle(gx, brushcolor, rect);

		if (parms != null)
			this.SetAllValues(parms);
	}
	public void DrawRectangle(Graphics gx, Color brushcolor, RectangleF rect)
	{
		// The corner radius comes from _edgeBlur, converted through _scale and _bounds when
		// relative sizing is on.
		float radius = this._edgeBlur;
		if (this._useRelativeSize)
		{
			radius = this.GetScaledHalfAngle(radius, this._bounds);
		}
		this.DrawRectangleEdge(gx, brushcolor, rect, radius);
	}
	public void DrawRectangleEdge(Graphics gx, Color brushcolor, RectangleF rect, float radius)
	{
		float width = this._edgeWidth;
		if (this._useRelativeSize)
		{
			width = this.GetScaledHalfAngle(width, this._bounds);
		}
		this.DrawRectangleCore(gx, brushcolor, rect, radius, width, true);
	}
	public void DrawRectangleCore(Graphics gx, Color brushcolor, RectangleF rect, float radius, float edgewidth, bool shadow)
	{
		// Any zero side returns before drawing either the shadow or the fill.
		if (rect.Width == 0 || rect.Height == 0) return;
		if (shadow && !_shadowColor.IsEmpty)
		{
			using (GraphicsPath sp = PathFactory.GetRoundedPath(rect, radius))
			{
				this.DrawPathShadow(gx, sp);
			}
		}
		RectangleF rc = rect;
		// Caps the edge at half the shorter side: a 100x40 rect with edge 30 gets 20. The rect is
		// then inset by half the edge width, but only while the configured edge width is above
		// zero.
		edgewidth = Math.Min(Math.Min(rc.Width, rc.Height) * 0.5f, edgewidth);
		if (this.CurrentEdgeWidth > 0)
		{
			rc.Inflate(-edgewidth * 0.5f, -edgewidth * 0.5f);
		}
		using (GraphicsPath gp = PathFactory.GetRoundedPath(rc, radius))
		{
			this.FillPathWithEdge(gx, brushcolor, gp, edgewidth, false);
		}
	}
	public void DrawPieDefault(Graphics gx, Color brushcolor, RectangleF rect, float start, float sweep)
	{
		float width = this._edgeWidth;
		if (this._useRelativeSize)
		{
			width = this.GetScaledHalfAngle(width, this._bounds);
		}
		this.DrawPieCore(gx, brushcolor, rect, start, sweep, width, true);
	}
	public void DrawPieCore(Graphics gx, Color brushcolor, RectangleF rect, float start, float sweep, float edgewidth, bool shadow)
	{
		if (rect.Width == 0 || rect.Height == 0) return;
		if (shadow && !_shadowColor.IsEmpty)
		{
			using (GraphicsPath sp = new GraphicsPath())
			{
				sp.AddPie(rect.X, rect.Y, rect.Width, rect.Height, start, sweep);
				this.DrawPathShadow(gx, sp);
			}
		}
		// Unlike the rectangle, the pie is always inset by half the edge width.
		rect.Inflate(-edgewidth * 0.5f, -edgewidth * 0.5f);
		using (GraphicsPath gp = new GraphicsPath())
		{
			gp.AddPie(rect.X, rect.Y, rect.Width, rect.Height, start, sweep);
			if (this._outline)
			{
				// In outline mode the light brush is sized from the pie's full ellipse rect, not
				// from the bounds of the wedge.
				this.FillPathWithGradient(gx, brushcolor, gp, rect, edgewidth, false);
			}
			else
			{
				this.FillPathWithEdge(gx, brushcolor, gp, edgewidth, false);
			}
		}
	}
	public void DrawArc(Graphics gx, Color brushcolor, RectangleF outer, RectangleF inner, float start, float sweep)
	{
		float width = this._edgeWidth;
		if (this._useRelativeSize)
		{
			width = this.GetScaledHalfAngle(width, this._bounds);
		}
		this.DrawArcCore(gx, brushcolor, outer, inner, start, sweep, width, true);
	}
	public void DrawArcCore(Graphics gx, Color brushcolor, RectangleF outer, RectangleF inner, float start, float sweep, float edgewidth, bool shadow)
	{
		if (outer.Width == 0 || outer.Height == 0 || inner.Width == 0 || inner.Height == 0) return;
		// The outer bound shrinks and the inner bound grows by half the edge width, so the edge
		// pen stays inside the ring.
		outer.Inflate(-edgewidth * 0.5f, -edgewidth * 0.5f);
		inner.Inflate(edgewidth * 0.5f, edgewidth * 0.5f);
		using (GraphicsPath gp = new GraphicsPath())
		{
			gp.AddArc(outer.X, outer.Y, outer.Width, outer.Height, start, sweep);
			gp.AddArc(inner.X, inner.Y, inner.Width, inner.Height, start + sweep, -sweep);
			gp.CloseFigure();
			if (this._outline)
			{
				this.FillPathWithGradient(gx, brushcolor, gp, outer, edgewidth, false);
			}
			else
			{
				// Here the shadow flag reaches FillPathWithEdge as bRebuild, which draws the
				// shadow. The outline branch draws none.
				this.FillPathWithEdge(gx, brushcolor, gp, edgewidth, shadow);
			}
		}
	}

	public void DrawPathShadow(Graphics gx, GraphicsPath gp)
	{
		this.DrawPathShadowWithColor(gx, this.ShadowColor, gp);
	}
	public void DrawPathShadowWithColor(Graphics gx, Color brushcolor, GraphicsPath gp)
	{
		float gap = this._shadowDistance;
		if (this._useRelativeSize)
		{
			gap = this.GetScaledHalfAngle(gap, this._bounds);
		}
		this.DrawPathShadowCore(gx, brushcolor, gp, gap);
	}
	public void DrawPathShadowCore(Graphics gx, Color brushcolor, GraphicsPath gp, float gap)
	{
		// Gaps under half a pixel, and empty paths, draw no shadow at all.
		if (gap < 0.5f || gp.PathData.Points.Length < 1) return;
		SmoothingMode osm = gx.SmoothingMode;
		gx.SmoothingMode = SmoothingMode.AntiAlias;
		using (GraphicsPath sp = new GraphicsPath())
		{
			sp.AddPath(gp, true);
			double r = this._angle * Math.PI / 180.0;
			// Offsets a copy of the path along the light angle: angle 45 with gap 4 gives dx = dy
			// ≈ 2.83.
			float dx = (float)(gap * Math.Cos(r)), dy = (float)(gap * Math.Sin(r));
			if (brushcolor.IsEmpty)
			{
				brushcolor = this.ShadowColor;
			}
			using (Matrix m = new Matrix())
			{
				m.Translate(dx, dy);
				sp.Transform(m);
			}
			if (this._shadowEnabled)
			{
				this.PaintSmartShadow(gx, sp, brushcolor);
			}
			else
			{
				using (SolidBrush sb = new SolidBrush(brushcolor))
				{
					gx.FillPath(sb, sp);
				}
			}
		}
		// Smoothing mode is forced to anti-alias only while drawing the shadow, then set back to
		// the caller's mode.
		gx.SmoothingMode = osm;
	}
	/// <summary>
	/// Paints a glow outside the path only, by excluding the path from the clip. Ten outset pens
	/// are drawn with widths 20, 18, down to 2. For A=255 the alpha rises from about 1 at width 20
	/// to 24 at width 2. The caller's clip is cleared afterwards.
	/// </summary>
	public void DrawPathGlow(Graphics gx, Color brushcolor, GraphicsPath gp)
	{
		SmoothingMode osm = gx.SmoothingMode;
		gx.SmoothingMode = this._sm;
		gx.SetClip(gp, CombineMode.Exclude);
		int lightDensity = 20;
		float dens = brushcolor.A * 0.1f / lightDensity;
		for (int i = lightDensity; i > 0; i -= 2)
		{
			Color shadecolor = Color.FromArgb(
				(int)(0.1f * brushcolor.A - (i - 1) * dens),
				(int)brushcolor.R,
				(int)brushcolor.G,
				(int)brushcolor.B);
			Pen penD = new Pen(shadecolor, (float)i);
			penD.Alignment = PenAlignment.Outset;
			penD.LineJoin = LineJoin.Round;
			penD.StartCap = LineCap.Round;
			penD.EndCap = LineCap.Round;
			gx.DrawPath(penD, gp);
			penD.Dispose();
		}
		gx.ResetClip();
		gx.SmoothingMode = osm;
	}

	/// <summary>
	/// Drops the last dotted segment: "a.b.c" gives "a.b". No dot, or a dot only at index 0, gives
	/// "", which GetPreset maps to null.
	/// </summary>
	private string removeLastDot(string part)
	{
		if (part != null && part.Length > 0)
		{
			int index = part.LastIndexOf('.');
			if (index > 0)
			{
				return part.Substring(0, index);
			}
		}
		return string.Empty;
	}

	/// <summary>
	/// プリセットを切り替えた上で、パスの図形描画を行い、呼び出し時にliteral値に対するparameters設定は完全に保持する。
	/// </summary>
	/// <param name="gx"></param>
	/// <param name="brushColor"></param>
	/// <param name="path"></param>
	/// <param name="preset"></param>
	public void DrawPathWithPreset(Graphics gx, Color brushColor, GraphicsPath path, string preset)
	{
		ChartItem ai = this.GetPreset(preset);
		float[] parms = null;
		if (ai != null)
		{
			float[] ps = ai.Params;
			if (ps == null)
			{
				// If the preset has no values of its own, the parent's are used, one level up
				// only: "X.1" falls back to "X" but never to a higher level.
				ChartItem parentai = this.GetPreset(this.removeLastDot(preset));
				if (parentai != null)
					ps = parentai.Params;
			}

			if (ps != null)
			{
				parms = this.GetAllValues();
				this.SetAllValues(ps);
			}
		}
		this.DrawPathWithEdge(gx, brushColor, path);

		if (parms != null)
			this.SetAllValues(parms);
	}
	public void DrawPathWithEdge(Graphics gx, Color brushcolor, GraphicsPath path)
	{
		float width = this._edgeWidth;
		if (this._useRelativeSize)
		{
			width = this.GetScaledHalfAngle(width, this._bounds);
		}

		// bRebuild true makes FillPathWithGradient draw the shadow before the fill.
		this.FillPathWithEdge(gx, brushcolor, path, width,true);
	}

	public void FillPathWithEdge(Graphics gx, Color brushcolor, GraphicsPath gp, float edgewidth, bool bRebuild)
	{
		this.FillPathWithGradient(gx, brushcolor, gp, RectangleF.Empty, edgewidth, bRebuild);
	}
	public void FillPathWithGradient(Graphics gx, Color brushcolor, GraphicsPath gp, RectangleF brushSizeRef, float edgewidth, bool bRebuild)
	{
		// Paths with a single point or none are skipped.
		if (gp.PointCount <= 1) return;

		SmoothingMode osm = gx.SmoothingMode;
		gx.SmoothingMode = this._sm;
		int alpha = brushcolor.A;
		brushcolor = this.GetBlendedColor(brushcolor);
		if (bRebuild&& (!_shadowColor.IsEmpty))
		{
			this.DrawPathShadow(gx, gp);
		}
		// size
		RectangleF rc = gp.GetBounds();
		if (rc.Width == 0 || rc.Height == 0) return;
		// The dark, light and fully-light shades are all built from the adjusted color. Each gets
		// the input's original alpha back, so translucent inputs stay translucent.
		Color sdc = Color.FromArgb(alpha, ControlPaint.Dark(brushcolor, 0.5f));
		Color lc = Color.FromArgb(alpha, ControlPaint.Light(brushcolor, 0.5f));
		Color lc0 = Color.FromArgb(alpha, ControlPaint.Light(brushcolor, 1f));
		LinearGradientBrush lgb;
		// This checks the configured edge width, not the edgewidth argument. A configured width
		// above zero gives a brighter base gradient (full-light to half-light) under the edge;
		// otherwise the gradient runs from half-light to the adjusted color.
		if (this.CurrentEdgeWidth > 0)
		{
			lgb = new LinearGradientBrush(rc, lc0, lc, _angle);
		}
		else
		{
			lgb = new LinearGradientBrush(rc, lc, brushcolor, _angle);
		}
		using (lgb)
		{
			lgb.GammaCorrection = this._GammaCorrection;
			gx.FillPath(lgb, gp);
		}
		// lighting area
		// ライトカラーの塗りつぶし
		if (this._lightColor != Color.Transparent)
		{
			// The light brush spans brushSizeRef when one is given, otherwise the path bounds.
			using (Brush lightb = this.GetBrushStyle(brushSizeRef.IsEmpty ? rc : brushSizeRef))
			{
				gx.FillPath(lightb, gp);
			}
		}
		if (this.CurrentEdgeWidth > 0)
		{
			// The edge pen's gradient rect is inflated by the edge width so the outset stroke
			// stays inside the dark-to-light ramp.
			rc.Inflate(edgewidth, edgewidth);
			using (LinearGradientBrush whole = new LinearGradientBrush(rc, sdc, lc, _angle))
			{
				whole.GammaCorrection = this._GammaCorrection;
				using (Pen penw = new Pen(whole, edgewidth))
				{
					penw.Alignment = PenAlignment.Outset;
					penw.LineJoin = LineJoin.Round;
					penw.StartCap = LineCap.Round;
					penw.EndCap = LineCap.Round;
					gx.DrawPath(penw, gp);
				}
			}
		}
		gx.SmoothingMode = osm;
	}

	/// <summary>
	/// Draws with default smoothing and no color adjustment, light or edge.
	/// </summary>
	public void FillPathSolid(Graphics gx, Color brushcolor, GraphicsPath gp)
	{
		if (gp.PointCount <= 1) return;

		SmoothingMode osm = gx.SmoothingMode;
		gx.SmoothingMode = SmoothingMode.Default;
		RectangleF rc = gp.GetBounds();
		if (rc.Width == 0 || rc.Height == 0) return;
		using (SolidBrush solidb = new SolidBrush(brushcolor))
		{
			gx.FillPath(solidb, gp);
		}
		gx.SmoothingMode = osm;
	}

	/// <summary> 
	/// </summary>
	/// <param name="gx"></param>
	/// <param name="Text"></param>
	/// <param name="Font"></param>
	/// <param name="brushcolor"></param>
	/// <param name="rec"></param>
	/// <param name="Preset">you can set this null (don't want to set any preset)</param>
	/// <param name="format"></param>
	/// <param name="angle"></param>
	public void DrawStringWithPreset(Graphics gx, string Text, Font Font, Color brushcolor, RectangleF rec, 
		string Preset, StringFormat format, float angle)
	{
		ChartItem ai = this.GetPreset(Preset);
		float[] parms = null;
		if (ai != null)
		{
			float[] ps = ai.Params;
			if (ps == null)
			{
				ChartItem parentai = this.GetPreset(this.removeLastDot(Preset));
				if (parentai != null)
					ps = parentai.Params;
			}

			if (ps != null)
			{
				parms = this.GetAllValues();
				this.SetAllValues(ps);
			}
		}
		this.DrawStringCore(gx, Text, Font, brushcolor, rec, format, angle);

		if (parms != null)
			this.SetAllValues(parms);
	}

	public void DrawStringSimple(Graphics gx, string Text, Font Font, Color brushcolor, RectangleF rec)
	{
		this.DrawStringCore(gx, Text, Font, brushcolor, rec,
			null, 0f);
	}

	/// <summary>
	/// Converts the text to a path in points and draws it with the full edge and light treatment.
	/// The page unit is switched to points around the draw and restored through Save/Restore.
	/// </summary>
	public void DrawStringCore(Graphics gx, string Text, Font Font, Color brushcolor, RectangleF rec, 
		StringFormat format, float angle)
	{
		using (GraphicsPath tpath = new GraphicsPath())
		{
			bool defformat = false;
			if (format == null)
			{
				defformat = true;
				format = new StringFormat();
				format.Alignment = StringAlignment.Center;
				format.LineAlignment = StringAlignment.Center;
			}
			// 非常に大きな倍率の場合に文字サイズが大きくなる問題を修正する
			float xs = (float)((72.0 / gx.DpiX));
			float ys = (float)((72.0 / gx.DpiY));

			if (Math.Min(gx.DpiX,gx.DpiY) > 120)
			{
				using (Graphics mygrph = Graphics.FromHwnd(IntPtr.Zero))
				{
					if (mygrph.DpiX != gx.DpiX || mygrph.DpiY != gx.DpiY)
					{
						xs = ys = 0.72f;
					}
				}
			}
			RectangleF rrec = new RectangleF(rec.X * xs, rec.Y * ys, rec.Width * xs, rec.Height * ys);
			tpath.AddString(Text, Font.FontFamily, (int)Font.Style, Font.SizeInPoints,
				rrec, format);
			if (angle != 0)
			{
				using (Matrix m = new Matrix())
				{
					// Rotates around the center of the point-space rectangle.
					m.RotateAt(angle, new PointF(rrec.X + 0.5f * rrec.Width, rrec.Y + 0.5f * rrec.Height));
					tpath.Transform(m);
				}
			}
			GraphicsState gs = gx.Save();
			gx.PageUnit = GraphicsUnit.Point;
			this.DrawPathWithEdge(gx, brushcolor, tpath);
			gx.Restore(gs);
			// Only a format created here is disposed; a format passed in by the caller is left
			// alone.
			if (defformat) format.Dispose();
		}
	}

	public override string ToString()
	{
		return "SmartPainter";
	}

	/// <summary>
	/// Produces all 20 values as comma-separated invariant text.
	/// </summary>
	public string GetValuesString()
	{
		float[] parms = GetAllValues();
		return ConvertToString(parms);
	}

	/// <summary>
	/// Text with fewer than 20 entries is ignored.
	/// </summary>
	public void SetValuesString(string parms)
	{
		float[] tmp = ConvertToArray(parms);
		this.SetAllValues(tmp);
	}

	/// <summary>
	/// Format: the 20 current values, then ";alias=values" for each fixed preset or preset with
	/// values. A fixed preset with null values writes "alias=". Presets appear in hashtable order.
	/// </summary>
	public string GetFullString()
	{
		float[] parms = GetAllValues();
		string str = ConvertToString(parms);
		if (this._values != null && this._values.Count > 0)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder(str);
			foreach (DictionaryEntry de in this._values)
			{
				ChartItem ai = de.Value as ChartItem;
				if (ai != null)
				{
					if (ai.IsFixed || ai.Params != null)
					{
						sb.Append(";");
						sb.AppendFormat("{0}={1}", ai.Alias, this.ConvertToString(ai.Params));
					}
				}
			}
			str = sb.ToString();
		}
		return str;
	}

	/// <summary>
	/// The first segment sets the current values. Every existing preset is then cleared: a preset
	/// with CanLoadLayout gets a copy of the defaults, and the rest get null. Each "alias=values"
	/// segment is applied afterwards; segments without exactly one '=' are skipped.
	/// </summary>
	public void SetFullString(string parms)
	{
		string[] strs = parms.Split(';');
		if (strs.Length != 0)
		{
			float[] ps = this.ConvertToArray(strs[0]);
			this.SetAllValues(ps);
			if (this._values != null)
			{
				foreach (DictionaryEntry de in this._values)
				{
					ChartItem ai = de.Value as ChartItem;
					ai.IsFixed = false;
					if (ai.CanLoadLayout && _DefaultParams != null)
					{
						ai.Params = (float[])_DefaultParams.Clone();
					}
					else
					{
						ai.Params = null;
					}
				}
			}
			for (int i = 1; i < strs.Length; i++)
			{
				string[] defs = strs[i].Split('=');
				if (defs.Length == 2)
				{
					this.SetPreset(defs[0], this.ConvertToArray(defs[1]));
					// "alias=" turns into a null array, which SetPreset stores as null values.
					// Marking the preset fixed here lets that entry round-trip through
					// GetFullString.
					if (defs[1].Length == 0)
					{
						this.GetPreset(defs[0]).IsFixed = true;
					}
				}
			}
		}
	}

	/// <summary>
	/// Produces only the first 9 values.
	/// </summary>
	public string GetBaseString()
	{
		float[] parms = GetBaseValues();
		return this.ConvertToString(parms);
	}

	public void SetBaseString(string parms)
	{
		float[] tmp = ConvertToArray(parms);
		this.SetBaseValues(tmp);
	}

	public static int GetPresetCount()
	{
		return ChartItem.Presets.Length;
	}
	/// <summary>
	/// Indexes outside the static preset table throw ArgumentException. Only the 9 base values are
	/// applied.
	/// </summary>
	public void LoadPreset(int index)
	{
		if (index < 0 || index > ChartItem.Presets.Length - 1) throw new ArgumentException();
		this.SetBaseValues(ChartItem.Presets[index].Params);
	}
	/// <summary>
	/// scaleの変更が持ち越されないように、パラメータをデフォルトにリセットする。
	/// </summary>
	internal void RestoreDefaults()
	{
		// Writes the fields directly and raises no Changed2. Presets are not touched.
		if (_DefaultParams != null)
		{
			this.SetAllValues(_DefaultParams);
		}
	}

	/// <summary>
	/// scaleの変更とaliasの変更を持ち越されないように、すべてのパラメータをデフォルトにリセットする。
	/// </summary>
	internal void ResetPresets()
	{
		// Clears every preset. A preset with CanLoadLayout is then set again with an empty array,
		// which copies the defaults and keeps it fixed. Because the alias already exists,
		// SetPreset only changes the item and adds no key to the hashtable being enumerated.
		if (_DefaultParams != null)
		{
			this.SetAllValues(_DefaultParams);
		}
		if (_values != null && _values.Count > 0)
		{
			foreach (DictionaryEntry de in _values)
			{
				ChartItem ai = de.Value as ChartItem;
				if (ai != null)
				{
					ai.IsFixed = false;
					ai.Params = null;
					if (ai.CanLoadLayout)
					{
						this.SetPreset(ai.Alias, new float[0]);
					}
				}
			}
		}
	}
}
#endregion
