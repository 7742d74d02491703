using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Interop;
using System;
using System.Collections;
using System.ComponentModel;

namespace C1.Win.FlexReport
{
	public class Section : VisualReportObject
	{
		#region ** fields

		private const SectionTypeEnum DefaultType = SectionTypeEnum.Undefined;
		private const ForcePageBreakEnum DefaultForcePageBreak = ForcePageBreakEnum.None;
		private const SplitBehavior DefaultSplitBehavior = SplitBehavior.KeepTogether;
		private const bool DefaultVisible = true;
		private const bool DefaultRepeat = false;
		private const bool DefaultPrintAtPageBottom = false;
		private const bool DefaultUseColumnLayout = true;
		/// <summary>
		/// Visible and UseColumnLayout are on by default; Repeat and PrintAtPageBottom are off.
		/// This must match the defaults passed to WriteBool below so that skipped values load back
		/// the same.
		/// </summary>
		private const int DefaultFlags = FLAG_VISIBLE | useColumnLayoutFlag;
		private const AutoSizeBehavior DefaultAutoHeight = AutoSizeBehavior.CanGrow;
		private const int FLAG_VISIBLE = 1;
		private const int FLAG_REPEAT = 2;
		private const int FLAG_PRINTATPGBTM = 4;
		/// <summary>
		/// Flag values are distinct bits inside _flags; adding a flag needs a new unused power of
		/// two.
		/// </summary>
		internal const int useColumnLayoutFlag = 8;

		private BraneLia _owner;
		private SubSectionCollection _subsections;
		private SectionFieldList _fields;
		private SectionTypeEnum _type = SectionTypeEnum.Undefined;
		private ForcePageBreakEnum _forcePageBreak;
		private int _flags = DefaultFlags;
		private string _onFormat;
		private string _onPrint;
		private AutoSizeBehavior _autoHeight = AutoSizeBehavior.CanGrow;
		private SplitBehavior _splitBehavior = SplitBehavior.KeepTogether;

		#endregion

		#region ** initialization

		/// <summary>
		/// Used internally by the deserializer: creates a section without initializing its properties.
		/// </summary>
		private Section()
		{
			// The private constructor creates only empty collections; the deserializer fills the
			// subsections and other state.
			_subsections = new SubSectionCollection(this);
			_fields = new SectionFieldList(this);
		}

		internal Section(BraneLia owner, SectionTypeEnum type, string name, bool visible)
			: this()
		{
			_owner = owner;
			_type = type;
			_name = name;
			SetFlag(FLAG_VISIBLE, visible);
			// A new section always starts with one subsection so that SubSections[0] and Height
			// work straight away.
			var sub = new SubSection() { ParentSection = this };
			_subsections.Items.Add(sub);
		}

		#endregion

		#region ** property table support

