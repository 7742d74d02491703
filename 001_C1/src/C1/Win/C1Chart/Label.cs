using System.ComponentModel;
using System.Xml.Serialization;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Provides access to the members of an individual index label object.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.HiddenPropsTypeConverter))]
	public class Label
	{
		// Constructors -------------------------------------------------------

		/// <summary>Creates a new instance of the <see cref="Label"/> class.</summary>
		public Label()
		{
			// The wrapper always owns a state object, so the accessors below dereference m_label
			// without a null check.
			m_label = new ChartLabelCore();
		}

		/// <summary>
		/// Wraps existing state without copying it, so changes made through this wrapper show up in
		/// the state the caller passed in.
		/// </summary>
		internal Label(ChartLabelCore label)
		{
			m_label = label;
		}

		// INTERNAL METHODS ---------------------------------------------------

		internal ChartLabelCore LabelState
		{
			get { return m_label; }
		}

		/// <summary>
		/// Releases the resources used by this base chart object
		/// </summary>
		public void Dispose() 
		{
			// Only the wrapped state is disposed; the cached Style wrapper is left as it is.
			if(m_label != null) m_label.Dispose();
		}

		internal void NotifyChanges()
		{
			if(m_label != null)m_label.NotifyChanges();
		}

		private ChartLabelCore m_label;

		/// <summary>
		/// Set when Size is assigned directly; LayoutLabels re-runs AutoPosition for such labels
		/// and AutoPositionLabels clears the flag again.
		/// </summary>
		internal bool sizeSet;

		#region Attachment


		/// <summary>
		/// Gets or sets the attachment data for the label
		/// </summary>
		[LocalizedDescription("Gets or sets the attachment data for the label"), RefreshProperties(RefreshProperties.Repaint)]
		public AttachMethodData AttachMethodData
		{
			get { return m_label.AttachData;}
			set {m_label.AttachData = value;}
		}

		/// <summary>
		/// Gets or sets the label attachment method.
		/// </summary>
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets the label attachment method"), RefreshProperties(RefreshProperties.Repaint)]
		public AttachMethodEnum AttachMethod
		{
			get {return m_label.AttachMethod;}
			set {m_label.AttachMethod = value;}
		}

		/// <summary>
		/// If true, a connecting line is drawn to the label from its associated point.
		/// </summary>
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets whether a connecting line is drawn to an associated data point"), RefreshProperties(RefreshProperties.Repaint)]
		public bool Connected
		{
			get {return m_label.ConnectLine;}
			set {m_label.ConnectLine = value;}
		}

		/// <summary>
		/// The offset distance in pixels away from the specified point in the Location
		/// property
		/// </summary>
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets the offset distance from an associated data point"), RefreshProperties(RefreshProperties.Repaint)]
		public int Offset
		{
			get {return m_label.Offset;}
			set {m_label.Offset = value;}
		}

		/// <summary>
		/// Gets or sets the rotation angle in degrees of the label, overriding the
		/// Rotation value set in the style.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(0)]
		[LocalizedDescription("Gets or sets the rotation angle in degrees of the label, overriding the Rotation value set in the style."), RefreshProperties(RefreshProperties.Repaint)]
		public int RotationOverride
		{
			// RotationOverride is stored in the state's Distance field; there is no separate
			// rotation field here.
			get {return m_label.Distance;}
			set {m_label.Distance = value;}
		}

		/// <summary>
		/// A LabelCompass enumeration which specifies where the label appears relative to
		/// the location of the label.
		/// </summary>
		[XmlAttribute()]
		[LocalizedDescription("Gets or sets the position of the label relative it's specified location"), RefreshProperties(RefreshProperties.Repaint)]
		public LabelCompassEnum Compass
		{
			// Auto here means the label takes part in automatic arrangement; other compass values
			// make the label an obstacle for the arranger.
			get {return m_label.Compass2;}
			set {m_label.Compass2 = value;}
		}

		#endregion

		#region Style

		internal C1.Win.C1ChartBase.baseChartStyle ChartStyle
		{
			get { return m_label.Style; }
		}

		/// <summary>
		/// The Style property provides an object which references the Style settings of
		/// this ChartLabel.  This object references the original style when it 
		/// is created.   When it is changed the change is only intended for this
		/// label, but can also have a side effect of changing the style.  Set the
		/// Style to default to disasociate this label from the others.
		/// </summary>
		[LocalizedDescription("Gets the Style object of the label.  Inherits from the ChartLabels.DefaultLabelStyle property"), RefreshProperties(RefreshProperties.Repaint), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Style Style
		{
			get {
				// Created once on first access and cached, so later replacement of the state's
				// style is not seen through this property.
				if (m_chartStyle == null)
					m_chartStyle = Style.FromBaseStyle(m_label.Style);
				return this.m_chartStyle;
			}
		}

		/// <exclude/>
		public bool ShouldSerializeStyle()
		{
			// Reading Style here forces the cached wrapper to be created if it does not exist yet.
			return Style.m_chartStyle._IsPropertyBag();
		}

		/// <exclude/>
		public void ResetStyle()
		{
			Style.m_chartStyle._ResetDefaultStyle();
		}

		/// <summary>
		/// A string naming the style to use.  If this name specifies a style that is
		/// not in the Styles collection, an error will occur.  To disassociate this
		/// object from any named style without reassigning to another named style, set
		/// it to empty string.  When you use this property, you should also set Style
		/// to the new named Style in the Styles collection.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), XmlAttribute()]
		internal string StyleName
		{
			get {return m_label.StyleName;}
			set {m_label.StyleName = value;}
		}


		private Style m_chartStyle = null;
		#endregion

		#region Backward compatibility

		/// <summary>
		/// Gets or sets the location of the label in chart control client coordinates.
		/// </summary>
		[LocalizedDescription("Gets the location of the label in chart control client coordinates."), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Drawing.Point Location 
		{
			get { return m_label.Location; }
			set 
			{
				// Location goes through SetLocation rather than a plain assignment, and the null
				// check makes the setter do nothing when there is no state.
				if(m_label != null) m_label.SetLocation(value);
			}
		}

		/// <summary>
		/// Gets or sets the size of the label in chart control client coordinates.
		/// Modifying this value will change SizeDefault.
		/// </summary>
		[LocalizedDescription("Gets or sets the size of the label in chart control client coordinates.  Modifying this value will change SizeDefault."), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Drawing.Size Size
		{
			get { return m_label.Size; }
			// Marks the size as user-set so the next layout pass repositions the label from it.
			set { m_label.Size = value; sizeSet = true; }
		}

		/// <summary>
		/// Gets or sets the default size of the object.  Negative values will allow
		/// autopositioning.
		/// </summary>
		[LocalizedDescription("Gets or sets the default size of the object.  Negative values will allow autopositioning."), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		public System.Drawing.Size SizeDefault
		{
			get { return m_label.SizeDefault; }
			set { m_label.SizeDefault = value; }
		}

		/// <exclude/>
		public bool ShouldSerializeSizeDefault()
		{
			// A SizeDefault of (-1, -1) is the reset value and is not serialized; any other value,
			// including one negative part, is.
			if(m_label.SizeDefault.Width == -1 && m_label.SizeDefault.Height == -1) return false;
			else return true;
		}

		/// <exclude/>
		public void ResetSizeDefault()
		{					
			// The negative pair means the size is left to autopositioning.
			m_label.SizeDefault = new System.Drawing.Size(-1, -1);
		}


		/// <summary>Text of index label.</summary>
		[LocalizedDescription("Get or sets the text of the label."), RefreshProperties(RefreshProperties.Repaint)]
		public string Text
		{
			get {return m_label.Text;}
			set {m_label.Text = value;}
		}

		/// <summary>
		/// Gets/sets the name this label.
		/// </summary>
		[LocalizedDescription("Gets or sets the label name"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		public string Name
		{
			// Name is the only accessor that tolerates missing state and returns null instead of
			// throwing.
			get 
			{ 	if(m_label != null)
					return m_label.LabelName;
				else 
					return null;
			}
			set {m_label.LabelName = value;}
		}

		/// <summary>
		/// Gets or sets the visible flag.  If true the label is drawn.
		/// </summary>
		[LocalizedDescription("Gets or sets the label visibility"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		public bool Visible
		{
			get {return m_label.Visible;}
			set {m_label.Visible = value;}
		}

		/// <summary>
		/// Gets or sets the tooltip text.
		/// </summary>
		[LocalizedDescription("Gets or sets the tooltip text.")]
		public string TooltipText
		{
			get {return m_label.TooltipText;}
			set {m_label.TooltipText = value;}
		}
		#endregion Backward compatibility

		#region Image

		/// <summary>
		/// Gets or sets the image to display in label.
		/// Set to null to hide the image.
		/// </summary>
		[DefaultValue(null), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Drawing.Image Image
		{
			// The image is kept on the state's own style object, not on the shared Style wrapper.
			get {return m_label.m_ChartStyle.Image;}
			set {m_label.m_ChartStyle.Image = value;}
		}

		#endregion

		#region Hidden properties

		/// <exclude/>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetHiddenProperties()
		{
			// TooltipText is reported as hidden only when the owner chart has a web chart;
			// otherwise nothing is hidden.
			return (m_label.OwnerChart.m_webChart == null) ? null : new string[] { "TooltipText" };
		}

		#endregion

	}
}
