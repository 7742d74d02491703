/*
 * Lays out a report field rendered as a FlexChart. Leading and trailing splits both produce a new
 * item that shares the same RenderFlexChart and gets a new fragment. The new piece keeps this
 * item's flag for the opposite side, and both get the flag for the side being cut.
 */
using C1.Win.Document;

internal class FlexChartLayoutItem : FieldLayoutItem
{
	public RenderFlexChart FlexChart
	{
		get
		{
			return (RenderFlexChart)Render;
		}
		set
		{
			Render = value;
		}
	}

	public RenderFlexChartFragment FlexChartFragment
	{
		get
		{
			return (RenderFlexChartFragment)Fragment;
		}
		set
		{
			Fragment = value;
		}
	}

	public FlexChartLayoutItem(C1.Win.FlexReport.FieldBase field) : base(field)
	{
	}

	protected internal override FieldLayoutItem.FieldSplitResult BeginSplit(double extent, SplitRequest request, MeasureContext context)
	{
		FieldSplitResult result = new FieldSplitResult();
		result.Extent = extent;
		return result;
	}

	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldLayoutItem.FieldSplitResult result)
	{
		FlexChartLayoutItem part = new FlexChartLayoutItem(Field);
		part.FlexChart = FlexChart;
		part.FlexChartFragment = new RenderFlexChartFragment(part.FlexChart);
		// Carries over a trailing break this item already has, so a piece cut on both sides keeps
		// both flags.
		part.TrailingBreak = TrailingBreak;
		part.LeadingBreak = true;
		LeadingBreak = true;
		return part;
	}

	protected internal override FieldLayoutItem.FieldSplitResult BeginTrailingSplit(double extent, SplitRequest request, MeasureContext context)
	{
		return new FieldLayoutItem.FieldSplitResult { Extent = extent };
	}

	protected internal override FieldLayoutItem ApplyTrailingSplit(FieldLayoutItem.FieldSplitResult result)
	{
		FlexChartLayoutItem part = new FlexChartLayoutItem(Field);
		part.FlexChart = FlexChart;
		part.FlexChartFragment = new RenderFlexChartFragment(part.FlexChart);
		// Mirror of the leading case: an earlier leading flag is kept on the new piece.
		part.LeadingBreak = LeadingBreak;
		part.TrailingBreak = true;
		TrailingBreak = true;
		return part;
	}

	public override LayoutItem CloneEmpty()
	{
		return new FlexChartLayoutItem(Field);
	}
}
