/*
 * Lays out report section bands as rows of sub-sections and cuts them at page breaks in both
 * directions. A SectionBand measures a horizontal break by asking every SubSectionLayout row for
 * its own break and taking the nearest, then splits each row with that row's measure and moves the
 * pieces into a new band. A SubSectionLayout holds field items and does the real cutting:
 * MeasureCore picks a cut that avoids slicing fields that cannot split, and CreatePart moves
 * fitted fields and split pieces into the new part before shifting the rest up. The same two
 * methods serve both axes, with LayoutEngine.Vertical for TrySplit and CreateLowerPart and
 * LayoutEngine.Horizontal for TryMeasure and CreateUpperPart. A measure must be applied to the
 * item that produced it, because results are matched to rows by index and to fields by reference.
 */
using System;
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport;

#region Implementation
internal class SectionBand : LayoutElement, ILayoutRow
{
	#region private/protected mbrs
	private const int SplitHorizontallyFlag = 4;
	private const int SplitVerticallyFlag = 8;
	/// <summary>
	/// Bit 4 holds PrintAtPageBottom, bit 8 Repeat and bit 16 RepeatFlag, so new flags need other
	/// bits.
	/// </summary>
	internal const int RepeatFlag = 16;
	public C1.Win.FlexReport.Section OwnerSection;
	public SectionTypeEnum SectionKind;
	public ColumnLayoutMode Style;
	/// <summary>
	/// new hides the base ContentHeight. This int field is what ILayoutRow.RowSpan returns and what
	/// copies and splits carry over.
	/// </summary>
	public new int ContentHeight;
	/// <summary>
	/// Exposed through ILayoutRow.Level.
	/// </summary>
	public int ExtraWidth;
	/// <summary>
	/// Matched by index with SectionMeasure.RowResults.
	/// </summary>
	public readonly LayoutItemList<SubSectionLayout> Rows = new LayoutItemList<SubSectionLayout>();
	#endregion
	#region Constructors/ copiers

	public SectionBand(C1.Win.FlexReport.Section hostSection)
	{
		OwnerSection = hostSection;
	}
	public override LayoutItem CloneEmpty()
	{
		return new SectionBand(OwnerSection);
	}
	public override void CopyFrom(LayoutItem fragment)
	{
		base.CopyFrom(fragment);
		SectionBand sec = fragment as SectionBand;
		if (sec != null)
		{
			SectionKind = sec.SectionKind;
			Rows.CopyChildren(sec.Rows, this);
			Style = sec.Style;
			ContentHeight = sec.ContentHeight;
			ExtraWidth = sec.ExtraWidth;
		}
	}
	/// <summary>
	/// Produces the left part up to data.Position. Each row is split with its own measure and reparented
	/// to the new band, and this band keeps what lies to the right.
	/// </summary>
	protected override LayoutItem CreateUpperPart(BreakPoint measure_info)
	{
		SectionMeasure data = (SectionMeasure)measure_info;
		// The new band shares this band's RenderArea but draws through a new fragment.
		SectionBand rv = new SectionBand(OwnerSection);
		rv.Area = this.Area;
		rv.AreaFragment = new RenderAreaFragment(rv.Area);
		rv.Width = this.Width;

		rv.SectionKind = this.SectionKind;
		rv.Repeat = this.Repeat;
		rv.PrintAtPageBottom = this.PrintAtPageBottom;
		rv.PageBreak = this.PageBreak;
		rv.Style = this.Style;
		rv.ContentHeight = this.ContentHeight;
		rv.ExtraWidth = this.ExtraWidth;

		rv.HasLeftEdge = HasLeftEdge;
		rv.HasRightEdge = HasRightEdge;
		// RowResults[i] was measured from Rows[i], so row order must not change between TryMeasure
		// and this call.
		for (int i = 0; i < data.RowResults.Length; i++)
		{
			SubSectionLayout.SubSectionMeasure childMeasure = data.RowResults[i];
			SubSectionLayout child = (SubSectionLayout)Rows[i].AppendPart(childMeasure);
			rv.Rows.Add(child);
			child.Parent = rv;
			rv.AreaFragment.ChildFragments.Add(child.AreaFragment);
		}

		// Width 1000 split at 600 leaves 600 for the new band and 400 here. With horizontal border
		// splitting and LeftSpacing and RightSpacing of 10, the widths become 610 and 410.
		double new_width = this.Width - data.Position;
		C1.Win.Interop.Rect newbounds = this.Bounds;
		newbounds.Width = data.Position;
		if (Area.BordersSplitHorzMode != default(BordersSplitMode))
		{
			new_width = new_width + LeftSpacing;
			newbounds.Width = newbounds.Width + RightSpacing;
		}

		//Set our dims
		rv.Bounds = newbounds;
		this.Width = new_width;

		// The new left band has no right edge and this band has no left edge where the two meet.
		rv.HasRightEdge = false;
		HasLeftEdge = false;

		return rv;
	}
	protected override LayoutItem CreateLowerPart(BreakPoint measure_info)
	{
		// The base class builds the lower part, and the band's kind, flags, page break and style
		// are copied onto it here.
		SectionBand r = (SectionBand)base.CreateLowerPart(measure_info);
		r.SectionKind = this.SectionKind;
		r.Repeat = this.Repeat;
		r.PrintAtPageBottom = this.PrintAtPageBottom;
		r.PageBreak = this.PageBreak;
		r.Style = this.Style;
		return r;
	}
	#endregion

