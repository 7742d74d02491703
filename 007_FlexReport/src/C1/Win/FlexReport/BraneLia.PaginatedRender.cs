/*
 * Lays out a report and its nested reports in two passes that share the same data-scope,
 * group-context and outline bookkeeping. RenderReportBody drives the paginated pass. It sizes the
 * report footer on the last record, places the report and page headers, and walks the group tree
 * through RenderGroupNodes down to RenderDetailRecords. It then adds footers and pages and replays
 * the deferred renders once the page count is known. RunReport drives a collecting pass that adds
 * fragments to renderState through CollectGroup, CollectRecords and CollectSection, with a
 * ColumnState tracking rows of columns and keep-together ranges. Both passes push one data scope
 * and group context per group, pop them in reverse order, and clear per-run fields in finally
 * blocks.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using C1.Win.FlexReport.Rendering;
using C1.Win.FlexReport.ScriptEngine;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Document.Util;
using C1.Util.Licensing;

namespace C1.Win.FlexReport
{
	public partial class BraneLia : C1DocumentSource, IC1Serializable, IGroupContext
	{
		#region Rendering

		/// <summary>
		/// Renders one group node and everything below it, recursing once per group level, and
		/// returns true when the detail level padded a page with empty records. The last child at
		/// each level inherits nextNodeLast, so only the final node of the whole tree sees true.
		/// Scopes, group context, outline entry and scopeCollection entry are pushed before the
		/// children and removed after the footer, in reverse order. That keeps nested calls
		/// balanced.
		/// </summary>
		private bool RenderGroupNodes(IExecutionContext context, GroupCollection groups, int groupIndex, GroupNode nextNode, bool nextNodeLast, RenderContext ri)
		{
			Group group = groups[groupIndex];
			group.RefreshOutlineLabel();
			// Keep-together only changes ri.Type during the first pass and while nothing is being
			// rendered yet. KeepFirstDetail targets the Detail type. KeepWholeGroup switches a
			// Detail or Undefined type to this group's footer type, so the group is held until its
			// footer.
			if (this.reportPhase == DrawMode.None)
			{
				KeepTogetherEnum keepTogether = group.KeepTogether;
				if (keepTogether != KeepTogetherEnum.KeepWholeGroup)
				{
					if (keepTogether == KeepTogetherEnum.KeepFirstDetail && !this.isRendering)
					{
						ri.Type = SectionTypeEnum.Detail;
					}
				}
				else if (!this.isRendering)
				{
					if (ri.Type == SectionTypeEnum.Detail || ri.Type == SectionTypeEnum.Undefined)
					{
						ri.Type = group.SectionFooter.Type;
					}
				}
			}
			// Positions the handler on the group's first record before the scope is built, so the
			// header is evaluated against that record.
			ri.Handler.SetBookmark(nextNode.List.GetFirstRecord());
			GroupDataScope v = new GroupDataScope(group, group.Name, nextNode, ri.Handler);
			this.dataScopeManager.PushDataScope(v);
			this.PushGroupContext(new DocumentContext { Group = group });
			group.SectionFooter.ClearRenderFields();
			NestedElement outlineEntry = NestedElement.Create(group.OutlineLabel, group.Name, group.OutlineParent);
			if (outlineEntry != null)
			{
				this.outlineTree.PushElement(outlineEntry, null);
			}
			// The footer is measured before the header is deferred. The resulting entry's Kind and
			// Offset adjust the page cursor after the children are rendered.
			GroupEntry groupEntry = this.MeasureGroupFooter(group, v);
			this.scopeCollection.Add(groupEntry);
			// isRendering is captured before the header is deferred. When the header repeats and
			// rendering was already on, it is set again afterwards.
			bool keepTogetherActive = this.isRendering;
			if (this.DeferSectionRendering(group.SectionHeader, ri, ri.Handler) && group.SectionHeader.Repeat && keepTogetherActive)
			{
				this.isRendering = true;
			}
			this.scopeCollection.Depth++;
			bool result;
			if (groupIndex < groups.Count - 1)
			{
				bool breakAsked = false;
				GroupNodeList nodes = (GroupNodeList)nextNode.List;
				// All children but the last are rendered as not-last. Results are OR-ed, so one
				// padded page anywhere below makes this group report true.
				for (int i = 0; i < nodes.Count - 1; i++)
				{
					breakAsked |= this.RenderGroupNodes(context, groups, groupIndex + 1, nodes[i], false, ri);
				}
				breakAsked |= this.RenderGroupNodes(context, groups, groupIndex + 1, nodes[nodes.Count - 1], nextNodeLast, ri);
				result = breakAsked;
			}
			else
			{
				result = this.RenderDetailRecords(context, v.DataHandler, ri);
			}
			// Running sums are reset by comparing the numeric section type against a threshold
			// that grows with depth: 6 for group index 0 and 8 for index 1. Deeper groups
			// therefore clear fewer section types, and Detail fields are always cleared.
			int firstClearedType = groupIndex * 2 + 6;
			foreach (FieldBase item in this.fields)
			{
				if ((int)item.Section >= firstClearedType || item.Section == SectionTypeEnum.Detail)
				{
					item.ResetRunningSum();
				}
			}
			// A Footer entry moves only the cursor by its offset. A Detail entry moves both the
			// cursor and the body bottom. Any other kind leaves the page layout unchanged.
			GroupKind kind = groupEntry.Kind;
			if (kind != GroupKind.Detail)
			{
				if (kind == GroupKind.Footer)
				{
					this.pageLayout.CursorY += groupEntry.Offset;
				}
			}
			else
			{
				this.pageLayout.CursorY += groupEntry.Offset;
				this.pageLayout.BodyBottom += groupEntry.Offset;
			}
			// Moves to the group's last record so the footer's expressions see the final row of
			// the group.
			v.DataHandler.MoveLast();
			this.DeferSectionRendering(group.SectionFooter, ri, ri.Handler);
			this.scopeCollection.RemoveAt(this.scopeCollection.Count - 1);
			this.scopeCollection.Depth--;
			if (outlineEntry != null)
			{
				this.outlineTree.PopElement();
			}
			this.PopGroupContext();
			this.dataScopeManager.PopDataScope();
			// After a padded page, only top-level groups that are not the last node start a fresh
			// page. Inner groups and the final node do not.
			if (result && !nextNodeLast && groupIndex <= 0)
			{
				this.StartNewPage(true);
			}
			return result;
		}

		/// <summary>
		/// Defers one Detail section per record of the handler and returns true only when a partly
		/// filled page was padded up to RecordsPerPage. A RecordsPerPage of zero or less disables
		/// both the page breaks and the padding.
		/// </summary>
		private bool RenderDetailRecords(IExecutionContext context, DataHandler dataHandler, RenderContext ri)
		{
			int recordsOnPage = 0;
			int recordsPerPage = this.RecordsPerPage;
			Section detail = this.sectionCollection.Detail;
			dataHandler.MoveFirst();
			while (!dataHandler.EOF())
			{
				// The page break is checked before rendering, so it only happens when another
				// record follows a full page. For example, with 10 per page and exactly 10
				// records, no extra page is started.
				if (recordsPerPage > 0 && recordsOnPage == recordsPerPage)
				{
					using (new DataHandlerScope(dataHandler))
					{
						this.StartNewPage(true);
						recordsOnPage = 0;
					}
				}
				this.DeferSectionRendering(detail, ri, dataHandler);
				recordsOnPage++;
				ri.StartIndex++;
				// Progress runs from 0.1 to 0.9 across the records. At record 50 of 200 it reports
				// 0.1 + 0.8 × 50 / 200 = 0.3, and it throws if the operation was cancelled.
				context.LongOperationThrowIfCancelled(0.1 + 0.8 * ri.StartIndex / ri.EndIndex);
				dataHandler.MoveNext();
				// Each open group scope whose handler is a different object is advanced too, so
				// outer scopes stay on the same row as the detail handler.
				foreach (GroupEntry groupEntry in this.scopeCollection)
				{
					if (groupEntry.Scope.DataHandler != dataHandler)
					{
						groupEntry.Scope.DataHandler.MoveNext();
					}
				}
			}
			// Fills the rest of the page with empty detail sections. With 10 per page and 23
			// records, 3 remain on the last page, so 7 are added. Zero records with a positive
			// RecordsPerPage adds nothing, because recordsOnPage is reset only after a full page.
			if (recordsPerPage > 0 && recordsOnPage < recordsPerPage)
			{
				for (int i = recordsOnPage; i < recordsPerPage; i++)
				{
					this.DeferSectionRendering(detail, ri, dataHandler);
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Skips label positions when printing labels across more than one column. With LabelOffset
		/// 7 and 3 columns, two full rows are skipped: currentY moves down by two detail heights,
		/// labelIndex becomes 2, and columnLeft moves right by one column width. isRendering stays
		/// false whenever at least one row is skipped.
		/// </summary>
		private void ApplyLabelOffset()
		{
			if (this.LabelOffset <= 0 || this.Layout.ColumnLayout != ColumnLayoutEnum.Labels || this.Layout.Columns <= 1)
			{
				return;
			}
			int skippedRows = this.LabelOffset / this.Layout.Columns;
			this.labelIndex = this.LabelOffset % this.Layout.Columns + 1;
			this.currentY += this.Sections.Detail.Height * skippedRows;
			this.columnLeft += this.Layout.Width * (this.labelIndex - 1);
			this.isRendering = (skippedRows <= 0);
			this.columnLayoutMode = ColumnLayoutMode.Across;
		}

		/// <summary>
		/// Runs the paginated pass. Every per-run field created here is released in the finally
		/// block, whether the run completes, aborts or throws.
		/// </summary>
		private void RenderReportBody(IExecutionContext context)
		{
			try
			{
				this.deferredRenders = new List<DeferredAction>();
				this.BeginRun(context);
				this.fragmentListA = new PageBreakList();
				this.fragmentListB = new PageBreakList();
				this.scopeCollection = new GroupList();
				this.isPreparing = true;
				// The report footer is sized with the last record current, then the handler
				// returns to the first record for the body.
				this.MoveToLastRecord();
				this.sectionCollection.Footer.CalcSize(false, true);
				this.MoveToFirstRecord();
				this.StartNewPage(false);
				this.columnLayoutMode = ColumnLayoutMode.None;
				bool reportHeaderDone = this.ProcessSectionLayout(this.sectionCollection.Header);
				// A report header that left a pending phase forces a new page. A Page phase passes
				// true to StartNewPage, and the phase is then reset.
				if (this.reportPhase != DrawMode.None)
				{
					this.StartNewPage(this.reportPhase == DrawMode.Page);
					this.reportPhase = DrawMode.None;
				}
				this.isPreparing = false;
				bool headerFits = true;
				// The page header is laid out on each column set unless the report header was
				// processed and the header option is something other than AllPages or
				// NotWithReportFtr.
				if (!reportHeaderDone || this.layout.PageHeader == HdrFtrEnum.AllPages || this.layout.PageHeader == HdrFtrEnum.NotWithReportFtr)
				{
					double headerHeight = 0d;
					for (int i = 0; i < this.pageLayout.ColumnSets.Count; i++)
					{
						this.currentPage = this.pageLayout.ColumnSets[i];
						this.sectionCollection.PageHeader.CalcSize(false, true);
						if (this.sectionCollection.PageHeader.Visible)
						{
							double renderHeight = this.sectionCollection.PageHeader.RenderHeight;
							// On the first column set, a header taller than the space between
							// currentY and the cursor stops the loop. headerFits then stays false,
							// nothing advances, and rendering starts off.
							if (i == 0 && DoubleExtensions.IsLess(this.pageLayout.CursorY - this.currentY, renderHeight))
							{
								headerFits = false;
								break;
							}
							// With horizontal splitting, the header spans to the page width minus
							// the right margin. Otherwise it spans only the columns: left margin
							// plus column width times column count.
							if (this.BehaviorOptions.AllowHorizontalSplitting)
							{
								this.RenderSectionAt(this.sectionCollection.PageHeader, this.currentPage.MarginLeft, this.currentY, this.currentPage.Width - this.currentPage.MarginRight, this.currentY + renderHeight);
							}
							else
							{
								this.RenderSectionAt(this.sectionCollection.PageHeader, this.currentPage.MarginLeft, this.currentY, this.currentPage.MarginLeft + this.pageLayout.Width * this.pageLayout.Columns, this.currentY + renderHeight);
							}
							// The tallest header across column sets sets how far the body top and
							// the tracking positions move down.
							headerHeight = Math.Max(headerHeight, renderHeight);
						}
					}
					if (headerFits)
					{
						this.currentY += headerHeight;
						this.bottomSpaceLeft = this.currentY;
						this.maxY = this.currentY;
						this.pageLayout.BodyTop += headerHeight;
					}
				}
				context.LongOperationThrowIfCancelled(0.1);
				this.currentPage = this.pageLayout.ColumnSets[0];
				this.isRendering = headerFits;
				// With no data, the Detail section is processed once. Otherwise, groups are walked
				// node by node, or, without groups, the label offset is applied and the records
				// are rendered directly.
				if (this.currentData == EmptyDataHandler.Instance)
				{
					this.ProcessSectionLayout(this.sectionCollection.Detail);
				}
				else
				{
					RenderContext renderPageInfo = new RenderContext
					{
						EndIndex = this.currentData.Count,
						Handler = this.currentData
					};
					if (this.groupNodeList != null)
					{
						for (int j = 0; j < this.groupNodeList.Count - 1; j++)
						{
							this.RenderGroupNodes(context, this.groupCollection, 0, this.groupNodeList[j], false, renderPageInfo);
						}
						// Only the last top-level node is rendered as last, so it never triggers a
						// page break after padding.
						this.RenderGroupNodes(context, this.groupCollection, 0, this.groupNodeList[this.groupNodeList.Count - 1], true, renderPageInfo);
					}
					else
					{
						this.ApplyLabelOffset();
						this.RenderDetailRecords(context, this.currentData, renderPageInfo);
					}
				}
				this.MoveToLastRecord();
				// A repeating report footer is skipped here. A non-repeating one is processed with
				// isPreviewing set only for that call.
				if (!this.sectionCollection.Footer.Repeat)
				{
					this.isPreviewing = true;
					this.ProcessSectionLayout(this.sectionCollection.Footer);
					this.isPreviewing = false;
				}
				this.RenderPageFooters(this.currentY);
				this.AddPages(this.pageLayout);
				// End-of-page is raised with the last column set's ColumnCount.
				this.OnEndPage(this.pageLayout.ColumnSets[this.pageLayout.ColumnSets.Count - 1].ColumnCount);
				// Deferred renders run after all pages exist, including on abort, so the pages
				// already produced are still completed.
				// The page count is known now: page-number expressions are evaluated for good.
				this.dataScopeManager.SecondPass = true;
				foreach (DeferredAction deferredRender in this.deferredRenders)
				{
					deferredRender.Apply(this);
				}
				this.InternalDocument.DocumentInfo = this.reportInfo.ConvertToC1DocumentInfo();
			}
			catch (RenderAbortException)
			{
				// The page count is known now: page-number expressions are evaluated for good.
				this.dataScopeManager.SecondPass = true;
				foreach (DeferredAction deferredRender2 in this.deferredRenders)
				{
					deferredRender2.Apply(this);
				}
			}
			finally
			{
				this.EndReportScripts();
				this.EndRun();
				this.reportPhase = DrawMode.None;
				this.activeScope = null;
				this.bookmarkIndex = -1;
				this.pageLayout = null;
				this.currentPage = null;
				this.fragmentListA = null;
				this.fragmentListB = null;
				this.scopeCollection = null;
				this.deferredRenders = null;
				this.documentContext = null;
				this.defaultStyle = null;
				this.headerStyle = null;
				this.errorStyle = null;
			}
		}

		/// <summary>
		/// Builds one section's layout and files it into the fragment stream. It returns null when
		/// the section produces nothing. Every fragment added to renderState raises state.Level by
		/// one, and Level is the unit used for carrier lengths and keep-together heights.
		/// </summary>
		private SectionBand CollectSection(Section section, ColumnState state)
		{
			SectionBand rendered = this.BuildSectionLayout(section);
			if (rendered != null)
			{
				this.RunPrintSectionScript(section);
				section.RenderSectionSetBorder(rendered);
				// In multi-column Across mode, sections gather into a row that is emitted as one
				// fragment when it reaches the column count. Any other section first flushes a
				// partial row and is then emitted alone. With 3 columns, the third Across section
				// emits the row.
				if (this.Layout.Columns > 1 && rendered.Style == ColumnLayoutMode.Across)
				{
					state.Sections.Add(rendered);
					if (state.Sections.Count >= this.Layout.Columns)
					{
						this.renderState.AddChildFragment(SectionLayoutItem.CreateFromRows(state.Sections, this.Layout.Width));
						state.Level++;
						state.Sections = new LayoutItemList<SectionBand>();
					}
				}
				else
				{
					if (state.Sections.Count > 0)
					{
						this.renderState.AddChildFragment(SectionLayoutItem.CreateFromRows(state.Sections, this.Layout.Width));
						state.Level++;
						state.Sections = new LayoutItemList<SectionBand>();
					}
					this.renderState.AddChildFragment(rendered);
					state.Level++;
				}
				// Every carrier in the chain, from the top down, is stretched to the current
				// level, so each open group's span ends at the latest fragment.
				for (ColumnState.ColumnCarrier carrier = state.Top; carrier != null; carrier = carrier.Next)
				{
					carrier.Length = state.Level;
				}
			}
			// Entries are walked from the end so RemoveAt does not shift unvisited items. A
			// section of the entry's type closes it, with ContentHeight equal to the fragments
			// since its start. For example, a header attached at level 5 and a matching section at
			// level 9 give 4. An unattached entry instead starts at this section.
			for (int i = state.Entries.Count - 1; i >= 0; i--)
			{
				ColumnState.ForcePageEntry entry = state.Entries[i];
				if (section.Type == entry.Type)
				{
					if (entry.Section != null)
					{
						entry.Section.ContentHeight = state.Level - entry.Index;
					}
					state.Entries.RemoveAt(i);
				}
				else if (entry.Section == null && rendered != null)
				{
					entry.Section = rendered;
					entry.Index = state.Level;
				}
			}
			// Records the first and last fragments produced while a group context belonging to
			// this report is active.
			if (rendered != null)
			{
				DocumentContext sectionContext = this.ActiveSectionContext;
				if (sectionContext != null && sectionContext.Group.ParentReport == this)
				{
					if (sectionContext.FirstFragment == null)
					{
						sectionContext.FirstFragment = rendered.AreaFragment;
					}
					sectionContext.LastFragment = rendered.AreaFragment;
				}
			}
			return rendered;
		}

		/// <summary>
		/// Collects one group node for the fragment pass, mirroring RenderGroupNodes, but records
		/// keep-together requests as ForcePageEntry items instead of changing a render type. All
		/// children are passed false for last, and no page is started here.
		/// </summary>
		private void CollectGroup(IExecutionContext context, GroupCollection groups, int groupIndex, GroupNode nextNode, bool nextNodeLast, ColumnState state)
		{
			Group group = groups[groupIndex];
			group.RefreshOutlineLabel();
			KeepTogetherEnum keepTogether = group.KeepTogether;
			if (keepTogether != KeepTogetherEnum.KeepWholeGroup)
			{
				if (keepTogether == KeepTogetherEnum.KeepFirstDetail)
				{
					state.Entries.Add(new ColumnState.ForcePageEntry { Type = SectionTypeEnum.Detail });
				}
			}
			else
			{
				state.Entries.Add(new ColumnState.ForcePageEntry { Type = group.SectionFooter.Type });
			}
			state.Handler.SetBookmark(nextNode.List.GetFirstRecord());
			GroupDataScope v = new GroupDataScope(group, group.Name, nextNode, state.Handler);
			this.dataScopeManager.PushDataScope(v);
			this.PushGroupContext(new DocumentContext { Group = group });
			// PushNode opens a carrier for this group. The PopNode below returns it after the
			// footer, so header and footer see the group's full span.
			state.PushNode();
			group.SectionFooter.ClearRenderFields();
			NestedElement outlineEntry = NestedElement.Create(group.OutlineLabel, group.Name, group.OutlineParent);
			if (outlineEntry != null)
			{
				this.OutlineWriter.AddNestedElement(outlineEntry);
			}
			SectionBand header = this.CollectSection(group.SectionHeader, state);
			if (groupIndex < groups.Count - 1)
			{
				GroupNodeList nodes = (GroupNodeList)nextNode.List;
				for (int i = 0; i < nodes.Count; i++)
				{
					this.CollectGroup(context, groups, groupIndex + 1, nodes[i], false, state);
				}
			}
			else
			{
				this.CollectRecords(context, v.DataHandler, state);
			}
			int firstClearedType = groupIndex * 2 + 6;
			foreach (FieldBase item in this.fields)
			{
				if ((int)item.Section >= firstClearedType || item.Section == SectionTypeEnum.Detail)
				{
					item.ResetRunningSum();
				}
			}
			v.DataHandler.MoveLast();
			SectionBand footer = this.CollectSection(group.SectionFooter, state);
			ColumnState.ColumnCarrier carrier = state.PopNode();
			// A repeating header gets Length − Start − 1 and a repeating footer gets the negation.
			// With Start 3 and Length 10, the header gets 6 and the footer −6.
			if (header != null && header.Repeat)
			{
				header.ExtraWidth = carrier.Length - carrier.Start - 1;
			}
			if (footer != null && footer.Repeat)
			{
				footer.ExtraWidth = carrier.Start - carrier.Length + 1;
			}
			if (outlineEntry != null)
			{
				this.OutlineWriter.ClearChildFragments();
			}
			this.PopGroupContext();
			this.dataScopeManager.PopDataScope();
		}

		/// <summary>
		/// Collects Detail sections for every record. Instead of starting pages, it marks the
		/// previous section with a page break after it once RecordsPerPage records have been
		/// collected, then pads the last page with empty sections like RenderDetailRecords.
		/// </summary>
		private bool CollectRecords(IExecutionContext context, DataHandler dataHandler, ColumnState state)
		{
			int recordsOnPage = 0;
			int recordsPerPage = this.RecordsPerPage;
			Section detail = this.sectionCollection.Detail;
			dataHandler.MoveFirst();
			SectionBand lastSection = null;
			while (!dataHandler.EOF())
			{
				if (recordsPerPage > 0 && recordsOnPage == recordsPerPage)
				{
					if (lastSection != null)
					{
						lastSection.PageBreak |= ForcePageBreakEnum.After;
					}
					recordsOnPage = 0;
				}
				lastSection = this.CollectSection(detail, state);
				recordsOnPage++;
				dataHandler.MoveNext();
			}
			if (recordsPerPage > 0 && recordsOnPage < recordsPerPage)
			{
				for (int i = recordsOnPage; i < recordsPerPage; i++)
				{
					this.CollectSection(detail, state);
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Applies named parameter values to this report. A null collection does nothing, and an
		/// unknown name throws with the report and parameter names. Each data source that
		/// references a changed parameter is invalidated so its next open uses the new value.
		/// </summary>
		private void ApplyParameterValues(ReportParameterValues values)
		{
			if (values == null)
			{
				return;
			}
			foreach (ReportParameterValue parameterValue in values)
			{
				ReportParameter reportParameter = (ReportParameter)this.Parameters.FindByName(parameterValue.Name);
				if (reportParameter == null)
				{
					throw new Exception(string.Format(Strings.SubreportParameterNotFound, this.ReportName, parameterValue.Name));
				}
				reportParameter.Value = parameterValue.Value.Value;
				foreach (DataSource dataSource in this.DataSources)
				{
					if (dataSource.IsParameterReferenced(reportParameter))
					{
						dataSource.Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// While a parent render is active, the answer comes from the current handler. Otherwise,
		/// the data source named by dataFilePath is opened with the filter and parameters, checked
		/// for rows, and closed in the finally block, even when opening throws.
		/// </summary>
		internal bool HasData(string filter, ReportParameterValues values)
		{
			if (this.renderState != null)
			{
				return this.currentData != null && !this.currentData.Empty;
			}
			if (string.IsNullOrEmpty(this.dataFilePath))
			{
				return false;
			}
			DataSource dataSource = this.dataSourceCollection.FindByName(this.dataFilePath);
			if (dataSource == null)
			{
				return false;
			}
			try
			{
				this.ApplyParameterValues(values);
				this.scriptEngine.Reset();
				dataSource.Open(filter);
				return !dataSource.IsEmpty;
			}
			finally
			{
				dataSource.Close();
			}
		}

		/// <summary>
		/// Runs the collecting pass. It validates parameters, opens data and parses scripts, then
		/// emits the page header, report header, body, page footer and report footer in that order.
		/// Any partial column row left at the end is flushed. The finally block releases the data
		/// source, style observers, outline labels and shared graphics.
		/// </summary>
		internal void RunReport(IExecutionContext context, string filter, ReportParameterValues values)
		{
			try
			{
				this.cancel = false;
				this.ApplyParameterValues(values);
				this.graphicsHolder = this.RootReport.Graphics;
				this.textMeasurementContext = this.RootReport.TextMeasurement;
				this.scriptEngine.Reset();
				this.StartReportScripts();
				List<ParameterValidationError> errors = new List<ParameterValidationError>();
				this.InternalValidateParameters(errors, context);
				// Any validation error aborts the run before the data source is opened.
				if (errors != null && errors.Count > 0)
				{
					throw new Exception(Strings.InvalidReportParameters);
				}
				this.OpenDataSource(filter);
				this.ScopeStack.ParseGlobalScripts();
				this.SortFields();
				foreach (Section section in this.sectionCollection)
				{
					section.CreateStyleObserver();
				}
				foreach (Group group in this.groupCollection)
				{
					group.UpdateOutlineLabel();
				}
				this.currentData.MoveFirst();
				ColumnState state = new ColumnState
				{
					Handler = this.currentData,
					Sections = new LayoutItemList<SectionBand>()
				};
				this.CollectSection(this.sectionCollection.PageHeader, state);
				this.CollectSection(this.sectionCollection.Header, state);
				if (this.currentData == EmptyDataHandler.Instance)
				{
					this.CollectSection(this.sectionCollection.Detail, state);
				}
				else if (this.groupNodeList != null)
				{
					for (int i = 0; i < this.groupNodeList.Count; i++)
					{
						this.CollectGroup(context, this.groupCollection, 0, this.groupNodeList[i], false, state);
					}
				}
				else
				{
					this.CollectRecords(context, this.currentData, state);
				}
				this.currentData.MoveLast();
				this.CollectSection(this.sectionCollection.PageFooter, state);
				this.CollectSection(this.sectionCollection.Footer, state);
				if (state.Sections.Count > 0)
				{
					this.renderState.AddChildFragment(SectionLayoutItem.CreateFromRows(state.Sections, this.Layout.Width));
				}
			}
			finally
			{
				this.EndReportScripts();
				this.scriptEngine.Reset();
				this.dataScopeManager.Reset();
				this.CloseDataSource();
				this.documentContext = null;
				foreach (Section section2 in this.sectionCollection)
				{
					section2.ReleaseStyleObserver();
				}
				foreach (Group group2 in this.groupCollection)
				{
					group2.ReleaseOutlineLabel();
				}
				this.graphicsHolder = null;
				this.textMeasurementContext = null;
				this.defaultStyle = null;
				this.headerStyle = null;
				this.errorStyle = null;
			}
		}

		/// <summary>
		/// Queues an action for the replay at the end of RenderReportBody. The list exists only
		/// during that method, between its start and its finally block.
		/// </summary>
		internal void AddDeferredRender(DeferredAction deferredRender)
		{
			this.deferredRenders.Add(deferredRender);
		}

		internal FormattedValueRenderObject CreateErrorElement(FieldBase field, string caption, Exception exception)
		{
			return this.CreateErrorParagraph(field, caption, exception.Message);
		}

		/// <summary>
		/// Builds a paragraph with the caption in the header style followed by the message in the
		/// error style. Styles are created lazily on the root report, and a nested report copies
		/// the root's three styles.
		/// </summary>
		internal FormattedValueRenderObject CreateErrorParagraph(FieldBase field, string caption, string message)
		{
			if (this.defaultStyle == null)
			{
				BraneLia root = this.RootReport;
				root.InitDefaultStyles();
				if (root != this)
				{
					this.defaultStyle = root.defaultStyle;
					this.headerStyle = root.headerStyle;
					this.errorStyle = root.errorStyle;
				}
			}
			RenderParagraph paragraph = new RenderParagraph();
			paragraph.Style.Parents = this.defaultStyle;
			RenderParagraphText text = new RenderParagraphText();
			text.Text = caption;
			text.Style.Parents = this.headerStyle;
			paragraph.Content.Add(text);
			text = new RenderParagraphText();
			text.Text = message;
			text.Style.Parents = this.errorStyle;
			paragraph.Content.Add(text);
			return new FormattedValueRenderObject(field)
			{
				Render = paragraph,
				Fragment = new RenderParagraphFragment(paragraph)
			};
		}

		/// <summary>
		/// Holds what RunReport copied from the root report; it is cleared when that run ends.
		/// </summary>
		internal GraphicsHolder Graphics
		{
			get
			{
				return this.graphicsHolder;
			}
		}

		internal IC1TextMeasurementContext TextMeasurement
		{
			get
			{
				return this.textMeasurementContext;
			}
		}

		internal DocumentContext ActiveSectionContext
		{
			get
			{
				return this.documentContext;
			}
		}

		internal DataHandler ActiveDataHandler
		{
			get
			{
				return this.currentData;
			}
		}

		internal List<FieldBase> FieldList
		{
			get
			{
				return this.fields.Items;
			}
		}

		internal C1.Win.FlexReport.ScriptEngine.ScriptEngine ActiveScriptEngine
		{
			get
			{
				return this.scriptEngine;
			}
		}

		internal ScriptExecutor ScopeStack
		{
			get
			{
				return this.dataScopeManager;
			}
		}

		internal List<C1Page> PageList
		{
			get
			{
				// Pages and document always come from the root report's activeState, so nested
				// reports write into the root's output.
				return this.RootReport.activeState.Pages;
			}
		}

		internal C1Document InternalDocument
		{
			get
			{
				return this.RootReport.activeState.Document;
			}
		}

		/// <summary>
		/// Climbs through renderState's parent report until it reaches a report with no
		/// renderState, which is the root.
		/// </summary>
		internal BraneLia RootReport
		{
			get
			{
				if (this.renderState == null)
				{
					return this;
				}
				return this.renderState.ParentReport.RootReport;
			}
		}

		internal IFieldRenderHost OutlineWriter
		{
			get
			{
				return this.renderState;
			}
			set
			{
				this.renderState = value;
			}
		}

		#endregion

		#region Licensing

		/// <summary>
		/// Reads the design-time license only when it is activated and carries a version that
		/// starts with "v". Characters 1–4 become the year and character 6 the release. The license
		/// passes when the product build is at most (year + 1) × 10 + release, so "v2023.1" allows
		/// builds up to 20241.
		/// </summary>
		internal static bool IsDesignLicensed()
		{
			LicenseState<ProductLicense> license = LicenseManager<ProductLicense>.DesignTimeLicense;
			bool flag = false;
			if (!string.IsNullOrEmpty(license.LicensedVersion) && license.State == ActivationState.ProductActivated)
			{
				string version = license.LicensedVersion;
				int year, release;
				if (version.StartsWith("v", StringComparison.OrdinalIgnoreCase) && int.TryParse(version.Substring(1, 4), out year) && int.TryParse(version.Substring(6, 1), out release))
				{
					flag = license.Product.Version.Build <= (year + 1) * 10 + release;
				}
			}
			return flag;
		}

		/// <summary>
		/// The first call stores the design-license result in defaultRightToLeft, and later calls
		/// return that stored value without checking again.
		/// </summary>
		internal static bool IsLicensed()
		{
			if (!BraneLia.defaultRightToLeft.HasValue)
			{
				BraneLia.defaultRightToLeft = new bool?(BraneLia.IsDesignLicensed());
			}
			return BraneLia.defaultRightToLeft.Value;
		}

		internal string NextFieldTag()
		{
			this.bookmarkCounter++;
			return "@FLXR@" + this.bookmarkCounter.ToString();
		}

		#endregion

		#region Serialization

		internal void LoadFromXml(XmlNodeWrapperBase content, string basePath, C1FormatVersion formatVersion, IList<XmlNodeWrapperBase> reportNodes, C1ReportSerializer.SubreportResolver resolver = null)
		{
			new C1ReportSerializer
			{
				FormatVersion = formatVersion,
				ReportNodes = reportNodes,
				Resolver = resolver,
				BasePath = basePath
			}.Deserialize(content, this);
		}

		#endregion

		#region Rendering At Runtime: scripts

		/// <summary>
		/// Each script hook raises the matching .NET event first and then runs the report's script
		/// under a fixed name used to identify it.
		/// </summary>
		internal void StartReportScripts()
		{
			this.OnStartReport();
			this.dataScopeManager.Execute(new C1.Win.FlexReport.ScriptEngine.Script(this.globalScripts, "Report.GlobalScripts", true), true);
		}

		internal void EndReportScripts()
		{
			this.OnEndReport();
			this.dataScopeManager.Execute(this.onCloseScript, "Report.OnClose", true);
		}

		internal void RunPrintSectionScript(Section sectionInfo)
		{
			this.OnPrintSection(sectionInfo);
			this.dataScopeManager.Execute(sectionInfo.OnPrint, sectionInfo.Name + ".OnPrint", true);
		}

		internal void RunFormatSectionScript(Section sectionInfo)
		{
			this.OnStartSection(sectionInfo);
			this.dataScopeManager.Execute(sectionInfo.OnFormat, sectionInfo.Name + ".OnFormat", true);
		}

		internal void RunReportOpenScript()
		{
			this.dataScopeManager.Execute(this.OnOpen, "Report.OnOpen", true);
		}

		internal void RunPageStartScript()
		{
			this.OnStartPage(this.RootReport.Page);
			this.dataScopeManager.Execute(this.OnPage, "Report.OnPage", true);
		}

		/// <summary>
		/// Asks this report's handler first, then each ancestor in turn, but only ancestors with
		/// ExposeScriptObjects set. The first non-null object wins.
		/// </summary>
		internal object FindScriptObject(string name)
		{
			object obj = this.OnGetScriptObject(name);
			if (obj != null)
			{
				return obj;
			}
			for (BraneLia parent = this.ParentReport; parent != null; parent = parent.ParentReport)
			{
				if (parent.ExposeScriptObjects)
				{
					obj = parent.OnGetScriptObject(name);
					if (obj != null)
					{
						return obj;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Errors bubble to the top-level report, which logs them as errors or warnings. If no
		/// handler marks an error as handled, it is rethrown. Without a handler, fatal errors are
		/// rethrown and non-fatal ones continue. The OnError script runs only when the error is not
		/// rethrown.
		/// </summary>
		internal void HandleReportError(Exception exception, bool reportFatal)
		{
			BraneLia parentReport = this.ParentReport;
			if (parentReport != null)
			{
				parentReport.HandleReportError(exception, reportFatal);
				return;
			}
			base.AddToLog(reportFatal ? LogEntrySeverity.Error : LogEntrySeverity.Warning, exception.Message);
			if (!this.OnReportError((this.currentPage == null) ? 0 : this.currentPage.ColumnCount, exception, reportFatal))
			{
				throw exception;
			}
			this.dataScopeManager.Execute(this.onErrorScript, "Report.OnError", false);
		}

		internal void RunNoDataScript()
		{
			this.OnNoReportData();
			this.dataScopeManager.Execute(this.onNoDataScript, "Report.OnNoData", true);
		}

		#endregion

		#region Events

		/// <summary>
		/// Pumps the message loop only when no async operation is active. The operation continues
		/// only if the base method allows it and cancel is not set.
		/// </summary>
		protected override bool OnLongOperation(double complete, bool canCancel)
		{
			if (this.doEvents && !base.IsAsyncOperationActive())
			{
				System.Windows.Forms.Application.DoEvents();
			}
			if (!base.OnLongOperation(complete, canCancel))
			{
				return false;
			}
			return !this.cancel;
		}

		protected override ParameterCollection CreateParametersCollection()
		{
			return new ReportParameterCollection
			{
				Owner = this
			};
		}

		protected virtual void OnStartReport()
		{
			if (this.StartReport != null)
			{
				this.StartReport(this, EventArgs.Empty);
			}
		}

		protected virtual void OnEndReport()
		{
			if (this.EndReport != null)
			{
				this.EndReport(this, EventArgs.Empty);
			}
		}

		protected virtual object OnGetScriptObject(string name)
		{
			object result;
			if (this.GetScriptObject != null)
			{
				ReportGetScriptObjectEventArgs reportGetScriptObjectEventArgs = new ReportGetScriptObjectEventArgs(name);
				this.GetScriptObject(this, reportGetScriptObjectEventArgs);
				result = reportGetScriptObjectEventArgs.Object;
			}
			else
			{
				result = null;
			}
			return result;
		}

		protected virtual bool OnReportError(int pageNo, Exception exception, bool fatal)
		{
			bool result;
			if (this.ReportError != null)
			{
				ReportErrorEventArgs reportErrorEventArgs = new ReportErrorEventArgs(pageNo, exception, fatal);
				this.ReportError(this, reportErrorEventArgs);
				result = reportErrorEventArgs.Handled;
			}
			else
			{
				result = !fatal;
			}
			return result;
		}

		protected virtual void OnNoReportData()
		{
			if (this.NoData != null)
			{
				this.NoData(this, EventArgs.Empty);
			}
		}

		protected virtual void OnPrintSection(Section section)
		{
			if (this.PrintSection != null)
			{
				this.PrintSection(this, new ReportEventArgs(this.RootReport.Page, section.Type));
			}
		}

		protected virtual void OnStartSection(Section section)
		{
			if (this.StartSection != null)
			{
				this.StartSection(this, new ReportEventArgs(this.RootReport.Page, section.Type));
			}
		}

		protected virtual void OnStartPage(int pageNo)
		{
			if (this.StartPage != null)
			{
				this.StartPage(this, new ReportEventArgs(pageNo));
			}
		}

		protected virtual void OnEndPage(int pageNo)
		{
			if (this.EndPage != null)
			{
				this.EndPage(this, new ReportEventArgs(pageNo));
			}
		}

		/// <summary>
		/// Changes made while renderCounter is non-zero are ignored completely: the buffers are not
		/// marked, Dirty is not set and no event is raised.
		/// </summary>
		protected internal virtual void OnReportDefinitionChanged()
		{
			if (this.renderCounter != 0)
			{
				return;
			}
			lock (this.lockObject)
			{
				if (this.currentState != null)
				{
					// Export takes the pages of its own mode, so both modes' pages are stale.
					this.paginatedBuffer.IsFresh = true;
					this.continuousBuffer.IsFresh = true;
				}
			}
			base.Dirty = true;
			if (this.ReportDefinitionChanged != null)
			{
				this.ReportDefinitionChanged(this, EventArgs.Empty);
			}
		}

		#endregion

		#region Init and project management

		/// <summary>
		/// Creates every collection, with a single data source named "Main" that dataFilePath
		/// points to. Group sections are added last, for the current group count.
		/// </summary>
		protected override void Init()
		{
			base.Init();
			this.scriptEngine = new C1.Win.FlexReport.ScriptEngine.ScriptEngine();
			this.dataScopeManager = new ScriptExecutor(this);
			this.lockObject = new object();
			this.fields = new ReportFieldCollection(this);
			this.sectionCollection = new SectionCollection(this);
			this.groupCollection = new GroupCollection(this);
			this.dataSourceCollection = new DataSourceCollection(this);
			this.dataSourceCollection.Items.Add(new DataSource
			{
				ParentReport = this,
				Name = "Main"
			});
			this.dataFilePath = "Main";
			this.fontDataCollection = new FontDataCollection(this);
			this.fontDataCollection.PropertyChanged += new PropertyChangedEventHandler(this.OnChildPropertyChanged);
			this.layout = new Layout(this);
			this.behaviorOptions = new BehaviorOptions(this);
			this.primaryWatermark = new Watermark(this);
			this.overlayValue = new Watermark(this);
			this.reportInfo = new ReportInfo();
			this.reportInfo.PropertyChanged += new PropertyChangedEventHandler(this.OnOwnerPropertyChanged);
			this.paginatedBuffer = new PageBuffer();
			this.continuousBuffer = new PageBuffer();
			this.doEvents = true;
			this.exposeScriptObjects = false;
			this.allowEvents = true;
			this.sectionCollection.AddGroupSections(this.groupCollection.Count);
		}

		/// <summary>
		/// Has an empty body, so calling it leaves this object's state unchanged.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void InternalClearContent()
		{
		}

		#endregion

		#region Public navigation methods

		/// <summary>
		/// Searches pages in order and returns the first page whose fragments hold the bookmark,
		/// with its index and bounds. An empty name or no match returns null.
		/// </summary>
		private C1BookmarkPosition FindBookmarkPosition(PageBuffer counter, string bookmark)
		{
			if (string.IsNullOrEmpty(bookmark))
			{
				return null;
			}
			for (int i = 0; i < counter.Pages.Count; i++)
			{
				C1Page page = counter.Pages[i];
				if (page.HasFragments)
				{
					RenderFragment renderFragment = page.Fragments.FindBookmark(bookmark);
					if (renderFragment != null)
					{
						return new C1BookmarkPosition(i, renderFragment.GetPageBounds());
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Executes the action specified.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override C1BookmarkPosition InternalExecuteAction(C1DocumentAction action, IExecutionContext context)
		{
			// A script action runs its script, resets the page count and regenerates the document.
			// A render action loads the template bytes, ignoring load failures, sets only
			// parameters that exist, and regenerates too. Every path returns null.
			ExecuteScriptAction executeScriptAction = action as ExecuteScriptAction;
			if (executeScriptAction != null)
			{
				this.dataScopeManager.Execute(executeScriptAction.Script, "OnNavigate", false);
				base.ResetPageCount();
				this.InternalGenerate(context);
				return null;
			}
			RenderReportAction renderReportAction = action as RenderReportAction;
			if (renderReportAction != null)
			{
				if (renderReportAction.ReportTemplate != null && renderReportAction.ReportTemplate.Length != 0)
				{
					try
					{
						this.LoadReportFromBytes(renderReportAction.ReportTemplate);
					}
					catch
					{
					}
				}
				if (renderReportAction.ParameterValues != null && renderReportAction.ParameterValues.Count > 0)
				{
					foreach (KeyValuePair<string, object> keyValuePair in renderReportAction.ParameterValues)
					{
						Parameter parameter = this.Parameters.FindByName(keyValuePair.Key);
						if (parameter != null)
						{
							parameter.Value = keyValuePair.Value;
						}
					}
				}
				base.ResetPageCount();
				this.InternalGenerate(context);
			}
			return null;
		}

		/// <summary>
		/// Gets the bookmark position specified.
		/// </summary>
		/// <param name="linkTarget">Bookmark name</param>
		/// <param name="context">The context object which is used to check whether current document generation was cancelled by user or not.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override C1BookmarkPosition InternalGetLinkTargetPosition(C1LinkTargetBase linkTarget, IExecutionContext context)
		{
			lock (this.lockObject)
			{
				// Under the lock, activeState is preferred over currentState. Targets that are not
				// C1LinkTarget return null.
				PageBuffer f_CompleteRevision = (this.activeState != null) ? this.activeState : this.currentState;
				C1LinkTarget c1LinkTarget = linkTarget as C1LinkTarget;
				if (c1LinkTarget != null)
				{
					return this.FindBookmarkPosition(f_CompleteRevision, c1LinkTarget.Bookmark);
				}
			}
			return null;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public override C1Page InternalGetPage(int pageIndex, IExecutionContext context)
		{
			C1Page result;
			lock (this.lockObject)
			{
				// Returns null until a page buffer exists, and reads pages under the same lock
				// used for link lookups.
				if (this.currentState == null)
				{
					result = null;
				}
				else
				{
					result = this.currentState.Pages[pageIndex];
				}
			}
			return result;
		}

		/// <summary>
		/// Matches with the script engine's comparison, so the first entry that compares equal is
		/// returned, even if the values differ in type.
		/// </summary>
		private LabeledValue FindLabeledValue(LabeledValues values, object value)
		{
			foreach (LabeledValue labeledValue in values)
			{
				if (this.ActiveScriptEngine.Compare(labeledValue.Value, value) == 0)
				{
					return labeledValue;
				}
			}
			return null;
		}

		/// <summary>
		/// Null becomes the Null text only when formattingNull is set. Dates use the short-date "d"
		/// pattern, times the long-time "T" pattern, and every other type uses the default
		/// conversion in the scope culture.
		/// </summary>
		private string FormatParameterValue(object value, ParameterType type, bool formattingNull)
		{
			if (formattingNull && C1.Win.Document.Utils.IsNull(value))
			{
				return C1.Win.Document.Strings.Null;
			}
			switch (type)
			{
				case ParameterType.Date:
					return ScriptEngineContext.ValueToString(value, this.ScopeStack.Culture, "d");
				case ParameterType.Time:
					return ScriptEngineContext.ValueToString(value, this.ScopeStack.Culture, "T");
			}
			return ScriptEngineContext.ValueToString(value, this.ScopeStack.Culture);
		}

		#endregion
	}
}
