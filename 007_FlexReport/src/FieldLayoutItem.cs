/*
 * Base for layout items that each show one report field. TrySplit and TryMeasure both run
 * ComputeSplit, which checks the cut with TryComputeSplit and asks the engine for a
 * FieldSplitResult: vertical splits use LayoutEngine.Vertical and measuring uses
 * LayoutEngine.Horizontal. When a break point is taken, CreateLowerPart or CreateUpperPart builds
 * the new piece through CreatePart with the matching engine and copies the split settings onto it.
 */
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport.Rendering;

internal abstract class FieldLayoutItem : LayoutItem
{
	public C1.Win.FlexReport.FieldBase Field;

	public C1.Win.FlexReport.SplitBehavior VerticalSplit;

	public C1.Win.FlexReport.SplitBehavior HorizontalSplit;

	public C1.Win.FlexReport.AnchorEnum Anchor;

	public double StartX;

	public double StartY;

	/// <summary>
	/// Break point for one field: Extent is the content room taken before the cut, and EndPosition
	/// is Position plus trailing spacing when borders repeat on a free split.
	/// </summary>
	public class FieldSplitResult : BreakPoint
	{
		public double Extent;

		public double EndPosition;
	}

	protected internal abstract FieldSplitResult BeginSplit(double extent, SplitRequest request, MeasureContext context);

	protected internal abstract FieldLayoutItem ApplyLeadingSplit(FieldSplitResult result);

	public FieldLayoutItem(C1.Win.FlexReport.FieldBase field)
	{
		Field = field;
	}

	private FieldLayoutItem CreatePart(FieldSplitResult result, LayoutEngine engine)
	{
		FieldLayoutItem part = engine.ApplyFieldSplit(this, result);
		part.HorizontalSplit = HorizontalSplit;
		part.VerticalSplit = VerticalSplit;
		part.Anchor = Anchor;
		part.StartX = StartX;
		part.StartY = StartY;
		part.EdgeFlags = EdgeFlags;
		// EdgeFlags is copied before SetTrailingEdge and SetLeadingEdge run, so the copy cannot
		// overwrite what they set on the piece.
		engine.ApplySplitBounds(this, part, result);
		engine.SetTrailingEdge(part, false);
		engine.SetLeadingEdge(this, false);
		return part;
	}

	private BreakPoint ComputeSplit(SplitRequest request, MeasureContext context, LayoutEngine engine)
	{
		double splitAt;
		double available;
		double leadingSpacing = engine.GetLeadingSpacing(this);
		double trailingSpacing = engine.GetTrailingSpacing(this);
		BordersSplitMode bordersSplitMode = engine.GetBordersSplitMode(this);
		// Spacing, borders mode and fragment extent come from the engine, so the same code serves
		// both axes.
		if (!TryComputeSplit(request, context, engine.GetSplitBehavior(this), bordersSplitMode, engine.GetFragmentExtent(this), leadingSpacing, engine.GetTrailingSpacing(this), out splitAt, out available))
		{
			return null;
		}
		FieldSplitResult result = engine.BeginFieldSplit(this, available, request, context);
		if (result == null)
		{
			return null;
		}
		// An exact request (non-null portion) needs the field to take exactly the room offered;
		// any other extent is refused.
		if (!DoubleExtensions.IsEqual(result.Extent, available) && request.portion != null)
		{
			return null;
		}
		// Position counts from the item's outer start. For example, Extent 100 with leading
		// spacing 5 gives Position 105; with repeated borders on a free split and trailing spacing
		// 5, EndPosition is 110.
		result.Position = result.Extent + leadingSpacing;
		result.EndPosition = result.Position;
		if (bordersSplitMode != default(BordersSplitMode) && request.portion == null)
		{
			result.EndPosition += trailingSpacing;
		}
		return result;
	}

	protected internal virtual FieldSplitResult BeginTrailingSplit(double extent, SplitRequest request, MeasureContext context)
	{
		return null;
	}

	protected internal virtual FieldLayoutItem ApplyTrailingSplit(FieldSplitResult result)
	{
		throw new System.InvalidOperationException();
	}

	protected override LayoutItem CreateLowerPart(BreakPoint breakPoint)
	{
		return CreatePart((FieldSplitResult)breakPoint, LayoutEngine.Vertical);
	}

	protected override LayoutItem CreateUpperPart(BreakPoint breakPoint)
	{
		return CreatePart((FieldSplitResult)breakPoint, LayoutEngine.Horizontal);
	}

	public override void CopyFrom(LayoutItem source)
	{
		base.CopyFrom(source);

		FieldLayoutItem item = source as FieldLayoutItem;
		if (item != null)
		{
			VerticalSplit = item.VerticalSplit;
			HorizontalSplit = item.HorizontalSplit;
			Anchor = item.Anchor;
			StartX = item.StartX;
			StartY = item.StartY;
		}
	}

	public override void CollectBreaks(C1.Win.FlexReport.BraneLia report, PageBreakList breaks, double end, double position, double top, double bottom)
	{
		// Only a forced break on the field itself is recorded, spanning the field's Height from
		// position.
		if (PageBreak != default(C1.Win.FlexReport.ForcePageBreakEnum))
		{
			breaks.AddPageBreaks(PageBreak, end, position, top, bottom, Height);
		}
	}

	public override BreakPoint TrySplit(SplitRequest request, MeasureContext context)
	{
		return this.ComputeSplit(request, context, LayoutEngine.Vertical);
	}

	public override BreakPoint TryMeasure(SplitRequest request, MeasureContext context)
	{
		return this.ComputeSplit(request, context, LayoutEngine.Horizontal);
	}

	public override bool HasChildren => false;

	public override IList<LayoutItem> Children => null;
}
