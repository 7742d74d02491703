/*
 * Splits a container whose children are ILayoutRow rows stacked top to bottom. TrySplit walks back
 * from the row at the cut, moving the cut above rows that must stay whole, and either cuts between
 * rows or asks a row to split itself. The result gives the row Index, that row's own break as
 * Outcome, and the Pending rows that span across the cut. CreateLowerPart then moves the rows
 * above the cut into a new piece sharing Area, and restacks what stays in this item.
 */
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.FlexReport.Rendering;

internal abstract class SplitContainerItem : ContainerItem
{
	public abstract C1.Win.FlexReport.SplitBehavior SplitBehavior
	{
		get;
	}

	/// <summary>
	/// Selects rows after index whose Level plus their own position is at most index; with index 2,
	/// row 4 with Level -2 qualifies.
	/// </summary>
	private List<LayoutItem> CollectSpannedRows(IList<LayoutItem> items, int index)
	{
		List<LayoutItem> list = new List<LayoutItem>();
		for (int i = index + 1; i < items.Count; i++)
		{
			if (((ILayoutRow)items[i]).Level + i <= index)
			{
				list.Add(items[i]);
			}
		}
		return list;
	}

	protected override LayoutItem CreateLowerPart(BreakPoint breakPoint)
	{
		ContainerSplitResult result = (ContainerSplitResult)breakPoint;

		// The piece is a new item of the same type that shares this Area but has its own fragment;
		// it takes the page break and top and bottom edges before any rows move.
		SplitContainerItem part = (SplitContainerItem)CloneEmpty();
		part.Area = Area;
		part.AreaFragment = new RenderAreaFragment(part.Area);
		part.PageBreak = PageBreak;
		part.HasTopEdge = HasTopEdge;
		part.HasBottomEdge = HasBottomEdge;

		double offset = 0;
		IList<LayoutItem> list = this.Children;
		IList<LayoutItem> partRows = part.Children;
		int sourceIndex = 0;
		var spanned = new List<ILayoutRow>();
		int movedCount = 0;
		// Runs over the rows before result.Index, and over result.Index too when the cut falls
		// between rows (Outcome null).
		for (int i = 0; i < result.Index || i == result.Index && result.Outcome == null; i++)
		{
			LayoutItem item = list[sourceIndex];
			ILayoutRow row = (ILayoutRow)item;
			LayoutItem moved;
			// A row spanning past the cut is cloned into the piece and also stays here; any other
			// row is removed from this list and its fragment and moved. Each moved row lowers by
			// one the Level of every spanning row seen so far.
			if (sourceIndex + row.Level + 1 > result.Index - movedCount + 1)
			{
				spanned.Add(row);
				LayoutItem copy = item.Clone();
				sourceIndex++;
				moved = copy;
			}
			else
			{
				foreach (ILayoutRow spannedRow in spanned)
				{
					spannedRow.Level--;
				}
				movedCount++;
				LayoutItem taken = item;
				list.RemoveAt(sourceIndex);
				taken.Fragment.ParentFragment.ChildFragments.Remove(taken.Fragment);
				moved = taken;
			}
			partRows.Add(moved);
			moved.Parent = part;
			part.AreaFragment.ChildFragments.Add(moved.Fragment);
			moved.Top = offset;
			offset += moved.Height;
		}
		// Each spanning row's Level is raised by one. The row at the cut then splits through
		// InsertPart: its new piece joins the part, and the row itself stays here.
		if (result.Outcome != null)
		{
			foreach (ILayoutRow spannedRow in spanned)
			{
				spannedRow.Level++;
			}
			{
				LayoutItem item = list[sourceIndex];
				LayoutItem inserted = item.InsertPart(result.Outcome);
				partRows.Add(inserted);
				inserted.Parent = part;
				part.AreaFragment.ChildFragments.Add(inserted.Fragment);
				inserted.Top = offset;
				offset += inserted.Height;
			}
		}
		if (result.Pending != null)
		{
			foreach (LayoutItem pendingItem in result.Pending)
			{
				_ = (ILayoutRow)pendingItem;
				LayoutItem copy = pendingItem.Clone();
				partRows.Add(copy);
				copy.Parent = part;
				part.AreaFragment.ChildFragments.Add(copy.Fragment);
				copy.Top = offset;
				offset += copy.Height;
			}
		}
		// The piece's height is its rows plus top spacing, plus bottom spacing only when borders
		// repeat on a vertical split; this item is then restacked from 0 with the reverse rule.
		offset += this.TopSpacing;

		if (Area.BordersSplitVertMode != default(BordersSplitMode))
		{
			offset += this.BottomSpacing;
		}
		part.Bounds = new C1.Win.Interop.Rect(this.Left, 0, this.Width, offset);

		offset = 0;
		foreach (LayoutItem item in list)
		{
			item.Top = offset;
			offset += item.Height;
		}
		if (Area.BordersSplitVertMode != default(BordersSplitMode))
		{
			offset += this.TopSpacing;
		}
		offset += this.BottomSpacing;
		this.Height = offset;

		// The piece ends at the cut and this item starts there, so neither keeps an edge on that
		// side.
		part.HasBottomEdge = false;
		this.HasTopEdge = false;

		return part;
	}

