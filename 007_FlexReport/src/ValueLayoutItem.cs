/*
 * Lays out a report field rendered as a value. Only the leading split is defined: it yields a new
 * item sharing the same RenderValue with a new fragment and sets LeadingBreak on both. The
 * trailing split keeps the base behavior.
 */
using C1.Win.Document;

internal class ValueLayoutItem : FieldLayoutItem
{
	public RenderValue Value
	{
		get
		{
			return (RenderValue)Render;
		}
		set
		{
			Render = value;
		}
	}

	public RenderValueFragment ValueFragment
	{
		get 
		{
			return (RenderValueFragment)Fragment;
		}
		set
		{
			Fragment = value;
		}
	}

	public ValueLayoutItem(C1.Win.FlexReport.FieldBase field) : base(field)
	{
	}

	protected internal override FieldLayoutItem.FieldSplitResult BeginSplit(double extent, SplitRequest request, MeasureContext context)
	{
		return new FieldLayoutItem.FieldSplitResult { Extent = extent };
	}

	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldLayoutItem.FieldSplitResult result)
	{
		ValueLayoutItem part = new ValueLayoutItem(Field);
		part.Value = Value;
		part.ValueFragment = new RenderValueFragment(part.Value);
		part.LeadingBreak = true;
		LeadingBreak = true;
		return part;
	}

	public override LayoutItem CloneEmpty()
	{
		return new ValueLayoutItem(Field);
	}
}
