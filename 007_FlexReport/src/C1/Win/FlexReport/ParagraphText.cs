/*
 * Text run inside a paragraph field, with a script value that may be a literal or an expression,
 * formatted with Format and the report culture when rendered. Background, fore color and font
 * become a ParagraphTextStyleEntry cached in the base StyleBinder. Any change to these clears the
 * cache, and the next CreateRenderObject or ApplyToRenderObject rebuilds it. The font inherits
 * from the owner field's font through ParentFont, which is updated whenever Owner changes. Text
 * flagged as two-pass is rendered with its first value and queued as a deferred action that
 * evaluates it again later.
 */
using System;
using System.Drawing;
using C1.Win.FlexReport.ScriptEngine;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Interop;
using C1.Win.Document.Util;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents a text item associated with a paragraph.
	/// </summary>
	public class ParagraphText : ParagraphItem
	{
		private const string BlackColorName = "Black";

		/// <summary>
		/// Creates a new instance of paragraph text.
		/// </summary>
		public ParagraphText()
		{
			// The text value is told its host item.
			_text = new ScriptObjectValue {Host = this};

			// The font holder has no parent until the item gets an Owner. Its change event clears
			// the cached style.
			_font = new FontHolder((FontHolder)null);
			_font.PropertyChanged += _Field_PropertyChanged;

			_text = new ScriptObjectValue {Host = this};

			_foreColor = _defaultForeColor;
		}

		/// <summary>
		/// Creates an empty paragraph text (used when copying).
		/// </summary>
		protected internal override ReportObject CreateSame()
		{
			return new ParagraphText();
		}

		static readonly Color _defaultForeColor = C1Colors.Black;

		static readonly StylePropertySerializer _fullPropsTable = new StylePropertySerializer();

		static readonly TextPropertySerializer _propsTable = new TextPropertySerializer();

		Color _foreColor;

		/// <summary>
		/// Gets or sets the owner ParagraphField of this item.
		/// </summary>
		public override ParagraphField Owner
		{
			get { return base.Owner; }
			set
			{
				base.Owner = value;
				// Clearing the owner also clears the parent font link.
				_font.ParentFont = value?.Font;
			}
		}

		/// <summary>
		/// Gets or sets the text color.
		/// </summary>
		[System.ComponentModel.DefaultValue(typeof(Color), BlackColorName)]
		[C1Category("Appearance")]
		[C1Description("ParagraphText.ForeColor", "Specifies the text color.")]
		public Color ForeColor
		{
			get { return _foreColor; }
			set
			{
				// Listeners are notified only on a real change. SetForeColorInternal updates the
				// color and the style without raising a notification.
				if (_foreColor != value)
				{
					SetForeColorInternal(value);
					OnPropertyChanged();
				}
			}
		}

		FontHolder _font;

		/// <summary>
		/// Gets or sets the text font.
		/// </summary>
		[C1Category("Appearance")]
		[C1Description("ParagraphText.Font", "Specifies the text font.")]
		public FontHolder Font
		{
			get { return _font; }
			set
			{
				// Assign reports whether anything changed, and only then is the style invalidated
				// and notified. The holder instance is kept, so the ParentFont link set by Owner
				// survives.
				if (_font.Assign(value))
				{
					InvalidateStyle();
					OnPropertyChanged();
				}
			}
		}

		ScriptObjectValue _text;

		internal override IC1PropsTable GetFullPropsTable()
		{
			return _fullPropsTable;
		}

		/// <summary>
		/// Gets or sets the text of the item.
		/// </summary>
		[C1Category("Data")]
		[C1Description("ParagraphText.Text", "Text or expression yielding the text of the item.")]
		public ScriptObjectValue Text
		{
			get { return _text; }
			set
			{
				if(_text == value)
					return;

				// TryAssign fills the existing value. A failed or no-op assign raises nothing, and
				// a successful one is both a property change and a data change.
				if (_text.TryAssign(value))
				{
					OnPropertyChanged();
					OnDataPropertyChanged();
				}
			}
		}


		string _format;

		/// <summary>
		/// String used to format the item value.
		/// </summary>
		[System.ComponentModel.DefaultValue(null)]
		[C1Category("Appearance")]
		[C1Description("ParagraphText.Format", "String used to format the item value.")]
		public string Format
		{
			get { return _format; }
			set
			{
				if (_format == value)
					return;

				// Format feeds GetText, which CreateStyles passes to ApplyFontToHolder, so the
				// style is invalidated as well as the data.
				_format = value;
				InvalidateStyle();
				OnPropertyChanged();
				OnDataPropertyChanged();
			}
		}


		// to support designer
		bool ShouldSerializeFont()
		{
			return _font.ShouldSerialize();
		}

		// to support designer
		public void ResetFont()
		{
			_font.Reset();
		}


		internal override IC1PropsTable GetPropsTable()
		{
			return _propsTable;
		}

		/// <summary>
		/// Unlike the base handler, this one notifies before invalidating the style.
		/// </summary>
		private void _Field_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			OnPropertyChanged();

			InvalidateStyle();
		}

		private void GetFormattedText(out string formattedText, out object obj)
		{
			obj = _text.Value;
			// The raw value and its formatted text come from one evaluation. This needs
			// ParentReport, so the item must have an owner.
			formattedText = C1.Win.Document.Utils.FormatValueC1Report(Format, ParentReport.ActualCulture, obj);
		}

		internal void SetForeColorInternal(Color foreColor)
		{
			_foreColor = foreColor;
			InvalidateStyle();
		}

		internal override void DetachHyperlink()
		{
			base.DetachHyperlink();
			
			// The text value is invalidated along with the hyperlink.
			_text.Invalidate();
		}

		internal override void ResetStyleState()
		{
			base.ResetStyleState();

			// The text value is invalidated along with the rest of the style state.
			_text.Invalidate();
		}


		internal override string GetText()
		{
			string s;
			object obj;

			GetFormattedText(out s, out obj);

			return s;
		}

		internal override C1TextFormat? GetTextFormat()
		{
			return FieldBase.GetTextFormat(ParentReport, Font, null);
		}

		private void CreateStyles()
		{
			ParagraphTextStyleEntry paragraphTextStyle = new ParagraphTextStyleEntry();

			// The entry gathers background, fore color and font, and serves as the key the binder
			// compares.
			ApplyBackgroundTo(paragraphTextStyle);

			paragraphTextStyle.Color = ForeColor;

			// Done before reading FontData, since the font applied can depend on the item's
			// text.
			ParentReport?.ApplyFontToHolder(Font, GetText());

			paragraphTextStyle.FontData = Font.FontData?.Data;
			paragraphTextStyle.DisplayFont = Font.Font;

			// styleChildren must already exist from InitializeStyle.
			styleChildren.SetRelevantStyle(paragraphTextStyle);
		}

		internal override RenderParagraphObject CreateRenderObject(RenderParagraphFragment fragment)
		{
			RenderParagraphValue textObj = new RenderParagraphValue();

			// The style is built once and reused until InvalidateStyle clears it.
			if (styleChildren.Style == null)
				CreateStyles();

			textObj.Style.Parents = styleChildren.Style;

			string formattedText;
			object obj;

			GetFormattedText(out formattedText, out obj);

			textObj.SetValue(obj, formattedText, Format);

			// second pass expression
			string secondPassFormat;
			// Only text flagged as two-pass calls PrepareForSecondPass, which also yields the
			// second-pass format. On success the render object is queued with its parsed
			// expression, so ParagraphTextSecondPass.Apply can overwrite its value later.
			if(_text.DependsOnTwoPass && ParentReport.ScopeStack.PrepareForSecondPass(_text.ParsedExpression, new CalculationContext(fragment, ParentReport.ActiveSectionContext), ParentReport.RootReport.ActiveScriptEngine, out secondPassFormat))
			{
				ParentReport.RootReport.AddDeferredRender(new ParagraphTextSecondPass()
				{
					Expression = _text.ParsedExpression,
					Fragment = fragment,
					Value = textObj,
					FormatString = secondPassFormat
				});
			}

			return textObj;
		}

		internal override void ApplyToRenderObject(RenderParagraphObject obj)
		{
			RenderParagraphValue textObj = (RenderParagraphValue) obj;

			// Parents are reattached only when the style was rebuilt. Otherwise the render object
			// keeps the parents it already has.
			if (styleChildren.Style == null)
			{
				CreateStyles();

				textObj.Style.Parents = styleChildren.Style;
			}

			string formattedText;
			object o;

			GetFormattedText(out formattedText, out o);

			textObj.SetValue(o, formattedText, Format);
		}

		public override void AssignFrom(ReportObject source, bool assignName)
		{
			base.AssignFrom(source, assignName);

			if (source is ParagraphText text)
			{
				// Fields are copied directly and raise no notifications. Font and text are copied
				// into the existing holders, so their owner links stay.
				_foreColor = text._foreColor;
				_font.Assign(text._font);
				_text.AssignFrom(text._text);
				_format = text._format;
			}
		}

		/// <summary>
		/// This short table is returned by GetPropsTable, so WriteDataToString writes the
		/// hyperlink, text and format.
		/// </summary>
		internal class TextPropertySerializer : HyperlinkPropertySerializer<ParagraphText>
		{
			const string PROP_TEXT = "Text";
			const string PROP_FORMAT = "Format";

			public TextPropertySerializer()
			{
				RegisterProp(PROP_TEXT, delegate(C1WriterBase w, ParagraphText o)
				{
					if (o._text.ShouldSerialize(null))
					{
						w.WriteObject(PROP_TEXT, o._text, false, false);
					}
				},
				delegate(C1ReaderBase r, ParagraphText o)
				{
					r.ReadObject(o._text, null);
				});

				RegisterProp(PROP_FORMAT, delegate(C1WriterBase w, ParagraphText o)
				{
					// Format is left out when null or empty. On read it is set directly, without
					// notifications.
					w.WriteIfNotNullOrEmpty(PROP_FORMAT, o._format);
				},
				delegate (C1ReaderBase r, ParagraphText o)
				{
					o._format = r.ReadString();
				});
			}
		}

		/// <summary>
		/// This full table is returned by GetFullPropsTable. Through its base classes it adds
		/// background and hyperlink to fore color, font, text and format.
		/// </summary>
		internal class StylePropertySerializer : BackgroundPropertySerializer<ParagraphText>
		{
			const string PROP_FORECOLOR = "ForeColor";
			const string PROP_FONT = "Font";
			const string PROP_TEXT = "Text";
			const string PROP_FORMAT = "Format";

			public StylePropertySerializer()
			{
				RegisterProp(PROP_FORECOLOR, delegate(C1WriterBase w, ParagraphText o)
				{
					// Black is passed as the default for the writer to compare against.
					w.WriteColor(PROP_FORECOLOR, o._foreColor, _defaultForeColor);
				},
				delegate(C1ReaderBase r, ParagraphText o)
				{
					o._foreColor = r.ReadColor();
				});

				RegisterProp(PROP_FONT, delegate(C1WriterBase w, ParagraphText o)
				{
					if (o.ShouldSerializeFont())
					{
						FontSerializer.Write(w, PROP_FONT, o._font);
					}
				},
				delegate(C1ReaderBase r, ParagraphText o)
				{
					FontSerializer.Read(r, o._font);
				});

				RegisterProp(PROP_TEXT, delegate(C1WriterBase w, ParagraphText o)
				{
					if (o._text.ShouldSerialize(null))
					{
						w.WriteObject(PROP_TEXT, o._text, false, false);
					}
				},
				delegate(C1ReaderBase r, ParagraphText o)
				{
					r.ReadObject(o._text, null);
				});

				RegisterProp(PROP_FORMAT, delegate(C1WriterBase w, ParagraphText o)
				{
					w.WriteIfNotNullOrEmpty(PROP_FORMAT, o._format);
				},
				delegate(C1ReaderBase r, ParagraphText o)
				{
					o._format = r.ReadString();
				});
			}
		}

		/// <summary>
		/// A style key whose equality adds fore color and display font to the base brush test.
		/// </summary>
		class ParagraphTextStyleEntry : BrushStyleEntry
		{
			public Color Color;
			public byte[] FontData;
			public System.Drawing.Font DisplayFont;
			public override void SetAttributesInto(Document.Style style)
			{
				base.SetAttributesInto(style);

				style.ForeColor = Color;
				SetMainAttributesInto(DisplayFont, style, FontData);
			}

			public override bool Equals(object obj)
			{
				ParagraphTextStyleEntry style = obj as ParagraphTextStyleEntry;
				if (style == null)
					return false;
				return base.Equals(obj) && C1Colors.AreColorsEqual(Color, style.Color) && DisplayFont.Equals(style.DisplayFont);
			}

			public override int GetHashCode()
			{
				// Combines hashes with XOR, so equal entries hash equally.
				return base.GetHashCode() ^ Color.ToArgb() ^ DisplayFont.GetHashCode();
			}
		}

		class ParagraphTextSecondPass : DeferredAction
		{
			public Expression Expression;
			public RenderParagraphFragment Fragment;
			public RenderParagraphValue Value;
			public string FormatString;

			public void Apply(BraneLia report)
			{
				object value;
				// When evaluation fails, the first-pass value stays on the render object.
				if (!report.ScopeStack.Evaluate(Expression, null, out value))
					return;

				// Formats with the Format recorded on the render value during the first pass.
				string text = C1.Win.Document.Utils.FormatValueC1Report(Value.Format, report.ActualCulture, value);

				Value.SetValue(value, text, Value.Format);

				if (!string.IsNullOrEmpty(FormatString))
				{
					// A non-empty second-pass format is attached as page numbering info.
					Value.SpecialInfo = new PageNumberingInfo() { FormatString = FormatString };
				}
			}
		}
	}
}
