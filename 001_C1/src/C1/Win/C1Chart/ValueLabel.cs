using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents a label that replaces an axis value with text.
	/// </summary>
	public class ValueLabel : ICloneable {
		internal double valueAmount;
		internal iNotifyChanges owner;

		/// <summary>
		/// Fires when value label marker is drawn.
		/// </summary>
		[LocalizedDescription("Fires when value label marker is drawn.")]
		public event PaintEventHandler DrawMarker;
		internal void RaiseDrawMarker(object s, PaintEventArgs e)
		{
			if (DrawMarker != null) DrawMarker(s, e);
		}
		/// <summary>
		/// Fires when position of ValueLabel was changed.
		/// </summary>
		[LocalizedDescription("Fires when position of ValueLabel was changed.")]
		public event EventHandler ValueChanged;
		private void FireValueChanged() {
			if (ValueChanged != null) {
				// While a handler runs, the owning chart's updates are suspended without
				// repainting. The finally block resumes them even if the handler throws. This only
				// happens when the owner is a ChartAxis attached to a chart.
				C1Chart ownerChart = null;
				try {
					ChartAxis axis = this.owner as ChartAxis;
					if (axis != null) ownerChart = axis.ChartControl;
					if (ownerChart != null) ownerChart.BeginUpdateNoRepaint();
					ValueChanged(this, EventArgs.Empty);
				} finally {
					if (ownerChart != null) ownerChart.EndUpdateNoRepaint();
				}
			}
		}
		/// <summary>
		/// Fires when the position of a ValueLabel is changing due to dragging the marker.
		/// </summary>
		[LocalizedDescription("Fires when the position of a ValueLabel is changing due to dragging the marker.")]
		public event EventHandler ValueChanging;
		internal bool HasValueChangingListeners {
			get { return ValueChanging != null; }
		}
		internal void RaiseValueChanging(double newValue) {
			if (ValueChanging != null) {
				C1Chart ownerChart = null;
				try {
					ChartAxis axis = this.owner as ChartAxis;
					if (axis != null) ownerChart = axis.ChartControl;
					if (ownerChart != null) ownerChart.BeginUpdateNoRepaint();
					// Only movingValue changes here. Handlers read the proposed position through
					// MovingNumericValue, while Value keeps the old one.
					movingValue = newValue;
					ValueChanging(this, EventArgs.Empty);
				} finally {
					if (ownerChart != null) ownerChart.EndUpdateNoRepaint();
				}
			}
		}
		private string text = string.Empty;
		private Color color = Color.Empty;
		private ValueLabelAppearanceEnum appearance = ValueLabelAppearanceEnum.Label;
		internal Rectangle textRectangle = Rectangle.Empty;
		internal Rectangle markerRect = Rectangle.Empty;
		private bool moveable = false;
		private bool gridLine = false;
		private int markerSize = 8;
		private Color backColor = Color.Empty;
		/// <summary>
		/// Default constructor.
		/// </summary>
		public ValueLabel(){}

		// constructor for ValueLabelCollection
		internal ValueLabel(iNotifyChanges owner) {
			this.owner = owner;
		}

		/// <summary>
		/// Wraps the iNotifyChanges method.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges(){
			if(owner != null)owner.NotifyChanges();
		}

		/// <summary>
		/// Sets the ValueLabel's iNotifyChanges target.
		/// </summary>
		/// <param name="owner"></param>
		internal void SetOwner(iNotifyChanges owner) {
			this.owner = owner;
		}

		internal double ValueAsDouble {
			get { return valueAmount; }
		}

		/// <summary>
		/// NaN.Equals(NaN) is true in .NET, so NaN and infinities are excluded explicitly and never
		/// count as matching.
		/// </summary>
		internal bool IsSameValue(double dval) {
			if (double.IsInfinity(dval) || double.IsNaN(dval))
				return false;
			else
				return (valueAmount.Equals(dval));
		}

		/// <summary>
		/// Gets or sets the axis value to be replaced by the ValueLabel 
		/// by specifying a value that can be implicitly converted to double.  
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		[DefaultValue(0d)]
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets the axis value to be replaced by the ValueLabel  by specifying a value that can be implicitly converted to double.")]
		public double Value {
			get { return valueAmount; }
			set { 
				// This also runs when the value is unchanged but movingValue differs, as after a
				// drag. Setting the same value then resynchronises movingValue and still fires
				// ValueChanged.
				if(valueAmount != value || movingValue != valueAmount) {
					// Both fields are updated before ValueChanged fires, so handlers already read
					// the new value.
					movingValue = valueAmount = value;
					FireValueChanged();
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the text of this ValueLabel
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue("")]
		[LocalizedCategory("Label Text")]
		[XmlAttribute()]
		[LocalizedDescription("Get or sets the text of this ValueLabel")]
		public string Text {
			get { return text; }
			set {
				text = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the VALUE of this ValueLabel by specifying a numeric value
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedCategory("Value Options")]
		[XmlAttribute()]
		[LocalizedDescription("Get or sets the VALUE of this ValueLabel by specifying a numeric value")]
		public double NumericValue {
			get { return valueAmount; }
			// Unlike Value, this setter neither fires ValueChanged nor updates movingValue.
			set { 
				valueAmount = value;
				NotifyChanges();
			}
		}

		private static DateTime maxDateTime = new DateTime(9998, 12, 31);
		/// <summary>
		/// Gets or sets the VALUE of this ValueLabel by specifying a DateTime
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedCategory("Value Options")]
		[LocalizedDescription("Get or sets the VALUE of this ValueLabel by specifying a DateTime")]
		public DateTime DateTimeValue {
			get {
				C1ChartDataConverter conv = new C1ChartDataConverter(valueAmount);
				// Values at or beyond the limit are reported as maxDateTime.
				return conv.DateVal >= maxDateTime ? maxDateTime : conv.DateVal;
			}
			set {
				C1ChartDataConverter conv = new C1ChartDataConverter(value);
				// This sets the value without notifying the owner or firing ValueChanged.
				valueAmount = conv.DoubleVal;
			}
		}

		/// <summary>
		/// Obtains string representation of this ValueLabel.
		/// </summary>
		public override string ToString() {
			string s = valueAmount.ToString();
			if(text != null && text.Length > 0)s += "," + text;
			return s;
		}

		internal double movingValue;
		/// <summary>
		/// The owner is not copied, so the clone can be inserted into any collection. Rectangles
		/// and movingValue start at their defaults.
		/// </summary>
		object ICloneable.Clone() {
			ValueLabel result = new ValueLabel();
			result.text = this.text;
			result.color = this.color;
			result.valueAmount = this.valueAmount;
			result.appearance = this.appearance;
			result.backColor = this.backColor;
			result.gridLine = this.gridLine;
			result.markerSize = this.markerSize;
			result.moveable = this.moveable;
			return result;
		}

		/// <summary>
		/// Gets the new ValueLabel Numeric value of a moving ValueLabel during a drag operation.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedCategory("Value Options")]
		[LocalizedDescription("Gets the new ValueLabel Numeric value of a moving ValueLabel during a drag operation.")]
		public double MovingNumericValue {
			get { return movingValue; }
		}

		/// <summary>
		/// Gets the new ValueLabel DateTimeValue of a moving ValueLabel during a drag operation.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedCategory("Value Options")]
		[LocalizedDescription("Gets the new ValueLabel DateTimeValue of a moving ValueLabel during a drag operation.")]
		public DateTime MovingDateTimeValue {
			get {
				C1ChartDataConverter conv = new C1ChartDataConverter(movingValue);
				return conv.DateVal >= maxDateTime ? maxDateTime : conv.DateVal;
			}
		}

		/// <summary>
		/// Get or sets the rectangle occupied by the text of ValueLabel.
		/// </summary>
		[Browsable(false)]
		[LocalizedDescription("Get or sets the rectangle occupied by the text of ValueLabel.")]
		public Rectangle Rectangle {
			get { return textRectangle; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether a ValueLabel can be dragged by user.
		/// </summary>
		[DefaultValue(false)]
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets a value indicating whether a ValueLabel can be dragged by user.")]
		public bool Moveable {
			get { return moveable; }
			set {
				// DragEnabledCount counts the moveable labels on the axis. It changes only on a
				// real transition and only while the label belongs to a ChartAxis. Labels inserted
				// later are counted in OnInsertComplete.
				if (moveable != value) {
					moveable = value;
					ChartAxis axis = this.owner as ChartAxis;
					if (axis != null) {
						if (moveable) axis.DragEnabledCount++;
						else axis.DragEnabledCount--;
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether a grid line is drawn at the ValueLabel.
		/// </summary>
		[DefaultValue(false)]
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets a value indicating whether a grid line is drawn at the ValueLabel.")]
		public bool GridLine {
			get { return gridLine; }
			set {
				if (gridLine != value) {
					gridLine = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the appearance of ValueLabel.
		/// </summary>
		[DefaultValue(ValueLabelAppearanceEnum.Label)]
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets the appearance of ValueLabel.")]
		public ValueLabelAppearanceEnum Appearance {
			get { return appearance; }
			set {
				appearance = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the marker size of ValueLabel.
		/// </summary>
		[DefaultValue(8)]
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets the marker size of ValueLabel.")]
		public int MarkerSize {
			get { return markerSize; }
			set {
				markerSize = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Get or sets the marker rectangle of ValueLabel.
		/// </summary>
		[Browsable(false)]
		[LocalizedDescription("Get or sets the marker rectangle of ValueLabel.")]
		public Rectangle MarkerRectangle {
			get {
				// The Label appearance draws no marker, so any stored marker rectangle is ignored.
				if (Appearance == ValueLabelAppearanceEnum.Label) return Rectangle.Empty;
				return markerRect;
			}
		}

		/// <summary>
		/// Get or sets the background color of ValueLabel.
		/// </summary>
		[XmlAttribute()]
		[LocalizedDescription("Get or sets the background color of ValueLabel.")]
		public Color BackColor {
			get { return backColor; }
			set {
				backColor = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Determines whether serialization should take place for this property.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public bool ShouldSerializeBackColor()
		{
			// Color.Empty means no colour was set, and it is left out of serialization.
			return !backColor.IsEmpty;
		}

		/// <summary>
		/// Get or sets the color of ValueLabel.
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute()]
		[LocalizedDescription("Get or sets the color of ValueLabel.")]
		public Color Color {
			get { return color; }
			set {
				color = value;
				NotifyChanges();
			}
		}
		
		/// <summary>
		/// Determines whether serialization should take place for this property.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public bool ShouldSerializeColor()
		{
			// An empty colour is not serialized.
			return !color.IsEmpty;
		}
	}

	/// <summary>
	/// Provides an indexed array of ValueLabels.
	/// </summary>
	public class ValueLabelsCollection : CollectionBase {
		internal iNotifyChanges owner;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public ValueLabelsCollection(){}

		/// <summary>
		/// Creates a collection that notifies the specified owner of changes.
		/// </summary>
		public ValueLabelsCollection(iNotifyChanges owner) { 
			this.owner = owner;
		}

		/// <summary>
		/// Wraps the iNotifyChanges method.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges(){
			if(owner != null)owner.NotifyChanges();
		}

		internal void CopyFrom(ValueLabelsCollection vls) {
			if(vls != null) {
				Clear();
				foreach(ValueLabel label in vls) {
					// Clones are added rather than the source labels, because those labels still
					// belong to the source owner and OnInsert would reject them.
					ValueLabel vl = (ValueLabel)((ICloneable)label).Clone();
					Add(vl);				
				}
			}
		}

		/// <summary>
		/// Gets the number of ValueLabels in the collection
		/// </summary>
		[LocalizedDescription("Gets the number of ValueLabels in the collection")]
		public int Count {
			get { return List.Count; }
		}

		/// <summary>
		/// Adds an empty ValueLabel to the collection
		/// </summary>
		/// <returns>Returns the ValueLabel</returns>
		public ValueLabel AddNewLabel() {
			ValueLabel label = new ValueLabel(owner);
			List.Add(label);
			return label;
		}

		/// <summary>
		/// Gets the specified value label by index
		/// </summary>
		[LocalizedDescription("Gets the specified value label by index")]
		public ValueLabel this[int index] {
			get { return (ValueLabel)(List[index]); } 
		}

		/// <summary>
		/// Gets the specified value label with the matching numeric value
		/// </summary>
		[LocalizedDescription("Gets the specified value label with the matching numeric value")]
		public ValueLabel this[double dval] {
			// An exact search returns the first label with this value, including labels whose text
			// is empty.
			get { return FindByValue(dval, true); }
		}

		/// <summary>
		/// Gets the specified value label with the matching DateTime value
		/// </summary>
		[LocalizedDescription("Gets the specified value label with the matching DateTime value")]
		public ValueLabel this[DateTime dval] {
			get {
				C1ChartDataConverter conv = new C1ChartDataConverter(dval);
				return this[conv.DoubleVal];
			}
		}

		/// <summary>
		/// Gets the specified value label with the matching text
		/// </summary>
		[LocalizedDescription("Gets the specified value label with the matching text")]
		public ValueLabel this[string text] {
			get {
				int count = List.Count;
				for (int i = 0; i < count; i++) {
					ValueLabel vl = (ValueLabel)List[i];
					// Returns the first label whose text matches exactly, with case taken into
					// account.
					if (vl.Text.Equals(text)) return vl;
				}
				return null;
			}
		}

		private string[] cachedTexts;

		/// <summary>
		/// Builds the labels that can be drawn in [min, max]: values sorted ascending, each with a
		/// non-empty text, and no value repeated. Texts are cached in the same order for GetTextAt.
		/// For example, values {3, 1, 1, 5} with texts {"c", "a", "b", ""} and range 0..4 give {1,
		/// 3}. The 5 is out of range and has empty text. Only one of the two 1s is kept. If no
		/// label qualifies, it returns null.
		/// </summary>
		internal double[] FilterValuesInRange(double min, double max) {
			int i;
			int count = Count;
			double[] vals = new double[count];
			string[] texts = new string[count];
			for (i = 0; i < count; i++) {
				ValueLabel vl = this[i];
				vals[i] = vl.ValueAsDouble;
				texts[i] = vl.Text;
			}
			// Sorts the texts together with their values so that index i still pairs a value with
			// its own text. Array.Sort is not stable, so which of several equal values comes first
			// is not fixed.
			Array.Sort(vals, texts);
			// This first pass only counts labels to drop. When the count is zero, the sorted
			// arrays are used unchanged and no copy is made.
			int filtered = 0;
			double lastTextVal = double.NaN;
			if (vals.Length > 0) {
				if (vals[0] < min || vals[0] > max || texts[0].Length == 0) filtered++;
			}
			for (i = 1; i < count; i++) {
				if (texts[i - 1].Length > 0) lastTextVal = vals[i - 1];
				if ((vals[i] == lastTextVal) || (vals[i] < min || vals[i] > max || texts[i].Length == 0)) filtered++;
			}
			if (filtered > 0) {
				// From here on, filtered is first the number of survivors, which sizes the new
				// arrays. After that it is the index of the last kept entry.
				filtered = count - filtered;
				double[] vals2 = new double[filtered];
				string[] texts2 = new string[filtered];
				int j = 0;
				while (j < count && (vals[j] < min || texts[j].Length == 0)) j++;
				// Clearing the cache here makes GetTextAt return "" instead of texts from an
				// earlier call.
				if (j >= count || vals[j] > max) {cachedTexts = null; return null;}
				vals2[0] = vals[j];
				texts2[0] = texts[j];
				filtered = 0;
				for (i = j + 1; i < count; i++) {
					// Equal values are adjacent after sorting, so comparing with the last kept
					// value is enough to drop repeats.
					if (vals[i] <= max && vals[i] != vals2[filtered] && texts[i].Length > 0) {
						filtered++;
						vals2[filtered] = vals[i];
						texts2[filtered] = texts[i];
					}
				}
				vals = vals2;
				texts = texts2;
			}
			// The cached texts stay parallel to the returned values until the next call.
			cachedTexts = texts;
			return vals;
		}

		internal string[] GetCachedTexts() {
			return cachedTexts;
		}

		internal string GetTextAt(int index) {
			if (cachedTexts == null || index >= cachedTexts.Length) return "";
			return cachedTexts[index];
		}

		#region IList Members

		/// <summary>
		/// Adds the specified ValueLabel to the collection
		/// </summary>
		/// <param name="label">ValueLabel to add</param>
		public int Add(ValueLabel label) {
			return List.Add(label);
		}

		/// <summary>
		/// Adds a new ValueLabel to the collection
		/// </summary>
		/// <param name="val">Numeric value (or DateTime string) of the label position</param>
		/// <param name="text">Value shown at the label</param>
		/// <returns>Index position where new ValueLabel was added</returns>
		public int Add(object val, string text) {
			ValueLabel label = new ValueLabel(owner);
			// Only a boxed double is used directly. Other values, including ints and strings, go
			// through the data converter.
			if(val is double) label.Value = (double)val;
			else {
				C1ChartDataConverter conv = new C1ChartDataConverter(val);
				label.Value = conv.DoubleVal;
			}
			label.Text = text;
			return List.Add(label);
		}

		/// <summary>
		/// val serves as both the index and the value. When val is not below Count, one label is
		/// appended to the end whatever val is. The append goes through InnerList, so the insert
		/// hooks (owner check, drag count, notification) do not run.
		/// </summary>
		internal int SetLabel(int val, string text) {
			ValueLabel label;
			if(val < Count) label = this[val];
			else {
				label = new ValueLabel(owner);
				InnerList.Add(label);
			}
			// These comparisons avoid notifying the owner when nothing changes.
			if(label.Value != val) {
				label.Value = val;
			}
			if(label.Text != text) {
				label.Text = text;
			}
			return val;
		}

		internal void ClearAll() {
			// Clearing InnerList directly skips CollectionBase's clear hooks.
			InnerList.Clear();
		}

		#endregion

		/// <summary>
		/// Gets the specified value label with the matching numeric value
		/// if the optional parameter is false, ValueLabel with empty text are ignored.
		/// </summary>
		/// <param name="val">Value to search.</param>
		/// <param name="mvExact">Indicates whether to return the first match, including labels with empty text.</param>
		/// <returns>A ValueLabel object.</returns>
		internal ValueLabel FindByValue(double val, bool mvExact) {
			// A non-exact search skips labels with empty text and returns the last match. An exact
			// search returns the first match.
			if(double.IsInfinity(val) || double.IsNaN(val)) return null;
			int count = List.Count;
			ValueLabel res = null;
			for(int i = 0; i < count; i++) {
				ValueLabel vl = (ValueLabel)List[i];
				double dv = vl.ValueAsDouble;
				if(!mvExact && vl.Text.Length == 0) continue;
				if(double.IsInfinity(dv) || double.IsNaN(dv)) continue;
				if(dv.Equals(val)) {
					if(mvExact) return vl;
					else res = vl;
				}
			}
			return res;
		}

		#region Event Overrides
		
		/// <summary>
		/// Validate this ValueLabel
		/// </summary>
		protected override void OnInsert(int index, object value) {
			if(value is ValueLabel) {
				ValueLabel vl = (ValueLabel)value;
				// A label with no owner is adopted. One owned by a different axis is rejected. A
				// label that already belongs to this owner may be inserted again.
				if(vl.owner == null) vl.owner = owner;
				else if(vl.owner != owner) throw new System.ArgumentException(LocalizationManager.GetString("The value label can not be inserted because it belongs to another axis."));
				base.OnInsert(index, value);
			}
		}

		/// <summary>
		/// Notifies the chart that changes were made to this ValueLabel
		/// </summary>
		protected override void OnInsertComplete(int index, object value) {
			base.OnInsertComplete (index, value);
			ValueLabel label = value as ValueLabel;
			// A moveable label adds to the axis drag count only once it is inserted into an
			// axis-owned collection.
			if (label != null && label.Moveable) {
				ChartAxis axis = this.owner as ChartAxis;
				if (axis != null) axis.DragEnabledCount++;
			}
			NotifyChanges();
		}

		/// <summary>
		/// Notifies the chart that changes were made to this ValueLabel
		/// </summary>
		protected override void OnRemoveComplete(int index, object value) {
			base.OnRemoveComplete (index, value);
			ValueLabel label = value as ValueLabel;
			if (label != null) {
				if (label.Moveable) {
					ChartAxis axis = this.owner as ChartAxis;
					if (axis != null) axis.DragEnabledCount--;
				}
				// The owner is cleared after the drag count is adjusted, so the label can then be
				// inserted into another collection.
				label.owner = null;
			}
			NotifyChanges();
		}

		/// <summary>
		/// Validate the new ValueLabel
		/// </summary>
		protected override void OnSet(int index, object oldValue, object newValue) {
			// Unlike OnInsert, replacing a label takes ownership without checking for another
			// axis, and the old label is detached.
			if(newValue is ValueLabel) {
				((ValueLabel)newValue).owner = owner;
			}
			if(oldValue is ValueLabel) {
				((ValueLabel)oldValue).owner = null;
			}
			base.OnSet (index, oldValue, newValue);
			NotifyChanges();
		}
		#endregion
	}
}
