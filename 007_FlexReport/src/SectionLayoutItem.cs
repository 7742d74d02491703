/*
 * A container row holding section bands laid side by side. It is never split, since TrySplit
 * offers no break point and CreateLowerPart throws. It is built by CreateFromRows, as the
 * constructor is private. As an ILayoutRow it reports span and level 0, takes its width from
 * SetRowWidth and adds no breaks.
 */
using System;
using System.Collections.Generic;
using C1.Win.Document;

internal class SectionLayoutItem : ContainerItem, ILayoutRow
{
	private LayoutItemList<SectionBand> bands;

	public override bool HasChildren
	{
		get 
		{
			return bands != null && bands.Count > 0;
		}
	}

	public override IList<LayoutItem> Children
	{
		get 
		{
			return bands;
		}
	}

	private SectionLayoutItem()
	{

	}

	protected override LayoutItem CreateLowerPart(BreakPoint breakPoint)
	{
		throw new System.InvalidOperationException();
	}

	public override LayoutItem CloneEmpty()
	{
		return new SectionLayoutItem();
	}

	public override void CopyFrom(LayoutItem source)
	{
		base.CopyFrom(source);

		SectionLayoutItem item = source as SectionLayoutItem;
		if (item != null)
			bands = item.bands != null ? item.bands.CloneChildren(this) : null;
	}

	public override BreakPoint TrySplit(SplitRequest request, MeasureContext context)
	{
		return null;
	}
	
	/// <summary>
	/// Takes rows without copying. Each band goes in the next column of the given width, and the
	/// section is as tall as its tallest band: bands of heights 40 and 60 with width 100 sit at x 0
	/// and 100, and the section height is 60. The section's own width stays 0 here.
	/// </summary>
	public static SectionLayoutItem CreateFromRows(LayoutItemList<SectionBand> rows, double width)
	{
		SectionLayoutItem item = new SectionLayoutItem();
		item.bands = rows;
		item.Area = new RenderArea();
		item.AreaFragment = new RenderAreaFragment(item.Area);

		double height = 0;
		double left = 0;
		foreach (SectionBand band in rows)
		{
			band.Parent = item;
			item.Area.ChildObjects.Add(band.Area);
			item.AreaFragment.ChildFragments.Add(band.AreaFragment);
			height = System.Math.Max(height, band.Height);
			band.Bounds = new C1.Win.Interop.Rect(left, 0.0, width, band.Height);
			left += width;
		}
		item.Bounds = new C1.Win.Interop.Rect(0.0, 0.0, 0.0, height);
		return item;
	}

	int ILayoutRow.RowSpan
	{
		get { return 0; }
	}

	int ILayoutRow.Level
	{
		get { return 0; }
		// The setter ignores the value, so Level stays 0.
		set { }
	}

	void ILayoutRow.SetRowWidth(double width)
	{
		Width = width;
	}

	void ILayoutRow.CollectRowBreaks(C1.Win.FlexReport.BraneLia report, PageBreakList breaks, double end, double position, double top, double bottom)
	{
	}
}
