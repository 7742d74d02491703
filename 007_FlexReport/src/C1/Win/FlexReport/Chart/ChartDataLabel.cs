/*
 * Holds the settings of a chart data label: compass position, connecting line, filter, offset,
 * text, visibility and a nested style. Each setter compares the new value with the current one and
 * raises a property-changed notification only when it differs. Changes made inside the style are
 * reported as a change of Style on the label. IsDefault, AssignFrom and the static props table
 * each list the same seven values, so a new property has to be added to all three. Serialization
 * runs through one shared table whose readers set fields directly, so loading raises no
 * notifications.
 */
using System.ComponentModel;

using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Design;

namespace C1.Win.FlexReport.Chart
{
	public class ChartDataLabel : ChartObject
	{
		/// <summary>
		/// One table serves every label, because each registered delegate receives the label as a
		/// parameter and keeps no per-instance state.
		/// </summary>
		private static readonly ChartDataLabelPropsTable propsTable = new ChartDataLabelPropsTable();

		/// <summary>
		/// These names are used both for change notifications and as serialization keys, so
		/// renaming one also changes the key written to stored reports.
		/// </summary>
		private const string sCompass = "Compass";
		private const string sConnected = "Connected";
		private const string sFilter = "Filter";
		private const string sOffset = "Offset";
		private const string sStyle = "Style";
		private const string sText = "Text";
		private const string sVisible = "Visible";

		/// <summary>
		/// These defaults are used by the DefaultValue attributes, IsDefault and the serializer,
		/// and the field initializers below repeat the same values, so the two sets must be changed
		/// together.
		/// </summary>
		private const ChartLabelCompass DEFAULT_COMPASS = ChartLabelCompass.East;
		private const bool DEFAULT_CONNECTED = false;
		private const int DEFAULT_FILTER = 1;
		private const double DEFAULT_OFFSET = 0;
		private const string DEFAULT_TEXT = "";
		private const bool DEFAULT_VISIBLE = false;

		#region Fields
		private ChartLabelCompass _compass = ChartLabelCompass.East;
		private bool _connected = false;
		private int _filter = 1;
		private double _offset = 0;
		private ChartStyle _style;
		private string _text = "";
		private bool _visible = false;
		#endregion

		public ChartDataLabel() { 
			Init(); 
		}

		/// <summary>
		/// Any change inside the style is reported as a change of Style on this label, so listeners
		/// only need to subscribe to the label.
		/// </summary>
		private void Init() {
			_style = new ChartStyle();
			_style.PropertyChanged += delegate { OnPropertyChanged(sStyle); };
		}

