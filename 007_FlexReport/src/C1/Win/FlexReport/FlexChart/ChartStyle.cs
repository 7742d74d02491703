/*
 * Style for one chart element: stroke color, width and dash pattern, fill color, and a font built
 * on a parent font. The owner is an IChartElement and the field is reached through it, so changes
 * made through the setters or reported by the font's PropertyChanged event both end in the field's
 * OnPropertyChanged. Null colors and a null pattern mean not set. ShouldSerialize and Reset work
 * against these defaults, a static table serializes the fields, and CopyTo and AssignFrom copy the
 * values, cloning the pattern array.
 */
using System.Collections.Generic;
using C1.Win.Document.Serialization;
using System.ComponentModel;
using System.Drawing;
using C1.Win.Document;

namespace C1.Win.FlexReport.FlexChart
{
	public class ChartStyle : ChartObject
	{
		#region ** internal

		/// <summary>
		/// The font is built on deffon as its parent, and its change events are forwarded, so font
		/// edits notify the field like any other property.
		/// </summary>
		internal ChartStyle(IChartElement owner, FontHolder deffon)
		{
			OwnerElement = owner;
			_font = new FontHolder(deffon);
			_font.PropertyChanged += OnFontPropertyChanged;
		}

		#endregion

		#region protected/override

		internal virtual void OnFontPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			OnPropertyChanged();
		}

		/// <summary>
		/// Swaps the parent font that _font is built on. _font stays the same instance, so the
		/// PropertyChanged handler added in the constructor stays attached.
		/// </summary>
		internal void ReplaceFont(FontHolder newFont)
		{
			_font.ParentFont = newFont;
		}

		#endregion

		#region ** Owner

		internal IChartElement OwnerElement
		{
			get { return (IChartElement)Owner; }
			set { Owner = value; }
		}

		#endregion

		#region ** Field

		public override FlexChartFieldBase Field
		{
			get
			{
				// With no owner element there is no field, so OnPropertyChanged and ParentReport
				// do nothing.
				if (OwnerElement != null)
					return OwnerElement.Field;
				return null;
			}
		}

		#endregion

		#region ** property containers and defaults
		/// <summary>
		/// The stroke width defaults to 15; both colors and the pattern default to null, meaning
		/// not set.
		/// </summary>
		const double _strokeWidthDef = 15;
		private Color? _strokeColor;
		private double _strokeWidth = _strokeWidthDef;
		private Color? _fillColor;
		private FontHolder _font;
		private double[] _strokePattern;
		#endregion

		#region * ShouldSerialize

		internal bool ShouldSerialize()
		{
			// Relies on _font being non-null, which the constructor ensures; any color, a
			// non-default width, a pattern, or a font whose own ShouldSerialize is true makes the
			// style worth writing.
			return
				_strokeColor != null
					|| _strokeWidth != _strokeWidthDef
					|| _fillColor != null
					|| _font.ShouldSerialize()
					|| _strokePattern != null
					;
		}

		
		#endregion

		#region Reset

		internal void Reset()
		{
			_strokeColor = default(Color?);
			_strokeWidth = _strokeWidthDef;
			_fillColor = default(Color?);
			// The font is reset in place rather than replaced, which keeps the same instance and
			// its event handler.
			_font.Reset();
			_strokePattern = null;
		}

		/// <summary>
		/// These two methods follow the ShouldSerialize and Reset naming pattern that
		/// component-model designers look up by reflection for the Font property.
		/// </summary>
		private bool ShouldSerializeFont()
		{
			return _font.ShouldSerialize();
		}

		private void ResetFont()
		{
			_font.Reset();
		}

		#endregion

		#region *** serialization

		#region *** properties table

		internal override IC1PropsTable GetPropsTable()
		{
			return PropsTable;
		}
		static readonly StylePropsTable PropsTable = new StylePropsTable();
		class StylePropsTable : C1PropsTable<ChartStyle>
		{
			static readonly string StrokeColorProp = "StrokeColor";
			static readonly string StrokeWidthProp = "StrokeWidth";
			static readonly string FillColorProp = "FillColor";
			static readonly string FontProp = "Font";
			static readonly string StrokePatternProp = "StrokePattern";

