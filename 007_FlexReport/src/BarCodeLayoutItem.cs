/*
 * Lays out a report field rendered as a bar code. A split in either direction yields a new item
 * that shares the same RenderBarCode but gets its own new fragment, and both the new piece and
 * this item are flagged on the side of the cut.
 */
using C1.Win.Document;

internal class BarCodeLayoutItem : FieldLayoutItem
{
	public RenderBarCode BarCode
	{
		get
		{
			return (RenderBarCode)Render;
		}
		set
		{
			Render = value;
		}
	}

	public RenderBarCodeFragment BarCodeFragment
	{
		get
		{
			return (RenderBarCodeFragment)Fragment;
		}
		set
		{
			Fragment = value;
		}
	}

	public BarCodeLayoutItem(C1.Win.FlexReport.FieldBase field) : base(field)
	{
	}

	protected internal override FieldLayoutItem.FieldSplitResult BeginSplit(double extent, SplitRequest request, MeasureContext context)
	{
		// Accepts the whole extent it is offered as the room for this piece.
		return new FieldLayoutItem.FieldSplitResult { Extent = extent };
	}

	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldLayoutItem.FieldSplitResult result)
	{
		BarCodeLayoutItem part = new BarCodeLayoutItem(Field) { BarCode = this.BarCode };
		part.BarCodeFragment = new RenderBarCodeFragment(part.BarCode);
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
		// Same as the leading split but sets TrailingBreak; bounds are not copied from this item's
		// fragment here.
		BarCodeLayoutItem part = new BarCodeLayoutItem(Field) { BarCode = this.BarCode };
		part.BarCodeFragment = new RenderBarCodeFragment(part.BarCode);
		part.TrailingBreak = true;
		TrailingBreak = true;
		return part;
	}

	public override LayoutItem CloneEmpty()
	{
		return new BarCodeLayoutItem(Field);
	}
}