	#region Custom interface
	public bool FitsWidth(double width)
	{
		return C1.Win.FlexReport.Rendering.DoubleExtensions.IsGreaterOrEqual(width, this.Bounds.Width);
	}
	public bool FitsHeight(double height)
	{
		return C1.Win.FlexReport.Rendering.DoubleExtensions.IsGreaterOrEqual(height, this.Bounds.Height);
	}
	public bool PrintAtPageBottom
	{
		get { return base.GetFlag(SplitHorizontallyFlag); }
		set { this.SetFlag(SplitHorizontallyFlag, value); }
	}
	public bool Repeat
	{
		get { return base.GetFlag(SplitVerticallyFlag); }
		set { this.SetFlag(SplitVerticallyFlag, value); }
	}
	/// <summary>
	/// Reports the ContentHeight field.
	/// </summary>
	int ILayoutRow.RowSpan
	{
		get { return ContentHeight; }
	}
	int ILayoutRow.Level
	{
		get { return ExtraWidth; }
		set { ExtraWidth = value; }
	}
	/// <summary>
	/// The band's own width is set first, then every row gets the band's resulting content width,
	/// so the rows follow the band's spacing.
	/// </summary>
	void ILayoutRow.SetRowWidth(double newWidth)
	{
		this.Width = newWidth;

		double x = base.ContentWidth;
		foreach (SubSectionLayout child in this.Rows)
		{
			child.Width = x;
		}
	}
	void ILayoutRow.CollectRowBreaks(BraneLia rpt, PageBreakList breaks, double xLeft, double yTop, double xRight, double yBottom)
	{
		this.CollectBreaks(rpt, breaks, xLeft, yTop, xRight, yBottom);
	}
	#endregion
	#region FlexReport basic objects overrides
	public override void CollectBreaks(BraneLia rpt, PageBreakList breaks,
										double xLeft, double yTop, double xRight, double yBottom)
	{
		// Forced page breaks come first, and each row's breaks are then collected at its offset
		// within the band. A continued row whose bottom lies above yBottom adds a break at that
		// bottom.
		if (this.PageBreak != C1.Win.FlexReport.ForcePageBreakEnum.None)
			breaks.AddPageBreaks(this.PageBreak, xLeft, yTop, xRight, yBottom, this.Height);
		foreach (SubSectionLayout sectFr in this.Rows)
		{
			sectFr.CollectBreaks(rpt, breaks, xLeft, yTop + TopSpacing + sectFr.Top, xRight + TopSpacing, yBottom - BottomSpacing);
			if (sectFr.IsContinued && C1.Win.FlexReport.Rendering.DoubleExtensions.IsLess(yTop + TopSpacing + sectFr.Bottom, yBottom))
			{
				breaks.SetBreak(yTop + TopSpacing + sectFr.Bottom, DrawMode.None, true);
			}
		}
	}
	public override BreakPoint TryMeasure(SplitRequest request, MeasureContext context)
	{
		double calc_width, maxchildwidth;
		// If the band itself cannot be split horizontally, nothing can be cut here.
		if (!this.TryHorizontalSplit(request, context, SplitBehavior.SplitIfNeeded, out calc_width, out maxchildwidth))
			return null;
		SplitRequest childRequest = default(SplitRequest);
		childRequest.D = maxchildwidth;
		childRequest.portion = request.portion;
		childRequest.W = request.W;
		// With horizontal border splitting, the rows' W budget excludes RightSpacing.
		if (Area.BordersSplitHorzMode != default(BordersSplitMode))
			childRequest.W -= RightSpacing;
		SubSectionLayout.SubSectionMeasure[] results = new SubSectionLayout.SubSectionMeasure[this.Rows.Count];
		// The band breaks at the nearest row break, so no row is cut past its own break, and any
		// row that cannot break fails the whole band. Rows breaking at 580 and 620 with
		// LeftSpacing 10 give Position 590.
		double minExtent = double.MaxValue;
		for (int i = 0; i < this.Rows.Count; i++)
		{
			results[i] = (SubSectionLayout.SubSectionMeasure)this.Rows[i].TryMeasure(childRequest, context);
			if (results[i] == null)
				return null;
			minExtent = Math.Min(minExtent, results[i].Position);
		}
		return new SectionMeasure()
		{
			Position = minExtent + LeftSpacing,
			RowResults = results
		};
	}
	public override bool HasChildren
	{
		get { return Rows.Count > 0; }
	}
	public override IList<LayoutItem> Children
	{
		get
		{
			return Rows;
		}
	}
	#endregion FlexReport basic objects overrides