		#region CLR Properties
		/// <summary>
		/// Gets or sets the position of the label as it relates to its specified location.
		/// </summary>
		[C1Description("ChartDataLabel.Compass", "The position of the label relative to its specified location.")]
		[DefaultValue(DEFAULT_COMPASS)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartLabelCompass Compass 
		{
			get { return _compass; }
			// The equality guard suppresses repeated notifications: assigning East while the value
			// is already East raises nothing. The other setters use the same pattern.
			set
			{
				if (_compass == (value))
				{
					return;
				}

				_compass = (value);
				OnPropertyChanged(sCompass);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether a connecting line is drawn to the data point.
		/// </summary>
		[C1Description("ChartDataLabel.Connected", "Indicates whether a connecting line is drawn to the associated data point.")]
		[DefaultValue(DEFAULT_CONNECTED)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public bool Connected 
		{
			get { return _connected; }
			set
			{
				if (_connected == (value))
				{
					return;
				}

				_connected = (value);
				OnPropertyChanged(sConnected);
			}
		}

		/// <summary>
		/// Gets or sets the filter value of the data label.
		/// A value of 1 will provide a label for every data point, a value of "2"
		/// will provide a label for every other data point, and so forth. 
		/// </summary>
		[C1Description("ChartDataLabel.Filter", "The filter value of the data label: 1 to label each data point, 2 to label every other data point.")]
		[DefaultValue(DEFAULT_FILTER)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public int Filter 
		{
			get { return _filter; }
			// No range check is made, so zero or negative values are stored and notified as given.
			set
			{
				if (_filter == (value))
				{
					return;
				}

				_filter = (value);
				OnPropertyChanged(sFilter);
			}
		}

		/// <summary>
		/// Gets or sets the offset (in pixels) between data point and its associated <see cref="ChartDataLabel"/>
		/// </summary>
		/// <value>The offset.</value>
		[C1Description("ChartDataLabel.Offset", "The offset distance (pixels) from the associated data point.")]
		[DefaultValue(DEFAULT_OFFSET)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter(typeof(PageUnitConverter))]
		public double Offset
		{
			get { return _offset; }
			// This is an exact double comparison, so any different value counts as a change,
			// however small. Because NaN never equals itself, assigning NaN notifies every time.
			set
			{
				if (_offset == value)
					return;
				_offset = value;
				OnPropertyChanged(sOffset);
			}
		}

		/// <summary>
		/// Gets or sets the text content of the <see cref="ChartDataLabel"/>
		/// </summary>
		[C1Description("ChartDataLabel.Text", "The text of the label.")]
		[DefaultValue(DEFAULT_TEXT)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public string Text
		{
			get { return _text; }
			// Null is stored as given, and it compares unequal to the empty default, so IsDefault
			// then returns false.
			set
			{
				if (_text == (value))
				{
					return;
				}

				_text = (value);
				OnPropertyChanged(sText);
			}
		}

		/// <summary>
		/// Indicates whether the data label visible.
		/// </summary>
		[C1Description("ChartDataLabel.Visible", "The label visibility.")]
		[DefaultValue(DEFAULT_VISIBLE)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public bool Visible 
		{
			get { return _visible; }
			set
			{
				if (_visible == (value))
				{
					return;
				}

				_visible = (value);
				OnPropertyChanged(sVisible);
			}
		}

		/// <summary>
		/// The styles of <see cref="ChartDataLabel"/>
		/// </summary>
		[C1Description("ChartDataLabel.Style", "The style of the label.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartStyle Style
		{
			// There is no setter; callers change the style in place. AssignFrom copies into this
			// same instance, so references taken from this property stay valid.
			get { return _style; }
		}

		/// <summary>
		/// These methods follow the designer's ShouldSerialize/Reset naming convention. The style
		/// is reported for serialization only when it differs from its defaults.
		/// </summary>
		private bool ShouldSerializeStyle()
		{
			return !_style.IsDefault;
		}

		private void ResetStyle()
		{
			_style.Reset();
		}
		#endregion

		#region Overrides
		/// <summary>
		/// This is true only when the base state, every value and the style all match their
		/// defaults. For example, setting only Visible to true makes it false.
		/// </summary>
		internal override bool IsDefault
		{
			get
			{
				return 
					base.IsDefault &&
					!Connected &&
					!Visible &&
					Compass == DEFAULT_COMPASS &&
					Filter == DEFAULT_FILTER &&
					Offset == DEFAULT_OFFSET &&
					Text == DEFAULT_TEXT &&
					_style.IsDefault;
			}
		}

		/// <summary>
		/// Fields are assigned directly rather than through the setters, so the copied values raise
		/// no setter notifications. The style is copied into the existing instance. A source that
		/// is not a ChartDataLabel contributes only its base part.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);

			var s = source as ChartDataLabel;
			if (s == null)
				return;

			_compass = s._compass;
			_connected = s._connected;
			_filter = s._filter;
			_offset = s._offset;
			_text = s._text;
			_visible = s._visible;
			_style.AssignFrom(s._style);
		}
		#endregion

		#region Serialization
		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		/// <summary>
		/// Each RegisterProp call pairs a key with a writer and a reader. The readers assign fields
		/// directly, bypassing the setters' equality checks and notifications.
		/// </summary>
		private class ChartDataLabelPropsTable : C1PropsTable<ChartDataLabel>
		{
			public ChartDataLabelPropsTable()
			{
				RegisterProp(sCompass,
					delegate(C1WriterBase w, ChartDataLabel o) { w.WriteEnum(sCompass, o._compass, DEFAULT_COMPASS); },
					delegate(C1ReaderBase r, ChartDataLabel o) { o._compass = r.ReadEnum<ChartLabelCompass>(); });

				RegisterProp(sConnected,
					delegate(C1WriterBase w, ChartDataLabel o) { w.WriteBool(sConnected, o._connected, DEFAULT_CONNECTED); },
					delegate(C1ReaderBase r, ChartDataLabel o) { o._connected = r.ReadBool(); });

				RegisterProp(sFilter,
					delegate(C1WriterBase w, ChartDataLabel o) { w.WriteInt(sFilter, o._filter, DEFAULT_FILTER); },
					delegate(C1ReaderBase r, ChartDataLabel o) { o._filter = r.ReadInt(); });

				RegisterProp(sOffset,
					delegate(C1WriterBase w, ChartDataLabel o) { w.WriteDouble(sOffset, o._offset, DEFAULT_OFFSET); },
					delegate(C1ReaderBase r, ChartDataLabel o) { o._offset = r.ReadDouble(); });

				// Text is written only when it is neither null nor empty; otherwise nothing is
				// written under this key.
				RegisterProp(sText,
					delegate(C1WriterBase w, ChartDataLabel o) { w.WriteIfNotNullOrEmpty(sText, o._text); },
					delegate(C1ReaderBase r, ChartDataLabel o) { o._text = r.ReadString(); });

				RegisterProp(sVisible,
					delegate(C1WriterBase w, ChartDataLabel o) { w.WriteBool(sVisible, o._visible, DEFAULT_VISIBLE); },
					delegate(C1ReaderBase r, ChartDataLabel o) { o._visible = r.ReadBool(); });

				// The style is written only when it is non-default, and the reader fills the
				// existing style object instead of replacing it.
				RegisterProp(sStyle,
					delegate(C1WriterBase w, ChartDataLabel o)
					{
						if (o.ShouldSerializeStyle())
							w.WriteObject(sStyle, o._style);
					},
					delegate(C1ReaderBase r, ChartDataLabel o) { r.ReadObject(o._style); });
			}
		}

		#endregion
	}
}
