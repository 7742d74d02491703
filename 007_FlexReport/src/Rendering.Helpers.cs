/*
 * Wraps shape and area report fields as layout items that the pagination engine can measure and
 * cut at a page break. ShapeLayoutItem never shortens its cut: it accepts the whole offered height
 * and, on a leading split, yields a twin that draws the same shape through a new fragment.
 * AreaContainer holds at most one AreaBody whose RenderArea and fragment sit inside the
 * container's own, so the render tree and the fragment tree stay parallel. Splitting the container
 * hands the work to the body, then moves or splits the body between the two pieces.
 */
using System;
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport;

#region Implementation
internal class ShapeLayoutItem : FieldLayoutItem
{
	public ShapeLayoutItem(FieldBase ownerReportElem) : base(ownerReportElem) { }
	#region FlexReport basic objects overrides
	/// <summary>
	/// Reports the whole offered height as the extent, so a shape is never cut short of the
	/// available space.
	/// </summary>
	protected internal override FieldSplitResult BeginSplit(double calc_height, SplitRequest request, MeasureContext context)
	{
		return new FieldSplitResult()
		{
			Extent = calc_height
		};
	}
	/// <summary>
	/// The returned item shares this item's RenderShape but gets its own fragment, and both pieces
	/// are flagged with a leading break.
	/// </summary>
	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldSplitResult clone_info)
	{
		ShapeLayoutItem rv = new ShapeLayoutItem(Field) { Shape = this.Shape };
		rv.ShapeFragment = new RenderShapeFragment(rv.Shape);
		rv.LeadingBreak = true;
		this.LeadingBreak = true;
		return rv;
	}
	public override LayoutItem CloneEmpty()
	{
		return new ShapeLayoutItem(Field);
	}
	#endregion FlexReport basic objects overrides
	public RenderShape Shape
	{
		get { return (RenderShape)this.Render; }
		set { this.Render = value; }
	}
	public RenderShapeFragment ShapeFragment
	{
		get { return (RenderShapeFragment)this.Fragment; }
		set { this.Fragment = value; }
	}
}
internal class AreaContainer : FieldLayoutItem
{
	#region private/protected mbrs
	public AreaBody Body;
	public ColumnMetrics Metrics;
	#endregion
	#region Constructors/Cloners
	protected AreaContainer(FieldBase owner) : base(owner) { }

