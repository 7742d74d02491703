/*
 * Groups the label settings of a chart field: a default label style whose base is the field's
 * default style, a collection of individual labels, and auto-arrangement settings. The three
 * sub-objects are created once in the constructor, and their change events are re-raised as
 * property changes on this object under the matching property name. Copying and serialization work
 * on these same instances in place, so the references returned by the getters remain valid for the
 * object's lifetime.
 */
using C1.Win.Document.Serialization;
using System.ComponentModel;

namespace C1.Win.FlexReport.Chart
{
	public class ChartLabels : ChartObject
	{
		#region Constants

		private const string sDefaultLabelStyle = "DefaultLabelStyle";
		private const string sLabelsCollection = "LabelsCollection";
		private const string sAutoArrangement = "AutoArrangement";

		#endregion Constants

		#region Fields

		/// <summary>
		/// This field is not readonly because Init assigns it, but Init is the only place that sets
		/// it.
		/// </summary>
		private ChartLabelsCollection _labels;
		private readonly ChartStyle _style = new ChartStyle();
		private ChartAutoLabelArrangement _autoArrangement;
		private readonly ChartField _field;

		#endregion Fields

		#region Constructor

		/// <summary>
		/// The field must not be null, since Init reads its DefaultStyle immediately.
		/// </summary>
		internal ChartLabels(ChartField field)
		{
			_field = field;
			Init();
		}

		#endregion Constructor

		private void Init()
		{
			// The base style is set before the subscriptions below are attached, so this step
			// raises nothing through this object's handlers.
			_style.SetBaseStyle(_field.DefaultStyle);
			// The collection receives this object as its owner, which is exposed back through its
			// Labels property.
			_labels = new ChartLabelsCollection(this);
			_autoArrangement = new ChartAutoLabelArrangement();

			_style.PropertyChanged += (s, e) => OnPropertyChanged(sDefaultLabelStyle);
			_labels.CollectionChanged += (sender, e) => OnPropertyChanged(sLabelsCollection);
			_autoArrangement.PropertyChanged += (s, e) => OnPropertyChanged(sAutoArrangement);
		}

		/// <summary>
		/// Gets the chart field which owns this chart labels instance.
		/// </summary>
		internal ChartField OwnerField
		{
			get { return _field; }
		}
#region CLR Properties
		/// <summary>
		/// The padding, border and background settings of the labels.
		/// </summary>
		[C1Description("ChartLabels.DefaultLabelStyle", "The default style of a chart label.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartStyle DefaultLabelStyle
		{
			get { return _style; }
		}
		
		private bool ShouldSerializeDefaultLabelStyle()
		{
			return !_style.IsDefault;
		}

		private void ResetDefaultLabelStyle()
		{
			_style.Reset();
		}

		/// <summary>
		/// Gets the collection of item labels for individual points in this ChartField.
		/// </summary>
		[C1Description("ChartLabels.LabelsCollection", "The collection of all chart labels.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartLabelsCollection LabelsCollection
		{
			get { return _labels; }
		}

		/// <summary>
		/// The collection is serialized only when it holds at least one label.
		/// </summary>
		private bool ShouldSerializeLabelsCollection()
		{
			return _labels.Count > 0;
		}

		/// <summary>
		/// The settings controlling arrangement of 2D chart labels that have the 
		/// LabelCompass property set to <b>Auto</b>.
		/// </summary>
		[C1Description("ChartLabels.AutoArrangement", "Settings controlling arrangement of 2D chart labels that have LabelCompass set to Auto.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartAutoLabelArrangement AutoArrangement
		{
			get
			{
				return _autoArrangement;
				
			}
		}
		private bool ShouldSerializeAutoArrangement()
		{
			return !_autoArrangement.IsDefault;
		}
#endregion
		#region Overrides

		/// <summary>
		/// This requires an empty label collection, so adding a single label makes the whole object
		/// non-default.
		/// </summary>
		internal override bool IsDefault
		{
			get {  return base.IsDefault && _style.IsDefault && 
				_autoArrangement.IsDefault && _labels.Count == 0; }
		}
		#endregion
		#region ICloneable Members

		/// <summary>
		/// Clone from the specified instance.
		/// </summary>
		/// <param name="source"></param>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			var s = source as ChartLabels;
			if (s == null)
				return;
			_style.AssignFrom(s._style);
			_autoArrangement.AssignFrom(s._autoArrangement);
			_labels.AssignFrom(s._labels);
		}

		#endregion ICloneable Members

		/// <summary>
		/// This returns the static table shared by all instances, which is declared at the end of
		/// the class.
		/// </summary>
		internal override IC1PropsTable GetPropsTable()
		{
			return _propTable;
		}

		#region Serialize
		private class ChartLabelsPropsTable : C1PropsTable<ChartLabels>
		{
			public ChartLabelsPropsTable()
			{
				// Each writer skips its part when it is at defaults or empty, and each reader
				// fills the existing object or collection rather than creating a new one.
				RegisterProp(sDefaultLabelStyle,
					delegate(C1WriterBase w, ChartLabels o)
					{
						if (o.ShouldSerializeDefaultLabelStyle())
							w.WriteObject(sDefaultLabelStyle, o._style);
					},
					delegate(C1ReaderBase r, ChartLabels o) { r.ReadObject(o._style); });

				RegisterProp(sAutoArrangement,
					delegate(C1WriterBase w, ChartLabels o)
					{
						if (o.ShouldSerializeAutoArrangement())
							w.WriteObject(sAutoArrangement, o._autoArrangement);
					},
					delegate(C1ReaderBase r, ChartLabels o) { r.ReadObject(o._autoArrangement); });

				RegisterProp(sLabelsCollection,
					delegate(C1WriterBase w, ChartLabels o)
					{
						if (o.ShouldSerializeLabelsCollection())
							w.WriteCollection(sLabelsCollection, o._labels, false, false, false, true);
					},
					delegate(C1ReaderBase r, ChartLabels o) { r.ReadCollection(o._labels); });
			}
		}

		private static readonly ChartLabelsPropsTable _propTable = new ChartLabelsPropsTable();

		#endregion Serialization
	}
}
