/*
 * Lays out report sections onto pages and columns by moving a vertical cursor (currentY), the
 * lowest point reached (maxY), a column left edge and a label index inside a page layout state,
 * whose CursorY is the usable bottom limit. RenderReport drives a continuous run: BeginRun opens
 * data and scripts, then the report header, group levels or detail records and the report footer
 * flow one after another through RenderFlowSection and PlaceFlowSection. That run grows a single
 * page (paperSize) to fit everything, and CommitRenderedPage turns it into one document page
 * before EndRun releases resources. A paged path (ProcessSection, RenderSplittableSection,
 * StartNewPage, AdvanceSection) splits sections at break points and opens new pages or columns,
 * reserving room for page footers, repeating report footers and repeating group footers. Sticky
 * sections are queued by DeferSectionRendering until the pending set fits, then replayed with
 * their saved scope, bookmark and field values.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Document.Util;
using C1.Win.Interop;

namespace C1.Win.FlexReport
{
	public partial class BraneLia : C1DocumentSource, IC1Serializable, IGroupContext
	{
		/// <summary>
		/// Ends the current page or column and opens the next. In a multi-column Down layout with
		/// fillFully set and a free column left, it stays on the same page: group footers render,
		/// the column shifts right by one width, and the cursor returns to bottomSpaceLeft.
		/// Otherwise page footers render at the bottom (maxY for Down columns, currentY otherwise),
		/// the page is added and MaxPages is checked. A fresh PageLayoutState is then built with
		/// its header and all footer reservations applied.
		/// </summary>
		private void StartNewPage(bool fillFully)
		{
			int gPageIndex;
			int gPageNumber;

			Section gPageFooter;
			Section gReportFooter;
			DataScope gOldScope;

			// pageLayout is null only before the first page, which then gets page index 0, number
			// 1 and pageEndIndex 1.
			if(pageLayout != null)
			{
				double gBottom;

				if(pageLayout.Columns > 1 && columnLayoutMode == ColumnLayoutMode.Down)
				{
					RenderGroupFooters();
					// Example: with 3 columns and labelIndex 1 the next column starts at
					// columnLeft + Width; once labelIndex reaches 3 the code falls through to a
					// real page break using maxY as the bottom.
					if(fillFully && labelIndex < pageLayout.Columns)
					{
						++labelIndex;
						columnLeft += pageLayout.Width;
						currentY = bottomSpaceLeft;
						RenderRepeatingHeaders(false);
						// BodyBottom already carries the page footer, report footer and
						// Detail-kind reservations, so only the Footer-kind entries need to be
						// taken off again below.
						pageLayout.CursorY = pageLayout.BodyBottom;
						for(int i = 0; i < scopeCollection.Count; ++i)
						{
							GroupEntry gEntry = scopeCollection[i];
							// Footer-kind entries reserve space at the column bottom, so the
							// cursor limit is taken again from BodyBottom minus their offsets for
							// the new column.
							if (gEntry.Kind == GroupKind.Footer)
								pageLayout.CursorY -= gEntry.Offset;
						}
						// isRendering set true marks a fresh, still empty area; callers use it to
						// avoid opening yet another page for content that does not fit even at the
						// top.
						isRendering = true;
						return;
					}
					else
						gBottom = maxY;
				}
				else
					gBottom = currentY;

				RenderPageFooters(gBottom);
				AddPages(pageLayout);
				OnEndPage(pageLayout.ColumnSets[pageLayout.ColumnSets.Count - 1].ColumnCount);

				// A MaxPages of zero or less means no limit; once the page count reaches the limit
				// the run is aborted by exception.
				if(MaxPages > 0 && activeState.Pages.Count >= MaxPages)
					throw new RenderAbortException();

				// The new page index is one past the old one, and ColumnCount continues one past
				// the last column set of the finished page; pageEndIndex grows by one per page or
				// column set and is stored in Number.
				gPageIndex = pageLayout.PageIndex + 1;
				gPageNumber = pageLayout.ColumnSets[pageLayout.ColumnSets.Count - 1].ColumnCount + 1;
				++pageEndIndex;
			}
			else
			{
				gPageIndex = 0;
				gPageNumber = 1;
				pageEndIndex = 1;
			}

			// The layout is read once before the page-start script and again after it, so the
			// geometry and cursors reflect layout values as they stand after the script.
			pageLayout = new PageLayoutState();
			pageLayout.PageIndex = gPageIndex;
			pageLayout.InitializeFromLayout(layout);

			currentPage = new ColumnLayoutState();
			currentPage.ColumnIndex = 0;
			currentPage.ColumnCount = gPageNumber;
			currentPage.Number = pageEndIndex;
			currentPage.InitializeFromLayout(layout);

			pageLayout.ColumnSets.Add(currentPage);

			currentY = pageLayout.BodyTop;
			bottomSpaceLeft = currentY;
			maxY = pageLayout.BodyTop;
			columnLeft = currentPage.MarginLeft;
			labelIndex = 1;

			RunPageStartScript();

			pageLayout.InitializeFromLayout(layout);
			currentPage.InitializeFromLayout(layout);

			currentY = pageLayout.BodyTop;
			maxY = pageLayout.BodyTop;
			columnLeft = currentPage.MarginLeft;

			// The page header is drawn only outside the preparing pass, and while previewing only
			// for the AllPages and NotWithReportHdr settings. Its height then moves currentY and
			// BodyTop down, and bottomSpaceLeft records where later columns restart.
			if(!isPreparing)
			{
				if(!isPreviewing ||
					layout.PageHeader == HdrFtrEnum.AllPages ||
					layout.PageHeader == HdrFtrEnum.NotWithReportHdr)
				{
					sectionCollection.PageHeader.CalcSize(false, true);
					if(sectionCollection.PageHeader.Visible)
					{
						double gHeight;
						gHeight = sectionCollection.PageHeader.RenderHeight;

						// With horizontal splitting the header spans up to the page width less the
						// right margin; otherwise it spans all columns, e.g. margin 20, width 200
						// and 3 columns give a right edge of 620.
						if(BehaviorOptions.AllowHorizontalSplitting)
						{
							RenderSectionAt(
								sectionCollection.PageHeader,
								currentPage.MarginLeft,
								pageLayout.MarginTop,
								currentPage.Width - currentPage.MarginRight,
								gHeight);
						}
						else
						{
							RenderSectionAt(
								sectionCollection.PageHeader,
								currentPage.MarginLeft,
								pageLayout.MarginTop,
								currentPage.MarginLeft + pageLayout.Width * pageLayout.Columns,
								gHeight);
						}

						currentY += gHeight;
						bottomSpaceLeft = currentY;
						pageLayout.BodyTop += gHeight;
					}
				}
			}

			// Repeating headers are rendered after the page header so that they start below it.
			RenderRepeatingHeaders(true);

			gPageFooter = sectionCollection.PageFooter;
			gReportFooter = sectionCollection.Footer;
			// The page footer is measured under the report-wide scope, and the previous scope is
			// restored afterwards, so its size does not depend on the group scope active at the
			// break.
			gOldScope = dataScopeManager.SetDataScope(dataScope);
			gPageFooter.CalcSize(false, true);
			dataScopeManager.SetDataScope(gOldScope);

			// A shown page footer reserves its height by lowering both BodyBottom and CursorY,
			// e.g. BodyBottom 1000 with a 50-high footer gives 950.
			if(gPageFooter.Visible)
			{
				if(!isPreparing ||
					layout.PageFooter == HdrFtrEnum.AllPages ||
					layout.PageFooter == HdrFtrEnum.NotWithReportFtr)
				{
					if(!isPreviewing ||
						layout.PageFooter == HdrFtrEnum.AllPages ||
						layout.PageFooter == HdrFtrEnum.NotWithReportHdr)
					{
						pageLayout.HasBottomMargin = true;
						pageLayout.BodyBottom -= gPageFooter.RenderHeight;
						pageLayout.CursorY -= gPageFooter.RenderHeight;
					}
				}
			}
			// A visible report footer that repeats reserves its height the same way and sets
			// HasTopMargin.
			if(gReportFooter != null && gReportFooter.Visible && gReportFooter.Repeat)
			{
				pageLayout.HasTopMargin = true;
				pageLayout.BodyBottom -= gReportFooter.RenderHeight;
				pageLayout.CursorY -= gReportFooter.RenderHeight;
			}

			// Detail-kind group entries reserve space in both BodyBottom and CursorY. Footer-kind
			// entries lower only CursorY, which is why a column restart can take them off
			// BodyBottom again.
			foreach(GroupEntry gEntry in scopeCollection)
			{
				GroupKind gKind = gEntry.Kind;
				if(gKind == GroupKind.Detail)
				{
					pageLayout.CursorY -= gEntry.Offset;
					pageLayout.BodyBottom -= gEntry.Offset;
				}
				else if(gKind == GroupKind.Footer)
				{
					pageLayout.CursorY -= gEntry.Offset;
				}
			}

			isRendering = true;
		}

		/// <summary>
		/// Moves currentPage to the next existing column set of the page. If there is none, it
		/// appends a new set numbered after the last one, runs the page-start script, re-reads the
		/// layout and draws the page header at the top margin under the same conditions as
		/// StartNewPage. It does not change body top, cursors or footer reservations.
		/// </summary>
		private void AdvanceSection()
		{
			if(currentPage.ColumnIndex < pageLayout.ColumnSets.Count - 1)
			{
				currentPage = pageLayout.ColumnSets[currentPage.ColumnIndex + 1];
				return;
			}

			++pageEndIndex;

			int gColumnIndex = currentPage.ColumnIndex + 1;
			currentPage = new ColumnLayoutState();
			currentPage.InitializeFromLayout(layout);
			currentPage.ColumnIndex = gColumnIndex;

			currentPage.ColumnCount = pageLayout.ColumnSets[pageLayout.ColumnSets.Count - 1].ColumnCount + 1;
			currentPage.Number = pageEndIndex;

			pageLayout.ColumnSets.Add(currentPage);

			RunPageStartScript();

			currentPage.InitializeFromLayout(layout);

			if(!isPreparing)
			{
				if(!isPreviewing ||
					layout.PageHeader == HdrFtrEnum.AllPages ||
					layout.PageHeader == HdrFtrEnum.NotWithReportHdr)
				{
					sectionCollection.PageHeader.CalcSize(false, true);
					if(sectionCollection.PageHeader.Visible)
					{
						double gHeight = sectionCollection.PageHeader.RenderHeight;
						RenderSectionAt(
							sectionCollection.PageHeader,
							currentPage.MarginLeft,
							pageLayout.MarginTop,
							currentPage.Width - currentPage.MarginRight,
							gHeight);
					}
				}
			}
		}

		/// <summary>
		/// Measures the section and returns null when it is invisible, which callers take as
		/// nothing printed (ProcessSectionLayout and RenderFlowSection return false).
		/// </summary>
		private SectionBand BuildSectionLayout(Section section)
		{
			section.CalcSize(true, true);
			if(!section.Visible)
				return null;

			return section.RenderSection();
		}

		/// <summary>
		/// A band printed at the page bottom counts with its full height; otherwise rows are summed
		/// up to and including the first continued row, e.g. rows 10, 20 (continued) and 30 give
		/// 30.
		/// </summary>
		private double GetSectionHeight(SectionBand s)
		{
			if (s.PrintAtPageBottom)
				return s.Height;

			double height = 0;
			for (int i = 0; i < s.Rows.Count; ++i)
			{
				height += s.Rows[i].Height;
				if (s.Rows[i].IsContinued)
					break;
			}
			return height;
		}

		/// <summary>
		/// Stacks rows from beginIndex up to but not including endIndex in band-local coordinates
		/// at the band's content width, advancing curYPos by ref so a later call can continue, e.g.
		/// start 0 with heights 10 and 20 gives tops 0 and 10 and leaves 30.
		/// </summary>
		private void ArrangeRows(SectionBand s, int beginIndex, int endIndex, ref double curYPos)
		{
			double gWidth = s.ContentWidth;

			for(int i = beginIndex; i < endIndex; ++i)
			{
				SubSectionLayout gRow = s.Rows[i];
				gRow.Bounds = new Rect(0, curYPos, gWidth, gRow.Height);
				curYPos = curYPos + gRow.Height;
			}
		}

		/// <summary>
		/// Positions a band in a column between y0 and the limit defaultY1, then adds it to the
		/// column and tracks its fragments for the enclosing document contexts.
		/// </summary>
		private void PlaceSection(SectionBand s, ColumnLayoutState column, double x1, double y0, double x2, double defaultY1)
		{
			// A bottom-pinned band is clipped to the free height and ends at defaultY1, e.g. y0
			// 100, limit 500, height 80 gives top 420; a height of 600 is clipped to 400 with top
			// 100.
			if(s.PrintAtPageBottom)
			{
				double gMaxY1 = Math.Min(defaultY1 - y0, s.Height);
				s.Bounds = new Rect(x1, defaultY1 - gMaxY1, x2 - x1, gMaxY1);
				double gYPos = 0;
				ArrangeRows(s, 0, s.Rows.Count, ref gYPos);
			}
			else
			{
				int i = 0;
				for(i = 0; i < s.Rows.Count; ++i)
				{
					if(s.Rows[i].IsContinued)
						break;
				}

				// With no continued row the band keeps its natural height at y0.
				if(i >= s.Rows.Count)
				{
					s.Bounds = new Rect(x1, y0, x2 - x1, s.Height);
					double gYPos = 0;
					ArrangeRows(s, 0, s.Rows.Count, ref gYPos);
				}
				else
				{
					// With a continued row the band stretches down to the limit, and the rows
					// before it are stacked first.
					s.Bounds = new Rect(x1, y0, x2 - x1, defaultY1 - y0);
					double gCurYPos = 0;
					ArrangeRows(s, 0, i, ref gCurYPos);
					// If the continued row is shorter than the space left, it is pushed down to
					// end at the content bottom, e.g. content height 400, 100 used and a 50-high
					// row place it at 350.
					double gForceRowHeight = ((LayoutItem)s).ContentHeight;
					if(Rendering.DoubleExtensions.IsLess(s.Rows[i].Height, gForceRowHeight - gCurYPos))
						gCurYPos = gForceRowHeight - s.Rows[i].Height;
					ArrangeRows(s, i, s.Rows.Count, ref gCurYPos);
				}
			}

			column.Elements.Add(s);
			TrackBookmarkPosition(s);

			// Placing any band other than a page header or footer clears IsHidden on every group
			// entry.
			if(s.SectionKind != SectionTypeEnum.PageFooter && s.SectionKind != SectionTypeEnum.PageHeader)
			{
				foreach(GroupEntry gEntry in scopeCollection)
				{
					gEntry.IsHidden = false;
				}
			}
		}

		/// <summary>
		/// Across column layout: bands fill the columns side by side, and a new page opens only
		/// when the band does not fit and the page is not fresh. Each band goes into ColumnSets[0]
		/// between columnLeft and columnLeft plus one column width. After the last column the row
		/// wraps below the tallest band, e.g. 3 columns of width 200 at margin 20 use lefts 20, 220
		/// and 420.
		/// </summary>
		private void LayoutColumnSection(SectionBand s)
		{
			if(Rendering.DoubleExtensions.IsGreater(GetSectionHeight(s), pageLayout.CursorY - currentY)
				&& !isRendering)
				StartNewPage(false);

			RunPrintSectionScript(s.OwnerSection);

			s.OwnerSection.RenderSectionSetBorder(s);

			// The active scope and record bookmark are captured right before the band is placed.
			activeScope = CurrentDataScope;

			bookmarkIndex = currentData.GetBookmark();

			PlaceSection(s, pageLayout.ColumnSets[0], columnLeft, currentY,
				columnLeft + pageLayout.Width, pageLayout.CursorY);

			maxY = Math.Max(maxY, s.Bottom);
			if(labelIndex >= pageLayout.Columns)
			{
				labelIndex = 1;
				currentY = maxY;
				columnLeft = pageLayout.ColumnSets[0].MarginLeft;
				isRendering = false;
				return;
			}

			++labelIndex;
			columnLeft += pageLayout.Width;
		}

		/// <summary>
		/// Places a band from y0 with limit y1, using RenderFragmentPaged without column layout and
		/// the current column otherwise.
		/// </summary>
		private void PlaceSectionAt(SectionBand s, double y0, double y1)
		{
			if(columnLayoutMode == ColumnLayoutMode.None)
				RenderFragmentPaged(s, y0, y1);
			else
				PlaceSection(s, pageLayout.ColumnSets[0], columnLeft, y0, columnLeft + pageLayout.Width, y1);

			// A band that reaches below currentY means the area is no longer fresh, so isRendering
			// is cleared.
			if(Rendering.DoubleExtensions.IsGreater(s.Bottom, currentY))
				isRendering = false;

			currentY = s.Bottom;
			maxY = Math.Max(maxY, currentY);

			// Only single-column mode moves bottomSpaceLeft; column modes keep it as the top where
			// columns restart.
			if(columnLayoutMode == ColumnLayoutMode.None)
				bottomSpaceLeft = currentY;
		}

		/// <summary>
		/// Places a section across as many pages as needed. Each pass takes the free height as
		/// CursorY minus currentY and tries the section's break points first, asking TrySplit for a
		/// piece that fits. Otherwise it places the whole section when it fits, or splits it at the
		/// free height. After each split the first piece is placed, a new page starts, break points
		/// are gathered again for the remainder, and the loop repeats.
		/// </summary>
		private void RenderSplittableSection(SectionBand s)
		{
			BreakPoint gBreak;
			MeasureContext gMeasureContext = new MeasureContext(this);
			// gFirstOutputPending makes the print script, border, scope and bookmark capture run
			// once, before the first piece of the section is placed.
			bool gFirstOutputPending = true;
			while(true)
			{
				double gDesiredHeight = pageLayout.CursorY - currentY;

				if(fragmentListA.Count > 0
					&& Rendering.DoubleExtensions.IsLessOrEqual(fragmentListA[0].Offset, gDesiredHeight))
				{
					int i = 0;
					gBreak = null;
					for(i = 0; i < fragmentListA.Count
						&& Rendering.DoubleExtensions.IsLessOrEqual(fragmentListA[i].Offset, gDesiredHeight);
						++i)
					{
						// Each break within reach is offered with the height left beyond its
						// offset; the first that TrySplit accepts is used.
						gBreak = s.TrySplit(new SplitRequest(fragmentListA[i], gDesiredHeight - fragmentListA[i].Offset), gMeasureContext);
						if(gBreak != null)
							break;
					}

					if(gBreak != null)
					{
						if(gFirstOutputPending)
						{
							RunPrintSectionScript(s.OwnerSection);
							s.OwnerSection.RenderSectionSetBorder(s);
							gFirstOutputPending = false;
							activeScope = CurrentDataScope;
							bookmarkIndex = currentData.GetBookmark();
						}

						SectionBand gCurSection = (SectionBand) s.InsertPart(gBreak);
						PlaceSectionAt(gCurSection, currentY, pageLayout.CursorY);

						// The new page is started with fillFully true only for a Page-kind break.
						StartNewPage(fragmentListA[i].Kind == DrawMode.Page);

						fragmentListA.Clear();
						s.CollectBreaks(this, fragmentListA, s.Height, 0, 0, s.Height);
						fragmentListA.TrimEdges(s.Height);

						continue;
					}

					// When no split worked and the farthest break in reach lies exactly at the
					// free height, a fresh page takes the whole rest of the section; otherwise a
					// new page is opened and the loop retries. Index i is at least 1 here because
					// the first break was in reach.
					if(Rendering.DoubleExtensions.IsEqual(fragmentListA[i - 1].Offset, gDesiredHeight))
					{
						if(isRendering)
						{
							if(gFirstOutputPending)
							{
								RunPrintSectionScript(s.OwnerSection);
								s.OwnerSection.RenderSectionSetBorder(s);
								gFirstOutputPending = false;
								activeScope = CurrentDataScope;
								bookmarkIndex = currentData.GetBookmark();
							}

							PlaceSectionAt(s, currentY, pageLayout.CursorY);
							return;
						}

						StartNewPage(true);
						continue;
					}
				}

				// The remaining section fits completely, so it is placed and the method returns.
				if(s.FitsHeight(gDesiredHeight))
				{
					if(gFirstOutputPending)
					{
						RunPrintSectionScript(s.OwnerSection);
						s.OwnerSection.RenderSectionSetBorder(s);
						gFirstOutputPending = false;
						activeScope = CurrentDataScope;
						bookmarkIndex = currentData.GetBookmark();
					}
					PlaceSectionAt(s, currentY, pageLayout.CursorY);
					return;
				}

				// Without a usable break point the section is split at the free height itself.
				gBreak = s.TrySplit(new SplitRequest(gDesiredHeight, 0), gMeasureContext);
				if(gBreak != null)
				{
					if(gFirstOutputPending)
					{
						RunPrintSectionScript(s.OwnerSection);
						s.OwnerSection.RenderSectionSetBorder(s);
						gFirstOutputPending = false;
						activeScope = CurrentDataScope;
						bookmarkIndex = currentData.GetBookmark();
					}

					SectionBand gCurSection = (SectionBand) s.InsertPart(gBreak);
					PlaceSectionAt(gCurSection, currentY, pageLayout.CursorY);

					StartNewPage(true);

					fragmentListA.Clear();
					s.CollectBreaks(this, fragmentListA, s.Height, 0, 0, s.Height);
					fragmentListA.TrimEdges(s.Height);
				}
				else if(gMeasureContext.HasSomeNotMergedPortion())
				{
					if(isRendering)
						gMeasureContext.ClearMergedPortions();
					else
						StartNewPage(true);
				}
				else
				{
					if(isRendering)
						break;

					StartNewPage(true);
				}
			}

			if(gFirstOutputPending)
			{
				RunPrintSectionScript(s.OwnerSection);
				s.OwnerSection.RenderSectionSetBorder(s);
				gFirstOutputPending = false;
				activeScope = CurrentDataScope;
				bookmarkIndex = currentData.GetBookmark();
			}

			PlaceSectionAt(s, currentY, pageLayout.CursorY);
		}

		/// <summary>
		/// Lays out one measured band in the paged path and always returns true. A break owed by
		/// the previous band is applied first. Break points are then collected: a break before
		/// offset 0 is applied now, and a break after the full height is kept in reportPhase for
		/// the next band. Across multi-column layout uses the label grid; every other case goes
		/// through splitting.
		/// </summary>
		private bool ProcessSection(SectionBand report)
		{
			outlineTree.ProcessControlList(report);

			// Switching column mode on a multi-column page restarts at the left margin below the
			// lowest content.
			if(pageLayout.Columns > 1 && columnLayoutMode != report.Style)
			{
				currentY = maxY;
				columnLeft = pageLayout.ColumnSets[0].MarginLeft;
				columnLayoutMode = report.Style;
				labelIndex = 1;
			}

			PageBreakEntry gLeadingBreak = null;
			PageBreakEntry gTrailingBreak = null;

			// A Page break is skipped on a fresh page; a Column break is also taken when labels
			// were placed, e.g. labelIndex 2 after one label.
			if((reportPhase == DrawMode.Page && !isRendering) ||
				(reportPhase == DrawMode.Column && (!isRendering || labelIndex > 1)))
				StartNewPage(reportPhase == DrawMode.Page);

			fragmentListA.Clear();
			report.CollectBreaks(this, fragmentListA, report.Height, 0, 0, report.Height);

			if(fragmentListA.Count > 0)
			{
				if(Rendering.DoubleExtensions.IsEqual(fragmentListA[0].Offset, 0) && fragmentListA[0].IsBefore)
				{
					gLeadingBreak = fragmentListA[0];
					fragmentListA.RemoveAt(0);
				}

				if(fragmentListA.Count > 0
					&& Rendering.DoubleExtensions.IsEqual(fragmentListA[fragmentListA.Count - 1].Offset, report.Height)
					&& !fragmentListA[fragmentListA.Count - 1].IsBefore)
				{
					gTrailingBreak = fragmentListA[fragmentListA.Count - 1];
					fragmentListA.RemoveAt(fragmentListA.Count - 1);
				}
			}

			if(gLeadingBreak != null)
			{
				if((gLeadingBreak.Kind == DrawMode.Page && !isRendering) ||
					(gLeadingBreak.Kind == DrawMode.Column && (!isRendering || labelIndex > 1)))
					StartNewPage(gLeadingBreak.Kind == DrawMode.Page);
			}

			if(columnLayoutMode == ColumnLayoutMode.Across && layout.Columns > 1)
				LayoutColumnSection(report);
			else
				RenderSplittableSection(report);

			if(gTrailingBreak != null)
				reportPhase = gTrailingBreak.Kind;
			else
				reportPhase = DrawMode.None;

			ArrangeFragment(report);
			return true;
		}

		/// <summary>
		/// Returns false when the section is invisible and nothing is laid out.
		/// </summary>
		private bool ProcessSectionLayout(Section section)
		{
			SectionBand report = BuildSectionLayout(section);
			if(report == null)
				return false;

			return ProcessSection(report);
		}

		/// <summary>
		/// With grouping the first record comes from the group tree, otherwise from the handler
		/// itself; MoveToLastRecord mirrors this for the last record.
		/// </summary>
		private void MoveToFirstRecord()
		{
			if(groupNodeList == null || groupNodeList.Count <= 0)
			{
				currentData.MoveFirst();
				return;
			}
			currentData.SetBookmark(groupNodeList.GetFirstRecord());
		}

		private void MoveToLastRecord()
		{
			if(groupNodeList == null || groupNodeList.Count <= 0)
			{
				currentData.MoveLast();
				return;
			}
			currentData.SetBookmark(groupNodeList.GetLastRecord());
		}

		/// <summary>
		/// An empty dataFilePath, or a name that is not found among the data sources, leaves the
		/// report with the empty data handler and a report scope; the not-found case also reports
		/// an error. Otherwise the source is opened, the open script runs once the scope is set,
		/// and grouping runs when groups exist. Any failure is reported and falls back to the empty
		/// handler without running the open script again.
		/// </summary>
		private void OpenDataSource(string connectionString)
		{
			if (string.IsNullOrEmpty(dataFilePath))
			{
				dataSource = null;
				currentData = EmptyDataHandler.Instance;
				groupNodeList = null;
				dataScope = new ReportScope(this);
				dataScopeManager.SetDataScope(dataScope);
				RunReportOpenScript();
			}
			else
			{
				dataSource = dataSourceCollection.FindByName(dataFilePath);

				if (dataSource == null)
				{
					HandleReportError(new DataAccessException(string.Format(Strings.DataSourceNotFound, dataFilePath)), true);
					currentData = EmptyDataHandler.Instance;
					groupNodeList = null;
					dataScope = new ReportScope(this);
					dataScopeManager.SetDataScope(dataScope);
					RunReportOpenScript();
				}
				else
				{
					try
					{
						dataSource.Open(connectionString);
						currentData = dataSource.DataHandler;
						dataScope = new ReportScope(this);
						dataScopeManager.SetDataScope(dataScope);

						RunReportOpenScript();

						if (groupCollection.Count > 0)
						{
							try
							{
								groupNodeList = currentData.Execute(groupCollection.ToEnumerable(), dataScopeManager);
							}
							catch (DataAccessException)
							{
								// Data access errors pass through unchanged, while other grouping
								// errors are wrapped with the grouping message; both are then
								// caught by the outer handler.
								throw;
							}
							catch (Exception ex)
							{
								throw new Exception(string.Format(Strings.DataSourceGroupingError, ex.Message), ex);
							}
						}
					}
					catch(Exception ex)
					{
						HandleReportError(new DataAccessException(string.Format(Strings.DataSourceCanNotOpen, dataFilePath, ex.Message), ex), true);
						currentData = EmptyDataHandler.Instance;
						groupNodeList = null;
						dataScope = new ReportScope(this);
						dataScopeManager.SetDataScope(dataScope);
					}
				}
			}

			// Every branch ends here: the cursor moves to the first record, footer render fields
			// are cleared, and the no-data script runs when there are no records.
			MoveToFirstRecord();

			sectionCollection.Footer.ClearRenderFields();

			if (currentData.Empty)
				RunNoDataScript();
		}

		private void CloseDataSource()
		{
			if(dataSource != null)
			{
				dataSource.Close();
				dataSource = null;
			}
			currentData = null;
			groupNodeList = null;
		}

		/// <summary>
		/// Document contexts form a stack linked through Next; each push must be matched by a
		/// PopGroupContext, which unlinks the top and expects a non-null top.
		/// </summary>
		private void PushGroupContext(DocumentContext g)
		{
			g.Next = documentContext;
			documentContext = g;
		}

		private void PopGroupContext()
		{
			DocumentContext g = documentContext.Next;
			documentContext.Next = null;
			documentContext = g;
		}

		/// <summary>
		/// Resets every data source and recurses into the subreports held by either field type.
		/// </summary>
		private void ResetDataSources()
		{
			foreach(DataSource ds in dataSourceCollection)
			{
				ds.ResetAsParent();
			}

			foreach(FieldBase field in fields)
			{
				Field gField = field as Field;

				if(gField != null && gField.Subreport != null)
				{
					gField.Subreport.ResetDataSources();
				}
				else
				{
					SubreportField gSubreportField = field as SubreportField;
					if(gSubreportField != null && gSubreportField.Subreport != null)
					{
						gSubreportField.Subreport.ResetDataSources();
					}
				}
			}
		}

		/// <summary>
		/// Prepares a run: resets shared state under the same lock CommitRenderedPage uses, then
		/// sets up measurement, scripts, scopes and outline. Parameters are validated, and any
		/// error throws before data is opened. Styles and labels are prepared next, the data source
		/// is opened with a null connection string, global scripts are parsed and 1% progress is
		/// reported.
		/// </summary>
		private void BeginRun(IExecutionContext context)
		{
			lock(lockObject)
			{
				activeState.Reset();
			}
			cancel = false;
			MeasurementDevice gDevice = default;
			string gPrinterName = default;
			graphicsHolder = GraphicsHolder.FromDevice(defaultMeasurementDevice, defaultScriptName, ref gDevice, ref gPrinterName);
			InternalDocument.MeasurementDevice = gDevice;
			InternalDocument.MeasurementPrinterName = gPrinterName;
			textMeasurementContext = new C1DXTextMeasurementContext();
			bookmarkCounter = 0;
			ResetDataSources();
			scriptEngine.Reset();
			dataScopeManager.Reset();
			outlineTree = new PageState() { Report = this };
			StartReportScripts();

			List<ParameterValidationError> gValidationErrors;
			gValidationErrors = new List<ParameterValidationError>();
			InternalValidateParameters(gValidationErrors, context);
			if(gValidationErrors != null && gValidationErrors.Count > 0)
				throw new Exception(Strings.InvalidReportParameters);

			SortFields();
			primaryWatermark.InitializeStyleCache();
			overlayValue.InitializeStyleCache();

			foreach(Section section in sectionCollection)
			{
				section.CreateStyleObserver();
			}

			foreach(Group group in groupCollection)
			{
				group.UpdateOutlineLabel();
			}

			foreach (DataSource ds in dataSourceCollection)
			{
				ds.CheckRecursiveUnboundSources();
			}

			foreach(Parameter par in Parameters)
			{
				((ReportParameter)par).InvalidateValues();
			}

			OpenDataSource(null);
			ScopeStack.ParseGlobalScripts();
			context.LongOperationThrowIfCancelled(0.01);
		}

		/// <summary>
		/// Undoes BeginRun: scopes and scripts are reset before the data source closes, then
		/// caches, observers and labels are released. The graphics holder and text measurement
		/// context are disposed and set to null, so a second call skips them.
		/// </summary>
		private void EndRun()
		{
			dataScopeManager.Reset();
			scriptEngine.Reset();
			CloseDataSource();

			outlineTree = new PageState() { Report = this };
			primaryWatermark.ResetStyleCache();
			overlayValue.ResetStyleCache();
			foreach(Section section in sectionCollection)
			{
				section.ReleaseStyleObserver();
			}

			foreach(Group group in groupCollection)
			{
				group.ReleaseOutlineLabel();
			}

			foreach (DataSource ds in dataSourceCollection)
			{
				ds.ResetUnboundSourceInfo();
			}

			foreach(Parameter par in Parameters)
			{
				ReportParameter rp = (par as ReportParameter);
				rp.Refresh();
			}

			if(graphicsHolder != null)
			{
				graphicsHolder.Dispose();
				graphicsHolder = null;
			}

			if(textMeasurementContext != null)
			{
				(textMeasurementContext as IDisposable).Dispose();
				textMeasurementContext = null;
			}
		}

		/// <summary>
		/// Records the first fragment of the innermost document context and moves the last fragment
		/// of it and of every enclosing context, so each group spans everything placed while it is
		/// open. Page headers and footers are ignored.
		/// </summary>
		private void TrackBookmarkPosition(SectionBand macroSection)
		{
			if(documentContext == null
				|| macroSection.SectionKind == SectionTypeEnum.PageHeader
				|| macroSection.SectionKind == SectionTypeEnum.PageFooter)
				return;

			if(documentContext.FirstFragment == null)
				documentContext.FirstFragment = macroSection.AreaFragment;

			documentContext.LastFragment = macroSection.AreaFragment;
			for(DocumentContext g = documentContext.Next; g != null; g = g.Next)
				g.LastFragment = macroSection.AreaFragment;
		}

		/// <summary>
		/// Continuous placement with no page limit: the band sits at (x1, y1) at its natural
		/// height, and paperSize grows to cover its right and bottom edges.
		/// </summary>
		private void PlaceSectionInLayout(SectionBand report, double x1, double y1, double xSize)
		{
			outlineTree.ProcessControlList(report);
			report.Bounds = new Rect(x1, y1, xSize, report.Height);

			double gCurYPos = 0;
			ArrangeRows(report, 0, report.Rows.Count, ref gCurYPos);
			pageLayout.ColumnSets[0].Elements.Add(report);

			paperSize.Width = Math.Max(paperSize.Width, report.Right);
			paperSize.Height = Math.Max(paperSize.Height, report.Bottom);

			TrackBookmarkPosition(report);
		}

		/// <summary>
		/// Flow placement. Without column layout the width is the larger of all columns together
		/// and the band; column modes use one column width. Across layout wraps labels like
		/// LayoutColumnSection, and any other mode moves currentY and maxY to the band bottom.
		/// </summary>
		private bool PlaceFlowSection(SectionBand report)
		{
			if(pageLayout.Columns > 1 && columnLayoutMode != report.Style)
			{
				currentY = maxY;
				columnLeft = pageLayout.ColumnSets[0].MarginLeft;
				columnLayoutMode = report.Style;
				labelIndex = 1;
			}

			if(columnLayoutMode == ColumnLayoutMode.None)
				PlaceSectionInLayout(report, columnLeft, currentY,
					Math.Max(pageLayout.Width * pageLayout.Columns, report.Width));
			else
				PlaceSectionInLayout(report, columnLeft, currentY, pageLayout.Width);

			if(columnLayoutMode == ColumnLayoutMode.Across && layout.Columns > 1)
			{
				maxY = Math.Max(maxY, report.Bottom);
				if(labelIndex >= pageLayout.Columns)
				{
					labelIndex = 1;
					currentY = maxY;
					columnLeft = pageLayout.ColumnSets[0].MarginLeft;
					isRendering = false;
				}
				else
				{
					++labelIndex;
					columnLeft += pageLayout.Width;
				}
			}
			else
			{
				currentY = report.Bottom;
				maxY = currentY;
				if(columnLayoutMode == ColumnLayoutMode.None)
					bottomSpaceLeft = currentY;
			}

			ArrangeFragment(report);
			return true;
		}

		/// <summary>
		/// Returns false for an invisible section; otherwise the print script and border run before
		/// placement.
		/// </summary>
		private bool RenderFlowSection(Section section)
		{
			SectionBand report = BuildSectionLayout(section);
			if(report == null)
				return false;

			RunPrintSectionScript(section);
			section.RenderSectionSetBorder(report);
			return PlaceFlowSection(report);
		}

		/// <summary>
		/// In continuous output the page header and footer print once as flow bands. The print
		/// script runs before the suppression checks, so it runs even when the band is then
		/// dropped. A NotWithReportHdr setting is dropped when the report header printed,
		/// NotWithReportFtr when the report footer printed, and NotWithReportHdrFtr in either case.
		/// </summary>
		private bool PrintPageHeaderFooter(Section section, HdrFtrEnum sectionType, bool bIsPageHeaderDone, bool bIsPageFooterDone)
		{
			section.CalcSize(false, true);
			if(!section.Visible)
				return false;

			RunPrintSectionScript(section);

			if(bIsPageHeaderDone)
			{
				if(sectionType == HdrFtrEnum.NotWithReportHdr || sectionType == HdrFtrEnum.NotWithReportHdrFtr)
					return false;
			}

			if(bIsPageFooterDone)
			{
				if(sectionType == HdrFtrEnum.NotWithReportFtr || sectionType == HdrFtrEnum.NotWithReportHdrFtr)
					return false;
			}

			SectionBand report = section.RenderSection();
			if(report == null)
				return false;

			section.RenderSectionSetBorder(report);
			return PlaceFlowSection(report);
		}

		/// <summary>
		/// Prints one group node and everything under it. It positions the handler on the group's
		/// first record, pushes the group scope, document context and outline node, prints the
		/// header, then recurses into the children or prints the records at the deepest level.
		/// Afterwards it prints the footer and pops the pushed state in reverse order. Only the
		/// last child inherits lastSibling.
		/// </summary>
		private void PrintGroupLevel(IExecutionContext context, GroupCollection groups, int index, GroupNode node,
			bool lastSibling, BookmarkRange layoutingContext)
		{
			Group group = groups[index];
			group.RefreshOutlineLabel();
			layoutingContext.Handler.SetBookmark(node.List.GetFirstRecord());
			GroupDataScope s = new GroupDataScope(group, group.Name, node, layoutingContext.Handler);
			dataScopeManager.PushDataScope(s);

			PushGroupContext(new DocumentContext() { Group = group });

			group.SectionFooter.ClearRenderFields();

			NestedElement tempTree = NestedElement.Create(group.OutlineLabel, group.Name, group.OutlineParent);
			if(tempTree != null)
				outlineTree.PushElement(tempTree, null);

			RenderFlowSection(group.SectionHeader);
			if(index < groups.Count - 1)
			{
				GroupNodeList gChildren = (GroupNodeList) node.List;
				for(int i = 0; i < gChildren.Count - 1; ++i)
				{
					PrintGroupLevel(context, groups, index + 1, gChildren[i], false, layoutingContext);
				}
				PrintGroupLevel(context, groups, index + 1, gChildren[gChildren.Count - 1], lastSibling, layoutingContext);
			}
			else
			{
				PrintRecords(context, s.DataHandler, layoutingContext);
			}

			// Fields in this group's level or deeper, plus the detail section, reset their running sums
			// after the group, e.g. index 1 gives sections 8 and up.
			int gIndex = index * 2 + 6;
			foreach(FieldBase field in fields)
			{
				if((int)field.Section >= gIndex || field.Section == SectionTypeEnum.Detail)
					field.ResetRunningSum();
			}

			// Moving to the last record before the footer lets footer fields see the group's final
			// record.
			s.DataHandler.MoveLast();
			RenderFlowSection(group.SectionFooter);

			if(tempTree != null)
				outlineTree.PopElement();
			PopGroupContext();
			dataScopeManager.PopDataScope();
		}

		/// <summary>
		/// Renders the detail section per record, and keeps rendering after the end of the data
		/// until RecordsPerPage rows are done, e.g. RecordsPerPage 5 with 3 records gives 5 detail
		/// renders.
		/// </summary>
		private void PrintRecords(IExecutionContext context, DataHandler curDataHandler, BookmarkRange layoutingContext)
		{
			int gCount = 0;
			int gRowsPerPage = this.RecordsPerPage;
			Section gCurSection = sectionCollection.Detail;
			curDataHandler.MoveFirst();

			while(!curDataHandler.EOF() || gCount < gRowsPerPage)
			{
				RenderFlowSection(gCurSection);
				++gCount;
				++layoutingContext.Start;
				// Start counts records across all groups, and progress maps into 0.1 to 0.9, e.g.
				// 50 of 100 reports 0.5.
				if(layoutingContext.Start <= layoutingContext.End)
					context.LongOperationThrowIfCancelled(0.1 + 0.8 * layoutingContext.Start / layoutingContext.End);
				curDataHandler.MoveNext();
			}
		}

		/// <summary>
		/// Builds the single continuous page under the lock. The first call creates the page, its
		/// render section and the root fragment; later calls reuse Pages[0]. The page size comes
		/// from paperSize, with width at least the column page width. Each band's render object is
		/// attached once (while it has no owner) as page header, page footer or child object, and
		/// every band fragment is added. Page events fire after the lock with a count of 1.
		/// </summary>
		private void CommitRenderedPage()
		{
			lock(lockObject)
			{
				ColumnLayoutState gPageLayout = pageLayout.ColumnSets[0];
				C1Page gCurPage;
				RenderSection section;
				RenderSectionFragment fragment;
				if(activeState.Pages.Count <= 0)
				{
					gCurPage = new C1Page(InternalDocument);
					gCurPage.Owner = this;
					gCurPage.PageIndex = 0;
					gCurPage.X = 0;
					gCurPage.Y = 0;
					gCurPage.PageNo = gPageLayout.ColumnCount;
					gCurPage.PageCount = gPageLayout.Number;
					gCurPage.Margins = new Thickness(0, 0, 0, 0);

					section = new RenderSection();
					activeState.Document.Body.Sections.Add(section);

					fragment = new RenderSectionFragment(section);
					gCurPage.Fragments.Add(fragment);
				}
				else
				{
					gCurPage = activeState.Pages[0];
					section = activeState.Document.Body.Sections[0];
					fragment = (RenderSectionFragment) gCurPage.Fragments[0];
				}
				gCurPage.FullWidth = Math.Max(paperSize.Width, currentPage.Width);
				gCurPage.FullHeight = paperSize.Height;
				fragment.Bounds = new Rect(0, 0, gCurPage.FullWidth, gCurPage.FullHeight);

				foreach(SectionBand report in gPageLayout.Elements)
				{
					RenderObject gArea = report.Area;
					if(gArea.Owner == null)
					{
						if(report.SectionKind == SectionTypeEnum.PageHeader)
							section.PageLayouts.Default.PageHeader = gArea;
						else if(report.SectionKind == SectionTypeEnum.PageFooter)
							section.PageLayouts.Default.PageFooter = gArea;
						else
							section.ChildObjects.Add(gArea);
					}
					fragment.ChildFragments.Add(report.AreaFragment);
				}

				RenderFragment bgFragment = primaryWatermark.GetRenderFragment(gCurPage, "Watermark");
				if (bgFragment != null)
					section.PageLayouts.Default.Watermark = bgFragment.RenderObject;

				activeState.Pages.Add(gCurPage);
			}

			if(firePageEvents)
			{
				base.PageCount = 1;
				base.FirePageCountChanged();
				OnPagesLoaded(0, 1);
			}
		}

		/// <summary>
		/// Runs the continuous render: one page set up with InitializeEmpty and re-read after the
		/// page-start script, then header, page header, data, footer and page footer in that order.
		/// Empty data prints the detail once; grouped data walks the top-level groups, with only
		/// the last marked as last sibling. The finally block ends scripts and releases the run
		/// even after cancellation or abort, and clears per-run state.
		/// </summary>
		private void RenderReport(IExecutionContext context)
		{
			try
			{
				deferredRenders = new List<DeferredAction>();
				BeginRun(context);
				paperSize = C1.Win.Document.Utils.ZeroSize;
				pageLayout = new PageLayoutState();
				pageLayout.PageIndex = 0;
				pageLayout.InitializeEmpty(layout);
				currentPage = new ColumnLayoutState();
				currentPage.ColumnIndex = 0;
				currentPage.ColumnCount = 1;
				currentPage.Number = pageEndIndex;
				currentPage.InitializeEmpty(layout);
				pageLayout.ColumnSets.Add(currentPage);

				currentY = pageLayout.BodyTop;
				bottomSpaceLeft = currentY;
				maxY = pageLayout.BodyTop;
				columnLeft = currentPage.MarginLeft;
				labelIndex = 1;
				RunPageStartScript();
				pageLayout.InitializeEmpty(layout);
				currentPage.InitializeEmpty(layout);

				currentY = pageLayout.BodyTop;
				maxY = pageLayout.BodyTop;
				columnLeft = currentPage.MarginLeft;

				MoveToFirstRecord();

				bool gIsReportFooterDone = false;
				bool gIsReportHeaderDone = RenderFlowSection(sectionCollection.Header);
				context.LongOperationThrowIfCancelled(0.05);
				PrintPageHeaderFooter(sectionCollection.PageHeader, layout.PageHeader, gIsReportHeaderDone, gIsReportFooterDone);
				context.LongOperationThrowIfCancelled(0.1);
				// Comparing with EmptyDataHandler.Instance detects the fallback set by
				// OpenDataSource.
				if(currentData == EmptyDataHandler.Instance)
					RenderFlowSection(sectionCollection.Detail);
				else
				{
					BookmarkRange gLayoutingContext = new BookmarkRange() { End = currentData.Count, Handler = currentData };

					if(groupNodeList != null)
					{
						for(int i = 0; i < groupNodeList.Count - 1; ++i)
						{
							PrintGroupLevel(context, groupCollection, 0, groupNodeList[i], false, gLayoutingContext);
						}
						PrintGroupLevel(context, groupCollection, 0, groupNodeList[groupNodeList.Count - 1], true, gLayoutingContext);
					}
					else
						PrintRecords(context, currentData, gLayoutingContext);
				}

				MoveToLastRecord();
				gIsReportFooterDone = RenderFlowSection(sectionCollection.Footer);
				PrintPageHeaderFooter(sectionCollection.PageFooter, layout.PageFooter, gIsReportHeaderDone, gIsReportFooterDone);
				CommitRenderedPage();
				OnEndPage(1);
				// The page count is known now: page-number expressions are evaluated for good.
				dataScopeManager.SecondPass = true;
				// Deferred actions run only after SecondPass is set, so they see second-pass
				// values.
				foreach(DeferredAction action in deferredRenders)
				{
					action.Apply(this);
				}
				InternalDocument.DocumentInfo = reportInfo.ConvertToC1DocumentInfo();
			}
			finally
			{
				EndReportScripts();
				EndRun();
				pageLayout = null;
				currentPage = null;
				documentContext = null;
				deferredRenders = null;
				defaultStyle = null;
				headerStyle = null;
				errorStyle = null;
			}
		}

		/// <summary>
		/// Returns true if the remaining height on the current page/column
		/// is enough for the pending sections.
		/// </summary>
		private bool CanFitPendingSections(List<RenderContext.SectionRenderInfo> stickySections)
		{
			// Sums visible heights and fails as soon as the total passes the free height, e.g. 300
			// free with 100, 150 and 80 fails at 330. A visible entry followed by another visible
			// one fails if it or any part prints at the bottom. The last one fails when some part
			// prints at the bottom but not at subsection level. An empty list fits.
			double gTotalHeight = 0;
			double gAvailableHeight = pageLayout.CursorY - currentY;
			int i = 0;
			while(i < stickySections.Count)
			{
				RenderContext.SectionRenderInfo gSection = stickySections[i];
				if(!gSection.IsVisible)
				{
					++i;
					continue;
				}

				gTotalHeight += gSection.Height;

				if(Rendering.DoubleExtensions.IsGreater(gTotalHeight, gAvailableHeight))
					return false;

				++i;
				while(i < stickySections.Count && !stickySections[i].IsVisible)
					++i;

				if(i < stickySections.Count)
				{
					if(gSection.PrintAtBottom || gSection.AnyPrintAtBottom)
						return false;
				}
				else
				{
					if(gSection.AnyPrintAtBottom && !gSection.SubSectionPrintAtBottom)
						return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Stores each Reports/Report node's XML in customFieldMap under its Name text, with a
		/// later duplicate name replacing an earlier one; nodes without a Name are skipped but
		/// still returned.
		/// </summary>
		private XmlNodeList IndexReportNodes(XmlDocumentWrapperBase wrapper)
		{
			XmlNodeList gNodeList = wrapper.Document.SelectNodes("Reports/Report");
			foreach (XmlNode node in gNodeList)
			{
				string gName = node.SelectSingleNode("Name")?.InnerText;
				if (gName != null)
					customFieldMap[gName] = node.OuterXml;
			}
			return gNodeList;
		}

		/// <summary>
		/// Replays queued sections in order, restoring for each its scope, bookmark, document
		/// context, scope depth (capped at scopeCollection.Count) and saved field values. The queue
		/// is then cleared and its Type reset to Undefined. The bookmark read from the scope active
		/// on entry is written to the scope active after the replay.
		/// </summary>
		private void ReplayDeferredSections(RenderContext stickyGroup)
		{
			int gOldPos = dataScopeManager.DataScope.DataHandler.GetBookmark();

			foreach(RenderContext.SectionRenderInfo item in stickyGroup.Entries)
			{
				dataScopeManager.SetDataScope(item.Scope);
				item.Handler.SetBookmark(item.Bookmark);
				documentContext = item.Options;
				scopeCollection.Depth = Math.Min(item.Stamp, scopeCollection.Count);
				if(item.FieldValues != null)
					foreach(Tuple<FieldBase, object> fs in item.FieldValues)
						fs.Item1.SetRenderValue(fs.Item2);

				ProcessSectionLayout(item.Section);
			}

			stickyGroup.Entries.Clear();
			stickyGroup.Type = SectionTypeEnum.Undefined;
			dataScopeManager.DataScope.DataHandler.SetBookmark(gOldPos);
		}

		/// <summary>
		/// With no sticky group active the section is laid out at once and its result returned.
		/// Otherwise its non-null field values are saved, it is measured and queued, and false is
		/// returned. If the queue fits, it replays only when this section's Type matches the
		/// group's Type; otherwise it waits. If the queue does not fit, a new page starts with the
		/// scope depth set to the first entry's stamp, the depth is restored, and all entries
		/// replay there.
		/// </summary>
		private bool DeferSectionRendering(Section templateSection, RenderContext stickyGroup, DataHandler dataHandler)
		{
			if(stickyGroup.Type == SectionTypeEnum.Undefined)
				return ProcessSectionLayout(templateSection);

			List<Tuple<FieldBase, object>> backupFormattingStateList = null;

			foreach (FieldBase fe in templateSection.Fields)
			{
				object s = fe.GetRenderValue();
				if (s != null)
				{
					if (backupFormattingStateList == null)
						backupFormattingStateList = new List<Tuple<FieldBase, object>>();
					backupFormattingStateList.Add(new Tuple<FieldBase, object>(fe, s));
				}
			}

			templateSection.CalcSize(false, true);
			stickyGroup.Entries.Add(new RenderContext.SectionRenderInfo(this, dataHandler, templateSection, backupFormattingStateList));

			if(CanFitPendingSections(stickyGroup.Entries))
			{
				if(templateSection.Type == stickyGroup.Type)
					ReplayDeferredSections(stickyGroup);
			}
			else
			{
				int gOldDepth = scopeCollection.Depth;
				scopeCollection.Depth = stickyGroup.Entries[0].Stamp;
				StartNewPage(true);
				scopeCollection.Depth = gOldDepth;
				ReplayDeferredSections(stickyGroup);
			}

			return false;
		}

		/// <summary>
		/// Builds a hidden GroupEntry for a group. It stays at zero offset with Kind unset when the
		/// footer is invisible or not repeating, or when a multi-column non-Down layout uses the
		/// footer's column layout. Otherwise the footer is measured at the scope's last record, and
		/// the scope is restored on dispose. A column-layout footer on a multi-column page becomes
		/// Footer kind and lowers only CursorY; any other becomes Detail kind and lowers both, e.g.
		/// a 40-high footer takes CursorY from 900 to 860.
		/// </summary>
		private GroupEntry MeasureGroupFooter(Group group, DataScope scope)
		{
			GroupEntry gEntry = new GroupEntry() { Group = group, Scope = scope, IsHidden = true };
			Section gFooter = group.SectionFooter;
			if(!gFooter.Visible || !gFooter.Repeat)
				return gEntry;

			if(pageLayout.Columns > 1 && gFooter.UseColumnLayout && this.Layout.ColumnLayout != ColumnLayoutEnum.Down)
				return gEntry;

			using(ScopeRestorer gRestorer = new ScopeRestorer(dataScopeManager, scope))
			{
				scope.DataHandler.MoveLast();
				gFooter.CalcSize(false, true);
				gEntry.Offset = gFooter.RenderHeight;
			}

			if(pageLayout.Columns > 1 && gFooter.UseColumnLayout)
			{
				gEntry.Kind = GroupKind.Footer;
				pageLayout.CursorY = pageLayout.CursorY - gEntry.Offset;
			}
			else
			{
				gEntry.Kind = GroupKind.Detail;
				pageLayout.BodyBottom = pageLayout.BodyBottom - gEntry.Offset;
				pageLayout.CursorY = pageLayout.CursorY - gEntry.Offset;
			}
			return gEntry;
		}
	}
}