	public override BreakPoint TrySplit(SplitRequest request, MeasureContext context)
	{
		double splitAt;
		double available;
		if (!TryVerticalSplit(request, context, SplitBehavior, out splitAt, out available))
		{
			return null;
		}
		if (!HasChildren)
		{
			return null;
		}
		IList<LayoutItem> list = Children;
		int index = -1;
		if (!LayoutElement.MoveToNextVisible(list, ref index))
		{
			return null;
		}
		bool splitInside;
		if (!LayoutElement.FindSplitItem(list, available, ref index, out splitInside))
		{
			return null;
		}
		// moved totals the room given up by pulling the cut upward, and it must reach
		// pendingHeight before a result is returned, so the Pending copies fit in the piece.
		// keptTogether gathers the rows the cut was moved above.
		double moved = 0;
		var keptTogether = new List<LayoutItem>();
		while (index >= 0)
		{
			if (request.portion == null)
			{
				while (index >= 0)
				{
					int i = index;
					for (; i >= 0; i--)
					{
						ILayoutRow row = (ILayoutRow)list[i];
						// A row whose Render is not reported by NotMergedPortion and whose RowSpan
						// reaches index is kept whole: the cut moves to its top and the search
						// goes on above it.
						if (!context.NotMergedPortion(list[i].Render) && (i + row.RowSpan - 1 >= index))
						{
							keptTogether.Add(list[i]);
							break;
						}
					}
					if (i < 0)
					{
						break;
					}
					splitInside = false;
					moved += available - list[i].Top;
					available = list[i].Top;
					index = i - 1;
				}
				if (!splitInside)
				{
					// Rows with a positive Level are not cut below either; the cut moves above
					// each of them.
					for (; index >= 0 && ((ILayoutRow)list[index]).Level > 0; index--)
					{
						moved += available - list[index].Top;
						available = list[index].Top;
					}
				}
			}
			if (index >= 0)
			{
				List<LayoutItem> pending = CollectSpannedRows(list, index);
				double pendingHeight = 0;
				if (pending != null)
				{
					foreach (LayoutItem item in pending)
					{
						pendingHeight += item.Height;
					}
				}
				if (splitInside)
				{
					LayoutItem item = list[index];
					while (splitInside)
					{
						// The row gets a request in its own coordinates, with W reduced by
						// pendingHeight and, when borders repeat, by BottomSpacing.
						SplitRequest innerRequest = default;
						innerRequest.D = available - item.Top;
						innerRequest.portion = request.portion;
						innerRequest.W = request.W - pendingHeight;
						if (this.Area.BordersSplitVertMode != default(BordersSplitMode))
						{
							innerRequest.W -= BottomSpacing;
						}
						BreakPoint innerBreak = item.TrySplit(innerRequest, context);
						// A refusing row fails an exact request; on a free request, the cut moves
						// above that row.
						if (innerBreak == null)
						{
							if (request.portion != null)
							{
								return null;
							}
							moved += available - list[index].Top;
							available = list[index].Top;
							index--;
							splitInside = false;
							continue;
						}
						// innerBreak.Position is relative to the row, so the row's Top is added.
						double position = innerBreak.Position + item.Top;
						moved += available - position;
						// For example, available 100, row Top 60 and inner Position 30 give
						// position 90 and add 10 to moved. With pendingHeight 10 that is enough,
						// and the result sits at 90 plus TopSpacing.
						if (DoubleExtensions.IsGreaterOrEqual(moved, pendingHeight))
						{
							return new ContainerSplitResult
							{
								Position = position + this.TopSpacing,
								Index = index,
								Outcome = innerBreak,
								Pending = pending
							};
						}
						// Otherwise, if the row's break lies below the shortfall, the cut is
						// raised by that shortfall and the row is asked again; if not, the cut
						// moves above the row.
						if (DoubleExtensions.IsGreater(innerBreak.Position, pendingHeight - moved))
						{
							available -= (pendingHeight - moved);
						}
						else
						{
							moved += (position - item.Top);
							available = item.Top;
							index--;
							splitInside = false;
						}
					}
				}
				else
				{
					// Enough room was freed, so the cut falls between rows at available.
					if (DoubleExtensions.IsGreaterOrEqual(moved, pendingHeight))
					{
						// Nothing would stay on this page, so the KeepTogether rows are released
						// through MarkNotMergedPortion before giving up.
						if (DoubleExtensions.IsLessOrEqual(available, 0))
						{
							foreach (LayoutItem item in keptTogether)
							{
								context.MarkNotMergedPortion(item.Render);
							}
							return null;
						}
						return new ContainerSplitResult
						{
							Position = available,
							Index = index,
							Outcome = null,
							Pending = pending
						};
					}
					if (request.portion != null)
					{
						return null;
					}
					// A free split retries inside the row, DefaultGap above its bottom.
					splitInside = true;
					available = list[index].Bottom - DefaultGap;
				}
			}
		}
		if (index <= 0)
		{
			// No cut was found, so the kept-together rows are released for a later try.
			foreach (LayoutItem item in keptTogether)
			{
				context.MarkNotMergedPortion(item.Render);
			}
		}
		return null;
	}

