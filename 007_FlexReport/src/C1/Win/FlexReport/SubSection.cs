/*
 * Holds one sub-section's design settings, serializes them through a shared property table, and at
 * render time lays out and emits its fields. Fields are not stored here but picked from the
 * report-wide field list by matching section type and sub-section Index; CreateStyleObserver
 * caches them in zOrderedFields and ReleaseStyleObserver drops that cache. LayoutFields must run
 * between those two calls: it shifts fields around grown or shrunk neighbours and then computes
 * res_height. CreateRenderSubSection reads that height through RenderHeight to build a
 * SubSectionLayout, and ApplyRenderStyle then attaches styles and initializes each field item.
 */
using System;
using System.Collections.Generic;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Rendering;
using C1.Win.Interop;
using System.ComponentModel;
using C1.Win.FlexReport.Design;

using C1.Win.Document;
using System.Windows.Forms;


namespace C1.Win.FlexReport
{
    ///<summary>
    /// Represents a single sub-section within a report section.
    ///</summary>
    public class SubSection : VisualReportObject
    {
        #region Static Settings

        /// <summary>
        /// One table shared by every SubSection; GetPropsTable returns it so serialization reads
        /// and writes the six registered properties by name.
        /// </summary>
        private static readonly SubSectionPropsTable props = new SubSectionPropsTable();

        /// <summary>
        /// Each registration pairs a property name with a writer, which is passed the current value
        /// and its default, and with a reader. Readers assign backing fields or flag bits directly,
        /// so loading never goes through the public setters and raises no OnPropertyChanged.
        /// </summary>
        private class SubSectionPropsTable : VisualReportObject.VisualObjectPropertyRegistry<SubSection>
        {
            #region Prop Names

            const string split_behavior_name = "SplitBehavior";
            const string visible_name = "Visible";
            const string print_at_page_bottom_name = "PrintAtPageBottom";
            const string height_name = "Height";
            const string autoheight_name = "AutoHeight";
            const string force_page_break_name = "ForcePageBreak";

            #endregion


            #region Constructor

            public SubSectionPropsTable()
            {
                RegisterProp(
                    split_behavior_name,
                    delegate(C1WriterBase w, SubSection o)
                    {
                        w.WriteEnum(split_behavior_name, o.SplitBehavior, DefSplitBehavior);
                    },
                    delegate(C1ReaderBase r, SubSection o)
                    {
                        o.splitMode = r.ReadEnum<SplitBehavior>();
                    });

                RegisterProp(
                    visible_name,
                    delegate(C1WriterBase w, SubSection o)
                    {
                        w.WriteBool(visible_name, o.Visible, DefVisible);
                    },
                    delegate(C1ReaderBase r, SubSection o)
                    {
                        r.ReadFlag(ref o.flags, MASK_VISIBLE);
                    });

  
                RegisterProp(
                    print_at_page_bottom_name,
                    delegate(C1WriterBase w, SubSection o)
                    {
                        w.WriteBool(print_at_page_bottom_name, o.PrintAtPageBottom, DefPrintAtPageBottom);
                    },
                    delegate(C1ReaderBase r, SubSection o)
                    {
                        r.ReadFlag(ref o.flags, MASK_PRINT_AT_PAGE_BOTTOM);
                    });

                RegisterProp(
                   height_name,
                   delegate(C1WriterBase w, SubSection o)
                   {
                       // Writes heightValue, the design height, not the computed render height
                       // held in res_height.
                       w.WriteDouble(height_name, o.heightValue, DefHeight);
                   },
                   delegate(C1ReaderBase r, SubSection o)
                   {
                       o.heightValue = r.ReadDouble();
                   });

                RegisterProp(
                    autoheight_name,
                    delegate(C1WriterBase w, SubSection o)
                    {
                        w.WriteEnum(autoheight_name, o.autoHeightMode, DefAutoHeight);
                    },
                    delegate(C1ReaderBase r, SubSection o)
                    {
                        o.autoHeightMode = r.ReadEnum<AutoSizeBehavior>();
                    });

                RegisterProp(
                    force_page_break_name,
                    delegate(C1WriterBase w, SubSection o)
                    {
                        w.WriteEnum(force_page_break_name, o.forcepagebreak, DefForcePageBreak);
                    },
                    delegate(C1ReaderBase r, SubSection o)
                    {
                        o.forcepagebreak = r.ReadEnum<ForcePageBreakEnum>();
                    });
            }
            #endregion

        }
        #endregion

