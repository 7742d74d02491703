using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.Document;
using C1.Win.Document.Util;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.ScriptEngine;
using C1.Win.Interop;
using C1.Win.FlexReport.Legacy;
using c1 = C1.Win.Document.Util;
using DocUtils = C1.Win.Document.Utils;
using LegacyUtils = C1.Win.FlexReport.Legacy.Utils;
using Point = C1.Win.Interop.Point;
using Color = System.Drawing.Color;
using DashStyle = C1.Win.Document.DashStyle;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents field that shows text.
	/// </summary>
	public class TextField : TextFieldBase
	{
		private class TextFieldPropsTable : TextFieldBase.TextFieldProps<TextField>
		{
			const string P_Text = "Text";
			const string P_Format = "Format";

			public TextFieldPropsTable()
			{
				RegisterProp(
						P_Text,
						(w, o) =>
						{
							// Text is written only when the value reports that it needs saving;
							// Format is written only when it is non-empty.
							if(o._text.ShouldSerialize(null))
								w.WriteObject(P_Text, o._text);
						},
						(r, o) =>
						{
							// Reads into the existing instance so the owner link set in the
							// constructor is kept.
							r.ReadObject(o._text);
						});
				RegisterProp(
						P_Format,
						(w, o) =>
							{
								w.WriteIfNotNullOrEmpty(P_Format, o._format);
							},
						(r, o) =>
							{
								o._format = r.ReadString();
							});
			}
		}

		internal class TextFieldStyle : TextFieldBase.TextStyleData
		{
			public Color ForeColor;
			public byte[] FontBytes;
			public Font FontValue;

			public override void SetAttributesInto(Style style)
			{
				base.SetAttributesInto(style);
				style.ForeColor = this.ForeColor;
				SetMainAttributesInto(this.FontValue, style, this.FontBytes);
			}

			public override bool Equals(object obj)
			{
				TextFieldStyle other = obj as TextFieldStyle;
				if (other == null)
					return false;
				// Used for style cache matching: FontBytes is not compared, so two styles with
				// equal ForeColor and FontValue count as equal.
				return base.Equals(obj) && C1Colors.AreColorsEqual(this.ForeColor, other.ForeColor) && this.FontValue.Equals(other.FontValue);
			}

			public override int GetHashCode()
			{
				// Must stay consistent with Equals, so it combines only the fields that Equals
				// compares.
				return base.GetHashCode() ^ this.ForeColor.ToArgb() ^ this.FontValue.GetHashCode();
			}
		}

		/// <summary>
		/// Queued work for the second pass, run once page numbering is known, that re-evaluates a
		/// page-numbering expression and rewrites the fragment's value.
		/// </summary>
		private class DeferredFormatUpdate : DeferredAction
		{
			public Expression SourceExpression;
			public RenderValueFragment Fragment;
			public string FormatString;

			public void Apply(BraneLia report)
			{
				object value;
				// If evaluation fails, the fragment keeps the value set during the first pass.
				if (!report.ScopeStack.Evaluate(SourceExpression, null, out value))
					return;

				// Formats with the render object's own Format, the one captured when it was
				// created, not the field's current Format.
				string formattedText = DocUtils.FormatValueC1Report(Fragment.RenderObject.Format, report.ActualCulture, value);
				Fragment.RenderObject.SetValue(value, formattedText, Fragment.RenderObject.Format);
				// The page numbering info is attached only when the first pass produced a format
				// string.
				if (!string.IsNullOrEmpty(FormatString))
					Fragment.RenderObject.SpecialInfo = new PageNumberingInfo { FormatString = FormatString };
			}
		}

		private static readonly TextFieldPropsTable _prop = new TextFieldPropsTable();

		ScriptObjectValue _text = new ScriptObjectValue();
		private string _format;
		AlignHorzEnum _alignHVal;
		AlignVertEnum _alignVVal;

		/// <summary>
		/// Initializes a new instance of the <see cref="TextField"/> class.
		/// </summary>
		public TextField()
		{
			// Ties the value to this field, which owns it.
			_text.Host = this;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TextField"/> class with specified text.
		/// </summary>
		/// <param name="text">A text to be displayed by this field.</param>
		public TextField(string text)
			: this()
		{
			_text.Value = text;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TextField"/> class with specified name and text.
		/// </summary>
		/// <param name="name">A name of the field.</param>
		/// <param name="text">A text to display in this field.</param>
		public TextField(string name, string text)
			: this()
		{
			this.Name = name;
			_text.Value = text;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TextField"/> class
		/// with specified name, text and bounding rectangle
		/// (coordinates of the top left corner, width and height).
		/// </summary>
		/// <param name="name">A name of the field.</param>
		/// <param name="text">A text to display in this field.</param>
		/// <param name="left">The X coordinate of the left edge of field.</param>
		/// <param name="top">The Y coordinate of the top edge of field.</param>
		/// <param name="width">The field width.</param>
		/// <param name="height">The field height.</param>
		public TextField(string name, string text, double left, double top, double width, double height)
			: this(name, text)
		{
			this.Left = left;
			this.Top = top;
			this.Width = width;
			this.Height = height;
		}

		internal override IC1PropsTable GetPropsTable()
		{
			return _prop;
		}

		internal override void OnBeginRun()
		{
			base.OnBeginRun();
			_text.Invalidate();
		}

		internal override void OnEndRun()
		{
			base.OnEndRun();
			_text.Invalidate();
		}

		internal override void ResetScriptValues()
		{
			base.ResetScriptValues();
			// Only an expression has a value to compute again for the current record; plain
			// text keeps its value.
			if (_text.IsExpression)
				_text.MarkStale();
		}

		/// <summary>
		/// Creates new instance of <b>TextField</b> with same values of member properties as this instance.
		/// </summary>
		/// <returns>A new <b>TextField</b> instance.</returns>
		protected override internal ReportObject CreateSame()
		{
			// Returns a blank field; none of this field's properties are copied here.
			return new TextField();
		}

		internal void GetFormattedValue(out string formattedText, out object currentValue)
		{
			currentValue = _text.Value;
			formattedText = DocUtils.FormatValueC1Report(Format, ParentReport.ActualCulture, currentValue);
		}

		private void UpdateRenderObject(FormattedValueRenderObject fieldContext, object currentValue, bool fontChanged)
		{
			AlignHorzEnum alignH;
			AlignVertEnum alignV;
			Utils.FieldAlignEnumToDocAlign(Align, currentValue, out alignH, out alignV);

			// The alignment can change with the value, so a change drops the style cache and stops
			// a style carrying the old alignment from being reused.
			if (alignH != _alignHVal || alignV != _alignVVal)
			{
				_alignHVal = alignH;
				_alignVVal = alignV;
				StyleCache.NullRelevantStyle();
			}

			if( StyleCache.Style == null )
			{
				TextFieldStyle styleHelper = new TextFieldStyle();
				ApplyStyle(styleHelper);
				styleHelper.AlignHorz = alignH;
				styleHelper.AlignVert = alignV;
				styleHelper.ForeColor = this.ForeColor;

				// Runs before reading Font.FontData and Font.Font below, which may depend on what it
				// sets for this text.
				ParentReport?.ApplyFontToHolder(this.Font, this.GetText());

				styleHelper.FontBytes = this.Font.FontData?.Data;
				styleHelper.FontValue = this.Font.Font;

				// Check whether the font can be selected
				try
				{
					string fontName = styleHelper.FontValue.Name;
				}
				catch
				{
					// The font cannot be selected; fall back first to the font's parent font, then to Arial
					// at the same size.
					if (this.Font.ParentFont != null)
					{
						styleHelper.FontValue = this.Font.ParentFont.Font;
					}
					else
					{
						styleHelper.FontValue = new Font("Arial", this.Font.Size);
					}

				}

				StyleCache.SetRelevantStyle(styleHelper);

				fieldContext.RenderTextOrigin.Style.Parents = StyleCache.Style;
			}
			else if( fontChanged )
			{
				fieldContext.RenderTextOrigin.Style.Parents = StyleCache.Style;
			}
		}

		internal override FieldLayoutItem CreateRenderObject(SubSectionLayout context)
		{
			FormattedValueRenderObject newContext = new FormattedValueRenderObject(this);
			RenderValue renderValue = new RenderValue();
			RenderValueFragment valueFragment = new RenderValueFragment(renderValue);
			newContext.RenderTextOrigin = renderValue;
			newContext.FragmentDefaultMode = valueFragment;
			context.Area.ChildObjects.Add(renderValue);
			context.AreaFragment.ChildFragments.Add(valueFragment);
			newContext.VerticalSplit = this.SplitHorzBehavior;
			newContext.HorizontalSplit = this.SplitVertBehavior;

			newContext.SetOwnHorizontalLines( Align, false, WritingMode);
			newContext.SetOwnVerticalLines( Align, false, WritingMode);

			string formattedText;
			object currentValue;
			GetFormattedValue(out formattedText, out currentValue);
			// The value is set before the style is resolved, because the alignment in
			// UpdateRenderObject depends on currentValue.
			renderValue.SetValue(currentValue, formattedText, Format);
		    // Passes true so the new render object is always linked to the style parents, even
		    // when a cached style is reused.
		    UpdateRenderObject(newContext, currentValue, true);
            newContext.Bounds = RenderBounds;

		    string numberFormat;
			// A deferred update is queued only when the text uses numbering and the scope stack
			// accepts the expression for a second pass.
			if (_text.DependsOnTwoPass &&
				ParentReport.ScopeStack.PrepareForSecondPass(_text.ParsedExpression, new CalculationContext(valueFragment, ParentReport.ActiveSectionContext), ParentReport.RootReport.ActiveScriptEngine, out numberFormat))
			{
				DeferredFormatUpdate update = new DeferredFormatUpdate();
				update.SourceExpression = _text.ParsedExpression;
				update.Fragment = valueFragment;

				update.FormatString = numberFormat;

				ParentReport.RootReport.AddDeferredRender(update);
			}

			return newContext;
		}

        internal override void UpdateRenderObject(FieldLayoutItem item)
		{
		    string formattedText;
            object currentValue;
			GetFormattedValue(out formattedText, out currentValue);
		    FormattedValueRenderObject context = (FormattedValueRenderObject) item;
            ((RenderValue)item.Render).SetValue(currentValue, formattedText, Format);
			// Passes false: this render object is already linked, so it is relinked only when a
			// new style has to be built.
			UpdateRenderObject(context, currentValue, false);
		}

		private void MeasureTextHelperWithSizeConstraints(double? layoutW, double? layoutH, out double w, out double h)
		{
			string formattedText;
			object currentValue;
			GetFormattedValue(out formattedText, out currentValue);

			// With empty text, a constrained side is returned as given and an unconstrained side
			// is 0.
			if (string.IsNullOrEmpty(formattedText))
			{
				w = layoutW ?? 0;
				h = layoutH ?? 0;
				return;
			}

			c1.IC1TextMeasurementContext tmc = ParentReport.TextMeasurement;
			c1.C1TextLayout textLayout = tmc.TextLayout;
			// The layout object comes from the report's measurement context, so it is cleared and
			// every setting is reassigned before each use.
			textLayout.Clear();
			// A null limit leaves that side unconstrained. Limits are converted from document
			// units to pixels, and results are converted back.
			textLayout.MaxWidth = layoutW.HasValue ? tmc.ToPixelsX(layoutW.Value, UnitTypeEnum.Document) : null;
			textLayout.MaxHeight = layoutH.HasValue ? tmc.ToPixelsY(layoutH.Value, UnitTypeEnum.Document) : null;
			textLayout.GdiCompatible = false;
			textLayout.WordWrap = this.WordWrap;
			textLayout.RightToLeft = this.ActualRightToLeft;
			textLayout.NewParagraph = true;
			textLayout.JustifyLastLine = false;
			textLayout.LinesAlign = AlignVertEnum.Top;
			// LineSpacing is a percentage: 150 becomes 1.5.
			textLayout.LineSpacing = this.LineSpacing / 100d;
			textLayout.TextAlign = AlignHorzEnum.Left;
			textLayout.TextAngle = this.TextAngle;
			textLayout.TextIndent = 0;
			textLayout.WritingMode = this.WritingMode;
			textLayout.AddText(formattedText, (c1.IC1TextFormat) GetTextFormat(this.Font));
			textLayout.MeasureAutoSize();

			// A constrained side is echoed back unchanged; only the unconstrained side comes from
			// the measurement.
			w = layoutW ?? tmc.FromPixelsX(textLayout.Width, UnitTypeEnum.Document);
			h = layoutH ?? tmc.FromPixelsY(textLayout.Height, UnitTypeEnum.Document);
		}

		internal override double GetWidthForHeight(double h)
		{
			double w, _h;
			MeasureTextHelperWithSizeConstraints(null, h, out w, out _h);
			return w;
		}
		internal override double GetHeightForWidth(double w)
		{
			double _w, h;
			MeasureTextHelperWithSizeConstraints(w, null, out _w, out h);
			return h;
		}
		internal override void GetAutoSize(out double w, out double h)
		{
			MeasureTextHelperWithSizeConstraints(null, null, out w, out h);
		}

		/// <summary>
		/// Gets or sets text or expression yielding the text displayed by the field.
		/// </summary>
		/// <remarks>
		/// Property value can contain text or expression.
		/// If the property contains expression then field calculates value of the expression and displays it.
		/// </remarks>
		[C1Category("Data")]
        [C1Description("TextField.Text", "Text or expression yielding the text displayed by the field.")]
		public ScriptObjectValue Text
		{
			get { return _text; }
			set
			{
				if (ReferenceEquals(_text, value))
					return;

				// TryAssign reports whether anything changed, and the change notification is
				// raised only in that case.
				if (_text.TryAssign(value))
					OnPropertyChanged();
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public object Value
		{
			get { return _text.Value; }
			set { _text.Value = value; }
		}

		/// <summary>
		/// Gets or sets the string used to format the field value.
		/// </summary>
		/// <remarks>
		/// This property is ignored if the field text is expression.
		/// Property value can only contain constants like '#,0.00'.
		/// Any variables or embedded expressions will be ignored.
		/// <para>
		/// You can use property to format any <see cref="ScriptObjectValue"/> property.
		/// ScriptObjectValue.ValueAsString is formatted using the Format property of its owner., 
		/// ScriptObjectValue.ValueForSorting is not formatted at all, etc.
		/// </para>
		/// <para>
		/// The string has the following general format "[POSITIVE][&#59;NEGATIVE][&#59;ZERO][&#59;NULL]",
		/// where each section has the following meaning:
		/// </para>
		/// <list type="bullet">
		/// <item>
		/// <term>POSITIVE</term>
		/// <description>Format string for positive values.</description>
		/// </item>
		/// <item>
		/// <term>NEGATIVE</term>
		/// <description>Format string for negative values. If omitted then POSITIVE format string is used with "-" symbol.</description>
		/// </item>
		/// <item>
		/// <term>ZERO</term>
		/// <description>Format string for zero values. If omitted then POSITIVE format string is used.</description>
		/// </item>
		/// <item>
		/// <term>NULL</term>
		/// <description>Format string used to show a null value or empty text.</description>
		/// </item>
		/// </list>
		/// <para>
		/// Numeric format strings, which are shown below starting from the most commonly used, are:
		/// </para>
		/// <list type="table">
		/// <item>
		/// <term>#,0.00</term>
		/// <description>Show thousand separators, at least one digit before and exactly two digits after the decimal separator (CurrencyDecimalDigits = 2).</description>
		/// </item>
		/// <item>
		/// <term>#,0.##</term>
		/// <description>Same as above, but change CurrencyDecimalDigits to 0 to hide trailing zeroes after the decimal separator.</description>
		/// </item>
		/// <item>
		/// <term>0.00</term>
		/// <description>Use the fixed-point format, no thousand separators. Show exactly two digits after the decimal separator.</description>
		/// </item>
		/// <item>
		/// <term>0.#</term>
		/// <description>Same as above, but change CurrencyDecimalDigits to 0 to hide trailing zeroes after the decimal separator.</description>
		/// </item>
		/// <item>
		/// <term>E2</term>
		/// <description>Format as mantissa and exponent.</description>
		/// </item>
		/// <item>
		/// <term>P2</term>
		/// <description>Show percentage (multiply value by 100). Display the sign "%" and move it in the output according to PercentPositivePattern and PercentNegativePattern.</description>
		/// </item>
		/// <item>
		/// <term>D8</term>
		/// <description>Display value as an integer. Pad it with zeros to get at least 8 digits. Usually used with integer values.</description>
		/// </item>
		/// <item>
		/// <term>X</term>
		/// <description>Display value converted into hexadecimal format. Usually used with integer values.</description>
		/// </item>
		/// </list>
		/// <para>
		/// Date/time format strings can contain one or more date/time format specifiers, which are listed below:
		/// </para>
		/// <list type="table">
		/// <item>
		/// <term>h</term>
		/// <description>Hour using 12-hour clock: no leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>hh</term>
		/// <description>Hour using 12-hour clock: with leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>m</term>
		/// <description>Minutes: no leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>mm</term>
		/// <description>Minutes: with leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>s</term>
		/// <description>Seconds: no leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>ss</term>
		/// <description>Seconds: with leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>yy</term>
		/// <description>Year: two digits, with leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>yyyy</term>
		/// <description>Year: four digits.</description>
		/// </item>
		/// <item>
		/// <term>M</term>
		/// <description>Month: no leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>MM</term>
		/// <description>Month: with leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>d</term>
		/// <description>Day: no leading zeros.</description>
		/// </item>
		/// <item>
		/// <term>dd</term>
		/// <description>Day: with leading zeros.</description>
		/// </item>
		/// </list>
		/// <para>
		/// Format string examples:
		/// </para>
		/// <list type="table">
		/// <item>
		/// <term>'The '</term>
		/// <description>Constant string displayed in quotes.</description>
		/// </item>
		/// <item>
		/// <term>hh:mm:ss tt</term>
		/// <description>The same result as in the previous example: time of day with AM/PM designator.</description>
		/// </item>
		/// <item>
		/// <term>ddd, MMMM dd, yyyy</term>
		/// <description>Day of the week, name of the month, the day of the month, four-digit year.</description>
		/// </item>
		/// </list>
		/// </remarks>
		[DefaultValue(null)]
		[C1Category("Appearance")]
        [C1Description("TextField.Format", "The string used to format the field value.")]
		public string Format
		{
			get { return _format; }
			set
			{
				if (_format == value)
					return;

				_format = value;
				// The format-specific notification is raised before the general property change.
				InvalidateCachedRenderObjects();
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Gets the rendered text of the field.
		/// </summary>
		/// <returns></returns>
		public override string GetText()
		{
			return _text?.ValueAsString;
		}

		#region IAssignable<ReportObject>

		/// <summary>
		/// Implements interface <see cref="IAssignable(Of ReportObject)" />
		/// </summary>
		/// <param name="source">Object to assign from.</param>
		/// <param name="assignName">True to replace this object name with source object name.
		/// False otherwise.</param>
		public override void AssignFrom(ReportObject source, bool assignName)
		{
			base.AssignFrom(source, assignName);
			TextField tf = source as TextField;
			if (tf != null)
			{
				_text.AssignFrom(tf.Text);
				// Copied straight into the field, so no format change notifications are raised. A
				// source that is not a TextField copies only the base properties.
				_format = tf._format;
			}
		}

		#endregion

		#region Backward Compatibility

		static CornerRadius ReadRadius(XmlNodeWrapperBase node)
		{

            #region Backward Compatibility

            string supStr = LegacyUtils.ReadString(node, "CornerRadius", null);

            // A missing or empty attribute returns CornerRadius.Default, which may differ from the
            // parameterless value returned for a malformed entry list.
            if (string.IsNullOrEmpty(supStr)) //if there's no corner radius info, do not proceed
            {
                return CornerRadius.Default;
            }
            else
            {
                // Expects text like "{A=1, B=2, ...}": braces are stripped, entries split on
                // commas, and each "key=value" keeps only the value.
                supStr = supStr.TrimStart('{').TrimEnd('}');
                string[] split = supStr.Split(',');
                int[] radiuses = new int[split.Length];

                for (int i = 0; i < radiuses.Length; i++)
                {
                    string val = split[i].Trim();
                    string[] arr = val.Split('=');
                    if (arr.Length == 2)
                        val = arr[1];

                    // Entries that fail to parse count as 0 rather than aborting the read.
                    int value = 0;
                    Int32.TryParse(val, out value);

                    radiuses[i] = value;
                }

                // Exactly 11 entries are required; the first three are skipped and entries 3..10
                // become the eight radius values. Any other count yields a parameterless
                // CornerRadius.
                if (radiuses.Length == 11)
                {
                    return new CornerRadius(radiuses[3], radiuses[4], radiuses[5], radiuses[6], radiuses[7], radiuses[8], radiuses[9], radiuses[10]);
                }
                else
                {
                    return new CornerRadius();
                }
            }
            #endregion

		}

		static System.Drawing.Drawing2D.Matrix GetTransforMatrix(Rect r, int angle )
		{
			System.Drawing.Drawing2D.Matrix m = new System.Drawing.Drawing2D.Matrix();

			// Folds the angle into 0..360, e.g. -90 gives -90 % 360 + 360 = 270, but -360 gives 0
			// + 360 = 360, which is why the last quadrant branch includes 360.
			if( angle < 0 ) angle = angle % 360 + 360;
			else angle %= 360;

			double _cos = Math.Cos(angle * Math.PI/180);
			double _sin = Math.Sin(angle * Math.PI/180);

			double pX = r.X * _cos - r.Y * _sin;
			double pY = r.X * _sin + r.Y * _cos;

			m.Rotate(angle, MatrixOrder.Append);

			double beta=0;
            Point P = DocUtils.ZeroPoint;

			// R0 is the rectangle's diagonal: for width 4 and height 3, _teta = atan(0.75),
			// sin(_teta) = 0.6, and R0 = 3 / 0.6 = 5.
			double _teta = Math.Atan2(r.Height, r.Width);
			double R0 = r.Height/Math.Sin(_teta);

			const double c180 = Math.PI;
			const double c360 = 2 * Math.PI;

			double posAngle = angle * Math.PI/180;

			if( angle >= 0 && angle <= 90 )
			{
				beta = _teta - posAngle;
				P = r.Location;
			}
			else if( angle > 90 && angle <= 180 )
			{
				beta = c180 - _teta - posAngle;
				P = new Point(r.Right, r.Y);
			}
			else if( angle > 180 && angle <= 270 )
			{
				beta = posAngle - c180 - _teta;
				P = new Point(r.Right, r.Bottom);
			}
			else if( angle > 270 && angle <= 360 )
			{
				beta = c360 - _teta - posAngle;
				P = new Point( r.X, r.Bottom );
			}
            // Moves the rotated top-left corner (pX, pY) onto the quadrant's anchor corner P, so
            // the rotated box stays pinned to a corner of the original rectangle.
            float translateX = (float)(P.X - pX);
            float translateY = (float)(P.Y - pY);
			m.Translate(translateX, translateY, MatrixOrder.Append);

			// Scale factor taken about P. At angle 0, beta equals _teta and R0 * cos(_teta) equals
			// the width, so resizeK is 1 and the matrix is a pure rotation plus translation.
			float resizeK = (float)(R0*Math.Cos(beta) / r.Width);
			m.Scale(resizeK, resizeK, MatrixOrder.Append);
			// Together with the scale above, this keeps P fixed: a point at P maps to k*P + (1 -
			// k)*P = P.
			m.Translate((1 - resizeK) * (float)P.X, (1 - resizeK) * (float)P.Y, MatrixOrder.Append );

			return m;
		}

		internal void LoadFromXml(XmlNodeWrapperBase node)
		{
			// Calls the base reader directly, so the CustomField handling in this class's override
			// is not run.
			base.ReadLegacyXml(node);
		}

		// Reading objects saved in old versions of FlexReport
		internal override void ReadLegacyXml(XmlNodeWrapperBase node)
		{
			base.ReadLegacyXml(node);

			// Without a CustomField node, the text, font, alignment, colour, border and gradient
			// settings below are all left as they are.
			XmlNodeWrapperBase m = node.SelectSingleNode("CustomField");
			if (m == null)
			{
				return;
			}

			// "Calculated" decides whether the legacy text is loaded as an expression or as a
			// plain value.
			bool isCalc = LegacyUtils.ReadBool(node, "Calculated", false);
			if (isCalc)
				_text.Expression = LegacyUtils.ReadString(node, "Text", null);
			else
				_text.Value = LegacyUtils.ReadString(node, "Text", null);

			LegacyUtils.ReadFont(this.Font, node, "Font");
			AlignValue = LegacyUtils.ReadEnum(node, "Align", FieldAlignEnum.General);
			ForeColorValue = LegacyUtils.ReadColor(node, "ForeColor", BlackColor);

            #region Backward stuff

            double? currBorderWidth = this.Border.Width;
            DashStyle? currBorderStyle = this.Border.Style;

            // The border style is switched to Solid only when both width and style are set and the
            // style is None.
            if (currBorderWidth.HasValue && currBorderStyle.HasValue && currBorderStyle.Value == DashStyle.None)
            {
                this.Border.Style = DashStyle.Solid;
                if (m.SelectSingleNode("BorderRadius") != null)
                    this.Border.CornerRadius = new CornerRadius(LegacyUtils.ReadInt(m, "BorderRadius", 0));

                this.Border.CornerRadius = ReadRadius(m);
            }

            #endregion

            Color clFrom = LegacyUtils.ReadColor(m, "ColorFrom", C1Colors.Blue);
			Color clTo = LegacyUtils.ReadColor(m, "ColorTo", C1Colors.White);
			// A gradient is built only when at least one colour is visible; the defaults apply
			// when the node lacks a colour.
			if( C1Colors.IsVisible(clFrom) || C1Colors.IsVisible(clTo) )
			{
				int angle = LegacyUtils.ReadInt(m, "Angle", 0);

				C1LinearBrush lb = new C1LinearBrush();
				lb.StartColor = clFrom;
				lb.EndColor = clTo;

				System.Drawing.Drawing2D.Matrix matrix = GetTransforMatrix(this.Bounds, angle );

				// Only the two ends of the top edge are transformed; they become the gradient's
				// start and end.
				PointF[] pf = new PointF[]{new PointF((float)this.Bounds.X, (float)this.Bounds.Y), new PointF((float)this.Bounds.Right, (float)this.Bounds.Y)};
				matrix.TransformPoints(pf);

				// Brush points are stored as fractions of the bounds, so at angle 0 the start is
				// (0, 0) and the end is (1, 0).
				double relX = ((double)pf[0].X - Bounds.X) / Bounds.Width;
				double relY = ((double)pf[0].Y - Bounds.Y) / Bounds.Height;
				lb.StartPoint = new Point(relX, relY);
				double relX2 = ((double)pf[1].X - Bounds.X) / Bounds.Width;
				double relY2 = ((double)pf[1].Y - Bounds.Y) / Bounds.Height;
				lb.EndPoint = new Point(relX2, relY2);
				this.Background = lb;
			}
		}

		#endregion
	}
}
