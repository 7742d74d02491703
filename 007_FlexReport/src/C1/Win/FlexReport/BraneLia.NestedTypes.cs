/*
 * Holds the nested helper types of the report class. A serialization holder pairs a write and a
 * read method for each report property, moving values between the report's fields and C1
 * writer/reader streams. A comparer fixes the order of report fields, and small mutable records
 * carry state while rendering, paginating, grouping and exporting. The write methods skip a
 * property when its guard finds nothing to store (null, a false ShouldSerialize or an empty
 * collection). The read methods either assign a report field or fill an object the report already
 * holds. ReportVersion parses and compares four-part version strings.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Interop;

namespace C1.Win.FlexReport
{
	public partial class BraneLia : C1DocumentSource, IC1Serializable, IGroupContext
	{
		internal partial class FlexReportPropsTable<T> : C1PropsTable<T> where T : BraneLia
		{
			/// <summary>
			/// Every Write method takes the writer and the report, and every Read method takes the
			/// reader and the report; each one touches just the single report member named in its
			/// body.
			/// </summary>
			[Serializable]
			internal sealed class ReportPropsHolder
			{
				/// <summary>
				/// Because the holder is nested in a generic class, each closed
				/// FlexReportPropsTable&lt;T&gt; gets its own copy of these static Writer/Reader
				/// delegate fields, one pair per serialized property.
				/// </summary>
				public static C1PropsTable<T>.WriteDelegate NameWriter;
				public static C1PropsTable<T>.ReadDelegate NameReader;
				public static C1PropsTable<T>.WriteDelegate DataSourceNameWriter;
				public static C1PropsTable<T>.ReadDelegate DataSourceNameReader;
				public static C1PropsTable<T>.WriteDelegate MaxPagesWriter;
				public static C1PropsTable<T>.ReadDelegate MaxPagesReader;
				public static C1PropsTable<T>.WriteDelegate IgnoreScriptErrorsWriter;
				public static C1PropsTable<T>.ReadDelegate IgnoreScriptErrorsReader;
				public static C1PropsTable<T>.WriteDelegate ExposeScriptObjectsWriter;
				public static C1PropsTable<T>.ReadDelegate ExposeScriptObjectsReader;
				public static C1PropsTable<T>.WriteDelegate OnCloseWriter;
				public static C1PropsTable<T>.ReadDelegate OnCloseReader;
				public static C1PropsTable<T>.WriteDelegate OnErrorWriter;
				public static C1PropsTable<T>.ReadDelegate OnErrorReader;
				public static C1PropsTable<T>.WriteDelegate OnNoDataWriter;
				public static C1PropsTable<T>.ReadDelegate OnNoDataReader;
				public static C1PropsTable<T>.WriteDelegate OnOpenWriter;
				public static C1PropsTable<T>.ReadDelegate OnOpenReader;
				public static C1PropsTable<T>.WriteDelegate OnPageWriter;
				public static C1PropsTable<T>.ReadDelegate OnPageReader;
				public static C1PropsTable<T>.WriteDelegate GlobalScriptsWriter;
				public static C1PropsTable<T>.ReadDelegate GlobalScriptsReader;
				public static C1PropsTable<T>.WriteDelegate TagWriter;
				public static C1PropsTable<T>.ReadDelegate TagReader;
				public static C1PropsTable<T>.WriteDelegate LabelOffsetWriter;
				public static C1PropsTable<T>.ReadDelegate LabelOffsetReader;
				public static C1PropsTable<T>.WriteDelegate GrowShrinkModeWriter;
				public static C1PropsTable<T>.ReadDelegate GrowShrinkModeReader;
				public static C1PropsTable<T>.WriteDelegate RecordsPerPageWriter;
				public static C1PropsTable<T>.ReadDelegate RecordsPerPageReader;
				public static C1PropsTable<T>.WriteDelegate ReportInfoWriter;
				public static C1PropsTable<T>.ReadDelegate ReportInfoReader;
				public static C1PropsTable<T>.WriteDelegate BehaviorOptionsWriter;
				public static C1PropsTable<T>.ReadDelegate BehaviorOptionsReader;
				public static C1PropsTable<T>.WriteDelegate LayoutWriter;
				public static C1PropsTable<T>.ReadDelegate LayoutReader;
				public static C1PropsTable<T>.WriteDelegate FontWriter;
				public static C1PropsTable<T>.ReadDelegate FontReader;
				public static C1PropsTable<T>.WriteDelegate FontsWriter;
				public static C1PropsTable<T>.ReadDelegate FontsReader;
				public static C1PropsTable<T>.WriteDelegate DataSourcesWriter;
				public static C1PropsTable<T>.ReadDelegate DataSourcesReader;
				public static C1PropsTable<T>.WriteDelegate ReportParametersWriter;
				public static C1PropsTable<T>.ReadDelegate ReportParametersReader;
				public static C1PropsTable<T>.WriteDelegate GroupsWriter;
				public static C1PropsTable<T>.ReadDelegate GroupsReader;
				public static C1PropsTable<T>.WriteDelegate SectionsWriter;
				public static C1PropsTable<T>.ReadDelegate SectionsReader;
				public static C1PropsTable<T>.WriteDelegate FieldsWriter;
				public static C1PropsTable<T>.ReadDelegate FieldsReader;
				public static C1PropsTable<T>.WriteDelegate CultureWriter;
				public static C1PropsTable<T>.ReadDelegate CultureReader;
				public static C1PropsTable<T>.WriteDelegate WatermarkWriter;
				public static C1PropsTable<T>.ReadDelegate WatermarkReader;
				public static C1PropsTable<T>.WriteDelegate OverlayWriter;
				public static C1PropsTable<T>.ReadDelegate OverlayReader;
				public static C1PropsTable<T>.WriteDelegate RightToLeftWriter;
				public static C1PropsTable<T>.ReadDelegate RightToLeftReader;

				/// <summary>
				/// Single shared instance on which the Write/Read methods below can be called; the
				/// class keeps no per-instance state.
				/// </summary>
				public static readonly ReportPropsHolder Instance = new ReportPropsHolder();

				/// <summary>
				/// Name goes through WriteIfNotNullOrEmpty, while DataSourceName on the next line
				/// uses a plain WriteString call with no such guard.
				/// </summary>
				internal void WriteName(C1WriterBase w, T rep) { w.WriteIfNotNullOrEmpty("Name", rep.reportName); }
				internal void ReadName(C1ReaderBase r, T rep) { rep.reportName = r.ReadString(); }
				internal void WriteDataSourceName(C1WriterBase w, T rep) { w.WriteString("DataSourceName", rep.dataFilePath); }
				internal void ReadDataSourceName(C1ReaderBase r, T rep) { rep.dataFilePath = r.ReadString(); }
				internal void WriteMaxPages(C1WriterBase w, T rep) { w.WriteInt("MaxPages", rep.maxPages, 0); }
				internal void ReadMaxPages(C1ReaderBase r, T rep) { rep.maxPages = r.ReadInt(); }
				internal void WriteIgnoreScriptErrors(C1WriterBase w, T rep) { w.WriteBool("IgnoreScriptErrors", rep.allowEvents, true); }
				internal void ReadIgnoreScriptErrors(C1ReaderBase r, T rep) { rep.allowEvents = r.ReadBool(); }
				internal void WriteExposeScriptObjects(C1WriterBase w, T rep) { w.WriteBool("ExposeScriptObjects", rep.exposeScriptObjects, false); }
				internal void ReadExposeScriptObjects(C1ReaderBase r, T rep) { rep.exposeScriptObjects = r.ReadBool(); }
				internal void WriteOnClose(C1WriterBase w, T rep) { w.WriteIfNotNullOrEmpty("OnClose", rep.onCloseScript); }
				internal void ReadOnClose(C1ReaderBase r, T rep) { rep.onCloseScript = r.ReadString(); }
				internal void WriteOnError(C1WriterBase w, T rep) { w.WriteIfNotNullOrEmpty("OnError", rep.onErrorScript); }
				internal void ReadOnError(C1ReaderBase r, T rep) { rep.onErrorScript = r.ReadString(); }
				internal void WriteOnNoData(C1WriterBase w, T rep) { w.WriteIfNotNullOrEmpty("OnNoData", rep.onNoDataScript); }
				internal void ReadOnNoData(C1ReaderBase r, T rep) { rep.onNoDataScript = r.ReadString(); }
				internal void WriteOnOpen(C1WriterBase w, T rep) { w.WriteIfNotNullOrEmpty("OnOpen", rep.onOpen); }
				internal void ReadOnOpen(C1ReaderBase r, T rep) { rep.onOpen = r.ReadString(); }
				internal void WriteOnPage(C1WriterBase w, T rep) { w.WriteIfNotNullOrEmpty("OnPage", rep.keywordsText); }
				internal void ReadOnPage(C1ReaderBase r, T rep) { rep.keywordsText = r.ReadString(); }
				internal void WriteGlobalScripts(C1WriterBase w, T rep) { w.WriteIfNotNullOrEmpty("GlobalScripts", rep.globalScripts); }
				internal void ReadGlobalScripts(C1ReaderBase r, T rep) { rep.globalScripts = r.ReadString(); }

				/// <summary>
				/// Tag is written only when it is non-null; the two trailing false arguments and
				/// the middle true differ from the other object writers in this class.
				/// </summary>
				internal void WriteTag(C1WriterBase w, T rep)
				{
					if (rep.tag != null)
					{
						w.WriteObject("Tag", rep.tag, false, true, false);
					}
				}

				/// <summary>
				/// Passing null as the target makes the reader build the object itself, and the
				/// result replaces rep.tag; most other object reads here fill an existing instance
				/// instead.
				/// </summary>
				internal void ReadTag(C1ReaderBase r, T rep) { rep.tag = r.ReadObject(null, null); }
				internal void WriteLabelOffset(C1WriterBase w, T rep) { w.WriteInt("LabelOffset", rep.printedPageCount, 0); }
				internal void ReadLabelOffset(C1ReaderBase r, T rep) { rep.printedPageCount = r.ReadInt(); }
				internal void WriteGrowShrinkMode(C1WriterBase w, T rep) { w.WriteEnum<GrowShrinkModeEnum>("GrowShrinkMode", rep.growShrinkMode, GrowShrinkModeEnum.C1Report); }
				internal void ReadGrowShrinkMode(C1ReaderBase r, T rep) { rep.growShrinkMode = r.ReadEnum<GrowShrinkModeEnum>(); }
				internal void WriteRecordsPerPage(C1WriterBase w, T rep) { w.WriteInt("RecordsPerPage", rep.currentPageIndex, 0); }
				internal void ReadRecordsPerPage(C1ReaderBase r, T rep) { rep.currentPageIndex = r.ReadInt(); }

				/// <summary>
				/// ReportInfo is written only when it reports something worth serializing;
				/// otherwise the element is left out of the output.
				/// </summary>
				internal void WriteReportInfo(C1WriterBase w, T rep)
				{
					if (rep.reportInfo.ShouldSerialize())
					{
						w.WriteObject("ReportInfo", rep.reportInfo, false, false);
					}
				}

				/// <summary>
				/// Reads into the existing reportInfo object rather than assigning a new one, so
				/// rep.reportInfo must already be non-null before reading.
				/// </summary>
				internal void ReadReportInfo(C1ReaderBase r, T rep) { r.ReadObject(rep.reportInfo, null); }

				internal void WriteBehaviorOptions(C1WriterBase w, T rep)
				{
					if (rep.behaviorOptions.ShouldSerialize())
					{
						w.WriteObject("BehaviorOptions", rep.behaviorOptions, false, false);
					}
				}

				internal void ReadBehaviorOptions(C1ReaderBase r, T rep) { r.ReadObject(rep.behaviorOptions, null); }
				/// <summary>
				/// Layout is written with no ShouldSerialize guard, unlike ReportInfo,
				/// BehaviorOptions, Watermark and Overlay.
				/// </summary>
				internal void WriteLayout(C1WriterBase w, T rep) { w.WriteObject("Layout", rep.layout, false, false); }
				internal void ReadLayout(C1ReaderBase r, T rep) { r.ReadObject(rep.layout, null); }
				internal void WriteFont(C1WriterBase w, T rep) { }
				/// <summary>
				/// Fills the object returned by the Font property in place, so the read goes
				/// through that property rather than through a field.
				/// </summary>
				internal void ReadFont(C1ReaderBase r, T rep) { r.ReadObject(rep.Font, null); }

				/// <summary>
				/// Font data is written only when the collection's own ShouldSerialize check
				/// passes, not on a plain Count test like the collections below.
				/// </summary>
				internal void WriteFonts(C1WriterBase w, T rep)
				{
					if (rep.fontDataCollection.ShouldSerialize())
					{
						w.WriteCollection("Fonts", rep.fontDataCollection, false, false, false, true);
					}
				}

				internal void ReadFonts(C1ReaderBase r, T rep) { r.ReadCollection(rep.fontDataCollection, null); }

				/// <summary>
				/// DataSources, ReportParameters, Groups, Sections and Fields are each written only
				/// when they hold at least one item, so a report with none of them omits those
				/// elements.
				/// </summary>
				internal void WriteDataSources(C1WriterBase w, T rep)
				{
					if (rep.dataSourceCollection.Count > 0)
					{
						w.WriteCollection("DataSources", rep.dataSourceCollection, false, false, false, true);
					}
				}

				internal void ReadDataSources(C1ReaderBase r, T rep) { r.ReadCollection(rep.dataSourceCollection, null); }

				internal void WriteReportParameters(C1WriterBase w, T rep)
				{
					if (rep.Parameters.Count > 0)
					{
						w.WriteCollection("ReportParameters", rep.Parameters, false, false, false, true);
					}
				}

				/// <summary>
				/// Reads through the public Parameters property, matching WriteReportParameters,
				/// while the other collections are accessed through fields.
				/// </summary>
				internal void ReadReportParameters(C1ReaderBase r, T rep) { r.ReadCollection(rep.Parameters, null); }

				internal void WriteGroups(C1WriterBase w, T rep)
				{
					if (rep.groupCollection.Count > 0)
					{
						w.WriteCollection("Groups", rep.groupCollection, false, false, false, true);
					}
				}

				internal void ReadGroups(C1ReaderBase r, T rep) { r.ReadCollection(rep.groupCollection, null); }

				internal void WriteSections(C1WriterBase w, T rep)
				{
					if (rep.sectionCollection.Count > 0)
					{
						w.WriteCollection("Sections", rep.sectionCollection, false, false, false, true);
					}
				}

				internal void ReadSections(C1ReaderBase r, T rep) { r.ReadCollection(rep.sectionCollection, null); }

				internal void WriteFields(C1WriterBase w, T rep)
				{
					if (rep.fields.Count > 0)
					{
						// Fields use the overload that takes C1TypeNameEncodingMode values, with
						// Full as one of them; the other collections use the all-boolean overload.
						w.WriteCollection("Fields", rep.fields, false, C1TypeNameEncodingMode.None, false, C1TypeNameEncodingMode.Full, true);
					}
				}

				/// <summary>
				/// This is the only collection read in the holder that passes an extra callback,
				/// the report's ReadUnsupportedField method.
				/// </summary>
				internal void ReadFields(C1ReaderBase r, T rep) { r.ReadCollection(rep.fields, null, rep.ReadUnsupportedField); }
				/// <summary>
				/// Culture is written with null as the extra argument, and the read replaces
				/// rep.culture with whatever ReadCultureInfo returns.
				/// </summary>
				internal void WriteCulture(C1WriterBase w, T rep) { w.WriteCultureInfo("Culture", rep.culture, null); }
				internal void ReadCulture(C1ReaderBase r, T rep) { rep.culture = r.ReadCultureInfo(); }

				internal void WriteWatermark(C1WriterBase w, T rep)
				{
					if (rep.primaryWatermark.ShouldSerialize())
					{
						w.WriteObject("Watermark", rep.primaryWatermark, false, false);
					}
				}

				internal void ReadWatermark(C1ReaderBase r, T rep) { r.ReadObject(rep.primaryWatermark, null); }

				internal void WriteOverlay(C1WriterBase w, T rep)
				{
					if (rep.overlayValue.ShouldSerialize())
					{
						w.WriteObject("Overlay", rep.overlayValue, false, false);
					}
				}

				internal void ReadOverlay(C1ReaderBase r, T rep) { r.ReadObject(rep.overlayValue, null); }

				/// <summary>
				/// RightToLeft is a nullable bool, so the read can set rep.rightToLeft back to
				/// null; writing is gated by the report's own ShouldSerializeRightToLeft.
				/// </summary>
				internal void WriteRightToLeft(C1WriterBase w, T rep)
				{
					if (rep.ShouldSerializeRightToLeft())
					{
						w.WriteNullableBool("RightToLeft", rep.rightToLeft);
					}
				}

				internal void ReadRightToLeft(C1ReaderBase r, T rep) { rep.rightToLeft = r.ReadNullableBool(); }
			}
		}

		/// <summary>
		/// Orders fields by a cascade of keys, with each key used only when every earlier one ties:
		/// section, sub-section index, ZOrder (only for vertically overlapping fields), Top,
		/// Anchor, background transparency (only for intersecting fields with different colors),
		/// then Left.
		/// </summary>
		private class FieldZOrderComparer : IComparer<FieldBase>
		{
			public static readonly FieldZOrderComparer Instance = new FieldZOrderComparer();

			public int Compare(FieldBase a, FieldBase b)
			{
				if (object.ReferenceEquals(a, b))
				{
					return 0;
				}

				// Section and sub-section are compared as integer differences, so lower enum
				// values and lower sub-section indexes sort first.
				int cmp = (int)a._section - (int)b._section;
				if (cmp != 0)
				{
					return cmp;
				}

				cmp = a._subSectionIndex - b._subSectionIndex;
				if (cmp != 0)
				{
					return cmp;
				}

				// consider ZOrder if fields are partially overlapped
				if ((a.Top >= b.Top && a.Top <= b.Top + b.Height) || (b.Top >= a.Top && b.Top <= a.Top + a.Height))
				{
					// The overlap test includes both edges: a.Top = 1, a.Height = 0.5 and b.Top =
					// 1.5 give b.Top <= a.Top + a.Height, so ZOrder decides the order.
					cmp = a.ZOrder - b.ZOrder;
					if (cmp != 0)
					{
						return cmp;
					}
				}

				// ordered by Y
				cmp = (int)(a.Top * 100 - b.Top * 100);
				// Top is scaled by 100 and truncated to int, so tops closer than 0.01 tie: 1.004
				// and 1.001 give (int)(100.4 - 100.1) = 0, and the comparison falls through to
				// Anchor.
				if (cmp != 0)
				{
					return cmp;
				}

				cmp = (int)a.Anchor - (int)b.Anchor;
				if (cmp != 0)
				{
					return cmp;
				}

				// When two intersecting fields have different background colors, a transparent one
				// sorts after the other; if neither is transparent, the comparison moves on to
				// Left.
				if (!C1Colors.AreColorsEqual(a.BackColor, b.BackColor) && a.Bounds.IntersectsWith(b.Bounds))
				{
					if (C1Colors.IsTransparent(a.BackColor))
					{
						return 1;
					}
					if (C1Colors.IsTransparent(b.BackColor))
					{
						return -1;
					}
				}

				// ordered by X
				cmp = (int)(a.Left * 100 - b.Left * 100);

				// Left uses the same times-100 truncation as Top, so fields that tie on every key,
				// including Left within 0.01, compare as equal.
				return cmp;
			}
		}

		/// <summary>
		/// Carries a null message to the base document-source exception.
		/// </summary>
		private class RenderAbortException : C1DocumentSourceException
		{
			public RenderAbortException()
				: base(null)
			{
			}
		}

		private class BookmarkRange
		{
			public int Start;
			public int End;
			public DataHandler Handler;
		}

		/// <summary>
		/// Per-column render state: Top is the head of a singly linked stack of ColumnCarrier
		/// nodes, and Entries collects the section positions recorded while the column is
		/// processed.
		/// </summary>
		private class ColumnState
		{
			public int Level;
			public LayoutItemList<SectionBand> Sections;
			public ColumnCarrier Top;
			public DataHandler Handler;
			public readonly List<ForcePageEntry> Entries = new List<ForcePageEntry>();

			public ColumnCarrier PushNode()
			{
				// The new node records the current Level as its Start and links to the previous
				// top, so pushes and pops nest like a stack.
				ColumnCarrier node = new ColumnCarrier() { Next = this.Top, Start = this.Level };
				this.Top = node;
				return node;
			}

			public ColumnCarrier PopNode()
			{
				// Requires a non-empty stack: with Top null, reading Top.Next throws
				// NullReferenceException.
				ColumnCarrier node = this.Top;
				this.Top = this.Top.Next;
				return node;
			}

			public class ColumnCarrier
			{
				public ColumnCarrier Next;
				public int Start;
				/// <summary>
				/// Length is not set by PushNode; code that uses the carrier has to assign it.
				/// </summary>
				public int Length;
			}

			public class ForcePageEntry
			{
				public SectionBand Section;
				public int Index;
				/// <summary>
				/// Defaults to Undefined until a section type is recorded.
				/// </summary>
				public SectionTypeEnum Type = SectionTypeEnum.Undefined;
			}
		}

		/// <summary>
		/// Holds the index range, data handler and per-section render snapshots for one render
		/// pass; Entries returns the live list, so callers add to it directly.
		/// </summary>
		private class RenderContext
		{
			public int StartIndex;
			public int EndIndex;
			public DataHandler Handler;
			public SectionTypeEnum Type = SectionTypeEnum.Undefined;
			private List<SectionRenderInfo> entryList = new List<SectionRenderInfo>();

			public List<SectionRenderInfo> Entries
			{
				get { return this.entryList; }
			}

			public class SectionRenderInfo
			{
				public Section Section;
				public double Height;
				public bool IsVisible;
				public bool PrintAtBottom;
				public bool AnyPrintAtBottom;
				public bool SubSectionPrintAtBottom;
				public DataScope Scope;
				public DataHandler Handler;
				public int Bookmark;
				public DocumentContext Options;
				public int Stamp;
				public List<Tuple<FieldBase, object>> FieldValues;

				/// <summary>
				/// Takes a snapshot of the report's current data scope, handler bookmark, document
				/// context and scope depth, so the section can be laid out later against the same
				/// data position.
				/// </summary>
				public SectionRenderInfo(BraneLia report, DataHandler handler, Section section, List<Tuple<FieldBase, object>> fields)
				{
					this.Scope = report.dataScopeManager.DataScope;
					this.Handler = handler;
					this.Bookmark = this.Handler.GetBookmark();
					this.Options = report.documentContext;
					this.Stamp = report.scopeCollection.Depth;
					this.FieldValues = fields;
					this.Section = section;
					this.IsVisible = this.Section.Visible;
					if (this.IsVisible)
					{
						this.Height = this.Section.RenderHeight;
						this.PrintAtBottom = this.Section.PrintAtPageBottom;
						// Only visible sub-sections count: AnyPrintAtBottom ORs their flags
						// together, while SubSectionPrintAtBottom ends up holding the flag of the
						// last visible one.
						for (int i = 0; i < section.SubSections.Count; i++)
						{
							if (section.SubSections[i].Visible)
							{
								this.SubSectionPrintAtBottom = section.SubSections[i].PrintAtPageBottom;
								this.AnyPrintAtBottom |= this.SubSectionPrintAtBottom;
							}
						}
					}
					else
					{
						// An invisible section takes no height, and its PrintAtBottom flags keep
						// their default of false.
						this.Height = 0.0;
					}
				}
			}
		}

		/// <summary>
		/// Wraps another execution context and maps its progress into the sub-range from Start to
		/// End, for example Start 0.2, End 0.6 and progress 0.5 report 0.4.
		/// </summary>
		private class ExportContext : IExecutionContext
		{
			private IExecutionContext Inner;
			public double Start;
			public double End;

			public ExportContext(IExecutionContext inner)
			{
				this.Inner = inner;
			}

			CancellationToken IExecutionContext.CancellationToken
			{
				get { return this.Inner.CancellationToken; }
			}

			bool IExecutionContext.OnLongOperation(double progress, bool allowCancel)
			{
				// allowCancel is passed on as false whatever the caller asked for, while the inner
				// cancellation token is still exposed unchanged.
				return this.Inner.OnLongOperation(this.Start + (this.End - this.Start) * progress, false);
			}
		}

		/// <summary>
		/// Scratch document plus a page list; IsFresh is set to true on construction and on Reset.
		/// </summary>
		private class PageBuffer
		{
			public C1Document Document;
			public List<C1Page> Pages;
			public bool IsFresh;

			public PageBuffer()
			{
				Document = new C1Document();
				Document.MeasurementUnits = MeasurementUnits;
				Document.CompatibilityOptions.BordersMode = BordersModeEnum.Outside;
				Pages = new List<C1Page>();
				IsFresh = true;
			}

			public void Reset()
			{
				// After clearing the document, Reset applies the same measurement units and
				// outside-border mode as the constructor, so a reset buffer is set up like a new
				// one.
				Document.Clear();
				Document.MeasurementUnits = MeasurementUnits;
				Document.CompatibilityOptions.BordersMode = BordersModeEnum.Outside;
				Pages.Clear();
				IsFresh = true;
			}
		}

		/// <summary>
		/// Declares support for paginated and non-paginated output and for text search and
		/// selection in paginated mode; any feature not overridden here keeps the base class value.
		/// </summary>
		private class ReportFeatures : C1DocumentSourceFeatures
		{
			public override bool SupportsPaginated
			{
				get { return true; }
			}

			public override bool SupportsNonPaginated
			{
				get { return true; }
			}

			public override bool SupportsTextSearchInPaginatedMode
			{
				get { return true; }
			}

			public override bool SupportsTextSelectionInPaginatedMode
			{
				get { return true; }
			}
		}

		/// <summary>
		/// Vertical geometry of the page being laid out, with ColumnSets holding the horizontal
		/// column state.
		/// </summary>
		internal class PageLayoutState
		{
			public int PageIndex;
			public double PageHeight;
			public double MarginTop;
			public double MarginBottom;
			public int Columns;
			public double Width;
			public double BodyTop;
			public double CursorY;
			public double BodyBottom;
			public bool HasTopMargin;
			public bool HasBottomMargin;

			public void InitializeFromLayout(Layout l)
			{
				PageHeight = l.PageSize.Height;
				MarginTop = l.MarginTop;
				MarginBottom = l.MarginBottom;
				Columns = l.Columns;
				Width = l.Width;

				// 1st page
				BodyTop = MarginTop;
				// The cursor starts at the bottom of the body: page height 11 with bottom margin
				// 0.5 gives CursorY = BodyBottom = 10.5, while BodyTop equals the top margin.
				CursorY = BodyBottom = PageHeight - MarginBottom;
			}

			public void InitializeEmpty(Layout l)
			{
				PageHeight = 0.0;
				MarginTop = 0.0;
				MarginBottom = 0.0;
				Columns = l.Columns;
				Width = l.Width;

				// 1st page
				BodyTop = MarginTop;
				// With height and margins zeroed, BodyTop, BodyBottom and CursorY all become 0,
				// while Columns and Width still come from the layout.
				CursorY = BodyBottom = PageHeight - MarginBottom;
			}

			public List<ColumnLayoutState> ColumnSets = new List<ColumnLayoutState>();
		}

		internal class ColumnLayoutState
		{
			public int ColumnIndex;
			public int ColumnCount;
			public int Number;
			public double Width;
			public double MarginLeft;
			public double MarginRight;

			public void InitializeFromLayout(Layout l)
			{
				// Width here is the full page width, not the width of a single column.
				Width = l.PageSize.Width;
				MarginLeft = l.MarginLeft;
				MarginRight = l.MarginRight;
			}

			public void InitializeEmpty(Layout l)
			{
				// The left margin is folded into the width and the margins are zeroed, so a page
				// 8.5 wide with left margin 1 gives Width 7.5.
				Width = l.PageSize.Width - l.MarginLeft;
				MarginLeft = 0.0;
				MarginRight = 0.0;
			}

			public List<SectionBand> Elements = new List<SectionBand>();
		}

		/// <summary>
		/// Lets a group's runtime entry act as an IGroupContext by exposing the group's footer
		/// section together with the data scope captured for the entry.
		/// </summary>
		private class GroupEntry : IGroupContext
		{
			public Group Group;
			public DataScope Scope;
			public GroupKind Kind;
			public double Offset;
			public bool IsHidden;

			Section IGroupContext.FooterSection { get { return Group.SectionFooter; } }
			DataScope IGroupContext.FooterDataScope { get { return Scope; } }
		}

		private class GroupList : List<GroupEntry>
		{
			/// <summary>
			/// Depth is a counter carried with the list; the list's own methods never change it.
			/// </summary>
			public int Depth;
		}

		/// <summary>
		/// Version with fields major.minor.YYYYS.revision, where the third dot-part holds a
		/// four-digit year followed by a serial number.
		/// </summary>
		private class ReportVersion
		{
			private int major;
			private int minor;
			private int year;
			private int serial;
			private int revision;

			/// <summary>
			/// Returns defaultValue rather than throwing when the text is not an integer.
			/// </summary>
			public static int ParseInt(string text, int defaultValue)
			{
				int value;
				if (int.TryParse(text, out value))
				{
					return value;
				}
				return defaultValue;
			}

			public static ReportVersion Parse(string text)
			{
				// Needs exactly four dot-separated parts and a third part of at least five
				// characters, or it returns null; "3.1.12345.7" gives year 1234 and serial 5, and
				// any non-numeric piece becomes 0.
				string[] parts = text.Split(new[] { '.' }, StringSplitOptions.None);
				if (parts.Length != 4 || parts[2].Length < 5)
				{
					return null;
				}
				return new ReportVersion()
				{
					major = ParseInt(parts[0], 0),
					minor = ParseInt(parts[1], 0),
					year = ParseInt(parts[2].Substring(0, 4), 0),
					serial = ParseInt(parts[2].Substring(4), 0),
					revision = ParseInt(parts[3], 0)
				};
			}

			/// <summary>
			/// Compares major, minor, year, serial and revision in that order by integer
			/// difference; both arguments must be non-null.
			/// </summary>
			public static int Compare(ReportVersion a, ReportVersion b)
			{
				int cmp = a.major - b.major;
				if (cmp != 0)
				{
					return cmp;
				}
				cmp = a.minor - b.minor;
				if (cmp != 0)
				{
					return cmp;
				}
				cmp = a.year - b.year;
				if (cmp != 0)
				{
					return cmp;
				}
				cmp = a.serial - b.serial;
				if (cmp != 0)
				{
					return cmp;
				}
				return a.revision - b.revision;
			}

			public override string ToString()
			{
				// Year and serial are printed with no separator between them, so year 1234 and
				// serial 5 produce "3.1.12345.7" for the example above.
				return string.Format("{0}.{1}.{2}{3}.{4}", major, minor, year, serial, revision);
			}

			public int Major
			{
				get { return major; }
			}

			public int Minor
			{
				get { return minor; }
			}

			public int Year
			{
				get { return year; }
			}

			public int Serial
			{
				get { return serial; }
			}

			public int Revision
			{
				get { return revision; }
			}
		}

		/// <summary>
		/// Holds static slots for a group filter and a subreport resolver next to a shared instance
		/// whose method tests group entries.
		/// </summary>
		[Serializable]
		private sealed class GroupPredicates
		{
			public static Func<GroupEntry, bool> GroupFilter;
			public static C1ReportSerializer.SubreportResolver CachedSerializer;
			public static readonly GroupPredicates Instance = new GroupPredicates();

			/// <summary>
			/// True only for entries of kind Detail; None and Footer entries return false.
			/// </summary>
			internal bool MatchesKindB(GroupEntry entry)
			{
				return entry.Kind == GroupKind.Detail;
			}
		}

		private enum GroupKind : int
		{
			None = 0,
			Detail = 1,
			Footer = 2
		}
	}
}