        #region Constants

        /// <summary>
        /// Default value of the <see cref="AutoHeight"/> property.
        /// </summary>
        private const AutoSizeBehavior DefAutoHeight = AutoSizeBehavior.CanGrow;

        /// <summary>
        /// Default value of the <see cref="SplitBehavior"/> property.
        /// </summary>
        private const SplitBehavior DefSplitBehavior = SplitBehavior.KeepTogether;

        /// <summary>
        /// Default value of the <see cref="Height"/> property.
        /// </summary>
        private const double DefHeight = 0d;

        /// <summary>
        /// Default value of the <see cref="Visible"/> property.
        /// </summary>
        private const bool DefVisible = true;

        /// <summary>
        /// Default value of the <see cref="PrintAtPageBottom"/> property.
        /// </summary>
        private const bool DefPrintAtPageBottom = false;

        /// <summary>
        /// Default value of the <see cref="ForcePageBreak"/> property.
        /// </summary>
        private const ForcePageBreakEnum DefForcePageBreak = ForcePageBreakEnum.None;

        const int DefFlags = 1;
        /// <summary>
        /// Bit masks within flags: bit 1 holds Visible and bit 2 holds PrintAtPageBottom.
        /// </summary>
        const int MASK_VISIBLE = 1;
        const int MASK_PRINT_AT_PAGE_BOTTOM = 2;
        #endregion

        #region Fields

        private Section owner;

        private SubSectionFieldCollection fields;

        /// <summary>
        /// Starts at 1, so Visible begins true and PrintAtPageBottom false, matching DefVisible and
        /// DefPrintAtPageBottom.
        /// </summary>
        private int flags = 1;

        /// <summary>
        /// Design height; LayoutFields measures design margins against it and never changes it.
        /// </summary>
        internal double heightValue = DefHeight;

        internal AutoSizeBehavior autoHeightMode = DefAutoHeight;

        internal SplitBehavior splitMode = DefSplitBehavior;
        private ForcePageBreakEnum forcepagebreak;

        /// <summary>
        /// Cache of this sub-section's fields, filled by CreateStyleObserver and set to null by
        /// ReleaseStyleObserver. Its order is whatever the last sort left: LayoutFields sorts it by
        /// Left and then by Top, CreateRenderSubSection by ZOrder.
        /// </summary>
        private List<FieldBase> zOrderedFields;

        /// <summary>
        /// Render height from the last LayoutFields call; null until then, which makes RenderHeight
        /// throw and Calculated return false.
        /// </summary>
        private double? res_height;
        #endregion

        #region Object Model

        internal SubSection()
        {
            // The field collection keeps a back reference to this sub-section and derives its
            // members from ParentSection and Index, so it works only once the sub-section sits in
            // a section.
            fields = new SubSectionFieldCollection(this);
        }

        internal override IC1PropsTable GetPropsTable()
        {
            return props;
        }

        private bool GetFlag(int mask)
        {
            return C1.Win.Document.Utils.GetFlag(flags, mask);
        }

        private void SetFlag(int mask, bool value)
        {
            C1.Win.Document.Utils.SetFlag(ref flags, mask, value);
        }

        #endregion

        protected internal override ReportObject CreateSame()
        {
            return new SubSection();
        }

        internal override void CreateStyleObserver()
        {
            base.CreateStyleObserver();

            // Membership is recomputed from the report's FieldList each time: a field belongs here
            // when its Section equals the owning section's Type and its SubSectionIndex equals
            // this sub-section's position, so owner must be set.
            zOrderedFields = new List<FieldBase>();
            int subSectionIndex = Index;
            foreach (FieldBase fld in ParentReport.FieldList)
			{
                if (fld.Section == owner.Type
                    && fld.SubSectionIndex == subSectionIndex)
                {
                    zOrderedFields.Add(fld);
                    // Each matched field gets its own style observer together with the
                    // sub-section.
                    fld.CreateStyleObserver();
                }
			}
        }

