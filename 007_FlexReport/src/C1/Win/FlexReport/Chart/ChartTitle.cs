/*
 * Describes a chart title, adding compass position, text or RTF, an image and a style to the
 * rectangle inherited from ChartRect. Each title is bound to its ChartField when it is
 * constructed. Its style takes the field's default style as its base, and any style change is
 * re-raised as a change of Style. The serialization table extends the rectangle table with five
 * entries: Compass is written against a per-instance baseline, Text and Rtf only when non-empty,
 * Style only when not default, and Image only when present.
 */
using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Formatting options for chart title.
	/// </summary>
	public class ChartTitle : ChartRect
	{
		#region construction & cleanup

		private const string PropName_Compass = "Compass";
		private const string PropName_Style = "Style";
		private const string PropName_Text = "Text";
		private const string PropName_Rtf = "Rtf";
		private const string PropName_Image = "Image";

		ChartCompass _init_Compass;
		ChartCompass _compass;

		readonly ChartField _owner;
		readonly ChartStyle _style = new ChartStyle();
		string _text = string.Empty;
		const string defText = "";
		string _rtf = string.Empty;
		const string defRtf = "";
		PictureHolder _image;

		/// <summary>
		/// The owner must not be null, because DoInit reads its DefaultStyle immediately.
		/// </summary>
		internal ChartTitle(ChartField owner)
		{
			_owner = owner;
			DoInit();
		}
		void DoInit()
		{
			_style.SetBaseStyle(_owner.DefaultStyle);

			// Forwarding means listeners on the title learn of changes made inside the nested
			// style.
			_style.PropertyChanged += (s, e) => OnPropertyChanged(PropName_Style);
		}

		/// <summary>
		/// Sets the value and the baseline together without a change event, so the chosen compass
		/// is not saved unless it is later changed. Until this is called, both hold the enum's zero
		/// value.
		/// </summary>
		internal void SetDefaultCompass(ChartCompass value)
		{
			_compass = _init_Compass = value;
		}

		internal ChartField OwnerField
		{
			get { return _owner; }
		}

		#endregion

		#region serialization

		readonly static TitlePropsTable<ChartTitle> _PropsTable = new TitlePropsTable<ChartTitle>();
		internal class TitlePropsTable<T0> : ChartRect.RectPropsTable<T0> where T0 : ChartTitle
		{
			public TitlePropsTable() : base()
			{
				RegisterProp(PropName_Compass, delegate (C1WriterBase w, T0 o) { w.WriteEnum(PropName_Compass, o._compass, o._init_Compass); },
					delegate (C1ReaderBase r, T0 o) { o._compass = r.ReadEnum<ChartCompass>(); });
				RegisterProp(PropName_Text, delegate (C1WriterBase w, T0 o) { w.WriteIfNotNullOrEmpty(PropName_Text, o._text); },
					delegate (C1ReaderBase r, T0 o) { o._text = r.ReadString(); });
				RegisterProp(PropName_Rtf, delegate (C1WriterBase w, T0 o) { w.WriteIfNotNullOrEmpty(PropName_Rtf, o._rtf); },
					delegate (C1ReaderBase r, T0 o) { o._rtf = r.ReadString(); });
				// Because the style field is readonly, reading fills the existing instance. The
				// same object, and so its change subscription, is kept.
				RegisterProp(PropName_Style, delegate (C1WriterBase w, T0 o)
				{
					if (o.ShouldSerializeStyle())
						w.WriteObject(PropName_Style, o._style, false, false);
				}, delegate (C1ReaderBase r, T0 o) { r.ReadObject(o._style); });
				// On read, an empty holder is created with no source and no base path, then filled
				// from the stream.
				RegisterProp(PropName_Image, delegate (C1WriterBase w, T0 o)
				{
					if (o._image != null)
						w.WriteObject(PropName_Image, o._image, false, false);
				}, delegate (C1ReaderBase r, T0 o) { PictureHolder img = PictureHolder.FromObject(null, null); r.ReadObject(img); o._image = img; });
			}
		}

		#endregion

		#region Public

		/// <summary>
		/// Gets or sets the general positioning of the title.
		/// </summary>
		[C1Description("ChartTitle.Compass", "The general positioning of the title.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartCompass Compass
		{
			get { return _compass; }
			set
			{
				if (_compass != value)
				{
					_compass = value;
					OnPropertyChanged(PropName_Compass);
				}
			}
		}
		bool ShouldSerializeCompass()
		{
			return _compass != _init_Compass;
		}
		void ResetCompass()
		{
			Compass = _init_Compass;
		}

		/// <summary>
		/// Gets style.
		/// </summary>
		[C1Description("ChartTitle.Style", "The style of the title.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartStyle Style
		{
			get { return _style; }
		}
		bool ShouldSerializeStyle()
		{
			return !_style.IsDefault;
		}
		void ResetStyle()
		{
			_style.Reset();
		}

		/// <summary>
		/// Gets or sets title text.
		/// </summary>
		[C1Description("ChartTitle.Text", "The title text (used unless the Rtf property is not empty).")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(defText)]
		public string Text
		{
			get { return _text; }
			set
			{
				if (_text != value)
				{
					_text = value;
					OnPropertyChanged(PropName_Text);
				}
			}
		}

		/// <summary>
		/// Gets or sets RTF title text.
		/// </summary>
		[C1Description("ChartTitle.Rtf", "The RTF title string (if specified, overrides the Text property).")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(defRtf)]
		public string Rtf
		{
			get { return _rtf; }
			set
			{
				if (_rtf != value)
				{
					_rtf = value;
					OnPropertyChanged(PropName_Rtf);
				}
			}
		}

		/// <summary>
		/// Gets or sets the image.
		/// </summary>
		[C1Description("ChartTitle.Image", "The title image.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(null)]
		public object Image
		{
			get { return _image; }
			set
			{
				// An equal image is ignored. Otherwise the value is wrapped in a new holder built
				// with a base path taken from the owner's parent report.
				if (!PictureHolder.AreSame(_image, value))
				{
					_image = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(_owner.ParentReport));
					OnPropertyChanged(PropName_Image);
				}
			}
		}

		#endregion //Public

		#region Internal

		internal override bool IsDefault
		{
			get
			{
				// Besides an unchanged compass and default style, Text and Rtf must equal the
				// empty constants and the image must be null.
				return base.IsDefault &&
					!ShouldSerializeCompass() &&
					_style.IsDefault &&
					_text == defText &&
					_rtf == defRtf &&
					_image == null
					;
			}
		}

		#endregion

		#region Implemented methods

		/// <summary>
		/// Assigns from another ChartObject.
		/// </summary>
		/// <param name="source">Source ChartObject.</param>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartTitle title = source as ChartTitle;
			if (title == null)
				return;

			_compass = title._compass;
			_init_Compass = title._init_Compass;
			_text = title._text;
			_rtf = title._rtf;
			// The style is copied into the existing instance rather than replaced, so the
			// forwarding subscription made in DoInit stays attached.
			_style.AssignFrom(title._style);
			// The image is assigned through PictureHolder.Assign, which updates the field by
			// reference.
			PictureHolder.Assign(ref _image, title._image);
		}

		#endregion //Implemented methods

		internal override IC1PropsTable GetPropsTable()
		{
			return _PropsTable;
		}
	}
}
