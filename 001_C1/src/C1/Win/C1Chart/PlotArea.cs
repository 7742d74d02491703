using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents the plotting area of a ChartArea.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class PlotArea
	{
		/// <summary>
		/// Every public member reads or writes through this panel, so the wrapper holds no state of
		/// its own.
		/// </summary>
		internal ChartPanel core;

		internal PlotArea()
		{
			// Creates a standalone panel with no owner, for a PlotArea that is not attached to a
			// chart area.
			core = new ChartPanel(null,null,null);
		}
		
		internal PlotArea(ChartPanel bkplotarea)
		{
			core = bkplotarea;
		}
		
		internal ChartPanel Core
		{
			get { return core; }
		}

		internal static PlotArea FromCore(ChartPanel baseP)
		{
			// A null panel gives a null wrapper rather than one whose members would fail on first
			// use.
			if(baseP == null)return null;
			return new PlotArea(baseP);
		}

		#region Public properties

		/// <summary>
		/// Gets the location of the PlotArea in chart control client coordinates.
		/// </summary>
		[LocalizedDescription("Gets the location of the PlotArea in chart control client coordinates.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Point Location
		{
			get {return core.Location;}
		}

		/// <summary>
		/// Gets the size of the PlotArea in chart control client coordinates.
		/// </summary>
		[LocalizedDescription("Gets the size of the PlotArea in chart control client coordinates.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Size Size
		{
			get {return core.Size;}
		}
		
		/// <summary>
		/// Gets or sets the default location of the PlotArea.  Negative values will allow autopositioning.
		/// </summary>
		[LocalizedDescription("Gets or sets the default location of the PlotArea.  Negative values will allow autopositioning.")]
		[DefaultValue(typeof(Point), "-1,-1")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Point LocationDefault
		{
			get {return core.LocationDefault;}
			set {core.LocationDefault = value;}
		}
		
		/// <summary>
		/// Gets or sets the default size of the PlotArea.  Negative values will allow autopositioning.
		/// </summary>
		[LocalizedDescription("Gets or sets the default size of the PlotArea.  Negative values will allow autopositioning.")]
		[DefaultValue(typeof(Size), "-1,-1")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Size SizeDefault
		{
			get {return core.SizeDefault;}
			set {core.SizeDefault = value;}
		}
		
		/// <summary>
		/// Gets or sets the backcolor of the PlotArea.  Inherits from the ChartArea.
		/// </summary>
		[LocalizedDescription("Gets or sets the backcolor of the PlotArea.  Inherits from the ChartArea.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color BackColor
		{
			get {return core.ChartStyle.BackColor;}
			set {core.ChartStyle.BackColor = value;}
		}
		
		/// <summary>
		/// Indicates if the BackColor property should be persisted in code.
		/// Called programmatically.
		/// </summary>
		public bool ShouldSerializeBackColor()
		{
			return core.ChartStyle.ShouldSerializeBackColor();
		}
		
		/// <summary>
		/// Resets the BackColor property to its default value.
		/// Called programmatically.
		/// </summary>
		public void ResetBackColor()
		{
			core.ChartStyle.ResetBackColor();
		}

		/// <summary>
		/// Gets or sets the forecolor of the PlotArea.  Inherits from the ChartArea.
		/// </summary>
		[LocalizedDescription("Gets or sets the forecolor of the PlotArea.  Inherits from the ChartArea.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color ForeColor
		{
			get {return core.ChartStyle.ForeColor;}
			set
			{
				core.ChartStyle.ForeColor = value;
				// Setting ForeColor also recolors the border, so a boxed plot area keeps its frame
				// in the text color.
				core.ChartStyle.Border.Color = value;
			}
		}
		
		/// <summary>
		/// Indicates if the ForeColor property should be persisted in code.
		/// Called programmatically.
		/// </summary>
		public bool ShouldSerializeForeColor()
		{
			return core.ChartStyle.ShouldSerializeForeColor();
		}
		
		/// <summary>
		/// Resets the ForeColor property to its default value.
		/// Called programmatically.
		/// </summary>
		public void ResetForeColor()
		{
			core.ChartStyle.ResetForeColor();
			// Resetting must re-sync the border color too, or the frame would keep the old
			// foreground color.
			core.ChartStyle.Border.Color = core.ChartStyle.ForeColor;
		}

		/// <summary>
		/// Gets or sets the whether the PlotArea background is opaque.  Inherits from the ChartArea.
		/// </summary>
		[LocalizedDescription("Gets or sets the whether the PlotArea background is opaque.  Inherits from the ChartArea.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Opaque
		{
			get {return core.ChartStyle.Opaque;}
			set {core.ChartStyle.Opaque = value;}
		}
		
		/// <summary>
		/// Indicates if the Opaque property should be persisted in code.
		/// Called programmatically.
		/// </summary>
		public bool ShouldSerializeOpaque()
		{
			return core.ChartStyle.ShouldSerializeOpaque();
		}
		
		/// <summary>
		/// Resets the Opaque property to its default value.
		/// Called programmatically.
		/// </summary>
		public void ResetOpaque()
		{
			core.ChartStyle.ResetOpaque();
		}

		/// <summary>
		/// Gets or sets the whether the PlotArea is enclosed in a box (solid border)
		/// </summary>
		[LocalizedDescription("Gets or sets the whether the PlotArea is enclosed in a box (solid border)")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Boxed
		{
			get 
			{
				// Any border style other than None counts as boxed, not only the Solid style this
				// setter applies.
				return core.ChartStyle.Border.BorderStyle != C1.Win.C1ChartBase.BorderStyleEnum.None;
			}
			set 
			{
				baseChartBorder border = core.ChartStyle.Border;
				bool isBound = border.BorderStyle != C1.Win.C1ChartBase.BorderStyleEnum.None;
				// Returns early when the state already matches, so an existing border keeps its
				// own thickness, style and color.
				if (value == isBound)return;
				if (value)
				{
					// Turning the box on always gives a 1-pixel solid border in the current
					// foreground color.
					border.Thickness = 1;
					border.BorderStyle = C1.Win.C1ChartBase.BorderStyleEnum.Solid;
					border.Color = core.ChartStyle.ForeColor;
				}
				else
					core.ChartStyle.Border.BorderStyle = C1.Win.C1ChartBase.BorderStyleEnum.None;
			}
		}
		/// <summary>
		/// Gets or sets the PlotArea visibility
		/// </summary>
		[LocalizedDescription("Gets or sets the PlotArea visibility")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[System.Xml.Serialization.XmlAttribute()]
		[DefaultValue(true)]
		public bool Visible
		{
			get { return core.Visible;}
			set {core.Visible = value;}
		}
		/// <summary>
		/// Gets the AlarmZonesCollection 
		/// </summary>
		[LocalizedDescription("Gets the AlarmZonesCollection")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Editor(typeof(AlarmZonesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public AlarmZonesCollection AlarmZones
		{
			get {return core.AlarmZones;}
		}
		/// <summary>
		/// Gets or sets the second backcolor.
		/// </summary>
		[LocalizedDescription("Gets or sets the second backcolor.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color BackColor2
		{
			get { return core.ChartStyle.BackColor2;}
			set {core.ChartStyle.BackColor2 = value;}
		}
		/// <summary>
		/// Determines if the <see cref="BackColor2"/> property should be serialized.
		/// </summary>
		public bool ShouldSerializeBackColor2()
		{
			// An empty color means no second color is set, so it is left out of generated code.
			return !BackColor2.IsEmpty;
		}
		
		/// <summary>
		/// Gets or sets the type of gradient background filling.
		/// </summary>
		[LocalizedDescription("Gets or sets the type of gradient background filling.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Editor(typeof(GradientStyleEditor), typeof(UITypeEditor))]
		public GradientStyleEnum GradientStyle
		{
			// The public and internal gradient enums are cast by numeric value, so both must keep
			// the same members and values.
			get { return (GradientStyleEnum)core.ChartStyle.GradientStyle;}
			set { core.ChartStyle.GradientStyle = (C1.Util.Styles.GradientStyleEnum)value;}
		}
		/// <summary>
		/// Determines if the <see cref="GradientStyle"/> property should be serialized.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeGradientStyle()
		{
			// Only a nonzero internal gradient value is written to generated code.
			return 0!=(int)core.ChartStyle.GradientStyle;
		}
		/// <summary>
		/// Resets the GradientStyle property to its default value.
		/// Called programmatically.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetGradientStyle()
		{
			core.ChartStyle.GradientStyle = C1.Util.Styles.GradientStyleEnum.None;
		}
		/// <summary>
		/// Gets the View3D object.
		/// </summary>
		[LocalizedDescription("Gets the View3D object.")]
		public View3D View3D
		{
			get { return Core.view3D;}
		}
		/// <summary>
		/// Gets or sets the type of hatch background filling.
		/// </summary>
		[LocalizedDescription("Gets or sets the type of hatch background filling.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Editor(typeof(HatchStyleEditor2), typeof(UITypeEditor))]
		public HatchStyleEnum HatchStyle
		{
			// Cast by numeric value between the public and internal hatch enums, so both must keep
			// matching values.
			get { return (HatchStyleEnum)core.ChartStyle.HatchStyle;}
			set { core.ChartStyle.HatchStyle = (C1.Util.Styles.HatchStyleEnum)value;}
		}
		/// <summary>
		/// Determines if the <see cref="HatchStyle"/> property should be serialized.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeHatchStyle()
		{
			return core.ChartStyle.HatchStyle != C1.Util.Styles.HatchStyleEnum.None;
		}
		/// <summary>
		/// Resets the HatchStyle property to its default value.
		/// Called programmatically.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetHatchStyle()
		{
			core.ChartStyle.HatchStyle = C1.Util.Styles.HatchStyleEnum.None;
		}
		/// <summary>
		/// Determines whether antialias rendering is enabled or not.
		/// </summary>
		[DefaultValue(false)]
		[LocalizedDescription("Gets or sets a value indicating whether to use anti-aliasing while rendering chart data.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool UseAntiAlias
		{
			get
			{
				return core.useSmoothing;
			}
			set
			{
				// Changes are reported only when the value actually differs, which avoids needless
				// redraws when the same value is assigned again.
				if( core.useSmoothing != value )
				{
					core.useSmoothing = value;
					core.NotifyChanges();
				}
			}
		}
		#endregion
	}
}