		private static readonly SectionPropsTable propsTable = new SectionPropsTable();
		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		class SectionPropsTable : VisualReportObject.VisualObjectPropertyRegistry<Section>
		{
			const string C1SubSections = "SubSections";
			const string C1Type = "Type";
			const string C1ForcePageBreak = "ForcePageBreak";
			/// <summary>
			/// The key for the legacy KeepTogether setting; nothing in this table registers it.
			/// </summary>
			const string C1KeepTogether = "gKeepTogether";
			const string C1Visible = "Visible";
			const string C1Repeat = "Repeat";
			const string C1PrintAtPageBottom = "PrintAtPageBottom";
			const string C1AutoHeight = "AutoHeight";
			const string C1OnFormat = "OnFormat";
			const string C1OnPrint = "OnPrint";
			const string C1SplitBehavior = "SplitBehavior";
			const string C1UseColumnLayout = "UseColumnLayout";

			public SectionPropsTable()
			{
				RegisterProp(
					C1SubSections,
					(w, o) => { w.WriteCollection(C1SubSections, o._subsections, false, false, false, true); },
					(r, o) => { r.ReadCollection(o._subsections, null); });

				RegisterProp(
					C1Type, 
					(w, o) => { w.WriteEnum(C1Type, o._type, SectionTypeEnum.Undefined); }, 
					(r, o) => { o._type = r.ReadEnum<SectionTypeEnum>(); });

				RegisterProp(
					C1ForcePageBreak, 
					(w, o) => { w.WriteEnum(C1ForcePageBreak, o._forcePageBreak, ForcePageBreakEnum.None); }, 
					(r, o) => { o._forcePageBreak = r.ReadEnum<ForcePageBreakEnum>(); });

				RegisterProp(
					C1SplitBehavior,
					(w, o) => { w.WriteEnum(C1SplitBehavior, o._splitBehavior, SplitBehavior.KeepTogether); },
					(r, o) => { o._splitBehavior = r.ReadEnum<SplitBehavior>(); });

				RegisterProp(
					C1Visible,
					(w, o) => { w.WriteBool(C1Visible, o.Visible, true); },
					(r, o) => { r.ReadFlag(ref o._flags, FLAG_VISIBLE); });

				RegisterProp(
					C1Repeat, 
					(w, o) => { w.WriteBool(C1Repeat, o.Repeat, false); }, 
					(r, o) => { r.ReadFlag(ref o._flags, FLAG_REPEAT); });

				RegisterProp(
					C1PrintAtPageBottom, 
					(w, o) => { w.WriteBool(C1PrintAtPageBottom, o.PrintAtPageBottom, false); }, 
					(r, o) => { r.ReadFlag(ref o._flags, FLAG_PRINTATPGBTM); });

				RegisterProp(
					C1UseColumnLayout, 
					(w, o) => { w.WriteBool(C1UseColumnLayout, o.UseColumnLayout, true); }, 
					(r, o) => { r.ReadFlag(ref o._flags, useColumnLayoutFlag); });

				RegisterProp(
					C1AutoHeight, 
					(w, o) => { w.WriteEnum(C1AutoHeight, o._autoHeight, AutoSizeBehavior.CanGrow); }, 
					(r, o) => { o._autoHeight = r.ReadEnum<AutoSizeBehavior>(); });

				RegisterProp(
					C1OnFormat, 
					(w, o) => { w.WriteIfNotNullOrEmpty(C1OnFormat, o._onFormat); }, 
					(r, o) => { o._onFormat = r.ReadString(); });

				RegisterProp(
					C1OnPrint, 
					(w, o) => { w.WriteIfNotNullOrEmpty(C1OnPrint, o._onPrint); }, 
					(r, o) => { o._onPrint = r.ReadString(); });
			}
		}

		#endregion

		#region ** legacy

		/// <summary>
		/// The legacy format has a single height, split setting and autosize setting. They are
		/// copied into the first subsection, which is also given a unique name.
		/// </summary>
		internal override void ReadLegacyXml(XmlNodeWrapperBase node)
		{
			_name = Legacy.Utils.ReadString(node, "Name", null);
			_type = Legacy.Utils.ReadEnum<SectionTypeEnum>(node, "Type", _type);
			_subsections[0].heightValue = Legacy.Utils.ReadDouble(node, "Height", 0d);
			_subsections[0].Name = _subsections.GetUniqueName();
			// A missing KeepTogether attribute counts as true; false maps to SplitIfNeeded.
			if (Legacy.Utils.ReadBool(node, "KeepTogether", true))
				_splitBehavior = SplitBehavior.KeepTogether;
			else
				_splitBehavior = SplitBehavior.SplitIfNeeded;
			_subsections[0].splitMode = _splitBehavior;
			Legacy.Utils.ReadFlag(ref _flags, FLAG_PRINTATPGBTM, node, "PrintAtPageBottom", false);
			Legacy.Utils.ReadFlag(ref _flags, FLAG_VISIBLE, node, "Visible", true);
			_forcePageBreak = Legacy.Utils.ReadEnum<ForcePageBreakEnum>(node, "ForcePageBreak", ForcePageBreakEnum.None);
			_autoHeight = Legacy.Utils.ReadAutoHeight(node, AutoSizeBehavior.CanGrow);
			_subsections[0].autoHeightMode = _autoHeight;
			((C1SolidBrush)Background).SetColor(Legacy.Utils.ReadColor(node, "BackColor", C1Colors.Transparent));
			Legacy.Utils.ReadFlag(ref _flags, FLAG_REPEAT, node, "Repeat", false);
			_tag = Legacy.Utils.ReadTag(node, "Tag", null);
			_onFormat = Legacy.Utils.ReadString(node, "OnFormat", null);
			_onPrint = Legacy.Utils.ReadString(node, "OnPrint", null);
		}