	public override void CollectBreaks(C1.Win.FlexReport.BraneLia report, PageBreakList breaks, double end, double position, double top, double bottom)
	{
		base.CollectBreaks(report, breaks, end, position, top, bottom);
		if (HasChildren)
		{
			IList<LayoutItem> list = this.Children;
			foreach (LayoutItem item in list)
			{
				ILayoutRow row = (ILayoutRow)item;
				// Each row reports breaks shifted by its offset inside this container, within
				// bounds narrowed by the top and bottom spacing.
				row.CollectRowBreaks(report, breaks, end, position + this.TopSpacing + item.Top, top + this.TopSpacing, bottom - this.BottomSpacing);
			}
		}
	}

	public void ResizeChildren(double width)
	{
		Width = width;
		if (!HasChildren)
		{
			return;
		}
		double contentWidth = this.ContentWidth;
		IList<LayoutItem> list = this.Children;
		foreach (LayoutItem item in list)
		{
			ILayoutRow row = (ILayoutRow)item;
			// Rows take the content width, which excludes the container's left and right spacing.
			row.SetRowWidth(contentWidth);
		}
	}

	protected class ContainerSplitResult : BreakPoint
	{
		public int Index;

		public BreakPoint Outcome;

		public List<LayoutItem> Pending;
	}
}
