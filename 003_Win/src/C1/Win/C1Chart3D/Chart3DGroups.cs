using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The chart groups of a chart, with the styles and labels that they share.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DGroups : INotifyChanges
	{
		#region fields
		internal C1Chart3D m_c1C3D;
		private Chart3DGroupsCollection _groups;
		private Chart3DStylesCollection _styles;
		private Chart3DContourStyles _contourStyles;
		private Chart3DDataLabelsCollection _rowLabels;
		private Chart3DDataLabelsCollection _columnLabels;
		#endregion

		internal Chart3DGroups(C1Chart3D chart)
		{
			m_c1C3D = chart;
			_groups = new Chart3DGroupsCollection(this);
			ChartStyles = new Chart3DStylesCollection();
			_styles.SetDefaults();
			_contourStyles = new Chart3DContourStyles();
			RowLabels = new Chart3DDataLabelsCollection();
			ColumnLabels = new Chart3DDataLabelsCollection();
		}

		internal C1.Win.C1ChartBase.baseChart m_chart
		{
			get { return m_c1C3D; }
		}

		#region properties
		/// <summary>
		/// Gets the group at the specified index.
		/// </summary>
		public Chart3DGroup this[int index]
		{
			get { return _groups[index]; }
		}

		/// <summary>
		/// Gets the first group.
		/// </summary>
		[Browsable(false)]
		public Chart3DGroup Group0
		{
			get { return _groups.Count > 0 ? _groups[0] : null; }
		}

		/// <summary>
		/// Gets the collection of groups.
		/// </summary>
		[LocalizedDescription("Gets the collection of chart groups.")]
		[Editor(typeof(Chart3DGroupsCollectionEditor), typeof(UITypeEditor))]
		public Chart3DGroupsCollection ChartGroupsCollection
		{
			get { return _groups; }
		}

		/// <summary>
		/// Gets or sets the styles of the point series.
		/// </summary>
		[LocalizedDescription("Gets the styles of the point series.")]
		[Editor(typeof(Chart3DStylesCollectionEditor), typeof(UITypeEditor))]
		public Chart3DStylesCollection ChartStyles
		{
			get { return _styles; }
			set
			{
				if (value == null)
					return;
				_styles = value;
				_styles.m_chartGroups = this;
				NotifyChanges(new ChangeArgs());
			}
		}

		/// <summary>
		/// Gets or sets the contour styles.
		/// </summary>
		[LocalizedDescription("Gets the contour styles.")]
		public Chart3DContourStyles ContourStyles
		{
			get { return _contourStyles; }
			set
			{
				if (value == null)
					return;
				_contourStyles = value;
				foreach (Chart3DGroup g in _groups)
					g.Initialize();
			}
		}

		/// <summary>
		/// Gets or sets the labels of the grid rows.
		/// </summary>
		[LocalizedDescription("Gets the labels of the grid rows.")]
		[Editor(typeof(Chart3DDataLabelsCollectionEditor), typeof(UITypeEditor))]
		public Chart3DDataLabelsCollection RowLabels
		{
			get { return _rowLabels; }
			set
			{
				if (value == null)
					return;
				_rowLabels = value;
				_rowLabels.Owner = this;
			}
		}

		/// <summary>
		/// Gets or sets the labels of the grid columns.
		/// </summary>
		[LocalizedDescription("Gets the labels of the grid columns.")]
		[Editor(typeof(Chart3DDataLabelsCollectionEditor), typeof(UITypeEditor))]
		public Chart3DDataLabelsCollection ColumnLabels
		{
			get { return _columnLabels; }
			set
			{
				if (value == null)
					return;
				_columnLabels = value;
				_columnLabels.Owner = this;
			}
		}
		#endregion

		#region methods
		/// <summary>
		/// Removes all groups.
		/// </summary>
		public void Clear()
		{
			_groups.ResetDefault();
		}

		/// <summary>
		/// Creates the default group if there is none.
		/// </summary>
		internal void Initialize()
		{
			if (_groups.Count == 0)
				_groups.Add(new Chart3DGroup());
			foreach (Chart3DGroup g in _groups)
				g.Initialize();
		}

		void INotifyChanges.NotifyChanges()
		{
			NotifyChanges(new ChangeArgs());
		}

		internal void NotifyChanges(ChangeArgs args)
		{
			if (m_c1C3D != null)
				m_c1C3D.OnChartChanged(args);
		}
		#endregion

		/// <summary>
		/// Returns the number of groups as text.
		/// </summary>
		public override string ToString()
		{
			return "(Collection)";
		}
	}

	/// <summary>
	/// Collection of chart groups.
	/// </summary>
	public class Chart3DGroupsCollection : CollectionBase
	{
		internal Chart3DGroups m_chartGroups;

		internal Chart3DGroupsCollection(Chart3DGroups groups)
		{
			m_chartGroups = groups;
		}

		/// <summary>
		/// Gets the group at the specified index.
		/// </summary>
		public Chart3DGroup this[int index]
		{
			get { return (Chart3DGroup)List[index]; }
		}

		internal Chart3DGroups BaseGroup
		{
			get { return m_chartGroups; }
			set { m_chartGroups = value; }
		}

		/// <summary>
		/// Adds a group.
		/// </summary>
		public int Add(Chart3DGroup group)
		{
			return List.Add(group);
		}

		/// <summary>
		/// Returns the index of a group.
		/// </summary>
		public int IndexOf(Chart3DGroup group)
		{
			return List.IndexOf(group);
		}

		internal void ResetDefault()
		{
			InnerList.Clear();
		}

		/// <exclude/>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			Chart3DGroup g = (Chart3DGroup)value;
			g.m_chartGroups = m_chartGroups;
			g.Initialize();
			if (m_chartGroups != null)
				m_chartGroups.NotifyChanges(new ChangeArgs());
		}

		/// <exclude/>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			if (m_chartGroups != null)
				m_chartGroups.NotifyChanges(new ChangeArgs());
		}
	}

	/// <summary>
	/// The list of groups written to and read from a chart file.
	/// </summary>
	internal class Chart3DGroupsCollectionSerializer : CollectionBase
	{
		internal Chart3DGroups Groups;

		public Chart3DGroup this[int index]
		{
			get { return (Chart3DGroup)List[index]; }
		}

		public int Add(Chart3DGroup group)
		{
			return InnerList.Add(group);
		}
	}

	/// <summary>
	/// A text shown for a grid row or column on the axis.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DDataLabel : ICloneable
	{
		private int _index;
		private string _text = "";
		internal Chart3DDataLabelsCollection owner;

		/// <summary>
		/// Creates an empty label.
		/// </summary>
		public Chart3DDataLabel()
		{
		}

		/// <summary>
		/// Creates a label for a row or column.
		/// </summary>
		public Chart3DDataLabel(int index, string text)
		{
			_index = index;
			_text = text;
		}

		/// <summary>
		/// Gets or sets the index of the row or column.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute]
		[DefaultValue(0)]
		[LocalizedDescription("Gets or sets the index of the row or column.")]
		public int Index
		{
			get { return _index; }
			set { _index = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the text of the label.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute]
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the text of the label.")]
		public string Text
		{
			get { return _text; }
			set { _text = value; NotifyChanges(); }
		}

		private void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		/// <summary>
		/// Creates a copy of the label.
		/// </summary>
		public object Clone()
		{
			return new Chart3DDataLabel(_index, _text);
		}

		/// <summary>
		/// Returns the text of the label.
		/// </summary>
		public override string ToString()
		{
			return _index.ToString() + ": " + _text;
		}
	}

	/// <summary>
	/// The labels of the rows or the columns of a grid.
	/// </summary>
	public class Chart3DDataLabelsCollection : CollectionBase
	{
		internal INotifyChanges m_owner;

		/// <summary>
		/// Creates an empty collection.
		/// </summary>
		public Chart3DDataLabelsCollection()
		{
		}

		internal INotifyChanges Owner
		{
			get { return m_owner; }
			set { m_owner = value; }
		}

		/// <summary>
		/// Gets the label at the specified position.
		/// </summary>
		public Chart3DDataLabel this[int i]
		{
			get { return (Chart3DDataLabel)List[i]; }
		}

		/// <summary>
		/// Adds a label.
		/// </summary>
		public int Add(Chart3DDataLabel label)
		{
			return List.Add(label);
		}

		/// <summary>
		/// Adds a label for a row or column.
		/// </summary>
		public int Add(int index, string text)
		{
			return Add(new Chart3DDataLabel(index, text));
		}

		/// <summary>
		/// Removes a label.
		/// </summary>
		public void Remove(Chart3DDataLabel label)
		{
			List.Remove(label);
		}

		/// <summary>
		/// Returns the text for a row or column, or null.
		/// </summary>
		internal string GetText(int index)
		{
			foreach (Chart3DDataLabel l in List)
				if (l.Index == index)
					return l.Text;
			return null;
		}

		internal void NotifyChanges()
		{
			if (m_owner != null)
				m_owner.NotifyChanges();
		}

		/// <exclude/>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			((Chart3DDataLabel)value).owner = this;
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			((Chart3DDataLabel)value).owner = null;
			NotifyChanges();
		}
	}
}