	/// <summary>
	/// Splits the container at clone_info.Position. The returned clone loses its bottom edge and
	/// this item loses its top edge, so the clone ends at the break and this item continues past
	/// it. below is the content left under the body, kept in this item's new height; ContentHeight
	/// 500 with Body.Bottom 450 gives 50.
	/// </summary>
	protected override LayoutItem CreateLowerPart(BreakPoint clone_info)
	{
		AreaSplitResult split = (AreaSplitResult)clone_info;
		AreaContainer clone = new AreaContainer(Field);
		clone.Render = Render;
		clone.Fragment = Fragment.CreateSame();
		clone.HasTopEdge = this.HasTopEdge;
		clone.HasBottomEdge = this.HasBottomEdge;
		double below;
		if (this.Body != null)
			below = ContentHeight - this.Body.Bottom;
		else
			below = ContentHeight - clone_info.Position;

		double bodyBottom;
		// With no remainder the whole body fits before the break, so its fragment is moved into
		// the clone and this item keeps no body, with a body bottom of 0. Otherwise the body
		// itself is split and this item's body is moved to the top.
		if (split.Remainder == null)
		{
			if (this.Body != null)
			{
				//Site new page
				this.Body.AreaFragment.ParentFragment.ChildFragments.Remove(this.Body.AreaFragment);
				clone.Fragment.ChildFragments.Add(this.Body.AreaFragment);
				clone.Body = this.Body;
				clone.Body.Parent = clone;
				this.Body = null;
			}
			bodyBottom = 0;
		}
		else
		{
			clone.Body = (AreaBody)this.Body.InsertPart(split.Remainder);
			clone.Body.Parent = clone;
			clone.Fragment.ChildFragments.Add(clone.Body.AreaFragment);

			Body.Top = 0;
			bodyBottom = Body.Bottom;
		}
		// When borders are split vertically, the clone's height gains BottomSpacing and this
		// item's height also gains TopSpacing, so each piece has room for its own border edge.
		if (this.Render.BordersSplitVertMode != default(BordersSplitMode))
		{
			clone.Bounds = new C1.Win.Interop.Rect(Left, Top, Width, clone_info.Position + BottomSpacing);
			this.Bounds = new C1.Win.Interop.Rect(Left, Top, Width, bodyBottom + below + TopSpacing + BottomSpacing);
		}
		else
		{
			clone.Bounds = new C1.Win.Interop.Rect(Left, Top, Width, clone_info.Position);
			this.Bounds = new C1.Win.Interop.Rect(Left, Top, Width, bodyBottom + below + BottomSpacing);
		}
		clone.HasBottomEdge = false;
		this.HasTopEdge = false;
		return clone;
	}
	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldSplitResult clone_info)
	{
		// A leading split is not supported for an area container and always throws.
		throw new InvalidOperationException();
	}
	/// <summary>
	/// If there is no body, or the body ends at or above maxchildheight, everything fits and the
	/// result carries no remainder. Otherwise the body is asked to split at maxchildheight less its
	/// top: Body.Top 20 and maxchildheight 300 give D 280, and a body break at 250 yields an extent
	/// of 270. A null from the body means no break is possible, and that null is passed on.
	/// </summary>
	protected internal override FieldSplitResult BeginSplit(double maxchildheight, SplitRequest request, MeasureContext context)
	{
		if (this.Body == null
			|| C1.Win.FlexReport.Rendering.DoubleExtensions.IsGreaterOrEqual(maxchildheight, this.Body.Bottom))
		{
			return new AreaSplitResult()
			{
				Extent = maxchildheight,
				Remainder = null
			};
		}
		SplitRequest bodyRequest = default(SplitRequest);
		bodyRequest.D = maxchildheight - this.Body.Top;
		bodyRequest.portion = request.portion;
		bodyRequest.W = request.W;
		// Under vertical border splitting, W is reduced by BottomSpacing before the body is asked
		// to split.
		if (this.Render.BordersSplitVertMode != default(BordersSplitMode))
			bodyRequest.W -= BottomSpacing;
		BreakPoint part = this.Body.TrySplit(bodyRequest, context);
		if (part == null)
			return null;
		return new AreaSplitResult()
		{
			Extent = part.Position + this.Body.Top,
			Remainder = part
		};
	}
	public override bool HasChildren
	{
		get { return this.Body != null; }
	}
	public override IList<LayoutItem> Children
	{
		get
		{
			if (Body != null)
				return new LayoutItem[] { Body };
			return null;
		}
	}
	public override LayoutItem CloneEmpty()
	{
		return new AreaContainer(Field);
	}
	public override void CopyFrom(LayoutItem fragment)
	{
		base.CopyFrom(fragment);
		AreaContainer fr = fragment as AreaContainer;
		if (fr != null)
		{
			Body = fr.Body == null ? null : ((AreaBody)fr.Body.Clone());
		}
	}
	#endregion
	/// <summary>
	/// The width given is the outer width. Field insets on both sides are removed before the body
	/// resizes its children, so 1000 with insets of 50 and 30 gives 920.
	/// </summary>
	public void AdjustBodyWidth(double width)
	{
		if (Body == null)
			return;

		C1.Win.Interop.Thickness t3 = Field.GetInsets();
		double w = width - t3.Left - t3.Right;
		this.Body.ResizeChildren(w);
	}
	public override void CollectBreaks(BraneLia rpt, PageBreakList breaks, double xLeft, double yTop, double xRight, double yBottom)
	{
		// The body's breaks are offset by the container's top spacing plus the body's own top.
		base.CollectBreaks(rpt, breaks, xLeft, yTop, xRight, yBottom);
		if (Body != null)
			Body.CollectBreaks(rpt, breaks,
										xLeft, yTop + TopSpacing + Body.Top,
										xRight + TopSpacing, yBottom - BottomSpacing);
	}
	#region Factory
	/// <summary>
	/// The constructor alone leaves Metrics, Render, Fragment and Body unset. This method creates
	/// them and links the body's area and fragment under the container's.
	/// </summary>
	public static AreaContainer Create(FieldBase host)
	{
		AreaContainer rv = new AreaContainer(host);
		rv.Metrics = new ColumnMetrics(host.ParentReport.RootReport);
		rv.Render = new RenderArea();
		rv.Fragment = new RenderAreaFragment((RenderArea)rv.Render);
		rv.Body = AreaBody.Create();
		rv.Body.Parent = rv;
		rv.Render.ChildObjects.Add(rv.Body.Area);
		rv.Fragment.ChildFragments.Add(rv.Body.AreaFragment);
		return rv;
	}
	#endregion

	#region Support-classes
	/// <summary>
	/// Carries the body's own break point; null means the body fits entirely above the cut.
	/// </summary>
	private class AreaSplitResult : FieldSplitResult
	{
		public BreakPoint Remainder;
	}
	#endregion
}
/// <summary>
/// Inner box of an AreaContainer. Its split behaviour is read from the parent, so Parent must be an
/// AreaContainer before SplitBehavior is read.
/// </summary>
internal class AreaBody : SplitContainerItem
{
	public readonly LayoutItemList<LayoutItem> ChildItems = new LayoutItemList<LayoutItem>();
	protected AreaBody() { }
	public override SplitBehavior SplitBehavior
	{
		get { return ((AreaContainer)this.Parent).HorizontalSplit; }
	}
	public override bool HasChildren
	{
		get { return ChildItems.Count > 0; }
	}
	public override IList<LayoutItem> Children
	{
		get { return ChildItems; }
	}

	public override LayoutItem CloneEmpty()
	{
		return new AreaBody();
	}
	public override void CopyFrom(LayoutItem fragment)
	{
		base.CopyFrom(fragment);
		AreaBody f_ = fragment as AreaBody;
		if (f_ != null)
		{
			// Children are copied and reparented to this body.
			ChildItems.CopyChildren(f_.ChildItems, this);
		}
	}

	public static AreaBody Create()
	{
		AreaBody rv = new AreaBody();
		rv.Area = new RenderArea();
		rv.AreaFragment = new RenderAreaFragment(rv.Area);
		return rv;
	}
}
#endregion