        internal override void ReleaseStyleObserver()
        {
            base.ReleaseStyleObserver();

            // The cache is dropped before the rescan, so releasing walks FieldList again rather
            // than the list built in CreateStyleObserver.
            zOrderedFields = null;
            int subSectionIndex = Index;
            foreach (FieldBase fld in ParentReport.FieldList)
			{
                if (fld.Section == owner.Type
                    && fld.SubSectionIndex == subSectionIndex)
                {
                    fld.ReleaseStyleObserver();
                }
			}
        }

        /// <summary>
        /// Marks the outline label and bookmark stale, then lets every cached field reprocess its
        /// captions; it enumerates zOrderedFields and therefore needs CreateStyleObserver to have
        /// run.
        /// </summary>
        internal void ResetFields()
        {
            OutlineLabel.MarkStale();
            Bookmark.MarkStale();

            foreach (FieldBase fld in zOrderedFields)
            {
                fld.ProcessCaptions();
            }
        }

        #region Auto Sizing Stuff

        /// <summary>
        /// Computes each field's rdr_ActualPos and the sub-section's res_height in stages: size
        /// every field, push fields to the right of grown fields, push fields below grown fields
        /// while tracking the lowest bottom, pick the height by auto-height mode, then re-place
        /// anchored fields.
        /// </summary>
        internal void LayoutFields()
        {
            BraneLia rep = ParentReport;

            bool hasAutoH = false;
            bool hasAutoW = false;
            foreach (FieldBase fld in zOrderedFields)
            {
                // With this option, invisible fields are skipped in the sizing and shifting
                // passes, so their rdr_ActualPos keeps whatever an earlier layout left; without it
                // they take part with zero size.
                if (rep.BehaviorOptions.IgnoreInvisibleFieldsInGrowShrinkSections && !fld.Visible)
                    continue;
                // Actual position starts at the design position; only visible fields are then
                // auto-sized.
                fld.rdr_ActualPos.X = fld.Left;
                fld.rdr_ActualPos.Y = fld.Top;
                if (fld.Visible)
                {
                    fld.ApplyAutoSize();
                }
                else
                {
                    fld.rdr_ActualPos.Width = 0;
                    fld.rdr_ActualPos.Height = 0;
                }

                // Records whether any field can change height or width; when none can, the
                // matching shift pass is skipped.
                if ((fld.AutoHeight & AutoSizeBehavior.GrowAndShrink) != 0)
                    hasAutoH = true;

                if ((fld.AutoWidth & AutoSizeBehavior.GrowAndShrink) != 0)
                    hasAutoW = true;
            }

            // перемещ. полей по X
            if (hasAutoW)
            {
                // Sorting by Left, ties broken by index, puts each field that ends left of fld1
                // ahead of it, so that field's shifted X is already known when fld1 is placed.
                zOrderedFields.Sort(FieldLeftComparer.Instance);
                for (int i = 0; i < zOrderedFields.Count; i++)
                {
                    FieldBase fld1 = zOrderedFields[i];
                    if (rep.BehaviorOptions.IgnoreInvisibleFieldsInGrowShrinkSections && !fld1.Visible)
                        continue;
                    // Restarts for each fld1 and holds the largest actual right edge seen among
                    // its candidates.
                    double cur_delta = 0;
                    for (int j = 0; j < i; j++)
                    {
                        FieldBase fld2 = zOrderedFields[j];
                        if (rep.BehaviorOptions.IgnoreInvisibleFieldsInGrowShrinkSections && !fld2.Visible)
                            continue;
                        // Only fields whose design right edge is at or left of fld1's left edge
                        // can push it; overlapping fields are ignored.
                        if (DoubleExtensions.IsGreater(fld2.Right, fld1.Left))
                            continue;
                        // In PerceptiveMode a candidate must also overlap fld1 vertically, so a
                        // grown field only pushes fields in the same band of rows.
                        if (rep.GrowShrinkMode == GrowShrinkModeEnum.PerceptiveMode
                            && (DoubleExtensions.IsLessOrEqual(fld2.Bottom, fld1.Top) || DoubleExtensions.IsGreaterOrEqual(fld2.Top, fld1.Bottom)))
                            continue;

                        // The candidate with the largest actual right edge wins, ties going to the
                        // later one, and fld1 keeps its design gap to it: fld2 designed at Right
                        // 100 but grown to 150, with fld1 at Left 110, gives X = 150 + 10 = 160.
                        if (DoubleExtensions.IsGreaterOrEqual(fld2.rdr_ActualPos.Right, cur_delta))
                        {
                            fld1.rdr_ActualPos.X = fld2.rdr_ActualPos.Right + fld1.Left - fld2.Right;
                            cur_delta = fld2.rdr_ActualPos.Right;
                        }

                    }
                }
            }

            // Starts at the design height; it changes only if some field can grow or shrink in
            // height, or drops to 0 when there are no cached fields.
            double rndres_height = heightValue;
            // перемещ. полей по Y
            if (hasAutoH)
            {
                zOrderedFields.Sort(FieldTopComparer.Instance);
                // Unlike delta, this spans the whole loop and tracks the lowest actual bottom
                // among all fields, which sets the content height.
                double cur_delta = 0;
                for (int i = 0; i < zOrderedFields.Count; i++)
                {
                    FieldBase fld1 = zOrderedFields[i];
                    if (rep.BehaviorOptions.IgnoreInvisibleFieldsInGrowShrinkSections && !fld1.Visible)
                        continue;
                    double delta = 0;
                    for (int j = 0; j < i; j++)
                    {
                        FieldBase fld2 = zOrderedFields[j];
                        if (rep.BehaviorOptions.IgnoreInvisibleFieldsInGrowShrinkSections && !fld2.Visible)
                            continue;
                        // Candidates are fields whose design bottom is at or above fld1's top; in
                        // PerceptiveMode they must also overlap fld1 horizontally.
                        if (DoubleExtensions.IsGreater(fld2.Bottom, fld1.Top))
                            continue;
                        if (rep.GrowShrinkMode == GrowShrinkModeEnum.PerceptiveMode
                            && ( DoubleExtensions.IsLessOrEqual(fld2.Right, fld1.Left) || DoubleExtensions.IsGreaterOrEqual(fld2.Left, fld1.Right)))
                            continue;

                        // fld1 reside below or inside fld2
                        if (DoubleExtensions.IsGreaterOrEqual(fld2.rdr_ActualPos.Bottom, delta))
                        {
                            // fld1 keeps its design gap below the lowest candidate: fld2 designed
                            // with Bottom 80 but grown to 120, with fld1 at Top 90, gives Y = 120
                            // + 10 = 130.
                            fld1.rdr_ActualPos.Y = fld2.rdr_ActualPos.Bottom + fld1.Top - fld2.Bottom;
                            delta = fld2.rdr_ActualPos.Bottom;
                        }

                    }
                    if (DoubleExtensions.IsGreaterOrEqual(fld1.rdr_ActualPos.Bottom, cur_delta))
                    {
                        // Content height is the lowest actual bottom plus that field's design
                        // margin to the sub-section bottom: height 200 and a field with Bottom 180
                        // grown to 250 give 250 + 20 = 270.
                        rndres_height = fld1.rdr_ActualPos.Bottom + (heightValue - fld1.Bottom);
                        cur_delta = fld1.rdr_ActualPos.Bottom;
                    }
                }
            }
            else if (zOrderedFields.Count <= 0)
            {
                rndres_height = 0;
            }

            // Half of each horizontal border's width is added: a top of 2 and a bottom of 4 add 3.
            rndres_height += ( Border.Top.ActualWidth / 2 + Border.Bottom.ActualWidth / 2 );

            // The mode is the bitwise AND of this sub-section's and the owning section's
            // AutoHeight, so a mode bit counts only when both values have it.
            switch ( autoHeightMode & owner.AutoHeight )
            {
                case AutoSizeBehavior.CanGrow:
                    // With design height 200, a computed 270 gives 270 and a computed 150 keeps
                    // 200.
                    res_height = Math.Max(heightValue, rndres_height);
                    break;
                case AutoSizeBehavior.GrowAndShrink:
                    res_height = rndres_height;
                    break;
                case AutoSizeBehavior.CanShrink:
                    res_height = Math.Min(heightValue, rndres_height);
                    break;
                case AutoSizeBehavior.None:
                    res_height = heightValue;
                    break;
            }
            // This option raises the height to the lowest actual bottom of any visible cached
            // field, without the bottom margin or border added above.
            if( rep.BehaviorOptions.IncreaseSubSectionHeightToFitFields )
            {
                double H = 0;
                for (int i = 0; i < zOrderedFields.Count; i++)
                {
                    FieldBase fld = zOrderedFields[i];
                    if(fld.Visible)
                        H = Math.Max(H,fld.rdr_ActualPos.Bottom );
                }
                res_height = Math.Max(res_height.Value,H);
            }


            // align by bottom fields with Anchor = Bottom or TopAndBottom
            foreach (FieldBase fld in zOrderedFields)
            {
                
                // Anchored fields are placed from the final height, overriding the vertical shift
                // pass, and this loop covers all cached fields, visible or not. Bottom keeps the
                // design distance to the bottom edge: res_height 260, design height 200, field
                // Bottom 190 and actual height 20 give Y = 260 - 20 - 10 = 230.
                switch (fld.Anchor)
                {
                    case AnchorEnum.Bottom:
                        fld.rdr_ActualPos.Y = res_height.Value - fld.rdr_ActualPos.Height - (heightValue - fld.Bottom);
                        break;
                    // TopAndBottom returns to the design Top and stretches: res_height 260, Top 50
                    // and a bottom margin of 10 give height 200.
                    case AnchorEnum.TopAndBottom:
                        fld.rdr_ActualPos.Y = fld.Top;
                        fld.rdr_ActualPos.Height = res_height.Value - fld.Top - (heightValue - fld.Bottom);
                        break;
                }
            }

        }