			public StylePropsTable()
			{
				RegisterProp(StrokeColorProp,
					delegate(C1WriterBase w, ChartStyle o) { w.WriteNullableColor(StrokeColorProp, o._strokeColor); },
					delegate(C1ReaderBase r, ChartStyle o) { o._strokeColor = r.ReadNullableColor(); });
				RegisterProp(StrokeWidthProp,
					delegate(C1WriterBase w, ChartStyle o) { w.WriteDouble(StrokeWidthProp, o._strokeWidth, _strokeWidthDef); },
					delegate(C1ReaderBase r, ChartStyle o) { o._strokeWidth = r.ReadDouble(); });
				RegisterProp(FillColorProp,
					delegate(C1WriterBase w, ChartStyle o) { w.WriteNullableColor(FillColorProp, o._fillColor); },
					delegate(C1ReaderBase r, ChartStyle o) { o._fillColor = r.ReadNullableColor(); });
				// The font is read into the existing FontHolder, not a new one, so the instance
				// that carries the event handler is never replaced.
				RegisterProp(FontProp,
					delegate(C1WriterBase w, ChartStyle o) { w.WriteStruct(FontProp, o._font); },
					delegate(C1ReaderBase r, ChartStyle o) { r.ReadStruct(o._font); });
				// The pattern is written only when set, and the reader expects a List<double>,
				// which it turns into an array.
				RegisterProp(StrokePatternProp,
					delegate(C1WriterBase w, ChartStyle o) { if (o._strokePattern != null) w.WriteCollection(StrokePatternProp, o._strokePattern, false, false, false, true); },
					delegate(C1ReaderBase r, ChartStyle o) { o._strokePattern = (r.ReadCollection(null, typeof(System.Collections.Generic.List<double>)) as System.Collections.Generic.List<double>).ToArray(); });
			}
		}

		#endregion

		#endregion

		#region presentation props

		[DefaultValue(null)]
		public Color? StrokeColor
		{
			get { return _strokeColor; }
			set
			{
				if (_strokeColor == value)
					return;
				_strokeColor = value;
				OnPropertyChanged();
			}
		}
		[DefaultValue(_strokeWidthDef)]
		public double StrokeWidth
		{
			get { return _strokeWidth; }
			set
			{
				if (_strokeWidth == value)
					return;
				_strokeWidth = value;
				OnPropertyChanged();
			}
		}
		[DefaultValue(null)]
		public Color? FillColor
		{
			get { return _fillColor; }
			set
			{
				if (_fillColor == value)
					return;
				_fillColor = value;
				OnPropertyChanged();
			}
		}
		public FontHolder Font
		{
			get
			{
				return _font;
			}
			set
			{
				// Assign copies the value into the held FontHolder instead of replacing it, and
				// the field is notified only when Assign returns true.
				if (_font.Assign(value))
					OnPropertyChanged();
			}
		}
		public double[] StrokePattern
		{
			get { return _strokePattern; }
			set
			{
				if (_strokePattern == value)
					return;
				// Empty arrays are stored as null, so there is only one form for no pattern; for
				// example, new double[0] becomes null and ShouldSerialize stays false. A non-empty
				// array is stored as given, not copied.
				_strokePattern = value == null || value.Length == 0 ? null : value;
				OnPropertyChanged();
			}
		}

		#endregion

		#region API



		/// <summary>
		/// Copies styles from the <see cref="ChartStyle"/> into the <see cref="C1.Win.Document.FlexChart.ChartStyle"/> .
		/// </summary>
		/// <param name="dst">The object, into which styles must be copied.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void CopyTo(C1.Win.Document.FlexChart.ChartStyle dst)
		{
			// dst gets the FontHolder's Font value and a clone of the pattern, so later edits to
			// dst's array do not reach this style.
			dst.FillColor = this.FillColor;
			dst.StrokeColor = this.StrokeColor;
			dst.Font = this.Font.Font;
			dst.StrokeWidth = this.StrokeWidth;
			dst.StrokePattern = (double[]) this.StrokePattern?.Clone();
		}

		#endregion

		#region IF

		#region Assign

		public override object CreateSame()
		{
			// The new style shares this style's owner element and is built on the same parent
			// font; AssignFrom can then supply the values.
			return new ChartStyle(OwnerElement, _font.ParentFont);
		}

		public override void AssignFrom(object source)
		{
			// A null source or one of another type is ignored. Values are copied without
			// notifying; the font is assigned in place and the pattern cloned, so the two styles
			// share no array.
			ChartStyle tcs = source as ChartStyle;
			if (tcs == null) return;
			this._fillColor = tcs._fillColor;
			this._font.Assign(tcs._font);
			this._strokeColor = tcs._strokeColor;
			this._strokeWidth = tcs._strokeWidth;
			this._strokePattern = (double[])tcs._strokePattern?.Clone();
		}
		#endregion

		#endregion
	}
}