		#endregion

		#region ** internal

		private bool GetFlag(int flag)
		{
			return C1.Win.Document.Utils.GetFlag(_flags, flag);
		}

		internal void SetFlag(int flag, bool value)
		{
			C1.Win.Document.Utils.SetFlag(ref _flags, flag, value);
		}

		protected internal override ReportObject CreateSame()
		{
			return new Section();
		}

		internal override void CreateStyleObserver()
		{
			base.CreateStyleObserver();

			foreach (SubSection ss in _subsections)
			{
				ss.CreateStyleObserver();
			}
		}

		internal override void ReleaseStyleObserver()
		{
			base.ReleaseStyleObserver();

			foreach (SubSection ss in _subsections)
			{
				ss.ReleaseStyleObserver();
			}
		}

		internal void ClearRenderFields()
		{
			// Every report field whose Section matches this section's type is reset, even when it
			// is not in this section's own field list.
			foreach (FieldBase f in ParentReport.FieldList)
			{
				if (f.Section == Type)
				{
					f.ResetValue();
				}
			}
		}

		internal void ClearFormat()
		{
			OutlineLabel.MarkStale();
			Bookmark.MarkStale();
			foreach (SubSection ss in _subsections)
			{
				ss.ResetFields();
			}
		}

		/// <summary>
		/// Fills sections's means to display all its content.
		/// </summary>
		internal void CalcSize(bool stretchFields, bool includeVarHeightBrokenFieldsHeights = true)
		{
			// Outline and bookmark format state from the previous pass is cleared first so this
			// pass starts from scratch.
			ClearFormat();
			// The format script runs before field values are evaluated, so a script that changes
			// fields or visibility is reflected in the computed height. CalculateSize passes false
			// and skips the script.
			if (includeVarHeightBrokenFieldsHeights)
				_owner.RunFormatSectionScript(this);

			foreach (FieldBase f in ParentReport.FieldList)
			{
				if (f.Section == Type)
				{
					if (f is Field fld)
					{
						fld.EvaluateValue(stretchFields);
					}
				}
			}

			// Resetting to 0 here marks the section as calculated, so Calculated becomes true even
			// when no subsection is visible.
			_calculatedHeight = 0;
			foreach (SubSection ss in _subsections)
				if (ss.Visible)
				{
					ss.LayoutFields();
					_calculatedHeight = _calculatedHeight + ss.RenderHeight;
				}
			// Only half of each horizontal border is added, since the border line is centred on
			// the section edge. With top and bottom borders 2 wide, 1 + 1 = 2 is added to the sum
			// of the visible subsection heights.
			_calculatedHeight += Border.Top.ActualWidth / 2 + Border.Bottom.ActualWidth / 2;
		}

