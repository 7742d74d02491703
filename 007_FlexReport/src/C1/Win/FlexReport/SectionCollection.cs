using System;
using C1.Win.Document;
using System.Globalization;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents a collection of report <see cref="Section"/> objects.
	/// </summary>
	public class SectionCollection : ReportObjectList<Section>
	{
		BraneLia report;

		internal SectionCollection(BraneLia report)
		{
			this.report = report;
		}

		/// <summary>
		/// Clearing, inserting and removing keep each section's ParentReport in step with its
		/// membership.
		/// </summary>
		internal override void ClearItems()
		{
			foreach (Section current in this.Items)
			{
				current.ParentReport = null;
			}
			this.Items.Clear();
		}

		internal override void InsertItem(Section section)
		{
			section.ParentReport = this.report;
			this.Items.Add(section);
		}

		internal override void RemoveItemAt(int index)
		{
			this.Items[index].ParentReport = null;
			this.Items.RemoveAt(index);
		}

		/// <summary>
		/// Sections are fixed by position, so the general add, remove and clear paths are blocked.
		/// </summary>
		internal override void AddItem(Section section)
		{
			throw new InvalidOperationException();
		}

		internal override void RemoveAtAndNotify(int index)
		{
			throw new InvalidOperationException();
		}

		internal override void ClearAll()
		{
			throw new InvalidOperationException();
		}

		internal void AddGroupSections(int groupCount)
		{
			string[] fixedNames = new string[]
			{
				"Detail",
				"Header",
				"Footer",
				"PageHeader",
				"PageFooter"
			};
			int count = this.Items.Count;
			// Five fixed sections, then a header and footer for each group. Each index equals its
			// SectionTypeEnum value, which FindSection and the indexer rely on.
			int sectionCount = 5 + 2 * groupCount;
			// Starts at the current count, so only missing sections are added. Nothing is removed
			// when groupCount shrinks.
			for (int i = count; i < sectionCount; i++)
			{
				// Odd indexes are headers and even ones are footers. Example: groupCount 2 adds
				// indexes 5 to 8: Group0Header, Group0Footer, Group1Header, Group1Footer.
				string name = (i < 5) ? fixedNames[i] : string.Format(CultureInfo.CurrentCulture, "Group{1}{0}", new object[]
				{
					(i % 2 == 0) ? "Footer" : "Header",
					(i - 5) / 2
				});
				this.Items.Add(new Section(this.report, (SectionTypeEnum)i, name, false));
			}
		}

		/// <summary>
		/// Inserts the header and footer sections of the group inserted at groupIndex. The
		/// sections after them move two places down: their types follow their new index, and
		/// so do the fields they hold.
		/// </summary>
		internal void InsertGroupSections(int groupIndex)
		{
			int at = 5 + 2 * groupIndex;
			if (at > this.Items.Count)
			{
				AddGroupSections(groupIndex + 1);
				return;
			}
			var moved = CollectFields(at);
			Section header = new Section(this.report, (SectionTypeEnum)at, NewSectionName(at), false);
			Section footer = new Section(this.report, (SectionTypeEnum)(at + 1), NewSectionName(at + 1), false);
			this.Items.Insert(at, footer);
			this.Items.Insert(at, header);
			Renumber(at, moved);
		}

		/// <summary>
		/// Removes the header and footer sections of the group at groupIndex with their fields;
		/// the sections after them move two places up.
		/// </summary>
		internal void RemoveGroupSections(int groupIndex)
		{
			int at = 5 + 2 * groupIndex;
			if (at + 1 >= this.Items.Count)
				return;
			FieldCollection all = this.report.Fields;
			for (int i = all.Count - 1; i >= 0; i--)
			{
				SectionTypeEnum t = all[i].Section;
				if ((int)t == at || (int)t == at + 1)
					all.RemoveItemAt(i);
			}
			var moved = CollectFields(at + 2);
			this.Items[at + 1].ParentReport = null;
			this.Items[at].ParentReport = null;
			this.Items.RemoveRange(at, 2);
			Renumber(at, moved);
		}

		private static string NewSectionName(int index)
		{
			return string.Format(CultureInfo.InvariantCulture, "Group{0}{1}", (index - 5) / 2, (index % 2 == 0) ? "Footer" : "Header");
		}

		/// <summary>
		/// The fields of the sections from index 'from' on, keyed by their section object (fields
		/// know their section only by its type, which is about to change).
		/// </summary>
		private System.Collections.Generic.Dictionary<Section, System.Collections.Generic.List<FieldBase>> CollectFields(int from)
		{
			var result = new System.Collections.Generic.Dictionary<Section, System.Collections.Generic.List<FieldBase>>();
			for (int i = from; i < this.Items.Count; i++)
			{
				var list = new System.Collections.Generic.List<FieldBase>();
				foreach (FieldBase f in this.report.Fields)
					if (f.Section == this.Items[i].Type)
						list.Add(f);
				result[this.Items[i]] = list;
			}
			return result;
		}

		private void Renumber(int from, System.Collections.Generic.Dictionary<Section, System.Collections.Generic.List<FieldBase>> fields)
		{
			for (int i = from; i < this.Items.Count; i++)
			{
				Section section = this.Items[i];
				section.Type = (SectionTypeEnum)i;
				System.Collections.Generic.List<FieldBase> list;
				if (fields.TryGetValue(section, out list))
					foreach (FieldBase f in list)
						f._section = section.Type;
			}
		}

		internal override void CopyItemsFrom(ReportObjectCollection<Section> source)
		{
			this.ClearItems();
			foreach (Section current in source)
			{
				Section section = (Section)current.CreateSame();
				section.AssignFrom(current, true);
				// Set after AssignFrom so each copy keeps the source's position type.
				section.Type = current.Type;
				this.InsertItem(section);
			}
		}

		/// <summary>
		/// Searches for the specified report object with given <paramref name="sectionType"/> .
		/// </summary>
		/// <param name="sectionType">Specified section type: Detail, Header, Footer, PageHeader, PageFooter or GroupHeader, GroupFooter.</param>
		/// <returns>The section of the specified type, or null if there is none.</returns>
		public Section FindSection(SectionTypeEnum sectionType)
		{
			// Returns null for an index out of range. The indexer below has no such check.
			if ((int)sectionType < 0 || (int)sectionType >= Items.Count)
				return null;

			return Items[(int)sectionType];
		}


		/// <summary>
		/// Gets a report to which collection belongs.
		/// </summary>
		public override BraneLia Report
		{
			get
			{
				return this.report;
			}
		}

		/// <summary>
		/// Gets collection <see cref="Section"/> object at specified position.
		/// </summary>
		public Section this[SectionTypeEnum index]
		{
			get
			{
				return this.Items[(int)index];
			}
		}

		/// <summary>
		/// Gets detail section information from collection.
		/// </summary>
		public Section Detail
		{
			get
			{
				return this[SectionTypeEnum.Detail];
			}
		}

		/// <summary>
		/// Gets header section information from collection.
		/// </summary>
		public Section Header
		{
			get
			{
				return this[SectionTypeEnum.Header];
			}
		}

		/// <summary>
		/// Gets footer section information from collection.
		/// </summary>
		public Section Footer
		{
			get
			{
				return this[SectionTypeEnum.Footer];
			}
		}

		/// <summary>
		/// Gets page header section information from collection.
		/// </summary>
		public Section PageHeader
		{
			get
			{
				return this[SectionTypeEnum.PageHeader];
			}
		}

		/// <summary>
		/// Gets page footer section information from collection.
		/// </summary>
		public Section PageFooter
		{
			get
			{
				return this[SectionTypeEnum.PageFooter];
			}
		}
	} //end: class SectionCollection
}
