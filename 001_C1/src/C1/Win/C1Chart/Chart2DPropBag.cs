/*
 * Carries a 2D chart's saved settings between a C1Chart and the serializer. A bag built with an
 * owner reads the live chart in every getter, so writing the bag captures the chart's current
 * state. A bag built without one returns its own fields, which the setters fill while a saved
 * chart is read back. initChart then copies such an ownerless bag into the owning chart between
 * BeginInit and EndInit, LoadImages attaches images the chart holds by name, and endLoad sets the
 * chart's m_suspend to 0. Setters write only the bag's fields, never the chart.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;

namespace C1.Win.C1Chart
{
    [Browsable(false)]
	internal class Chart2DPropBag : SerializableChart
	{
		#region Members

		/// <summary>
		/// Null for bags made by the parameterless constructor; every getter tests it to choose
		/// between the live chart and the stored field.
		/// </summary>
		private C1Chart m_owner = null;

		private bool m_useAntiAliasedText = false;
		private bool m_useAntiAliasedGraphics = false;
		private bool m_useGrayscale = false;
		private bool m_groupReversedDraw = false;
		private string m_visualEffectsData = string.Empty;
		private ColorGeneration m_colorGeneration = ColorGeneration.Custom;

		private string m_version = string.Empty;
		private Title m_header;
		private Title m_footer;
		private Legend m_legend;
		private ChartAreaBase m_chartArea;
		private AlarmZonesCollection m_alarmZones;
		private AxisList m_axes;
		private ChartGroupList m_groups;
		private LabelsCollection m_labels;
		private NamedStyleCollection m_namedStyles;
		private AutoLabelArrangement m_arrangement;
		#endregion

		#region Constructor

		/// <summary>
		/// Only the style collection is created here, and the other object fields stay null. Such a
		/// bag serves for reading a chart, not as the source passed to initChart.
		/// </summary>
		public Chart2DPropBag(C1Chart owner)
		{
			m_owner = owner;
			m_namedStyles = new NamedStyleCollection(owner);
		}

		/// <summary>
		/// Creates an empty holder for each part so the serializer has objects to fill; initChart
		/// later reads these fields directly from its source bag.
		/// </summary>
		public Chart2DPropBag()
		{
			m_header = new Title();
			m_footer = new Title();
			m_legend = new Legend();
			m_chartArea = new ChartAreaBase();
			m_alarmZones = new AlarmZonesCollection();
			m_axes = new AxisList();
			m_groups = new ChartGroupList();
			m_labels = new LabelsCollection();
			m_namedStyles = new NamedStyleCollection();
			m_arrangement = new AutoLabelArrangement();
		}

		/// <summary>
		/// Makes the serializer include non-public members and hands it the library's namespace as
		/// its excluded prefix.
		/// </summary>
		public override void adjustSerializer(ObjectXmlSerializer sz)
		{
			sz.IncludeNonPublic = true;
			sz.ExcludedPrefixes = "C1.Win.C1Chart";
		}

		#endregion

        #region Properties

        [XmlAttribute()]
        [DefaultValue(@"")]
        public string Version
		{
			// An owned bag reports the chart's version; the setter only stores the field.
			get { return (m_owner != null) ? m_owner.Version : m_version; }
			set { m_version = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(NamedStyle))]
		public NamedStyleCollection StyleCollection
		{
			// Reload rebuilds the list on every read, so the result mirrors the active style sheet
			// at that moment.
			get 
			{
				m_namedStyles.Reload();
				return m_namedStyles; 
			}
		}

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(ChartGroup))]
		public ChartGroupList ChartGroupsCollection
		{
			get 
			{
				// With an owner this returns the result of LoadChartGroups on the live groups
				// collection rather than the stored field.
				return (m_owner != null) ? m_owner.ChartGroups.ChartGroupsCollection.LoadChartGroups() :
					m_groups; 
			}
            set
            {
                m_groups = value;
            }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Title Header
		{
			get { return (m_owner != null) ? m_owner.Header : m_header; }
			set { m_header = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Title Footer
		{
			get { return (m_owner != null) ? m_owner.Footer : m_footer; }
			set { m_footer = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Legend Legend
		{
			get { return (m_owner != null) ? m_owner.Legend : m_legend; }
			set { m_legend = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public ChartAreaBase ChartArea
		{
			// The owned getter returns the chart core's AreaBase object itself; initChart assigns
			// the source's object back the same way instead of copying it.
			get { return (m_owner != null) ? m_owner.ChartArea.core.AreaBase : m_chartArea; }
			set { m_chartArea = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(Axis))]
		public AxisList Axes
		{
			get 
			{
				return (m_owner != null) ? m_owner.ChartArea.Axes.ToAxisList() :
					m_axes; 
			}
			set
			{
				Axis x = m_axes[0];
				Axis y = m_axes[1];
				Axis y2 = m_axes[2];
				m_axes = value;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(AlarmZone))]
		public AlarmZonesCollection AlarmZones
		{
			get 
			{
				return (m_owner != null) ? m_owner.ChartArea.core.PlotArea.AlarmZones : 
					m_alarmZones; 
			}
			set
			{
				m_alarmZones = value;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(Label))]
		public LabelsCollection LabelsCollection
		{
			get 
			{
				return (m_owner != null) ? m_owner.ChartLabels.LabelsCollection :
					m_labels; 
			}
			set
			{
				m_labels = value;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)] //AutoLabelArrangement
		public AutoLabelArrangement AutoLabelArrangement
		{
			get 
			{
				return (m_owner != null) ? m_owner.ChartLabels.AutoArrangement : 
					m_arrangement; 
			}
			set
			{
				m_arrangement = value;
			}
		}

		/// <summary>
		/// By the ShouldSerialize naming convention, the arrangement is written only when it exists
		/// and its Arrangement is anything other than None.
		/// </summary>
		public bool ShouldSerializeAutoLabelArrangement()
		{
			AutoLabelArrangement pal = AutoLabelArrangement;
			if (pal != null && pal.Arrangement != C1.Win.C1ChartBase.LabelArrangement.None)
				return true;
			return false;
		}

		[XmlAttribute()]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool UseAntiAliasedGraphics
		{
			get { return (m_owner != null) ? m_owner.UseAntiAliasedGraphics : m_useAntiAliasedGraphics; }
			set { m_useAntiAliasedGraphics = value; }
		}

		[XmlAttribute()]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool UseAntiAliasedText
		{
			get { return (m_owner != null) ? m_owner.UseAntiAliasedText : m_useAntiAliasedText; }
			set { m_useAntiAliasedText = value; }
		}

		[XmlAttribute()]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool UseGrayscale
		{
			get { return (m_owner != null) ? m_owner.UseGrayscale : m_useGrayscale; }
			set { m_useGrayscale = value; }
		}

		[XmlAttribute()]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool GroupReversedDraw
		{
			get { return (m_owner != null) ? m_owner.ChartGroups.ReversedDraw : m_groupReversedDraw; }
			set { m_groupReversedDraw = value; }
		}

		[XmlAttribute()]
		[DefaultValue(ColorGeneration.Custom)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public ColorGeneration ColorGeneration
		{
			get { return (m_owner != null) ? m_owner.ColorGeneration : m_colorGeneration; }
			set { m_colorGeneration = value; }
		}

		[DefaultValue(@"")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public string VisualEffectsData
		{
			get { return (m_owner != null) ? m_owner.VisualEffectsData : m_visualEffectsData; }
			set { m_visualEffectsData = value; }
		}
        #endregion

		protected override void initChart(SerializableChart b)
		{
			// A source of any other type leaves the chart untouched. This bag must have an owner,
			// since every later step writes to m_owner.
			Chart2DPropBag src = null;
			if (b is Chart2DPropBag)
				src = (Chart2DPropBag)b;
			else
				return;

			// The only early return comes before this call, so unless a step throws, BeginInit is
			// matched by the EndInit at the end.
			m_owner.BeginInit();

			// common
            m_owner.UseAntiAliasedText = src.m_useAntiAliasedText;
            m_owner.UseAntiAliasedGraphics = src.m_useAntiAliasedGraphics;
            m_owner.UseGrayscale = src.m_useGrayscale;
			m_owner.VisualEffectsData = src.VisualEffectsData;

			// chart groups
            m_owner.ChartGroups.ReversedDraw = src.GroupReversedDraw;
			m_owner.ColorGeneration = src.ColorGeneration;

			// Header
			m_owner.Header.ThisTitleStyle.CopyFrom(src.m_header.ThisTitleStyle);

			// Footer
			m_owner.Footer.ThisTitleStyle.CopyFrom(src.m_footer.ThisTitleStyle);

			// Legend
			m_owner.Legend.ThisPlaneStyle.CopyFrom(src.m_legend.ThisPlaneStyle);

			// ChartArea
			m_owner.ChartArea.core.AreaBase = src.ChartArea;

			// AlarmZones
			m_owner.ChartArea.core.PlotArea.AlarmZones.CopyFrom(src.m_alarmZones);
			
			// Saved axes are matched by position: the first goes to X, the second to Y and the
			// third to Y2. A missing entry leaves that axis as it was, and entries beyond three
			// are ignored.
			if (src.m_axes.Count >= 1)
				m_owner.ChartArea.core.AxisX.CopyFrom(src.m_axes[0].m_axis);
			if (src.m_axes.Count >= 2)
				m_owner.ChartArea.core.AxisY.CopyFrom(src.m_axes[1].m_axis);
			if (src.m_axes.Count >= 3)
				m_owner.ChartArea.core.AxisY2.CopyFrom(src.m_axes[2].m_axis);

			// Styles are applied only when some were loaded. ApplyStyles fills the source
			// collection's own sheet, and that sheet then replaces the chart's ChartStyles.
			if (src.m_namedStyles.Count > 0)
				m_owner.ChartStyles = src.m_namedStyles.ApplyStyles();

			// These axis borders are set to None after the style sheet has been replaced, whatever
			// the loaded styles held for them.
			m_owner.ChartArea.core.AxisX.m_ChartStyle.Border.BorderStyle = C1.Win.C1ChartBase.BorderStyleEnum.None;
			m_owner.ChartArea.core.AxisY.m_ChartStyle.Border.BorderStyle = C1.Win.C1ChartBase.BorderStyleEnum.None;
			m_owner.ChartArea.core.AxisY2.m_ChartStyle.Border.BorderStyle = C1.Win.C1ChartBase.BorderStyleEnum.None;

			// Only the first two saved groups are used, as Group0 and Group1.
			if (src.m_groups.Count >= 1)
				m_owner.ChartGroups.Group0.CopyFrom(src.m_groups[0]);
			if (src.m_groups.Count >= 2)
				m_owner.ChartGroups.Group1.CopyFrom(src.m_groups[1]);

			m_owner.ChartLabels.LabelsCollection.CopyFrom(src.m_labels);

			m_owner.ChartLabels.AutoArrangement.CopyFrom(src.m_arrangement);

			// Runs after the labels are copied, because label images are attached by index into
			// ChartLabels.
			LoadImages();

			// update common properties for consistency
			if (m_owner.BackColor != m_owner.Style.BackColor)
				m_owner.BackColor = m_owner.Style.BackColor;
			// Like BackColor just above, ForeColor and Font are set from the chart's Style only
			// where they differ, keeping the control's own values in line with the loaded styles.
			if (m_owner.ForeColor != m_owner.Style.ForeColor)
				m_owner.ForeColor = m_owner.Style.ForeColor;
			if (m_owner.Font != m_owner.Style.Font)
				m_owner.Font = m_owner.Style.Font;

			m_owner.EndInit();
		}

		/// <summary>
		/// Pairs m_images with m_imageNames by position. A name of "Header" or "Footer" goes to
		/// that title, and a name beginning with "Label" is read as a label index: for example,
		/// "Label3" gives 3 and sets ChartLabels[3].Image. Nothing is assigned unless both arrays
		/// exist and have equal length.
		/// </summary>
		private void LoadImages()
		{
			Image[] images = m_owner.m_images;
			string[] ids = m_owner.m_imageNames;
			if (images != null && ids != null && images.Length == ids.Length)
			{
				for (int i = 0; i < images.Length; ++i)
				{
					switch (ids[i])
					{
						case "Header":
							m_owner.Header.Image = images[i];
							break;
						case "Footer":
							m_owner.Footer.Image = images[i];
							break;
						default:
							if (ids[i].StartsWith("Label"))
							{
								// If parsing the suffix or setting that label's image throws, the
								// image is skipped and the loop goes on.
								try
								{
									int index = int.Parse(ids[i].Remove(0, 5));
									m_owner.ChartLabels[index].Image = images[i];
								}
								catch
								{
								}
							}
							break;
					}
				}
			}
			// Both arrays are cleared on every call, even when they could not be paired, so stored
			// images are applied at most once.
			m_owner.m_images = null;
			m_owner.m_imageNames = null;
		}

		protected override void endLoad()
		{
			// Only an owned bag has a chart to update; an ownerless bag does nothing here.
			if (m_owner != null)
				m_owner.m_suspend = 0;
		}
	}
}
