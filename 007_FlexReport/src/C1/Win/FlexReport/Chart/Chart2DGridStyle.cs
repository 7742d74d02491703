using System;
using System.Drawing;
using System.ComponentModel;
using C1.Win.Document;
using C1.Win.Document.Serialization;


namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Represents style of Chart2D grid.
	/// </summary>
	public class Chart2DGridStyle : ChartLineStyle
	{
		private const string AutoSpacingProp = "AutoSpacing";
		private const string SpacingProp = "Spacing";
		private const string VisibleProp = "Visible";

		private const bool AutoSpacingDef = true;
		private const double SpacingDef = 0.0;
		private const bool VisibleDef = false;


		private double spacing = SpacingDef;
		private bool visible = VisibleDef;
		private bool autoSpacing = AutoSpacingDef;

		/// <summary>
		/// Grid lines start from their own colour and pattern rather than the plain line style's,
		/// so that setup must run when the object is built.
		/// </summary>
		internal Chart2DGridStyle()
		{
			DefaultInitialize();
		}


		private void DefaultInitialize()
		{
			// Light grey with components 211, 211, 211, drawn dashed. Both calls set the value and
			// also the default used when comparing and saving.
			SetColorAndDefault(C1.Win.Interop.C1Colors.FromRgb(211, 211, 211));
			SetPatternAndDefault(ChartLinePattern.Dash);
		}


		/// <summary>
		/// Gets or sets property that specifies whether gridline spacing is calculated automatically or not.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(AutoSpacingDef)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("Chart2DGridStyle.AutoSpacing", "Specifies whether gridline spacing is calculated automatically.")]
		public bool AutoSpacing
		{
			get
			{
				return autoSpacing;
			}

			set
			{
				// An unchanged value returns early, so listeners only hear of real changes.
				if(autoSpacing == value)
					return;
				autoSpacing = value;
				OnPropertyChanged(AutoSpacingProp);
			}
		}

		/// <summary>
		/// Gets or sets gridline spacing in data coordinate units.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(SpacingDef)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("Chart2DGridStyle.Spacing", "Gridline spacing in data coordinate units.")]
		public double Spacing
		{
			get
			{
				return spacing;
			}

			set
			{
				// With ==, NaN never equals itself, so assigning NaN raises a notification every
				// time, even when Spacing is already NaN.
				if(spacing == value)
					return;
				spacing = value;
				OnPropertyChanged(SpacingProp);
			}
		}

		/// <summary>
		/// Gets or sets grid line visibility.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(VisibleDef)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("Chart2DGridStyle.Visible", "Grid line visibility.")]
		public bool Visible
		{
			get
			{
				return visible;
			}

			set
			{
				if(visible == value)
					return;
				visible = value;
				OnPropertyChanged(VisibleProp);
			}
		}

		internal override bool IsDefault
		{
			get
			{
				// The style counts as default only if the base line settings and all three grid
				// settings match their defaults.
				return base.IsDefault
					&& autoSpacing == AutoSpacingDef
					&& spacing == SpacingDef
					&& visible == VisibleDef;
			}
		}

		/// <summary>
		/// Fields are copied directly, so no change notifications are raised. A source of another
		/// type copies only the base part and leaves the grid settings as they were.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			Chart2DGridStyle s = source as Chart2DGridStyle;
			if(s == null)
				return;
			autoSpacing = s.autoSpacing;
			spacing = s.spacing;
			visible = s.visible;
		}

		internal override IC1PropsTable GetPropsTable()
		{
			return t_Props;
		}
		/// <summary>
		/// A single table is shared by all instances. It holds only static delegates and keeps no
		/// per-object state.
		/// </summary>
		private static readonly Chart2DGridStylePropsTable t_Props = new Chart2DGridStylePropsTable();

		#region Nested classes

		private class Chart2DGridStylePropsTable : ChartLineStyle.LineStylePropsTable<Chart2DGridStyle>
		{
			public Chart2DGridStylePropsTable()
			{
				// The writer is given the default, so that value may be left out of the file. On
				// load the reader runs only for entries that are present, so missing entries keep
				// the field initializer's value.
				RegisterProp(AutoSpacingProp, delegate(C1WriterBase w, Chart2DGridStyle o)
					{
						w.WriteBool(AutoSpacingProp, o.autoSpacing, AutoSpacingDef);
					},

					delegate(C1ReaderBase r, Chart2DGridStyle o)
					{
						// Loading sets fields directly, with no notifications.
						o.autoSpacing = r.ReadBool();
					});

				RegisterProp(VisibleProp, delegate(C1WriterBase w, Chart2DGridStyle o)
					{
						w.WriteBool(VisibleProp, o.visible, VisibleDef);
					},

					delegate(C1ReaderBase r, Chart2DGridStyle o)
					{
						o.visible = r.ReadBool();
					});

				RegisterProp(SpacingProp, delegate(C1WriterBase w, Chart2DGridStyle o)
					{
						w.WriteDouble(SpacingProp, o.spacing, SpacingDef);
					},

					delegate(C1ReaderBase r, Chart2DGridStyle o)
					{
						o.spacing = r.ReadDouble();
					});
			}
		}

		#endregion
	}


	/// <summary>
	/// Represents collection of <see cref="Chart2DValueLabel"/> 
	/// objects.
	/// </summary>
	public class Chart2DValueLabelsCollection : ChartObjectCollection<Chart2DValueLabel>
	{
		#region Internals

		internal override void AddUntyped(object o)
		{
			Chart2DValueLabel item = (Chart2DValueLabel)o;
			InternalAdd(item);
		}

		/// <summary>
		/// A label may belong to only one collection at a time. Owner is set after the base insert,
		/// so a failed insert leaves the item unowned.
		/// </summary>
		internal override void InsertItem(int index, Chart2DValueLabel item)
		{
			if(item.Owner != null)
				throw new ArgumentException( 
					string.Format(Strings.ChartFieldExceptionItemNotBelong, "Chart2DValueLabel") );

			base.InsertItem(index, item);
			item.Owner = this;
		}

		internal override void RemoveItem(int index, Chart2DValueLabel item)
		{
			// Clearing Owner after removal lets the same label be added again, here or in another
			// collection.
			base.RemoveItem(index, item);
			item.Owner = null;
		}

		internal override void ClearItems()
		{
			base.ClearItems();
			foreach(Chart2DValueLabel item in this)
				item.Owner = null;
		}

		#endregion

		#region Interface

		/// <summary>
		/// Adds <see cref="Chart2DValueLabel"/> object 
		/// to the collection.
		/// </summary>
		/// <param name="label">
		/// The <see cref="Chart2DValueLabel"/> object to 
		/// be added to the collection.
		/// </param>
		public void Add(Chart2DValueLabel label)
		{
			InternalAdd(label);
		}

		/// <summary>
		/// Creates a new <see cref="Chart2DValueLabel"/> object
		/// and adds it to the collection.
		/// </summary>
		/// <returns>The created <see cref="Chart2DValueLabel"/> object.</returns>
		public Chart2DValueLabel AddNewLabel()
		{
			// A new label has no owner, so the ownership check in InsertItem never rejects it.
			Chart2DValueLabel item = new Chart2DValueLabel();
			Add(item);
			return item;
		}

		/// <summary>
		/// Removes the <see cref="Chart2DValueLabel"/> object from the 
		/// collection using the specified index.
		/// </summary>
		/// <param name="index">
		/// The index of the <see cref="Chart2DValueLabel"/> object to remove.
		/// </param>
		/// <remarks>The items with higher indices are shifted down by one.</remarks>
		public void RemoveAt(int index)
		{
			InternalRemoveAt(index);
		}

		/// <summary>
		/// Removes specified <see cref="Chart2DValueLabel"/> object from the collection.
		/// </summary>
		/// <param name="label">
		/// The <see cref="Chart2DValueLabel"/> object to remove from the collection.
		/// </param>
		/// <remarks>
		/// The items with higher indices are shifted down by one.
		/// </remarks>
		public void Remove(Chart2DValueLabel label)
		{
			// Removing an item that is not in the collection, or null, does nothing.
			int i = IndexOf(label);
			if(i >= 0)
				RemoveAt(i);
		}

		/// <summary>
		/// Removes all of the <see cref="Chart2DValueLabel"/> objects from 
		/// the collection.
		/// </summary>
		public void Clear()
		{
			InternalClear();
		}

		#endregion
	}

	/// <summary>
	/// Represents label at axis value.
	/// </summary>
	public class ChartValueLabel : ChartObject
	{
		private const string ValueProp = "Value";
		private const string TextProp = "Text";

		private const double ValueDef = 0.0;
		private const string TextDef = "";

		private double value = ValueDef;
		private string text = TextDef;

		/// <summary>
		/// Holds the owning collection while the label is inside one, and null otherwise.
		/// InsertItem relies on this to refuse a second owner.
		/// </summary>
		internal object Owner
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets axis value you want to replace by 
		/// ChartValueLabel, by specifying value that can be 
		/// implicitly converted to double.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(ValueDef)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("ChartValueLabel.Value", "The axis value to be replaced by the ChartValueLabel by specifying a value that can be implicitly converted to double.")]
		public double Value
		{
			get
			{
				return value;
			}

			set
			{
				// An unchanged value returns early, so listeners only hear of real changes.
				if(this.value == value)
					return;
				this.value = value;
				OnPropertyChanged(ValueProp);
			}
		}

		/// <summary>
		/// Gets or sets text value that will be displayed by ChartValueLabel.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(TextDef)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("ChartValueLabel.Text", "The displayed text value for the ChartValueLabel.")]
		public string Text
		{
			get
			{
				return text;
			}

			set
			{
				// String == compares contents. Assigning null where Text was "" counts as a
				// change, and after that IsDefault is false.
				if(text == value)
					return;
				text = value;
				OnPropertyChanged(TextProp);
			}
		}

		internal override bool IsDefault
		{
			get
			{
				// Text is default only when it is exactly empty. A null Text does not count as
				// default.
				return base.IsDefault
					&& value == ValueDef
					&& text == TextDef;
			}
		}

		/// <summary>
		/// Fields are copied directly, with no notifications. Value and Text are copied only when
		/// the source is also a ChartValueLabel.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartValueLabel src = source as ChartValueLabel;
			if(src == null)
				return;
			value = src.value;
			text = src.text;
		}

		internal override IC1PropsTable GetPropsTable()
		{
			return t_Props;
		}
		private static readonly ChartValueLabelPropsTable<ChartValueLabel> t_Props = new ChartValueLabelPropsTable<ChartValueLabel>();

		#region Nested classes

		/// <summary>
		/// The table is generic so that derived label types can register their own properties on
		/// top of Value and Text.
		/// </summary>
		internal class ChartValueLabelPropsTable<T0> : C1.Win.Document.Serialization.C1PropsTable<T0> where T0 : ChartValueLabel
		{
			public ChartValueLabelPropsTable()
			{
				RegisterProp(ValueProp, delegate(C1WriterBase w, T0 o)
					{
						w.WriteDouble(ValueProp, o.value, ValueDef);
					},

					delegate(C1ReaderBase r, T0 o)
					{
						o.value = r.ReadDouble();
					});

				RegisterProp(TextProp, delegate(C1WriterBase w, T0 o)
					{
						w.WriteString(TextProp, o.text, TextDef);
					},

					delegate(C1ReaderBase r, T0 o)
					{
						o.text = r.ReadString();
					});
			}
		}

		#endregion
	}

	/// <summary>
	/// Represents label at axis value.
	/// </summary>
	public class Chart2DValueLabel : ChartValueLabel
	{
		#region Constants

		private const string AppearanceProp = "Appearance";
		private const string BackColorProp = "BackColor";
		private const string ColorProp = "Color";
		private const string GridLineProp = "GridLine";
		private const string MarkerSizeProp = "MarkerSize";

		/// <summary>
		/// Color values can't be constants, so these two properties have no DefaultValue attribute.
		/// The designer uses ShouldSerializeX and ResetX instead.
		/// </summary>
		private static readonly System.Drawing.Color BackColorDef = C1.Win.Interop.C1Colors.Transparent;
		private static readonly System.Drawing.Color ColorDef = C1.Win.Interop.C1Colors.Transparent;
		private const ChartValueLabelAppearance AppearanceDef = ChartValueLabelAppearance.Label;
		private const bool GridLineDef = false;
		/// <summary>
		/// This is in twips, where 1440 twips make an inch, so 120 twips is 1/12 inch.
		/// </summary>
		private const double MarkerSizeDef = 120.0;
		#endregion

		private ChartValueLabelAppearance appearance = AppearanceDef;
		private System.Drawing.Color backColor = BackColorDef;
		private System.Drawing.Color color = ColorDef;
		private bool gridLine = GridLineDef;
		private double markerSize = MarkerSizeDef;

		/// <summary>
		/// Gets or sets appearance of Chart2DValueLabel.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(AppearanceDef)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("Chart2DValueLabel.Appearance", "The appearance of Chart2DValueLabel.")]
		public ChartValueLabelAppearance Appearance
		{
			get
			{
				return appearance;
			}

			set
			{
				if(appearance == value)
					return;
				appearance = value;
				OnPropertyChanged(AppearanceProp);
			}
		}

		/// <summary>
		/// Gets or sets background color of Chart2DValueLabel.
		/// </summary>
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("Chart2DValueLabel.BackColor", "The background color of Chart2DValueLabel.")]
		public System.Drawing.Color BackColor
		{
			get
			{
				return backColor;
			}

			set
			{
				// Colours are compared with AreColorsEqual rather than ==, which keeps the early
				// return consistent with ShouldSerialize and IsDefault.
				if(C1.Win.Interop.C1Colors.AreColorsEqual(backColor, value))
					return;
				backColor = value;
				OnPropertyChanged(BackColorProp);
			}
		}
		private bool ShouldSerializeBackColor()
		{
			return !C1.Win.Interop.C1Colors.AreColorsEqual(backColor, BackColorDef);
		}
		private void ResetBackColor()
		{
			// This goes through the property setter, so resetting raises a change notification
			// when the colour differs.
			BackColor = BackColorDef;
		}

		/// <summary>
		/// Gets or sets color of Chart2DValueLabel.
		/// </summary>
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("Chart2DValueLabel.Color", "The color of Chart2DValueLabel.")]
		public System.Drawing.Color Color
		{
			get
			{
				return color;
			}

			set
			{
				if(C1.Win.Interop.C1Colors.AreColorsEqual(color, value))
					return;
				color = value;
				OnPropertyChanged(ColorProp);
			}
		}
		private bool ShouldSerializeColor()
		{
			return !C1.Win.Interop.C1Colors.AreColorsEqual(color, ColorDef);
		}
		private void ResetColor()
		{
			Color = ColorDef;
		}

		/// <summary>
		/// Gets or sets property that specifies whether grid line is drawn at Chart2DValueLabel or not.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(GridLineDef)]
		[RefreshProperties(RefreshProperties.All)]
		[C1Description("Chart2DValueLabel.GridLine", "Specifies whether a grid line is drawn at the Chart2DValueLabel.")]
		public bool GridLine
		{
			get
			{
				return gridLine;
			}

			set
			{
				if(gridLine == value)
					return;
				gridLine = value;
				OnPropertyChanged(GridLineProp);
			}
		}

		/// <summary>
		/// Gets or sets marker size of Chart2DValueLabel, in twips.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(MarkerSizeDef)]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter(typeof(FlexReport.Design.PageUnitConverter))]
		[C1Description("Chart2DValueLabel.MarkerSize", "The marker size of Chart2DValueLabel, in twips.")]
		public double MarkerSize
		{
			get
			{
				return markerSize;
			}

			set
			{
				if(markerSize == value)
					return;
				markerSize = value;
				OnPropertyChanged(MarkerSizeProp);
			}
		}

		internal override bool IsDefault
		{
			get
			{
				// Colours must use the same equality test as the setters, or a matching colour
				// could make the label look non-default.
				return base.IsDefault
					&& appearance == AppearanceDef
					&& C1.Win.Interop.C1Colors.AreColorsEqual(backColor, BackColorDef)
					&& C1.Win.Interop.C1Colors.AreColorsEqual(color, ColorDef)
					&& gridLine == GridLineDef
					&& markerSize == MarkerSizeDef;
			}
		}

		/// <summary>
		/// The base copies Value and Text first. The appearance fields are copied only from another
		/// Chart2DValueLabel, without notifications.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			Chart2DValueLabel cvl = source as Chart2DValueLabel;
			if(cvl == null)
				return;
			appearance = cvl.appearance;
			backColor = cvl.backColor;
			color = cvl.color;
			gridLine = cvl.gridLine;
			markerSize = cvl.markerSize;
		}

		internal override IC1PropsTable GetPropsTable()
		{
			return t_Props;
		}
		private static readonly Chart2DValueLabelPropsTable t_Props = new Chart2DValueLabelPropsTable();

		#region Nested classes

		/// <summary>
		/// Registrations here are added after the base table's Value and Text entries.
		/// </summary>
		private class Chart2DValueLabelPropsTable : ChartValueLabel.ChartValueLabelPropsTable<Chart2DValueLabel>
		{
			public Chart2DValueLabelPropsTable()
			{
				RegisterProp(AppearanceProp, delegate(C1WriterBase w, Chart2DValueLabel o)
					{
						w.WriteEnum<ChartValueLabelAppearance>(AppearanceProp, o.appearance, AppearanceDef);
					},

					delegate(C1ReaderBase r, Chart2DValueLabel o)
					{
						o.appearance = r.ReadEnum<ChartValueLabelAppearance>();
					});

				RegisterProp(BackColorProp, delegate(C1WriterBase w, Chart2DValueLabel o)
					{
						w.WriteColor(BackColorProp, o.backColor, BackColorDef);
					},

					delegate(C1ReaderBase r, Chart2DValueLabel o)
					{
						o.backColor = r.ReadColor();
					});

				RegisterProp(ColorProp, delegate(C1WriterBase w, Chart2DValueLabel o)
					{
						w.WriteColor(ColorProp, o.color, ColorDef);
					},

					delegate(C1ReaderBase r, Chart2DValueLabel o)
					{
						o.color = r.ReadColor();
					});

				RegisterProp(MarkerSizeProp, delegate(C1WriterBase w, Chart2DValueLabel o)
					{
						w.WriteDouble(MarkerSizeProp, o.markerSize, MarkerSizeDef);
					},

					delegate(C1ReaderBase r, Chart2DValueLabel o)
					{
						o.markerSize = r.ReadDouble();
					});

				RegisterProp(GridLineProp, delegate(C1WriterBase w, Chart2DValueLabel o)
					{
						w.WriteBool(GridLineProp, o.gridLine, GridLineDef);
					},

					delegate(C1ReaderBase r, Chart2DValueLabel o)
					{
						o.gridLine = r.ReadBool();
					});
			}
		}

		#endregion
	}

	/// <summary>
	/// Represents collection of <see cref="ChartAlarmZone"/> 
	/// objects.
	/// </summary>
	public class ChartAlarmZonesCollection : ChartObjectCollection<ChartAlarmZone>
	{
		/// <summary>
		/// Set once at construction. The plot area that owns these zones never changes.
		/// </summary>
		private readonly Chart2DPlotArea pPlotArea;

		internal ChartAlarmZonesCollection(Chart2DPlotArea plotArea)
		{
			pPlotArea = plotArea;
		}

		internal Chart2DPlotArea Owner
		{
			get
			{
				return pPlotArea;
			}
		}

		#region Internals

		internal override void AddUntyped(object o)
		{
			ChartAlarmZone item = (ChartAlarmZone)o;
			InternalAdd(item);
		}

		/// <summary>
		/// A zone with no name gets a generated one. A named zone must not share its name with any
		/// zone already in the collection, or an ArgumentException is thrown.
		/// </summary>
		internal override void InsertItemChecked(int index, ChartAlarmZone item)
		{
			// Null and "" are both treated as unnamed.
			if(string.IsNullOrEmpty(item.Name))
				item.Name = GenerateName();
			else if(!IsNameUnique(item.Name))
				throw new ArgumentException(Strings.ChartFieldExceptionAlarmZonesUniqueName);
			base.InsertItemChecked(index, item);
		}

		internal override void InsertItem(int index, ChartAlarmZone item)
		{
			// A zone may sit in only one collection. Its ParentCollection is set only after the
			// base insert succeeds.
			if(item.ParentCollection != null)
				throw new ArgumentException(
					string.Format(Strings.ChartFieldExceptionItemNotBelong, "ChartAlarmZone") );

			base.InsertItem(index, item);
			item.ParentCollection = this;
		}

		internal override void RemoveItem(int index, ChartAlarmZone item)
		{
			// Clearing ParentCollection after removal allows the zone to be inserted again later.
			base.RemoveItem(index, item);
			item.ParentCollection = null;
		}

		internal override void ClearItems()
		{
			base.ClearItems();
			foreach(ChartAlarmZone item in this)
				item.ParentCollection = null;
		}
		#endregion

		#region Interface

		/// <summary>
		/// Adds <see cref="ChartAlarmZone"/> object 
		/// to the collection.
		/// </summary>
		/// <param name="alarmZone">
		/// The <see cref="ChartAlarmZone"/> object to 
		/// be added to the collection.
		/// </param>
		public void Add(ChartAlarmZone alarmZone)
		{
			InternalAdd(alarmZone);
		}

		/// <summary>
		/// Creates a new <see cref="ChartAlarmZone"/> object
		/// and adds it to the collection.
		/// </summary>
		/// <returns>The created <see cref="ChartAlarmZone"/> object.</returns>
		public ChartAlarmZone AddNewAlarmZone()
		{
			// A new zone has an empty name, so on insert it receives a generated name.
			ChartAlarmZone item = new ChartAlarmZone();
			Add(item);
			return item;
		}

		/// <summary>
		/// Removes the <see cref="ChartAlarmZone"/> object from the 
		/// collection using the specified index.
		/// </summary>
		/// <param name="index">
		/// The index of the <see cref="ChartAlarmZone"/> object to remove.
		/// </param>
		/// <remarks>The items with higher indices are shifted down by one.</remarks>
		public void RemoveAt(int index)
		{
			InternalRemoveAt(index);
		}

		/// <summary>
		/// Removes specified <see cref="ChartAlarmZone"/> object from the collection.
		/// </summary>
		/// <param name="alarmZone">
		/// The <see cref="ChartAlarmZone"/> object to remove from the collection.
		/// </param>
		/// <remarks>
		/// The items with higher indices are shifted down by one.
		/// </remarks>
		public void Remove(ChartAlarmZone alarmZone)
		{
			// Removing a zone that is not in the collection does nothing.
			int i = IndexOf(alarmZone);
			if(i >= 0)
				RemoveAt(i);
		}

		/// <summary>
		/// Removes all of the <see cref="ChartAlarmZone"/> objects from 
		/// the collection.
		/// </summary>
		public void Clear()
		{
			InternalClear();
		}

		/// <summary>
		/// Gets the <see cref="ChartAlarmZone"/> with the specified 
		/// name. This is the default indexer for the 
		/// <see cref="ChartAlarmZonesCollection"/> object.
		/// </summary>
		public ChartAlarmZone this[string name]
		{
			get
			{
				// Names are compared with string ==, which is ordinal and case-sensitive. The
				// first match is returned, and null if none matches.
				foreach(ChartAlarmZone item in this)
					if(item.Name == name)
						return item;
				return null;
			}
		}

		/// <summary>
		/// Tries "zone0", "zone1" and so on, and returns the first free name. For example, if zone0
		/// and zone2 exist, the result is zone1. Each attempt scans the whole collection, so the
		/// cost grows with the square of the number of zones.
		/// </summary>
		private string GenerateName()
		{
			string name;
			int index = 0;
			do
			{
				name = "zone" + index.ToString();
				index++;
			} while(this[name] != null);
			return name;
		}

		private bool IsNameUnique(string name)
		{
			// This test is ordinal and case-sensitive, the same as the indexer, so "Zone1" and
			// "zone1" can both exist.
			foreach(ChartAlarmZone item in this)
				if(string.Equals(item.Name, name))
					return false;
			return true;
		}

		#endregion

	}
}
