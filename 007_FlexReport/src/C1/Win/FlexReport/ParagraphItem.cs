/*
 * Inline piece of a paragraph field that holds a background brush and a hyperlink, and reaches its
 * report only through the owning ParagraphField. Concrete items supply text, a text format and
 * render objects through the abstract hooks. Style is cached in a StyleBinder: InitializeStyle
 * creates the binder, InvalidateStyle clears its cached style whenever the background or another
 * watched field changes, and ResetStyleState drops the binder. WriteDataToString and
 * ReadFromString wrap the item in an ItemSerializer, so the props table of the concrete type is
 * used, under an element named "PI".
 */
using System;
using System.ComponentModel;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents a base paragraph item.
	/// </summary>
	public abstract class ParagraphItem : ReportObject, IScriptOwner
	{
		internal const string TransparentColorName = "Transparent";

		/// <summary>
		/// Creates a new instance of paragraph item.
		/// </summary>
		public ParagraphItem()
		{
			// The background starts as a solid transparent brush and cannot become null, because
			// the Background setter throws on null. BackColor depends on this. The brush's change
			// event is hooked so that edits inside the brush clear the cached style.
			_background = new C1SolidBrush(DefaultColor);
			_background.PropertyChanged += _Field_PropertyChanged;

			// The hyperlink is created once and kept: it has no setter, and AssignFrom copies into
			// this object instead of replacing it.
			_hyperlink = new ReportHyperlink { Owner = this };
		}

		// to support designer
		bool ShouldSerializeHyperlink()
		{
			return _hyperlink.ShouldSerialize();
		}

		// to support designer
		void ResetHyperlink()
		{
			_hyperlink.Reset();
		}

		/// <summary>
		/// Handles changes inside sub-objects such as the background brush. It drops the cached
		/// style first, so the next render rebuilds it, and then notifies listeners.
		/// </summary>
		void _Field_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			InvalidateStyle();
			OnPropertyChanged();
		}

		/// <summary>
		/// Called when a data related property of the item changes.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void OnDataPropertyChanged()
		{ }


		#region Internal members

		private ParagraphField _owner;

		/// <summary>
		/// Gets or sets owner ParagraphField of this item.
		/// </summary>
		[Browsable(false)]
		public virtual ParagraphField Owner
		{
			get { return _owner; }
			set
			{
				_owner = value;
			}
		}


		internal abstract override IC1PropsTable GetPropsTable();

		internal abstract string GetText();

		internal abstract Document.Util.C1TextFormat? GetTextFormat();

		internal abstract RenderParagraphObject CreateRenderObject(RenderParagraphFragment fragment);
		internal abstract void ApplyToRenderObject(RenderParagraphObject obj);

		internal StyleBinder styleChildren;

		/// <summary>
		/// Gets or sets the BraneLia that contains this item.
		/// </summary>
		public override BraneLia ParentReport
		{
			// Without an owner field the item has no report. InitializeStyle, the script context
			// and the render paths all dereference ParentReport, so they need the item to be
			// placed in a field first.
			get
			{
				if(_owner != null)
					return _owner.ParentReport;
				return null;
			}
			[EditorBrowsable(EditorBrowsableState.Never)]
			set
			{
				// The report always comes from the owner, so assigning it directly is rejected.
				throw new InvalidOperationException();
			}
		}

		internal virtual void InitializeStyle()
		{
			// This must run before rendering, because ParagraphText's render methods read
			// styleChildren without a null check.
			styleChildren = new StyleBinder(ParentReport.InternalDocument.Style.Children);
		}

		internal virtual void ResetStyleState()
		{
			// With the binder gone, InvalidateStyle does nothing until InitializeStyle runs again.
			// The hyperlink is refreshed at the same time.
			styleChildren = null;
			_hyperlink.Refresh();
		}

		internal virtual void InvalidateStyle()
		{
			if(styleChildren != null)
			{
				styleChildren.NullRelevantStyle();
			}
		}

		internal virtual void DetachHyperlink()
		{
			_hyperlink.Deactivate();
		}

		internal virtual void ApplyBackgroundTo(BrushStyleEntry entry)
		{
			entry.Brush = Background;
		}

		internal RenderParagraphObject CreateLinkedRenderObject(RenderParagraphFragment fragment)
		{
			RenderParagraphObject rpo = CreateRenderObject(fragment);

			// The link is attached after the subclass builds the object, so CreateRenderObject
			// implementations never deal with hyperlinks.
			rpo.Hyperlink = _hyperlink.CreateHyperlink();

			return rpo;
		}

		/// <summary>
		/// A style key whose equality and hash use only the brush, so two entries with equal
		/// brushes count as the same style.
		/// </summary>
		internal class BrushStyleEntry : StyleApplier
		{
			public C1Brush Brush;

			public override int GetHashCode()
			{
				return Brush.GetHashCodeInt();
			}

			public override bool Equals(object obj)
			{
				BrushStyleEntry sty = obj as BrushStyleEntry;
				if (sty == null)
					return false;
				return VisualPrimitive.Compare(Brush, sty.Brush);
			}

			public override void SetAttributesInto(Document.Style style)
			{
				Brush = (C1Brush)Brush.Clone();

				// A solid brush becomes a plain BackColor on the style. Any other kind of brush is
				// set as the style's Brush.
				var brush = Brush as C1SolidBrush;

				if(brush != null)
				{
					style.BackColor = brush.Color;
				}
				else
				{
					style.Brush = Brush;
				}
			}
		}

		#endregion

		#region Public members

		internal static readonly System.Drawing.Color DefaultColor = C1.Win.Interop.C1Colors.Transparent;

		/// <summary>
		/// Gets or sets the background color of the paragraph item.
		/// </summary>
		[System.ComponentModel.DefaultValue(typeof(System.Drawing.Color), TransparentColorName)]
		[C1Category("Appearance")]
		[C1Description("ParagraphItem.BackColor", "Specifies the background color of the paragraph item.")]
		public System.Drawing.Color BackColor
		{
			get
			{
				// BackColor is a view of Background: for a solid brush it returns the brush color,
				// and for any other brush kind it reads as Transparent.
				C1SolidBrush b = Background as C1SolidBrush;

				if (b != null)
				{
					return b.Color;
				}

				return DefaultColor;
			}
			set
			{
				C1SolidBrush b = Background as C1SolidBrush;

				// Over a non-solid brush, a new solid brush goes through the Background setter, so
				// the handler is moved and listeners are notified. Over a solid brush only the
				// color changes, and the brush's own change event does the notifying.
				if (b == null)
				{
					Background = new C1SolidBrush(value);
				}
				else
				{
					b.Color = value;
				}
			}
		}


		C1Brush _background;

		/// <summary>
		/// Gets or sets the background of the paragraph item.
		/// </summary>
		[C1Category("Appearance")]
		[C1Description("ParagraphItem.Background", "Specifies the background of the paragraph item.")]
		public C1Brush Background
		{
			get { return _background; }
			set
			{
				if (value == null)
				{
					throw new ArgumentException();
				}

				// Assigning the same instance does nothing. Otherwise the handler moves from the
				// old brush to the new one, so only the current brush raises changes.
				if (_background == value)
					return;

					_background.PropertyChanged -= _Field_PropertyChanged;

				_background = value;

					_background.PropertyChanged += _Field_PropertyChanged;

				InvalidateStyle();
				OnPropertyChanged();
			}
		}

		ReportHyperlink _hyperlink;

		/// <summary>
		/// Specifies the hyperlink associated with the current item.
		/// </summary>
		[C1Category("Navigation")]
		[C1Description("ParagraphItem.Hyperlink", "Specifies the hyperlink associated with the current item.")]
		public ReportHyperlink Hyperlink
		{
			get
			{
				return _hyperlink;
			}
		}


		[EditorBrowsable(EditorBrowsableState.Never)]
		public string WriteDataToString()
		{
			// The output is XML holding the properties written by the item's type table.
			// ReadFromString accepts the same form, and both use the report's base path.
			System.Text.StringBuilder sb = new System.Text.StringBuilder();

			using (System.Xml.XmlWriter xw = System.Xml.XmlWriter.Create(sb, null))
			{
				var ser = new C1ReportSerializer() { BasePath = BraneLia.GetActualBasePath(ParentReport) };
				ser.Serialize(xw, new ItemSerializer() { Item = this }, "PI");
			}

			return sb.ToString();
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ReadFromString(string data)
		{
			var doc = XDocumentWrapper.FromString(data);

			var ser = new C1ReportSerializer() { BasePath = BraneLia.GetActualBasePath(ParentReport) };
			// The properties sit in the first child of the root, which is the element written
			// under "PI".
			ser.Deserialize(doc.Root.GetFirstChild() , new ItemSerializer() { Item = this });
		}

		public override void AssignFrom(ReportObject source, bool assignName)
		{
			base.AssignFrom(source, assignName);

			if (source is ParagraphItem item)
			{
				// The hyperlink is copied into the existing object, so it keeps its Owner. The
				// cloned background goes through the setter, so it gets the change handler and the
				// style is invalidated.
				_hyperlink.AssignFrom(item._hyperlink);

				Background = (C1Brush)item.Background.Clone();
			}
		}

		ScriptEngine.ReportScriptContextBase IScriptOwner.ScriptContext
		{
			get
			{
				// Expressions owned by this item are evaluated in the report's scope stack, which
				// needs an owner.
				return ParentReport.ScopeStack;
			}
		}

		void IScriptOwner.NotifyChanged(object propertyName)
		{
			// A change made from script counts as both a property change and a data change.
			OnPropertyChanged();
			OnDataPropertyChanged();
		}

		internal class HyperlinkPropertySerializer<T> : ReportObject.PropertyTable<T>
			where T : ParagraphItem
		{
			const string PROP_HYPERLINK = "Hyperlink";

			public HyperlinkPropertySerializer()
			{
				// The hyperlink is written only when ShouldSerializeHyperlink allows it. Reading
				// fills the existing hyperlink object in place.
				RegisterProp(PROP_HYPERLINK, delegate(C1WriterBase w, T o)
				{
					if (o.ShouldSerializeHyperlink())
					{
						w.WriteObject(PROP_HYPERLINK, o._hyperlink, false, false);
					}
				},
				delegate(C1ReaderBase r, T o)
				{
					r.ReadObject(o._hyperlink, null);
				});
			}
		}

		internal class BackgroundPropertySerializer<T> : HyperlinkPropertySerializer<T>
			where T : ParagraphItem
		{
			const string PROP_BACKGROUND = "Background";

			public BackgroundPropertySerializer()
			{
				RegisterProp(PROP_BACKGROUND, delegate(C1WriterBase w, T o)
				{
					// Passing Transparent lets the writer compare the brush with the default.
					// ReadBrush writes through the ref and takes the handler to hook onto the
					// brush it reads.
					w.WriteBrush(PROP_BACKGROUND, o._background, DefaultColor);
				},
				delegate (C1ReaderBase r, T o)
				{
					r.ReadBrush(ref o._background, o._Field_PropertyChanged);
				});

			}
		}

		/// <summary>
		/// Adapter that lets C1ReportSerializer treat the item as IC1Serializable by forwarding
		/// both directions to the props table of the item's concrete type.
		/// </summary>
		class ItemSerializer : IC1Serializable
		{
			public ParagraphItem Item;

			public void Serialize(C1WriterBase writer)
			{
				Item.GetPropsTable().Serialize(writer, Item);
			}

			public void Deserialize(C1ReaderBase reader)
			{
				Item.GetPropsTable().Deserialize(reader, Item);
			}


			// empty methods to match interface
			public void ReadProp(C1ReaderBase reader)
			{
			}
		}

		#endregion
	}
}
