/*
 * Holds a chart element's visibility, position and size, and reads and writes them through one
 * static property table shared by all instances. Each public setter raises OnPropertyChanged only
 * when the value actually changes. The serialization delegates and AssignFrom write the backing
 * fields directly, so they raise no notification. Location and Size are kept as structs but saved
 * as four separate doubles, and visibility is judged against a per-instance baseline rather than a
 * fixed constant.
 */
using System.ComponentModel;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Design;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Specifies the visibility, location and size of a chart element.
	/// </summary>
	public class ChartRect : ChartObject
	{

		#region "construction & cleanup"

		private const string PropName_Visible = "Visible";
		private const string PropName_Location = "Location";
		private const string PropName_Size = "Size";
		private const string PropName_Left = "Left";
		private const string PropName_Top = "Top";
		private const string PropName_Width = "Width";
		private const string PropName_Height = "Height";

		/// <summary>
		/// Both defaults are (-1, -1). The serializer and the ShouldSerialize checks compare
		/// against these, so a newly built element counts as unpositioned and unsized.
		/// </summary>
		static readonly C1.Win.Interop.Point defaultLocation = new C1.Win.Interop.Point(-1, -1);
		readonly static C1.Win.Interop.Size defaultSize = new C1.Win.Interop.Size(-1, -1);

		/// <summary>
		/// This is the baseline for Visible: ShouldSerializeVisible and ResetVisible compare
		/// against it instead of the literal true.
		/// </summary>
		private bool _init_Visible = true;
		private bool _visible = true;
		private C1.Win.Interop.Point _location = defaultLocation;
		private C1.Win.Interop.Size _size = defaultSize;


		#region construction & cleanup

		/// <summary>
		/// Initializes a new instance of a ChartRect object.
		/// </summary>
		public ChartRect()
		{
		}

		#endregion

		#endregion

		#region serialization

		/// <summary>
		/// One instance serves every ChartRect, and GetPropsTable hands it to the serializer.
		/// </summary>
		readonly static RectPropsTable<ChartRect> _PropsTable = new RectPropsTable<ChartRect>();
		/// <summary>
		/// The table is generic over the element type, so derived tables such as the title's
		/// inherit these five registrations and add their own.
		/// </summary>
		internal class RectPropsTable<T0> : C1PropsTable<T0> where T0 : ChartRect
		{
			public RectPropsTable() : base()
			{
				RegisterProp(PropName_Visible, delegate(C1WriterBase w, T0 o)
				{
					// Visible is written only when it differs from the instance baseline. On read,
					// the field is set directly and no change event fires.
					if (o.ShouldSerializeVisible())
						w.WriteBool(PropName_Visible, o._visible);
				}, delegate(C1ReaderBase r, T0 o) { o._visible = r.ReadBool(); });

				// Location has no entry of its own: X and Y are saved as Left and Top, each passed
				// with its default part. Width and Height below do the same for Size.
				RegisterProp(PropName_Left, delegate(C1WriterBase w, T0 o) { w.WriteDouble(PropName_Left, o._location.X, defaultLocation.X); },
					delegate(C1ReaderBase r, T0 o) { o._location.X = r.ReadDouble(); });

				RegisterProp(PropName_Top, delegate(C1WriterBase w, T0 o) { w.WriteDouble(PropName_Top, o._location.Y, defaultLocation.Y); },
					delegate(C1ReaderBase r, T0 o) { o._location.Y = r.ReadDouble(); });

				RegisterProp(PropName_Width, delegate(C1WriterBase w, T0 o) { w.WriteDouble(PropName_Width, o._size.Width, defaultSize.Width); },
					delegate(C1ReaderBase r, T0 o) { o._size.Width = r.ReadDouble(); });

				RegisterProp(PropName_Height, delegate(C1WriterBase w, T0 o) { w.WriteDouble(PropName_Height, o._size.Height, defaultSize.Height); },
					delegate(C1ReaderBase r, T0 o) { o._size.Height = r.ReadDouble(); });
			}
		}

		#endregion

		#region Public

		/// <summary>
		/// Sets the value and the baseline together without raising a change event, so
		/// ShouldSerializeVisible is false afterwards. For example, passing false leaves a hidden
		/// element whose visibility is not saved.
		/// </summary>
		internal void SetVisibleValue(bool b) => this._visible = _init_Visible = b;

		/// <summary>
		/// Gets or sets a value indicating whether the object is visible.
		/// </summary>
		[C1Description("ChartRect.Visible", "The visibility of the element.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public bool Visible
		{
			get { return _visible; }
			set
			{
				if (_visible != value)
				{
					_visible = value;
					OnPropertyChanged(PropName_Visible);
				}
			}
		}
		internal bool ShouldSerializeVisible()
		{
			return _visible != _init_Visible;
		}
		void ResetVisible()
		{
			Visible = _init_Visible;
		}

		/// <summary>
		/// Gets or sets the location of the object.
		/// </summary>
		[C1Description("ChartRect.Location", "The location of the element. Non-negative values indicate explicit position in chart client coordinates. Negative values allow autopositioning.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter(typeof(PointConverter))]
		public virtual C1.Win.Interop.Point Location
		{
			get { return _location; }
			set
			{
				if (_location != value)
				{
					_location = value;
					OnPropertyChanged(PropName_Location);
				}
			}
		}
		internal bool ShouldSerializeLocation()
		{
			return _location != defaultLocation;
		}
		void ResetLocation()
		{
			Location = defaultLocation;
		}

		/// <summary>
		/// Gets or sets the size of the object.
		/// </summary>
		[C1Description("ChartRect.Size", "The size of the element. Non-negative values indicate explicit width and height in chart client coordinates. Negative values allow autopositioning.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter(typeof(SizeConverter))]
		public C1.Win.Interop.Size Size
		{
			get { return _size; }
			set
			{
				if (_size != value)
				{
					_size = value;
					OnPropertyChanged(PropName_Size);
				}
			}
		}
		internal bool ShouldSerializeSize()
		{
			return _size != defaultSize;
		}
		void ResetSize()
		{
			Size = defaultSize;
		}

		#endregion //Public

		#region Internal

		/// <summary>
		/// True only when the base object and all three rectangle settings are at their defaults.
		/// For example, a Location of (10, -1) makes it false.
		/// </summary>
		internal override bool IsDefault
		{
			get
			{
				return base.IsDefault &&
					!ShouldSerializeVisible() &&
					!ShouldSerializeLocation() &&
					!ShouldSerializeSize();
			}
		}

		#endregion //Internal

		#region Implemented methods

		/// <summary>
		/// Assigns from another ChartObject.
		/// </summary>
		/// <param name="source">Source ChartObject.</param>
		public override void AssignFrom(ChartObject source)
		{
			// Base state is copied first. A source that is not a ChartRect stops here and leaves
			// this object's rectangle fields unchanged.
			base.AssignFrom(source);
			ChartRect rect = source as ChartRect;
			if (rect == null)
				return;

			_visible = rect._visible;
			_location = rect._location;
			_size = rect._size;
			// The baseline is copied as well, so ShouldSerializeVisible on the copy gives the same
			// answer as on the source.
			_init_Visible = rect._init_Visible;
		}

		#endregion //Implemented methods

		internal override IC1PropsTable GetPropsTable()
		{
			return _PropsTable;
		}
	}
}