	#region Support-classes
	public class SectionMeasure : BreakPoint
	{
		/// <summary>
		/// One measure per row, in Rows order.
		/// </summary>
		public SubSectionLayout.SubSectionMeasure[] RowResults;
	}
	#endregion
}
internal class SubSectionLayout : ContainerItem
{
	#region private/protected mbrs
	/// <summary>
	/// Flag bit for IsContinued.
	/// </summary>
	private const int ContinuedFlag = 4;
	public C1.Win.FlexReport.SubSection Source;
	/// <summary>
	/// Created on first use of FieldItems, so it can be null; HasFields checks for that.
	/// </summary>
	private LayoutItemList<FieldLayoutItem> fChildren;
	public SplitBehavior SplitMode;
	public GrowShrinkModeEnum GrowShrinkMode;
	#endregion
	#region Constructors/Cloners
	public SubSectionLayout(C1.Win.FlexReport.SubSection designed_object)
	{
		Source = designed_object;
	}
	/// <summary>
	/// Finds where to cut this sub-section along pvc's axis. Fields wholly above maxchildheight
	/// stay, and fields that straddle it are asked to split. The cut may then move to a field edge
	/// so that no field unable to split is sliced. ChildMeasures records each field that did split.
	/// </summary>
	private BreakPoint MeasureCore(SplitRequest request, MeasureContext context, LayoutEngine pvc)
	{
		double calc_height, maxchildheight;
		// A false result from TryComputeSplit fails the measure; on success, maxchildheight bounds
		// the children.
		if (!TryComputeSplit(request, context, pvc.GetSplitBehavior(this), pvc.GetBordersSplitMode(this), pvc.GetFragmentExtent(this), pvc.GetLeadingSpacing(this), pvc.GetTrailingSpacing(this), out calc_height, out maxchildheight))
			return null;
		double topMargin = pvc.GetLeadingSpacing(this);
		double bottomMargin = pvc.GetTrailingSpacing(this);
		BordersSplitMode t3 = pvc.GetBordersSplitMode(this);
		bool have_last_line = false;
		Dictionary<FieldLayoutItem, FieldLayoutItem.FieldSplitResult> clonesOnNewPage = null;
		double more_eps = 0;
		// fittedHeight_twips and cutHeight track the field edge, top or bottom, nearest to and
		// above maxchildheight. Edges at or below 0, and edges at or past the cut, are ignored.
		double fittedHeight_twips = maxchildheight;
		if (this.HasFields)
		{
			bool f3 = false;
			clonesOnNewPage = new Dictionary<FieldLayoutItem, FieldLayoutItem.FieldSplitResult>();
			clonesOnNewPage.Clear();
			double? splitBottom = null;
			double? cutHeight = maxchildheight;
			have_last_line = false;

			foreach (FieldLayoutItem ff in this.FieldItems)
			{
				double childtop_4 = pvc.GetFragmentStart(ff);
				double childbottom_5 = pvc.GetFragmentEnd(ff);
				double f_4 = maxchildheight - childbottom_5;
				if (f_4 > 0 && f_4 < fittedHeight_twips)
				{
					fittedHeight_twips = f_4;
					cutHeight = childbottom_5;
				}
				f_4 = (maxchildheight - childtop_4);
				if (f_4 > 0 && f_4 < fittedHeight_twips)
				{
					fittedHeight_twips = f_4;
					cutHeight = childtop_4;
				}

				// Worked case: maxchildheight 1000, field A at 200–900 and field B at 950–1200. A
				// fits wholly and sets f3, and its bottom makes cutHeight 900; B's top at 950 is
				// nearer and replaces it. B straddles the cut, so it is asked to split with D 50.
				// If B cannot split, cutHeight stays at min(950, 950).
				if (C1.Win.FlexReport.Rendering.DoubleExtensions.IsGreaterOrEqual(maxchildheight, childbottom_5))
					f3 = true;
				else if (!C1.Win.FlexReport.Rendering.DoubleExtensions.IsLessOrEqual(maxchildheight, childtop_4))
				{
					have_last_line = true;
					SplitRequest childRequest = default(SplitRequest);
					// D is the part of the field that lies above the cut.
					childRequest.D = maxchildheight - childtop_4;
					childRequest.portion = request.portion;
					childRequest.W = request.W;
					if (base.Area.BordersSplitVertMode != default(BordersSplitMode))
						childRequest.W -= bottomMargin; //W/o borders width
					FieldLayoutItem.FieldSplitResult clone_ff_measure = (FieldLayoutItem.FieldSplitResult)pvc.Split(ff, childRequest, context);
					if (clone_ff_measure != null)
					{
						f3 = true;
						clonesOnNewPage.Add(ff, clone_ff_measure);
						// splitBottom becomes the lowest end among the first pieces of the split
						// fields.
						if (splitBottom.HasValue)
						{
							splitBottom = (System.Math.Max(splitBottom.Value, childtop_4 + clone_ff_measure.EndPosition));
						}
						else
						{
							splitBottom = (childtop_4 + clone_ff_measure.EndPosition);
						}
					}
					else
					{
						if (cutHeight.HasValue)
						{
							cutHeight = (System.Math.Min(cutHeight.Value, childtop_4));
						}
						else
						{
							cutHeight = childtop_4;
						}
					}
				}
			}
			// No child could split, so the cut falls back to the nearest clean edge. When
			// request.portion is set, the requested height is returned unchanged.
			if (0 == clonesOnNewPage.Count && cutHeight.HasValue)
			{
				if (request.portion != null)
				{
					return new SubSectionMeasure()
					{
						Position = request.D,
						ChildMeasures = clonesOnNewPage,
						HasPending = have_last_line
					};
				}
				// A cut at or above 0 leaves nothing for this part, so the measure fails. With
				// border splitting, the cut must also clear bottomMargin or the measure fails. In
				// the worked case above, maxchildheight becomes 950.
				if (C1.Win.FlexReport.Rendering.DoubleExtensions.IsLessOrEqual(cutHeight.Value, 0.0))
				{
					return null;
				}
				if (t3 != default(BordersSplitMode) && C1.Win.FlexReport.Rendering.DoubleExtensions.IsLessOrEqual(cutHeight.Value, bottomMargin))
				{
					return null;
				}
				maxchildheight = cutHeight.Value;
			}

			//This section does not fit the page: 
			if (pvc == LayoutEngine.Horizontal && !f3)
			{
				return null;
			}
			//At least some element can not be fit....
			if (splitBottom.HasValue &&
				C1.Win.FlexReport.Rendering.DoubleExtensions.IsLess(splitBottom.Value, maxchildheight))
			{
				foreach (FieldLayoutItem ff in this.FieldItems)
				{
					double childbottom_5 = pvc.GetFragmentEnd(ff);
					if (C1.Win.FlexReport.Rendering.DoubleExtensions.IsGreaterOrEqual(maxchildheight, childbottom_5)
						&& C1.Win.FlexReport.Rendering.DoubleExtensions.IsLess(splitBottom.Value, childbottom_5))
					{
						if (request.portion != null)
						{
							return null; //Full report mounting fails 
						}
						splitBottom = childbottom_5;
					}
				}
				maxchildheight = splitBottom.Value;
			}
		}

		if (have_last_line)
		{
			foreach (FieldLayoutItem ff in this.FieldItems)
			{
				pvc.GetFragmentStart(ff);
				double childbottom_6 = pvc.GetFragmentEnd(ff);
				if (C1.Win.FlexReport.Rendering.DoubleExtensions.IsLessOrEqual(maxchildheight, childbottom_6))
				{
					if (ff.HorizontalSplit != SplitBehavior.KeepTogether || context.NotMergedPortion(ff.Render))
						ff.Top += more_eps;
				}
			}
		}
		// Position is measured from the outer edge, so the leading spacing is added back.
		// HasPending tells CreatePart that some field straddled the cut.
		return new SubSectionMeasure()
		{
			Position = maxchildheight + topMargin,
			ChildMeasures = clonesOnNewPage,
			HasPending = have_last_line
		};
	}
	/// <summary>
	/// Called after a split for anchored fields. A Bottom anchor sets the start to the parent's
	/// content extent minus GetStartY minus the field's extent, for example 1000 − 100 − 200 = 700.
	/// TopAndBottom instead stretches the extent toward the parent's content extent.
	/// </summary>
	private void ResolveAnchors(List<FieldLayoutItem> resizedChildrenWithNoSibling, LayoutEngine pvc)
	{
		foreach (FieldLayoutItem orphanChild in resizedChildrenWithNoSibling)
		{
			C1.Win.FlexReport.AnchorEnum anchor = pvc.GetAnchor(orphanChild);
			if (anchor == C1.Win.FlexReport.AnchorEnum.Bottom)
			{
				pvc.SetStart(orphanChild, pvc.GetContentExtent(orphanChild.Parent) - pvc.GetStartY(orphanChild) - pvc.GetFragmentExtent(orphanChild));
			}
			else if (anchor == C1.Win.FlexReport.AnchorEnum.TopAndBottom)
			{
				pvc.SetExtent(orphanChild, pvc.GetContentExtent(orphanChild.Parent) - pvc.GetStartY(orphanChild) - pvc.GetFragmentStart(orphanChild));
			}
		}
	}
	/// <summary>
	/// Builds the part before the break from a SubSectionMeasure that MeasureCore produced with the
	/// same engine. rv shares this Area and takes the first-part bounds. It also takes every field
	/// that ends at or before the cut, plus the first piece of each split field. This item keeps
	/// the rest, shifted so the cut becomes its start.
	/// </summary>
	private LayoutItem CreatePart(BreakPoint measure_info, LayoutEngine pvc)
	{
		SubSectionMeasure clone_info = (SubSectionMeasure)measure_info;
		SubSectionLayout rv = new SubSectionLayout(Source);
		rv.Area = base.Area;
		rv.AreaFragment = new RenderAreaFragment(rv.Area);

		rv.GrowShrinkMode = this.GrowShrinkMode;
		rv.SplitMode = SplitMode;
		rv.IsContinued = this.IsContinued;
		rv.PageBreak = this.PageBreak;
		pvc.SetLeadingEdge(rv, pvc.HasLeadingEdge(this));
		pvc.SetTrailingEdge(rv, pvc.HasTrailingEdge(this));
		rv.Bounds = pvc.GetFirstPartBounds(this, measure_info);
		// Without pending fields the remaining extent can be set now; with them, it is recomputed
		// from the saved field gaps further down.
		if (!clone_info.HasPending)
			pvc.SetExtent(this, pvc.GetRemainingExtent(this, measure_info));

		if (this.HasFields) //Resolve bonding
		{
			List<FieldLayoutItem> orphanObjects = new List<FieldLayoutItem>();
			Dictionary<FieldLayoutItem, List<PendingShift>> objToAttachedList = null;
			List<PendingShift> allBndList = null;
			// For each field, records the gap to every other field that ends at or above its
			// start, when grow/shrink is on or the two overlap on the other axis. It also records
			// the gap from the field's own end to the content extent. These gaps let spacing be
			// restored once fields move.
			if (clone_info.HasPending)
			{
				double upper_b = pvc.GetContentExtent(this);
				objToAttachedList = new Dictionary<FieldLayoutItem, List<PendingShift>>();
				allBndList = new List<PendingShift>();
				for (int i = 0; i < this.FieldItems.Count; i++)
				{
					FieldLayoutItem ffrom = this.FieldItems[i];
					List<PendingShift> fromBindList = new List<PendingShift>();
					objToAttachedList.Add(ffrom, fromBindList);
					for (int ito = 0; ito < this.FieldItems.Count; ito++)
					{
						FieldLayoutItem fto = this.FieldItems[ito];
						if (ffrom != fto)
						{
							double childbottom = pvc.GetFragmentEnd(fto);
							double childtop = pvc.GetFragmentStart(ffrom);
							if (!C1.Win.FlexReport.Rendering.DoubleExtensions.IsGreater(childbottom, childtop))
							{
								if (GrowShrinkMode != default(GrowShrinkModeEnum)
										|| pvc.Opposite.Overlaps(ffrom, fto))
									fromBindList.Add(new PendingShift()
									{
										Child = fto,
										Shift = childtop - childbottom,
									});
							}
						}
					}

					double fromBottom = pvc.GetFragmentEnd(ffrom);
					allBndList.Add(new PendingShift()
					{
						Child = ffrom,
						Shift = upper_b - fromBottom,
					});
				}
			}
			// compareToSize is the cut in child coordinates: Position 950 with leading spacing 50
			// gives 900, and a field starting at 1000 then moves to 100.
			double compareToSize = clone_info.Position - pvc.GetLeadingSpacing(this);
			int maxItReached = 0;
			// Fields moved to rv are removed from fChildren, so the index only advances for fields
			// that stay here.
			while (maxItReached < fChildren.Count)
			{
				FieldLayoutItem ff = fChildren[maxItReached];
				double childbottom_20 = pvc.GetFragmentEnd(ff);
				double childtop_21 = pvc.GetFragmentStart(ff);
				if (C1.Win.FlexReport.Rendering.DoubleExtensions.IsLessOrEqual(childbottom_20, compareToSize))
				{
					//fully fit
					fChildren.RemoveAt(maxItReached);
					// The fragment moves with its field, so the fragment tree keeps matching the
					// new parent.
					ff.Fragment.ParentFragment.ChildFragments.Remove(ff.Fragment);
					rv.FieldItems.Add(ff);
					ff.Parent = rv;
					rv.AreaFragment.ChildFragments.Add(ff.Fragment);
				}
				else if (C1.Win.FlexReport.Rendering.DoubleExtensions.IsGreaterOrEqual(childtop_21, compareToSize))
				{
					pvc.SetStart(ff, childtop_21 - compareToSize);
					++maxItReached;
				}
				else
				{
					FieldLayoutItem.FieldSplitResult part_measure = null;
					if (clone_info.ChildMeasures != null &&
						clone_info.ChildMeasures.TryGetValue(ff, out part_measure))
					{
						// The first piece goes to rv at the old start, and the piece left here
						// restarts at 0. Anchored fields are kept for ResolveAnchors.
						FieldLayoutItem ff_ = (FieldLayoutItem)pvc.SplitPart(ff, part_measure);
						rv.FieldItems.Add(ff_);
						ff_.Parent = rv;
						rv.AreaFragment.ChildFragments.Add(ff_.Fragment);
						pvc.SetStart(ff_, childtop_21);
						pvc.SetStart(ff, 0);
						if (pvc.GetAnchor(ff) != default(C1.Win.FlexReport.AnchorEnum))
						{
							orphanObjects.Add(ff);
							orphanObjects.Add(ff_);
						}
						++maxItReached;
					}
					else
					{
						//omitted -> no clone, not fit
						pvc.SetStart(ff, 0);
						++maxItReached;
					}
				}
			}
			// Each field left here is placed at the lowest of its recorded neighbours that are
			// still in this part, at that neighbour's new end plus the saved gap. Neighbours that
			// moved to rv no longer count.
			if (clone_info.HasPending)
			{
				foreach (FieldLayoutItem item in this.FieldItems)
				{
					List<PendingShift> attachedIndexes;
					if (objToAttachedList.TryGetValue(item, out attachedIndexes))
					{
						double? max_ = null;
						foreach (PendingShift shift in attachedIndexes)
						{
							if (shift.Child.Parent == this)
							{
								double newheight = pvc.GetFragmentEnd(shift.Child) + shift.Shift;
								max_ = (max_.HasValue
											? (System.Math.Max(max_.Value, newheight))
											: (newheight));
							}
						}
						if (max_.HasValue)
						{
							pvc.SetStart(item, max_.Value);
						}
					}
				}
				// The new extent is the largest field end plus that field's saved gap to the
				// bottom.
				double? bondRow = null;
				foreach (PendingShift b_in in allBndList)
				{
					if (b_in.Child.Parent == this)
					{
						double v2 = pvc.GetFragmentEnd(b_in.Child) + b_in.Shift;
						bondRow = bondRow.HasValue
											? System.Math.Max(bondRow.Value, v2)
											: v2;
					}
				}
				pvc.SetExtent(this, bondRow.Value);
				ResolveAnchors(orphanObjects, pvc);
			}
			// The two parts meet at the break, so rv loses its trailing edge and this item loses
			// its leading edge.
			pvc.SetTrailingEdge(rv, false);
			pvc.SetLeadingEdge(this, false);
		}
		return rv;
	}
	protected override LayoutItem CreateLowerPart(BreakPoint measure_info)
	{
		return CreatePart(measure_info, LayoutEngine.Vertical);
	}
	protected override LayoutItem CreateUpperPart(BreakPoint measure_info)
	{
		return CreatePart(measure_info, LayoutEngine.Horizontal);
	}
	public override LayoutItem CloneEmpty()
	{
		return new SubSectionLayout(Source);
	}
	public override void CopyFrom(LayoutItem fragment)
	{
		base.CopyFrom(fragment);
		SubSectionLayout other = fragment as SubSectionLayout;
		if (other != null)
		{
			// Field items are cloned and reparented to this copy.
			fChildren = other.fChildren == null ? null : other.fChildren.CloneChildren(this);
			SplitMode = other.SplitMode;
			GrowShrinkMode = other.GrowShrinkMode;
		}
	}
	#endregion

