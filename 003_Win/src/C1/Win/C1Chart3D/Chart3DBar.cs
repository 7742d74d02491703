using System;
using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;


namespace C1.Win.C1Chart3D {

	// color for specific bar, or range of bars or all bars
	/// <summary>
	/// For internal use only
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class BarColor : Notifier, System.ICloneable
	{
		/// <summary>
		/// Row and Column default to 0, which addresses the first row or column; -1 is the wildcard
		/// that matches every row or column in GetBarColor.
		/// </summary>
		private int m_row = 0;
		private int m_column = 0;
		private Color m_color = Color.Empty;
		
		/// <summary>
		/// For internal use only
		/// </summary>
		public BarColor()
		{
		}
		
		/// <summary>
		/// Gets/sets color for bars with certain row number. -1 means selected for all rows
		/// </summary>
		[LocalizedDescription("Row number. If -1 then color applied to all row"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute(), DefaultValue(0)]
		public int Row
		{
			get { return this.m_row;}
			set
			{
				this.m_row = value;
				this.NotifyChanges();
			}
		}
		
		/// <summary>
		/// Gets/sets color for bars with certain column number. -1 means selected for all columns
		/// </summary>
		[LocalizedDescription("Column number. If -1 then color applied to all column"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute(), DefaultValue(0)]
		public int Column
		{
			get { return this.m_column;}
			set
			{
				this.m_column = value;
				this.NotifyChanges();
			}
		}
		
		/// <summary>
		/// Gets/sets color of the specified bars
		/// </summary>
		[LocalizedDescription("Bar color"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		public Color Color
		{
			get { return this.m_color;}
			set
			{
				this.m_color = value;
				this.NotifyChanges();
			}
		}
		
		/// <summary>
		/// For internal use only
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public object Clone()
		{
			// Copies fields directly so the clone is built without raising NotifyChanges.
			BarColor bc = new BarColor();
			bc.m_color = this.m_color;
			bc.m_column = this.m_column;
			bc.m_row = this.m_row;
			return bc;
		}


	}


	/// <summary>
	/// For internal use only
	/// </summary>
	public class BarColorCollection : NotifiersCollection
	{
		/// <summary>
		/// The collection is created with no owner; Chart3DBar assigns its group to the list field
		/// afterwards.
		/// </summary>
		internal BarColorCollection() : base(null){}
		
		public BarColor this[int index]
		{
			get
			{
				return (BarColor)this.List[index];
			}
		}
		
		public int Add(BarColor bc)
		{
			return this.List.Add(bc);
		}
		
		public bool Contains(BarColor bc)
		{
			return this.List.Contains(bc);
		}
		
		public void CopyTo(BarColor[] array, int index)
		{
			this.List.CopyTo(array, index);
		}
		
		public int IndexOf(BarColor bc)
		{
			return this.List.IndexOf(bc);
		}
		
		public void Insert(int index, BarColor bc)
		{
			this.List.Insert(index, bc);
		}
		
		public void Remove(BarColor bc)
		{
			this.List.Remove(bc);
		}
	}


	/// <summary>
	/// Represents 3D bar series group.
	/// </summary>
	[TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
	public class Chart3DBar
	{
		private double		m_orig = 0.0;
		private float		m_colWidth = 80;
		private float		m_rowWidth = 80;
		private bool m_isColFixed = true;
		private bool m_isRowFixed = true;
		private Chart3DGroup m_groups;
		private Chart3DData m_data;
		/// <summary>
		/// For internal use only
		/// </summary>
		private BarColorCollection m_colors = new BarColorCollection();

		/// <summary>
		/// For internal use only
		/// </summary>
        internal Chart3DGroup OwnerGroup
        {
            set { m_groups = value; }
        }

        /// <summary>
        /// For internal use only
        /// </summary>
        internal Chart3DData OwnerData
        {
            set { m_data = value; }
        }

        /// <summary>
        /// For internal use only
        /// </summary>
        internal Chart3DBar()
		{
			// m_groups has not been assigned yet when this runs, so the colours collection starts
			// with a null owner here.
			this.m_colors.list = m_groups;
		}

		/// <summary>
		/// For internal use only
		/// </summary>
		/// <param name="groups"></param>
		/// <param name="data"></param>
		internal Chart3DBar(Chart3DGroup groups, Chart3DData data)
		{
			this.m_groups = groups;
			this.m_data = data;
			this.m_colors.list = this.m_groups;
		}

		/// <summary>
		/// For internal use only
		/// </summary>
		/// <param name="rowWidth"></param>
		/// <param name="columnWidth"></param>
		/// <param name="isRowFixed"></param>
		/// <param name="isColFixed"></param>
		internal Chart3DBar(float rowWidth, float columnWidth, bool isRowFixed, bool isColFixed)
		{
			this.m_rowWidth = rowWidth;
			this.m_colWidth = columnWidth;
			this.m_isColFixed = isColFixed;
			this.m_isRowFixed = isRowFixed;
			// Same as the parameterless constructor: m_groups is still null at this point, so the
			// colour collection gets no owner.
			this.m_colors.list = this.m_groups;
		}

		/// <summary>
		/// Gets/sets bar column width in percents relative to dimension box
		/// </summary>
		[LocalizedDescription("Bar column width(%)"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(80.0f), XmlAttribute()]
		public float ColumnWidth
		{
			get { return this.m_colWidth; }
			set
			{
				this.m_colWidth = value;
				this.NotifyChanges();
			}
		}
		/// <summary>
		/// Gets/sets bar row width in percents relative to dimension box 
		/// </summary>
		[LocalizedDescription("Bar row width(%)"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(80.0f), XmlAttribute()]
		public float RowWidth
		{
			get { return this.m_rowWidth; }
			set
			{
				this.m_rowWidth = value;
				this.NotifyChanges();
			}
		}

		/// <summary>
		/// For internal use only
		/// </summary>
		[LocalizedDescription("Is column width fixed"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(true), XmlAttribute()]
		internal bool IsColFixed
		{
			get { return this.m_isColFixed; }
			set
			{
				this.m_isColFixed = value;
				this.NotifyChanges();
			}
		}
		/// <summary>
		/// For internal use only
		/// </summary>
		[LocalizedDescription("Is row width fixed"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(true), XmlAttribute()]
		internal bool IsRowFixed
		{
			get { return this.m_isRowFixed; }
			set
			{
				this.m_isRowFixed = value;
				this.NotifyChanges();
			}
		}
		
		/// <summary>
		/// Gets/sets format of bars width: if set to <b>Fixed</b> then all bars are of <see cref="RowWidth"/> width. If <b>Histogram</b> - then row width depends on length of other barss.
		/// </summary>
		[LocalizedDescription("Gets or sets row format"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(BarFormatEnum.Fixed), XmlAttribute()]
		public BarFormatEnum RowFormat
		{
			get
			{
				// RowFormat is only a view of IsRowFixed; anything other than Fixed is stored as
				// not fixed and read back as Histogram.
				if ( this.IsRowFixed )
				{
					return BarFormatEnum.Fixed;
				}
				else
				{
					return BarFormatEnum.Histogram;
				}
			}
			set
			{
				if ( value == BarFormatEnum.Fixed )
				{
					this.IsRowFixed = true;
				}
				else
				{
					this.IsRowFixed = false;
				}
				// The IsRowFixed setter has already notified, so this makes a second notification
				// per set.
				this.NotifyChanges();
			}
		}
		/// <summary>
		/// Gets/sets format of bars width: if set to <b>Fixed</b> then all bars are of <see cref="ColumnWidth"/> width. If <b>Histogram</b> - then columns width depends on length of other barss.
		/// </summary>
		[LocalizedDescription("Gets or sets column format"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(BarFormatEnum.Fixed), XmlAttribute()]
		public BarFormatEnum ColumnFormat
		{
			get
			{
				if ( this.IsColFixed )
				{
					return BarFormatEnum.Fixed;
				}
				else
				{
					return BarFormatEnum.Histogram;
				}
			}
			set
			{
				// Any value other than Fixed maps to Histogram, since only the boolean is stored.
				if ( value == BarFormatEnum.Fixed )
				{
					this.IsColFixed = true;
				}
				else
				{
					this.IsColFixed = false;
				}
				this.NotifyChanges();
			}
		}
		
		/// <summary>
		/// Gets/sets bar origin value ( Z coordinate)
		/// </summary>
		[LocalizedDescription("Bar origin(z-coordinate)"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(0), XmlAttribute()]
		public double Origin
		{
			get { return this.m_orig; }
			set
			{
				this.m_orig = value;
				if (this.m_groups != null)
				{
					// Unlike the width properties, a new origin also marks the group as changed
					// before listeners are told.
					this.m_groups.SetChanged();
				}
				this.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets collection of <see cref="BarColor"/> objects
		/// </summary>
		[LocalizedDescription("Gets bar color collection."), RefreshProperties(RefreshProperties.Repaint), SerializedType(typeof(BarColor))]
		[Editor(typeof(BarColorCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public BarColorCollection Colors
		{
			get { return this.m_colors; }
		}

		/// <summary>
		/// For internal use only
		/// </summary>
		/// <returns></returns>
		private bool IsDataAssigned()
		{
			// Data counts as assigned only when a data set exists and its type is not Unbound.
			if ( this.m_data == null || this.m_data.Set == null ||
				this.m_data.Set.Type == Chart3DSetTypeEnum.Unbound )
			{
				return false;
			}
			return true;
		}
		

		/// <summary>
		/// Specifies color for individual bar
		/// </summary>
		/// <param name="column">number of column</param>
		/// <param name="row">number of row</param>
		/// <param name="color">color of bar</param>
		public void SetBarColor(int column, int row, Color color)
		{
			// Updates the first entry with the same column and row in place, so repeated calls
			// never add duplicates for one cell.
			bool add = true;
			for ( int i = 0; i < this.m_colors.Count; ++i)
			{
				if ( this.m_colors[i].Column == column && this.m_colors[i].Row == row )
				{
					this.m_colors[i].Color = color;
					add = false;
					break;
				}
			}
			if ( add )
			{
				BarColor bc = new BarColor();
				bc.Row = row;
				bc.Column = column;
				bc.Color = color;
				this.m_colors.Add(bc);
			}
			this.NotifyChanges();
		}


		/// <summary>
		/// Gets bar color
		/// </summary>
		/// <param name="column">number of column</param>
		/// <param name="row">number of row</param>
		/// <returns></returns>
		public Color GetBarColor(int column, int row)
		{
			// Lookup precedence: an exact column and row match wins, then an entry with the
			// matching column and any row (-1) or any column and the matching row, then a full
			// wildcard (-1, -1), else Color.Empty.
			Color col = Color.Empty;
			for ( int i = 0; i < this.m_colors.Count; ++i)
			{
				if ( this.m_colors[i].Column == column && this.m_colors[i].Row == row )
				{
					return this.m_colors[i].Color;
				}
				else if ( this.m_colors[i].Column == -1 && this.m_colors[i].Row == -1 )
				{
					// Keeps scanning for an exact match; if several full wildcards exist, the last
					// one seen is used.
					col = this.m_colors[i].Color;
				}
			}
			for ( int i = 0; i < this.m_colors.Count; ++i)
			{
				// Among partial wildcards the first entry in list order wins, whether it matches
				// by column or by row.
				if ( this.m_colors[i].Column == column && this.m_colors[i].Row == -1 )
				{
					return this.m_colors[i].Color;
				}
				else if ( this.m_colors[i].Column == -1 && this.m_colors[i].Row == row )
				{
					return this.m_colors[i].Color;
				}
			}
			return col;
		}
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		private void NotifyChanges()
		{
			// Without an owning group, changes are stored but no one is notified.
			if (this.m_groups != null) 
			{
				this.m_groups.NotifyChanges();
			}
		}

		/// <summary>
		/// For internal use only
		/// </summary>
		/// <returns></returns>
		internal bool IsDefault()
		{
			// Must mirror the field initialisers: 80 for both widths, origin 0, both fixed and no
			// colours.
			return ( this.m_colors.Count == 0 && this.m_orig == 0.0 &&
				this.m_colWidth == 80 && this.m_rowWidth == 80 && this.m_isColFixed == true &&
				this.m_isRowFixed == true );
		}
	}
}