        #endregion

        #region Comparers

        /// <summary>
        /// Orders by ZOrder, then by Top, then by index; the final index tie-break gives a fixed
        /// order because List.Sort is not stable.
        /// </summary>
        private class FieldZOrderComparer : IComparer<FieldBase>
        {
            int IComparer<FieldBase>.Compare(FieldBase a, FieldBase b)
            {
                int dz = a.ZOrder - b.ZOrder;
                if (dz != 0)
                    return dz;

                if (DoubleExtensions.IsEqual(a.Top, b.Top))
                    return a.index - b.index;

                return Math.Sign(a.Top - b.Top);
            }

            public static readonly FieldZOrderComparer Instance = new FieldZOrderComparer();
        }

        /// <summary>
        /// Orders by Top with index as the tie-break; Top values that DoubleExtensions.IsEqual
        /// reports as equal count as a tie.
        /// </summary>
        private class FieldTopComparer : IComparer<FieldBase>
        {
            int IComparer<FieldBase>.Compare(FieldBase a, FieldBase b)
            {
                if (DoubleExtensions.IsEqual(a.Top, b.Top))
                    return a.index - b.index;

                return Math.Sign(a.Top - b.Top);
            }

            public static readonly FieldTopComparer Instance = new FieldTopComparer();
        }


