/*
 * Loads a BraneLia report from legacy XML nodes and declares the property table that the newer
 * serializer uses for the same report. ReadReport reads report-level values first, then groups,
 * sections and fields in that order, and finally adjusts sections and group outlines from what was
 * loaded. Each field node becomes a chart, barcode, text, reflected custom or ordinary field,
 * depending on its CustomField child. FlexReportPropsTable pairs each key with a writer delegate
 * and a reader delegate over one member of the report.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Interop;
using LegacyUtils = C1.Win.FlexReport.Legacy.Utils;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a control that creates banded reports and provides previewing, 
    /// printing and exporting functionalities.
    /// </summary>
    public partial class BraneLia : C1DocumentSource, C1.Win.Document.Serialization.IC1Serializable, IGroupContext
    {
		#region custom fields support

		/// <summary>
		/// Creates a FlexReport Field object from an assembly with a matching name and class
		/// name.
		/// </summary>
		private Field CreateCustomField(C1.Win.Document.Serialization.XmlNodeWrapperBase pnode, C1.Win.Document.Serialization.XmlNodeWrapperBase pcustom,
			string assemblyName, string className)
		{
			// Any failure while resolving the assembly or type, creating the instance or reading
			// its XML is rethrown as one exception built from Strings.FailedToCreateCustomField,
			// which carries only the inner message.
			try
			{
				Field f;
				// ReadReport lower-cases assemblyName, so this lookup matches lower-case entries.
				// For a listed assembly, the type comes from the assembly resolved through
				// customFieldTypeName. Only class names ending in ".SuperLabel" or ".Map" are
				// accepted, and each is swapped for a fixed type name. Any other class throws, and
				// the catch below reports it as a failed custom field.
				if (customFieldAssemblies.IndexOf(assemblyName) >= 0)
				{
					Assembly asm = GetAssembly(customFieldTypeName);
					if (className.EndsWith(".SuperLabel"))
						className = superLabelTypeName;
					else if (className.EndsWith(".Map"))
						className = mapTypeName;
					else
						throw new Exception(assemblyName + ", " + className);
					f = CreateFieldInstance(asm, className);
				}
				else
				{
					// An assembly not in the list is loaded by the name given in the XML, and the
					// class name is used unchanged.
					Assembly asm = GetAssembly(assemblyName);
					f = CreateFieldInstance(asm, className);
				}
				// ParentReport is set before any XML is read. The legacy field node is read first,
				// then the CustomField properties, then the raw child nodes through Load, and only
				// for a concrete XmlNodeWrapper. A later step can overwrite values set by an
				// earlier one.
				f.ParentReport = this;
				f.ReadLegacyXml(pnode);
				ReadPropertiesFromXml(f, pcustom);
				if (pcustom is C1.Win.Document.Serialization.XmlNodeWrapper)
					f.Load(((C1.Win.Document.Serialization.XmlNodeWrapper)pcustom).Node.ChildNodes);
				return f;
			}
			catch (Exception x)
			{
				throw new Exception(string.Format(
					Strings.FailedToCreateCustomField, className, assemblyName, x.Message));
			}
		}

		/// <summary>
		/// Creates an instance of the named class from the assembly, provided that the
		/// class is a concrete Field type.
		/// </summary>
		private static Field CreateFieldInstance(Assembly asm, string className)
		{
			// The lookup ignores case, and a missing type yields null instead of throwing. Null,
			// abstract or non-Field types are rejected with an exception that carries only the
			// class name. Activator.CreateInstance needs a public parameterless constructor.
			Type type = asm.GetType(className, false, true);
			if (type == null || type.IsAbstract || !typeof(Field).IsAssignableFrom(type))
				throw new Exception(className);
			return (Field)Activator.CreateInstance(type);
		}

		#endregion custom fields support

		#region Load

		/// <summary>
		/// Reads a legacy report node into this report. Every child element is optional; a missing
		/// one leaves the current object untouched or falls back to the default passed to the
		/// reader.
		/// </summary>
		internal void ReadReport(C1.Win.Document.Serialization.XmlNodeWrapperBase parent)
		{
			reportName = LegacyUtils.ReadString(parent, "Name", null);

            C1.Win.Document.Serialization.XmlNodeWrapperBase node = parent.SelectSingleNode("ReportInfo");
			if (node != null)
				reportInfo.ReadLegacyXml(node);
            // Only the first data source receives the legacy DataSource node, so
            // dataSourceCollection must already hold an entry at index 0.
            node = parent.SelectSingleNode("DataSource");
			if (node != null)
				dataSourceCollection[0].ReadLegacyXml(node);
            node = parent.SelectSingleNode("Layout");
			if (node != null)
				layout.ReadLegacyXml(node);
			LegacyUtils.ReadFont(Font, parent, "Font");

            IList<C1.Win.Document.Serialization.XmlNodeWrapperBase> nodes = parent.SelectNodes("Fonts/Font");
			if (nodes != null)
				for (int i = 0; i < nodes.Count; ++i)
				{
					// Each Fonts/Font node becomes a new FontData with no embedding and is
					// appended after any existing entries.
					var fd = new FontData(new FontHolder((FontHolder)null), FontEmbedType.None);
					fd.Load(nodes[i]);
					fontDataCollection.Add(fd);
				}

			#region Scripts

			onOpen = LegacyUtils.ReadString(parent, "OnOpen", null);
			onCloseScript = LegacyUtils.ReadString(parent, "OnClose", null);
			onNoDataScript = LegacyUtils.ReadString(parent, "OnNoData", null);
            keywordsText = LegacyUtils.ReadString(parent, "OnPage", null);
			onErrorScript = LegacyUtils.ReadString(parent, "OnError", null);
			globalScripts = LegacyUtils.ReadString(parent, "GlobalScripts", null);

			#endregion Scripts

			// These defaults match the ones the property table below passes to its writers:
			// MaxPages 0, IgnoreScriptErrors true, ExposeScriptObjects false, GrowShrinkMode
			// C1Report. RightToLeft stays null when the element is absent.
			maxPages = LegacyUtils.ReadInt(parent, "MaxPages", 0);
			doEvents = LegacyUtils.ReadBool(parent, "DoEvents", true);
			tag = LegacyUtils.ReadTag(parent, "Tag", null);
			growShrinkMode = LegacyUtils.ReadEnum(parent, "GrowShrinkMode", GrowShrinkModeEnum.C1Report);
			allowEvents = LegacyUtils.ReadBool(parent, "IgnoreScriptErrors", true);
			exposeScriptObjects = LegacyUtils.ReadBool(parent, "ExposeScriptObjects", false);
			currentPageIndex = LegacyUtils.ReadInt(parent, "RecordsPerPage", 0);
			rightToLeft = (LegacyUtils.ReadNullableBool(parent, "RightToLeft", null));
			// This flag is set on every legacy load, before the CompatibilityOptions node is read.
			BehaviorOptions.EnableAggregatesOnReportFields = true;

			node = parent.SelectSingleNode("CompatibilityOptions");
			if (node != null)
				behaviorOptions.ReadLegacyXml(node);
			// A missing version attribute becomes the empty string, which is passed to
			// CreateChartField and CreateField.
			string ver = parent.GetAttr("version");
			if (ver == null)
				ver = string.Empty;
			// Computed once for the whole report. It is true if any field node has a BackStyle
			// child, and it drives the background adjustment applied to each field below.
			bool setBackColorTransparent = parent.SelectSingleNode("Fields/Field/BackStyle") != null;

			nodes = parent.SelectNodes("Groups/Group");
			if (nodes != null)
			{
				for (int i = 0; i < nodes.Count; ++i)
				{
					Group g = new Group { ParentReport = this };
					g.ReadLegacyXml(nodes[i]);
					groupCollection.Items.Add(g);
				}
			}

			nodes = parent.SelectNodes("Sections/Section");
			if (nodes != null)
			{
				for (int i = 0; i < nodes.Count; ++i)
				{
					// The section index comes from the Type child, parsed with the invariant
					// culture. When Type is missing or unparsable, the node's position is used
					// instead, so a third Section with no Type gets index 2. An index inside the
					// collection reuses the existing section. Otherwise a new Section typed by
					// that index is appended at the end; with five sections and Type 7, it lands
					// at position 5.
					int index;
					C1.Win.Document.Serialization.XmlNodeWrapperBase typeNode = nodes[i].SelectSingleNode("Type");
					if (typeNode != null)
					{
						if (!int.TryParse(typeNode.GetInnerText(), NumberStyles.Any, CultureInfo.InvariantCulture, out index))
							index = i;
					}
					else
						index = i;

					Section section;
					if(index < 0 || index >= sectionCollection.Count)
					{
						section = new Section(this, (SectionTypeEnum)index, null, true);
						sectionCollection.Items.Add(section);
					}
					else
					{
						section = sectionCollection[index];
					}
					section.ReadLegacyXml(nodes[i]);
				}
			}

			nodes = parent.SelectNodes("Fields/Field");
			if (nodes != null)
			{
				for (int i = 0; i < nodes.Count; ++i)
				{
					C1.Win.Document.Serialization.XmlNodeWrapperBase pnode = nodes[i];
					FieldBase fb;
					C1.Win.Document.Serialization.XmlNodeWrapperBase pcustom = pnode.SelectSingleNode("CustomField");
					// The custom branch needs both asm and class attributes to be non-empty;
					// otherwise CreateField handles the node. The class suffix picks the builder:
					// ".Chart" gives a chart field, ".QRCode" a barcode field, ".Gradient" a text
					// field, and anything else is created by reflection.
					if (pcustom != null && !string.IsNullOrEmpty(pcustom.GetAttr("asm")) && !string.IsNullOrEmpty(pcustom.GetAttr("class")))
					{
						string assemblyName = pcustom.GetAttr("asm").ToLower(CultureInfo.InvariantCulture);
						string className = pcustom.GetAttr("class");
						if (className.EndsWith(".Chart"))
						{
							fb = CreateChartField(pnode, ver);
						}
						else if (className.EndsWith(".QRCode"))
						{
							fb = CreateBarCodeField(pnode);
						}
						else if (className.EndsWith(".Gradient"))
							fb = CreateTextField(pnode);
						else
						{
							fb = CreateCustomField(pnode, pcustom, assemblyName, className);
						}

					}
					else
					{
						fb = CreateField(pnode, ver);
					}

					// If one field in the file has BackStyle, then a field without its own
					// BackStyle whose solid brush is opaque gets a transparent color. Non-solid
					// backgrounds are left as they are.
					if (setBackColorTransparent)
					{
						var brush = fb.Background as C1SolidBrush;
						if (brush != null)
						{
							if (!C1Colors.IsTransparent(brush.Color) && pnode.SelectSingleNode("BackStyle") == null)
								brush.SetColor(C1Colors.Transparent);
						}
					}
					fields.Items.Add(fb);
				}
			}
			sectionCollection.AddGroupSections(groupCollection.Count);

			// With more than one column, each section typed GroupHeader1 or later in the enum gets
			// flag 8 set to whether columns run down. With a single column, the flags stay as
			// read.
			if (layout.Columns > 1)
			{
				bool down = layout.ColumnLayout == ColumnLayoutEnum.Down;
				foreach (Section sec in sectionCollection)
				{
					if (sec.Type >= SectionTypeEnum.GroupHeader1)
					{
						sec.SetFlag(8, down);
					}
				}
			}

			// A group whose header is hidden, or whose height is zero or less under the tolerant
			// comparison, has its outline label cleared to null.
			foreach (var g in groupCollection)
			{
				var hdr = g.SectionHeader;
				if (!hdr.Visible || Rendering.DoubleExtensions.IsLessOrEqual(hdr.Height, 0))
					g.OutlineLabel.Value = null;
			}
		}

		#endregion Load

		internal partial class FlexReportPropsTable<T> : C1PropsTable<T> where T : BraneLia
		{
			/// <summary>
			/// Each key string is the name passed both to RegisterProp and to the writer for that
			/// property.
			/// </summary>
			const string NameKey = "Name";
			const string MaxPagesKey = "MaxPages";

			const string IgnoreScriptErrorsKey = "IgnoreScriptErrors";
			const string ExposeScriptObjectsKey = "ExposeScriptObjects";
			const string OnOpenKey = "OnOpen";
			const string OnCloseKey = "OnClose";
			const string OnNoDataKey = "OnNoData";
			const string OnPageKey = "OnPage";
			const string OnErrorKey = "OnError";
			const string GlobalScriptsKey = "GlobalScripts";
			const string TagKey = "Tag";
			const string LabelOffsetKey = "LabelOffset";
			const string GrowShrinkModeKey = "GrowShrinkMode";
			const string RecordsPerPageKey = "RecordsPerPage";

			const string ReportInfoKey = "ReportInfo";
			const string BehaviorOptionsKey = "BehaviorOptions";
			const string LayoutKey = "Layout";
			const string FontKey = "Font";
			const string FontsKey = "Fonts";
			const string GroupsKey = "Groups";
			const string SectionsKey = "Sections";
			const string DataSourcesKey = "DataSources";
			const string ReportParametersKey = "ReportParameters";
			const string FieldsKey = "Fields";
			const string CultureKey = "Culture";
			const string WatermarkKey = "Watermark";
			const string OverlayKey = "Overlay";

			const string DataSourceNameKey = "DataSourceName";
			const string RightToLeftKey = "RightToLeft";


			/// <summary>
			/// Each property gets a writer (w, rep) and a reader (r, rep). The writers for Name and
			/// the scripts omit null or empty strings, and the third argument to WriteBool and
			/// WriteEnum is the default value.
			/// </summary>
			public FlexReportPropsTable()
			{
				RegisterProp(NameKey,
					(w, rep) => { w.WriteIfNotNullOrEmpty("Name", rep.reportName); },
					(r, rep) => { rep.reportName = r.ReadString(); });
				RegisterProp(DataSourceNameKey,
				(w, rep) => { w.WriteString(DataSourceNameKey, rep.dataFilePath); },
					(r, rep) => { rep.dataFilePath = r.ReadString(); });
				RegisterProp(MaxPagesKey,
					(w, rep) => { w.WriteInt(MaxPagesKey, rep.maxPages); },
					(r, rep) => { rep.maxPages = r.ReadInt(); });
				RegisterProp(IgnoreScriptErrorsKey,
					(w, rep) => { w.WriteBool(IgnoreScriptErrorsKey, rep.allowEvents, true); },
					(r, rep) => { rep.allowEvents = r.ReadBool(); });
				RegisterProp(ExposeScriptObjectsKey,
					(w, rep) => { w.WriteBool(ExposeScriptObjectsKey, rep.exposeScriptObjects, false); },
					(r, rep) => { rep.exposeScriptObjects = r.ReadBool(); });
				RegisterProp(OnCloseKey,
					(w, rep) => { w.WriteIfNotNullOrEmpty(OnCloseKey, rep.onCloseScript); },
					(r, rep) => { rep.onCloseScript = r.ReadString(); });
				RegisterProp(OnErrorKey,
					(w, rep) => { w.WriteIfNotNullOrEmpty(OnErrorKey, rep.onErrorScript); },
					(r, rep) => { rep.onErrorScript = r.ReadString(); });
				RegisterProp(OnNoDataKey,
					(w, rep) => { w.WriteIfNotNullOrEmpty(OnNoDataKey, rep.onNoDataScript); },
					(r, rep) => { rep.onNoDataScript = r.ReadString(); });
				RegisterProp(OnOpenKey,
					(w, rep) => { w.WriteIfNotNullOrEmpty(OnOpenKey, rep.onOpen); },
					(r, rep) => { rep.onOpen = r.ReadString(); });
				RegisterProp(OnPageKey,
					(w, rep) => { w.WriteIfNotNullOrEmpty(OnPageKey, rep.keywordsText); },
					(r, rep) => { rep.keywordsText = r.ReadString(); });
				RegisterProp(GlobalScriptsKey,
					(w, rep) => { w.WriteIfNotNullOrEmpty(GlobalScriptsKey, rep.globalScripts); },
					(r, rep) => { rep.globalScripts = r.ReadString(); });
				// Tag is written only when it is non-null.
				RegisterProp(TagKey,
					(w, rep) => { if (rep.tag != null) w.WriteObject(TagKey, rep.tag, false, true, false); },
					(r, rep) => { rep.tag = r.ReadObject(); });
				// LabelOffset is stored from and read into printedPageCount.
				RegisterProp(LabelOffsetKey,
					(w, rep) => { w.WriteInt(LabelOffsetKey, rep.printedPageCount); },
					(r, rep) => { rep.printedPageCount = r.ReadInt(); });
				RegisterProp(GrowShrinkModeKey,
					(w, rep) => { w.WriteEnum(GrowShrinkModeKey, rep.growShrinkMode, GrowShrinkModeEnum.C1Report); },
					(r, rep) => { rep.growShrinkMode = r.ReadEnum<GrowShrinkModeEnum>(); });
				RegisterProp(RecordsPerPageKey,
					(w, rep) => { w.WriteInt(RecordsPerPageKey, rep.currentPageIndex); },
					(r, rep) => { rep.currentPageIndex = r.ReadInt(); });


				// sub-objects

				RegisterProp(ReportInfoKey,
					(w, rep) => { if (rep.reportInfo.ShouldSerialize()) w.WriteObject(ReportInfoKey, rep.reportInfo, false); },
					(r, rep) => { r.ReadObject(rep.reportInfo); });
				RegisterProp(BehaviorOptionsKey,
					(w, rep) => { if (rep.behaviorOptions.ShouldSerialize()) w.WriteObject(BehaviorOptionsKey, rep.behaviorOptions, false); },
					(r, rep) => { r.ReadObject(rep.behaviorOptions); });
				RegisterProp(LayoutKey,
					(w, rep) => { w.WriteObject(LayoutKey, rep.layout, false); },
					(r, rep) => { r.ReadObject(rep.layout); });
				RegisterProp(FontKey, 
					(w, rep) => { },
					(r, rep) => { r.ReadObject(rep.Font); });
				RegisterProp(FontsKey, (w, rep) =>
				{
					if (rep.fontDataCollection.ShouldSerialize())
						w.WriteCollection(FontsKey, rep.fontDataCollection);
				}, (r, rep) => { r.ReadCollection(rep.fontDataCollection); });
				// DataSources, ReportParameters, Groups, Sections and Fields are written only when
				// non-empty, and Fonts only when ShouldSerialize allows. An empty collection
				// therefore leaves no element in the output.
				RegisterProp(DataSourcesKey, (w, rep) =>
				{
					if (rep.dataSourceCollection.Count > 0)
						w.WriteCollection(DataSourcesKey, rep.dataSourceCollection);
				}, (r, rep) => { r.ReadCollection(rep.dataSourceCollection); });


				RegisterProp(ReportParametersKey, (w, rep) =>
				{
					if (rep.Parameters.Count > 0)
						w.WriteCollection(ReportParametersKey, rep.Parameters);
				}, (r, rep) => { r.ReadCollection(rep.Parameters); });
				RegisterProp(GroupsKey, (w, rep) =>
				{
					if (rep.groupCollection.Count > 0)
						w.WriteCollection(GroupsKey, rep.groupCollection);
				}, (r, rep) => { r.ReadCollection(rep.groupCollection); });
				RegisterProp(SectionsKey, (w, rep) =>
				{
					if (rep.sectionCollection.Count > 0)
						w.WriteCollection(SectionsKey, rep.sectionCollection);
				}, (r, rep) => { r.ReadCollection(rep.sectionCollection); });
				// Reading fields passes ReadUnsupportedField to ReadCollection as a callback.
				RegisterProp(FieldsKey, (w, rep) =>
				{
					if (rep.fields.Count > 0)
						w.WriteCollection(FieldsKey, rep.fields);
				}, (r, rep) => { r.ReadCollection(rep.fields, null, rep.ReadUnsupportedField); });


				// Culture is written unconditionally.
				RegisterProp(CultureKey,
					(w, rep) => { w.WriteCultureInfo(CultureKey, rep.culture); },
					(r, rep) => { rep.culture = r.ReadCultureInfo(); });
				RegisterProp(WatermarkKey,
					(w, rep) => { if (rep.primaryWatermark.ShouldSerialize()) w.WriteObject(WatermarkKey, rep.primaryWatermark, false); },
					(r, rep) => { r.ReadObject(rep.primaryWatermark); });
				RegisterProp(OverlayKey,
					(w, rep) => { if (rep.overlayValue.ShouldSerialize()) w.WriteObject(OverlayKey, rep.overlayValue, false); },
					(r, rep) => { r.ReadObject(rep.overlayValue); });
				// RightToLeft is written only when ShouldSerializeRightToLeft returns true. Its
				// reader can return null, the same state as an absent legacy element.
				RegisterProp(RightToLeftKey, (w, rep) =>
				{
					if (rep.ShouldSerializeRightToLeft())
						w.WriteNullableBool(RightToLeftKey, rep.rightToLeft);
				}, (r, rep) => { rep.rightToLeft = r.ReadNullableBool(); });
			}
		}
	}
}