	#region FlexReport basic objects overrides
	public override void CollectBreaks(BraneLia rpt, PageBreakList breaks,
											double xLeft, double yTop, double xRight, double yBottom)
	{
		if (this.PageBreak != C1.Win.FlexReport.ForcePageBreakEnum.None)
			breaks.AddPageBreaks(this.PageBreak, xLeft, yTop, xRight, yBottom, this.Height);
		// Field breaks are offset by the top spacing plus each field's top.
		if (this.HasFields)
			foreach (FieldLayoutItem rfr in this.FieldItems)
				rfr.CollectBreaks(rpt, breaks, xLeft, yTop + TopSpacing + rfr.Top, xRight + TopSpacing, yBottom - BottomSpacing);
	}
	public override BreakPoint TrySplit(SplitRequest request, MeasureContext context)
	{
		return MeasureCore(request, context, LayoutEngine.Vertical);
	}
	public override BreakPoint TryMeasure(SplitRequest request, MeasureContext context)
	{
		return MeasureCore(request, context, LayoutEngine.Horizontal);
	}
	#endregion

	#region Children
	/// <summary>
	/// HasFields is true only when there is at least one child.
	/// </summary>
	public bool HasFields
	{
		get { return fChildren != null && fChildren.Count > 0; }
	}
	public LayoutItemList<FieldLayoutItem> FieldItems
	{
		get
		{
			if (fChildren == null)
				fChildren = new LayoutItemList<FieldLayoutItem>();
			return fChildren;
		}
	}
	public override bool HasChildren
	{
		get { return HasFields; }
	}
	public override IList<LayoutItem> Children
	{
		get
		{
			return FieldItems;
		}
	}
	public bool IsContinued
	{
		get { return this.GetFlag(ContinuedFlag); }
		set { this.SetFlag(ContinuedFlag, value); }
	}
	#endregion

	#region Support-classes
	/// <summary>
	/// Result of MeasureCore. ChildMeasures maps each field that split to its split result, and
	/// HasPending is set when some field straddled the cut.
	/// </summary>
	public class SubSectionMeasure : BreakPoint
	{
		public Dictionary<FieldLayoutItem, FieldLayoutItem.FieldSplitResult> ChildMeasures;
		public bool HasPending;
	}
	/// <summary>
	/// A recorded gap: Shift is the distance to add to Child's end.
	/// </summary>
	private struct PendingShift
	{
		public FieldLayoutItem Child;
		public double Shift;
	}
	#endregion
}
#endregion