        /// <summary>
        /// Same as FieldTopComparer, but on Left.
        /// </summary>
        private class FieldLeftComparer : IComparer<FieldBase>
        {
            int IComparer<FieldBase>.Compare(FieldBase a, FieldBase b)
            {
                if (DoubleExtensions.IsEqual(a.Left, b.Left))
                    return a.index - b.index;

                return Math.Sign(a.Left - b.Left);
            }

            public static readonly FieldLeftComparer Instance = new FieldLeftComparer();
        }

        #endregion
       
        #region Rendering

        /// <summary>
        /// Builds the render layout for one pass: copies grow/shrink, split, print-at-bottom and
        /// page-break settings, and hooks a new RenderArea and fragment under the section's area
        /// and fragment.
        /// </summary>
        internal SubSectionLayout CreateRenderSubSection(SectionBand section)
        {
            SubSectionLayout res = new SubSectionLayout(this);
            res.GrowShrinkMode = ParentReport.GrowShrinkMode;
            res.SplitMode = SplitBehavior;
            res.IsContinued = PrintAtPageBottom;
            res.Parent = section;
            
            res.Area = new RenderArea();
            res.AreaFragment = new RenderAreaFragment(res.Area);
            section.Area.ChildObjects.Add(res.Area);
            section.AreaFragment.ChildFragments.Add(res.AreaFragment);

            res.Area.BordersSplitVertMode = this.BordersSplitVertMode;
            res.Area.BordersSplitHorzMode = this.BordersSplitHorzMode;
            
            res.SetBorderThickness(Border);

            res.PageBreak = ForcePageBreak;
            // Children are added in ascending ZOrder, then Top, then index; invisible fields get
            // no layout item.
            zOrderedFields.Sort(FieldZOrderComparer.Instance );
            double max_fld_right = 0;
            foreach (FieldBase fld in zOrderedFields)
            {
                if( !fld.Visible)
                    continue;
                FieldLayoutItem fri = fld.CreateRenderInfo(res);
                fri.Parent = res;
                res.Children.Add(fri);
                max_fld_right = Math.Max(max_fld_right, fri.Right);
            }
            // Width is the rightmost field item edge, 0 when no field is visible; height comes
            // from RenderHeight, so LayoutFields must have run or this throws.
            res.Bounds = new Rect(0, 0, max_fld_right, RenderHeight);

            res.Page = NestedElement.Create(OutlineLabel, Name, OutlineParent);
            res.Area.Bookmark = Bookmark.Value;
           
            return res;
        }