		/// <summary>
		/// Renders the section.
		/// </summary>
		/// <returns>The section's layout band.</returns>
		internal SectionBand RenderSection()
		{
			var res = new SectionBand(this);

			res.SectionKind = Type;
			res.SplitMode = SplitBehavior;
			res.Repeat = Repeat;
			res.PrintAtPageBottom = PrintAtPageBottom;
			// Report and page headers and footers always span the full width, ignoring
			// UseColumnLayout and the report's column layout.
			if (Type == SectionTypeEnum.Footer || Type == SectionTypeEnum.Header ||
				Type == SectionTypeEnum.PageFooter || Type == SectionTypeEnum.PageHeader)
			{ // always use full with for these sections
				res.Style = ColumnLayoutMode.Full;
			}
			else if (UseColumnLayout)
				res.Style = ParentReport.Layout.ColumnLayout == ColumnLayoutEnum.AcrossVertical
					? ColumnLayoutMode.AcrossVertical
					: ColumnLayoutMode.AcrossHorizontal;
			else
				res.Style = ColumnLayoutMode.Full;

			// Content is RenderArea: init with formatted content
			res.Area = new RenderArea();
			// The area is tagged with the section type as an int so later stages can tell which
			// kind of section produced it.
			res.Area.Tag = (int)Type;
			res.AreaFragment = new RenderAreaFragment(res.Area);
			res.Area.BordersSplitVertMode = BordersSplitVertMode;
			res.Area.BordersSplitHorzMode = BordersSplitHorzMode;

			res.SetBorderThickness(Border);

			// A repeated section drops a forced break Before, since the band is printed again on
			// each page and a leading break would add a page each time; After and other values
			// pass through unchanged, as they do when Repeat is off.
			res.PageBreak = Repeat ? _forcePageBreak == ForcePageBreakEnum.Before ? ForcePageBreakEnum.None : _forcePageBreak : _forcePageBreak;
			double height = 0;
			double maxWidth = 0;
			foreach (SubSection ss in _subsections)
				if (ss.Visible)
				{
					SubSectionLayout rs = ss.CreateRenderSubSection(res);
					res.Rows.Add(rs);
					// move subsection...
					Rect ra = rs.Bounds;
					// Subsections are stacked top to bottom in collection order; each is placed at
					// the running height of the visible ones above it, whatever its own top was.
					rs.Bounds = new Rect(0, height, ra.Width, ra.Height);
					height += ra.Height;
					maxWidth = Math.Max(maxWidth, ra.Width);
				}

			// All rows take the widest subsection's width, so the band forms one rectangle and the
			// borders line up.
			foreach (SubSectionLayout rs in res.Rows)
			{
				// set subsection's width to same
				rs.Width = maxWidth;
			}

			// The band height includes the band's top and bottom spacing on top of the stacked row
			// heights.
			res.Bounds = new Rect(0, 0, maxWidth, height + res.TopSpacing + res.BottomSpacing);

			// section's bookmark
			res.Page = NestedElement.Create(OutlineLabel, Name, OutlineParent);
			res.Area.Bookmark = Bookmark.Value;
			return res;
		}

		internal void RenderSectionSetBorder(SectionBand renderSection)
		{
			// The render style is built once from this section's border and background and reused
			// on later calls while the observer still holds it.
			if (styleObserver.Style == null)
			{
				var rTyle = new RenderSectionStyle();
				rTyle.Borders = Border;
				rTyle.Brush = Background;
				styleObserver.SetRelevantStyle(rTyle);
			}
			renderSection.Area.Style.Parents = styleObserver.Style;

			foreach (SubSectionLayout rb in renderSection.Rows)
			{
				rb.Source.ApplyRenderStyle(rb);
			}

			// Clearing OwnerSection ends the band's link to this section once its style and cell
			// borders are set.
			renderSection.OwnerSection = null;
		}
		#endregion

		#region ** object model

		/// <summary>
		/// Calculates the size of the section.
		/// </summary>
		public void CalculateSize()
		{
			CalcSize(false, false);
		}

