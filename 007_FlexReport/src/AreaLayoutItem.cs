/*
 * Lays out a report field rendered as a RenderArea that can hold nested field items. It offers no
 * split point, and cloning copies the child items deeply, with the clone as their parent.
 */
using System;
using System.Collections.Generic;
using C1.Win.Document;

internal class AreaLayoutItem : FieldLayoutItem
{
	public RenderArea Area
	{
		get
		{
			return (RenderArea)Render;
		}
		set
		{
			Render = value;
		}
	}

	public RenderAreaFragment AreaFragment
	{
		get
		{
			return (RenderAreaFragment)Fragment;
		}
		set
		{
			Fragment = value;
		}
	}

	public override bool HasChildren
	{
		get 
		{
			return childItems != null && childItems.Count > 0;
		}
	}

	public override IList<LayoutItem> Children
	{
		get 
		{
			// Created on first read, so callers can add items through Children; HasChildren reads
			// the field directly and never creates it.
			if (childItems == null)
				childItems = new LayoutItemList<FieldLayoutItem>();
			return childItems;
		}
	}

	private LayoutItemList<FieldLayoutItem> childItems;

	public AreaLayoutItem(C1.Win.FlexReport.FieldBase field) : base(field)
	{

	}

	protected internal override FieldLayoutItem.FieldSplitResult BeginSplit(double extent, SplitRequest request, MeasureContext context)
	{
		// A null result offers no split point, so this item is not cut.
		return null;
	}

	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldLayoutItem.FieldSplitResult result)
	{
		throw new System.InvalidOperationException();
	}

	public override LayoutItem CloneEmpty()
	{
		return new AreaLayoutItem(Field);
	}
	public override void CopyFrom(LayoutItem source)
	{
		base.CopyFrom(source);

		AreaLayoutItem item = source as AreaLayoutItem;
		if (item != null)
			childItems = item.childItems != null ? item.childItems.CloneChildren(this) : null;
	}
}