        /// <summary>
        /// The section style is built from Border and Background only when the observer has no
        /// style yet; otherwise the existing one is reused.
        /// </summary>
        internal void ApplyRenderStyle(SubSectionLayout info)
        {
            if (styleObserver.Style == null)
            {
                RenderSectionStyle sssi = new RenderSectionStyle();
                sssi.Borders = Border;
                sssi.Brush = Background;
                styleObserver.SetRelevantStyle(sssi);
            }
            info.Area.Style.Parents = styleObserver.Style;

            // Each field item is initialized through its field before Source is cleared.
            foreach (FieldLayoutItem fri in info.FieldItems)
                fri.Field.IterInit(fri);

            info.Source = null; // чтобы не было случайных использований
        }

        #endregion

        /// <summary>
        /// Copies the properties of another sub-section to this one.
        /// </summary>
        public override void AssignFrom(ReportObject source, bool assignName)
        {
            base.AssignFrom(source, assignName);
            // Only settings are copied, not fields, owner or res_height, and they go straight into
            // backing fields, so no OnPropertyChanged is raised; a source of another type gets
            // only the base copy.
            SubSection ss = source as SubSection;
            if (ss != null)
            {
                // Copying flags carries Visible and PrintAtPageBottom together.
                flags = ss.flags;
                splitMode = ss.splitMode;
                heightValue = ss.heightValue;
                autoHeightMode = ss.autoHeightMode;
                forcepagebreak = ss.forcepagebreak;
            }
        }

        #region Properties