		/// <summary>
		/// Gets a reference to the <see cref="BraneLia"/> object that owns this section.
		/// </summary>
		public override BraneLia ParentReport
		{
			get { return _owner; }
			[EditorBrowsable(EditorBrowsableState.Never)]
			set { _owner = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating the name of the section.
		/// </summary>
		public override string Name
		{
			get { return base.Name; }
			set { base.Name = value; }
		}

		/// <summary>
		/// Gets the type of this section.
		/// </summary>
		[Browsable(false)]
		public SectionTypeEnum Type
		{
			get { return _type; }
			internal set { _type = value; }
		}

		/// <summary>
		/// Gets reference to a collection of field objects associated with this section.
		/// </summary>
		[Browsable(false)]
		public FieldCollection Fields
		{
			get { return _fields; }
		}

		/// <summary>
		/// Gets reference to a collection of subsection objects associated with this section.
		/// </summary>
		[Browsable(false)]
		public SubSectionCollection SubSections
		{
			get { return _subsections; }
		}

		/// <summary>
		/// Indicates whether the section will be rendered in the report.
		/// </summary>
		[DefaultValue(true)]
		[C1Category("Behavior")]
		[C1Description("Section.Visible", "Specifies whether the section will be rendered in the report.")]
		public bool Visible
		{
			get { return GetFlag(FLAG_VISIBLE); }
			set
			{
				if (Visible != value)
				{
					SetFlag(FLAG_VISIBLE, value);
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets the sum of heights of the section's sub sections.
		/// </summary>
		[Browsable(false)]
		public double Height
		{
			get
			{
				// Assumes at least one subsection exists; the public constructor always adds one.
				// Index 0 throws if the collection is empty.
				double res = SubSections[0].Height;
				for (int i = 1; i < _subsections.Count; i++)
					res += SubSections[i].Height;
				return res;
			}
			set
			{
				// Height can only be set when there is exactly one subsection, because a total
				// over several cannot be split between them.
				if (SubSections.Count > 1)
					throw new Exception(Strings.SectionHeightCanNotBeSet);
				SubSections[0].Height = value;
			}
		}

		/// <summary>
		/// Defines the behavior of the section's height while the report is rendering.
		/// </summary>
		[DefaultValue(AutoSizeBehavior.CanGrow)]
		[C1Category("Layout")]
		[C1Description("Section.AutoHeight", "Determines how the height of the section changes depending on its content.")]
		public AutoSizeBehavior AutoHeight
		{
			get { return _autoHeight; }
			set
			{
				if (_autoHeight != value)
				{
					_autoHeight = value;
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Defines whether height of the section can grow while the report is rendering.
		/// </summary>
		[Obsolete("Use AutoHeight instead.")]
		[Browsable(false)]
		public bool CanGrow
		{
			// CanGrow and CanShrink are separate bits of AutoHeight, so setting one leaves the
			// other unchanged.
			get { return (AutoHeight & AutoSizeBehavior.CanGrow) != 0; }
			set
			{
				if (value)
					AutoHeight |= AutoSizeBehavior.CanGrow;
				else
					AutoHeight &= ~AutoSizeBehavior.CanGrow;
			}
		}

		/// <summary>
		/// Defines whether height of the section can shrink while the report is rendering.
		/// </summary>
		[Obsolete("Use AutoHeight instead.")]
		[Browsable(false)]
		public bool CanShrink
		{
			get { return (AutoHeight & AutoSizeBehavior.CanShrink) != 0; }
			set
			{
				if (value)
					AutoHeight |= AutoSizeBehavior.CanShrink;
				else
					AutoHeight &= ~AutoSizeBehavior.CanShrink;
			}
		}

		/// <summary>
		/// Determines whether the content of the section cannot split over a page/column.
		/// </summary>
		[Browsable(false)]
		[Obsolete("Use SplitBehavior instead.")]
		public bool KeepTogether
		{
			get { return _splitBehavior == SplitBehavior.KeepTogether; }
			set
			{
				// KeepTogether is true only for SplitBehavior.KeepTogether; any other value reads
				// as false.
				SplitBehavior = value ? SplitBehavior.KeepTogether : SplitBehavior.SplitIfNeeded;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating the section's behavior when it is too high to fit in the vertical space
		/// available on the current page.
		/// </summary>
		[DefaultValue(SplitBehavior.KeepTogether)]
		[C1Category("Behavior")]
		[C1Description("Section.SplitBehavior", "Determines how the section behaves when it is too high to fit in the vertical space available on the current page.")]
		public SplitBehavior SplitBehavior
		{
			get { return _splitBehavior; }
			set
			{
				if (_splitBehavior != value)
				{
					_splitBehavior = value;
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether page breaks should be inserted before and/or after the section.
		/// </summary>
		[DefaultValue(ForcePageBreakEnum.None)]
		[C1Category("Behavior")]
		[C1Description("Section.ForcePageBreak", "Determines whether page breaks should be inserted before and/or after the section.")]
		public ForcePageBreakEnum ForcePageBreak
		{
			get { return _forcePageBreak; }
			set
			{
				if (_forcePageBreak != value)
				{
					_forcePageBreak = value;
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the section is repeated at the top or bottom of each page (for GroupHeader, GroupFooter and ReportFooter sections only).
		/// </summary>
		[DefaultValue(false)]
		[C1Category("Layout")]
		[C1Description("Section.Repeat", "Determines whether the section is repeated at the top or bottom of each page (for GroupHeader, GroupFooter and ReportFooter sections only).")]
		public bool Repeat
		{
			get { return GetFlag(FLAG_REPEAT); }
			set
			{
				if (Repeat != value)
				{
					SetFlag(FLAG_REPEAT, value);
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the section prints at the bottom of each page immediately above
		/// the page footer (for master report only).
		/// </summary>
		[DefaultValue(false)]
		[C1Category("Layout")]
		[C1Description("Section.PrintAtPageBottom", "Determines whether the section prints at the bottom of each page immediately above the page footer (for master report only).")]
		public bool PrintAtPageBottom
		{
			get { return GetFlag(FLAG_PRINTATPGBTM); }
			set
			{
				if (PrintAtPageBottom != value)
				{
					SetFlag(FLAG_PRINTATPGBTM, value);
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the section uses column layout defined by Layout.Columns
		/// and Layout.ColumnLayout properties (for group and detail sections of master report only).
		/// </summary>
		[DefaultValue(true)]
		[C1Category("Layout")]
		[C1Description("Section.UseColumnLayout", "Determines whether the section uses column layout defined by Layout.Columns and Layout.ColumnLayout properties (for group and detail sections of master report only).")]
		public bool UseColumnLayout
		{
			get { return GetFlag(useColumnLayoutFlag); }
			set
			{
				if (UseColumnLayout != value)
				{
					SetFlag(useColumnLayoutFlag, value);
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// The script executed before the section is formatted.
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Script")]
		[C1Description("Section.OnFormat", "The VBScript code executed before the section is formatted.")]
		public string OnFormat
		{
			get { return _onFormat; }
			set
			{
				if (_onFormat != value)
				{
					_onFormat = value;
					OnPropertyChanged();
				}
			}
		}

		/// <summary>
		/// The script executed before the section is printed (after it is formatted).
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Script")]
		[C1Description("Section.OnPrint", "The VBScript code executed before the section is printed (after it is formatted).")]
		public string OnPrint
		{
			get { return _onPrint; }
			set
			{
				if (_onPrint != value)
				{
					_onPrint = value;
					OnPropertyChanged();
				}
			}
		}

		private double? _calculatedHeight;

		/// <summary>
		/// Gets a boolean value indicating whether the section height has been calculated.
		/// </summary>
		[Browsable(false)]
		public bool Calculated => _calculatedHeight != null;

		/// <summary>
		/// Gets the calculated by the report rendering engine sections height.
		/// </summary>
		[Browsable(false)]
		public double RenderHeight
		{
			get
			{
				var doc = ParentReport?.RootReport;
				// Outside rendering or thumbnail generation, or with no root report, the height is
				// reported as -1 rather than a stale value.
				if (doc == null || doc.BusyState != C1DocumentSourceBusyState.Rendering && doc.BusyState != C1DocumentSourceBusyState.GeneratingThumbnails)
				{
					return -1;
				}

                // Also -1 while inside rendering but before CalcSize has run for this section.
                if (_calculatedHeight == null)
                {
					return -1;
                }

                return (double)_calculatedHeight;
			}
		}

		/// <summary>
		/// Creates new section using properties of another section. 
		/// </summary>
		/// <param name="source">Section object</param>
		/// <param name="assignName">Specifies whether to assign a name to the cloned object.</param>
		public override void AssignFrom(ReportObject source, bool assignName)
		{
			base.AssignFrom(source, assignName);

			var s = source as Section;
			if (s != null)
			{
				_forcePageBreak = s._forcePageBreak;
				// Copying _flags copies Visible, Repeat, PrintAtPageBottom and UseColumnLayout
				// together without raising change notifications.
				_flags = s._flags;
				_onFormat = s._onFormat;
				_onPrint = s._onPrint;
				_splitBehavior = s._splitBehavior;
				_autoHeight = s._autoHeight;

				// Subsections are copied through their collection so their own layout is assigned
				// along with this section.
				_subsections.CopyItemsFrom(s._subsections);
			}
		}

		#endregion
	}
}