        /// <summary>
        /// Determines how the sub-section behaves when it is too high to fit in the vertical space available on the current page.
        /// </summary>
        [DefaultValue(DefSplitBehavior)]
        [C1Category("Behavior")]
        [C1Description("SubSection.SplitBehavior", "Determines how the sub-section behaves when it is too high to fit in the vertical space available on the current page.")]
        public SplitBehavior SplitBehavior
        {
            get { return splitMode; }
            set
            {
                // Setters in this region return early on an unchanged value, so OnPropertyChanged
                // fires only on a real change.
                if (splitMode == value)
                    return;
                splitMode = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Determines whether page breaks should be inserted before and/or after the sub-section.
        /// </summary>
        [DefaultValue(DefForcePageBreak)]
        [C1Category("Behavior")]
        [C1Description("SubSection.ForcePageBreak", "Determines whether page breaks should be inserted before and/or after the sub-section.")]
        public ForcePageBreakEnum ForcePageBreak
        {
            get { return forcepagebreak; }
            set
            {
                if (forcepagebreak == value)
                    return;
                forcepagebreak = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets the fields of the sub-section.
        /// </summary>
        [Browsable(false)]
        public FieldCollection Fields
        {
            get { return fields; }
        }

        /// <summary>
        /// Gets the index of the sub-section within its section, or -1 if it has no section.
        /// </summary>
        [Browsable(false)]
        public int Index
        {
            get
            {
                // Linear search of the owner's list; the result is also the key that ties
                // FieldList entries to this sub-section, and SubSectionCollection.MoveItem and
                // RemoveItemAt renumber the fields' SubSectionIndex when positions change.
                if (owner != null)
                    return owner.SubSections.IndexOf(this);
                return -1;
            }
        }

        /// <summary>
        /// Gets the section that contains the sub-section.
        /// </summary>
        [Browsable(false)]
        public Section ParentSection
        {
            get { return owner; }
            // Set by SubSectionCollection when the sub-section is inserted, and cleared when it is
            // removed or the collection is cleared.
            internal set { owner = value; }
        }

        /// <summary>
        /// Gets the report that contains the sub-section.
        /// </summary>
        public override BraneLia ParentReport
        {
            get
            {
                if (owner != null)
                    return owner.ParentReport;
                return null;
            }
        }

        /// <summary>
        /// Gets or sets the height of the sub-section.
        /// </summary>
        [DefaultValue(DefHeight)]
        [C1Category("Layout")]
        [TypeConverter(typeof(PageUnitConverter))]
        public double Height
        {
            get { return heightValue; }
            set
            {
                // Exact comparison: any differing double, however close, counts as a change.
                if (heightValue == value)
                    return;
                heightValue = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Specifies whether the sub-section will be rendered in the report.
        /// </summary>
        [DefaultValue(DefVisible)]
        [C1Category("Behavior")]
        [C1Description("SubSection.Visible", "Specifies whether the sub-section will be rendered in the report.")]
        public bool Visible
        {
            get { return GetFlag(MASK_VISIBLE); }
            set
            {
                if (Visible == value)
                    return;
                SetFlag(MASK_VISIBLE, value);
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Determines how the height of the sub-section changes depending on its content.
        /// </summary>
        [DefaultValue(DefAutoHeight)]
        [C1Category("Layout")]
        [C1Description("SubSection.AutoHeight", "Determines how the height of the sub-section changes depending on its content.")]
        public AutoSizeBehavior AutoHeight
        {
            get { return autoHeightMode; }
            set
            {
                if (autoHeightMode == value)
                    return;
                autoHeightMode = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Determines whether the sub-section prints at the bottom of each page immediately above the page footer.
        /// </summary>
        [DefaultValue(DefPrintAtPageBottom)]
        [C1Category("Layout")]
        [C1Description("SubSection.PrintAtPageBottom", "Determines whether the sub-section prints at the bottom of each page immediately above the page footer (for master report only).")]
        public bool PrintAtPageBottom
        {
            get { return GetFlag(MASK_PRINT_AT_PAGE_BOTTOM); }
            set
            {
                if (PrintAtPageBottom == value)
                    return;
                SetFlag(MASK_PRINT_AT_PAGE_BOTTOM, value);
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets a value indicating whether the render height of the sub-section has been calculated.
        /// </summary>
        [Browsable(false)]
        public bool Calculated
        {
            get { return res_height.HasValue; }
        }

        /// <summary>
        /// Gets the calculated render height of the sub-section.
        /// </summary>
        [Browsable(false)]
        public double RenderHeight
        {
            get
            {
                // Throws until LayoutFields has assigned res_height; callers can test Calculated
                // first.
                if (!res_height.HasValue)
                    throw new Exception(string.Format(Strings.SubSectionRenderHeightNotCalculated, Name));
                return res_height.Value;
            }
        }

        #endregion
    }
}
