using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// <see cref="ChartDataSeries">ChartDataSeries</see> collection - used to hold a set with <see cref="ChartDataSeries">ChartDataSeries</see> instances
	/// </summary>
	public class ChartDataSeriesCollection : CollectionBase
	{
		private const int DEFAULT_STARTING_COLOR_INDEX = 16;
		private ChartData m_Owner;
		/// <summary>
		/// While this is set, series removal and clearing leave data label styles in place.
		/// </summary>
		private bool forLoad = false;

		/// <summary>
		/// default constructor
		/// </summary>
		public ChartDataSeriesCollection()
		{
			m_Owner = null;
		}
		/// <summary>
		/// overloaded constructor 
		/// </summary>
		/// <param name="parent">parent <see cref="ChartData">ChartData</see> object</param>
		public ChartDataSeriesCollection(ChartData parent)
		{
			m_Owner = parent;
		}

		internal ChartData ParentChartData
		{
			get { return m_Owner; }
			set { m_Owner = value; }
		}

		/// <summary>
		/// While set (when an editor changes the collection), changes are not passed on.
		/// </summary>
		internal bool IgnoreChanges;

		internal void NotifyChanges()
		{
			if (m_Owner != null && !IgnoreChanges)
				m_Owner.NotifyChanges();
		}

		/// <summary>
		/// Makes the legend list the series (labels) again.
		/// </summary>
		internal void ValidateLegends()
		{
			if (m_Owner != null && m_Owner.Group != null && m_Owner.ChartControl != null)
			{
				C1.Win.C1ChartBase.baseChartLegend legend = ((C1.Win.C1ChartBase.baseChart)m_Owner.ChartControl).Legend;
				if (legend != null)
					legend.ResetLegend();
			}
		}

		internal bool StyleResetSuspended
		{
			get { return forLoad; }
			set { forLoad = value; }
		}

		/// <summary>
		/// Indexer for the collection, using an integer
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint),
		LocalizedDescription("Gets the specified ChartDataSeries from the collection by numeric index")]
		public ChartDataSeries this[int index]
		{
			get{ return (ChartDataSeries)InnerList[index]; }
		}

		internal static Color GetPaletteColor(int i)
		{
			Color res = Color.Black;
			// Maps any index onto 1..140 and then onto KnownColor values 28..167, so colors repeat
			// every 140 series. Index 0 gives 17, which is KnownColor 44. An index of -1 gives 16.
			i = ((i + DEFAULT_STARTING_COLOR_INDEX) % 140) + 1;
			res = Color.FromKnownColor((KnownColor)(i + 27));
			return res;
		}
		/// <summary>
		/// Remove the specified ChartDataSeries from the collection
		/// </summary>
		public void Remove(ChartDataSeries s)
		{
			List.Remove(s);
		}
		/// <summary>
		/// Removes all ChartDataSeries from the collection
		/// </summary>
		public void RemoveAll()
		{
			if (!forLoad)
				ReleaseStyles();

			if (m_Owner != null && m_Owner.ChartControl != null && m_Owner.ChartControl.ChartLabels != null)
				m_Owner.ChartControl.ChartLabels.InvalidateArrangement();

			//delete all contents!
			InnerList.RemoveRange(0, this.Count);
			NotifyChanges();
		}
		internal void RefreshChartGroups()
		{
			if (m_Owner != null)
			{
				m_Owner.ChartControl.ChartGroups.SyncronizeChartGroups();
			}
		}
		internal void ApplyAutoStyles(bool applyColors)
		{
			m_Owner.GetPlotCount();
			foreach(ChartDataSeries ser in InnerList)
			{
				if (applyColors)
				{
					// Turns the computed automatic colors into the series' own colors. The false
					// branch clears the flags and computes the colors again.
					ser.LineStyle.color = ser.LineStyle.actualColor;
					ser.SymbolStyle.color = ser.SymbolStyle.actualColor;
					ser.SymbolStyle.outlineColor = ser.SymbolStyle.actualOutlineColor;

				}
				else
				{
					ser.LineStyle.isActualColor = ser.SymbolStyle.isActualColor = false;
					ser.SymbolStyle.actualOutlineColor = Color.Empty;
                    SetStylesColors(ser, -1);
				}
			}
			NotifyChanges();
		}
		void SetStylesColors(ChartDataSeries ser, int index)
		{
			// Palette mode decides the path. Custom colors come from GetPaletteColor by series
			// index. Any other mode takes colors from the shared palette, where each GetNextColor
			// call uses up one color.
			ColorGeneration cg = ParentChartData.ChartControl.ColorGeneration;
			if (cg == ColorGeneration.Custom)
			{
				// An index of -1 means re-applying styles to a series that is already present. Its
				// current user colors become the actual colors.
				if (index == -1)
				{
					ser.LineStyle.actualColor = ser.LineStyle.color;
					ser.SymbolStyle.actualColor = ser.SymbolStyle.color;
					ser.SymbolStyle.actualOutlineColor = ser.SymbolStyle.outlineColor;
					ser.SymbolStyle.isActualColor = ser.LineStyle.isActualColor = true;
				}
				Color backColor = ParentChartData.ChartControl.ChartArea.Style.BackColor;
				Color backColor2 = ParentChartData.ChartControl.ChartLabels.DefaultLabelStyle.BackColor;
				bool tryAgain = false;
				while (!tryAgain)
				{
					if (!ser.LineStyle.isActualColor)
					{
						ser.LineStyle.actualColor = GetPaletteColor(index + 7);
						ser.LineStyle.color = ser.LineStyle.actualColor;
						ser.LineStyle.isActualColor = true;
					}
					if (!ser.SymbolStyle.isActualColor)
					{
						ser.SymbolStyle.actualColor = GetPaletteColor(index);
						ser.SymbolStyle.color = ser.SymbolStyle.actualColor;
						ser.SymbolStyle.isActualColor = true;
					}
					bool f1, f2;
					if (!ser.LineStyle.isActualColor) f1 = (ser.LineStyle.Color.Equals(backColor) || ser.LineStyle.Color.Equals(backColor2)); else f1 = false;
					if (!ser.SymbolStyle.isActualColor) f2 = (ser.SymbolStyle.Color.Equals(backColor) || ser.SymbolStyle.Color.Equals(backColor2)); else f2 = false;
					
					if (f1 || f2) //if knocked out traverse again
						index = m_Owner.GetPlotCount();
					else
					{
						tryAgain = true;
						ser.LineStyle.isActualColor = ser.SymbolStyle.isActualColor = true;
					}
				}
				return;
			}

			ser.SymbolStyle.actualColor = ser.LineStyle.actualColor = ColorPalettes.GetPalette(cg).GetNextColor();

			if (index != -1)
			{
				ser.SymbolStyle.color = ser.LineStyle.color = ser.LineStyle.actualColor;
			}
			else if (ser.SymbolStyle.outlineColor != Color.Empty)
				ser.SymbolStyle.actualOutlineColor = ControlPaint.Dark(ser.SymbolStyle.actualColor,.15f);
			ser.SymbolStyle.isActualColor = ser.LineStyle.isActualColor = true;
		}
		private void Initialize(ChartDataSeries Series)
		{
			int i = m_Owner.GetPlotCount();
			if (Series.ParentData == null)
				Series.ParentData = m_Owner;
			if (Series.Label.Length == 0)
				Series.LabelText = m_Owner.ChartControl.ChartGroups.GetChartLabel();
			else
				RefreshChartGroups();
			if (!Series.SymbolStyle.isActualShape)
			{
				// Symbol shapes cycle through enum values 1 to 15 by plot count: plot 0 gets 1,
				// plot 14 gets 15, plot 15 gets 1 again.
				Series.SymbolStyle.actualShape = (SymbolShapeEnum)(i % 15 + 1);
				Series.SymbolStyle.isActualShape = true;
			}
			if(!Series.LineStyle.isActualColor || !Series.SymbolStyle.isActualColor)
                SetStylesColors(Series, i);
			
			Series.ApplyDataLabelStyle();
		}
		/// <summary>
		/// Add the provided ChartDataSeries object to the collection
		/// </summary>
		public int Add(ChartDataSeries Series)
		{
			Initialize(Series);
			// Initialize runs before the series enters the list, so it already has its owner,
			// label, shape and colors.
			int res = InnerList.Add(Series);
			NotifyChanges();
			return res;
		}
		/// <summary>
		/// Inserts the provided ChartDataSeries object at the specified index into the collection
		/// </summary>
		public void Insert(int index, ChartDataSeries Series)
		{
			Initialize(Series);
			// InnerList skips the CollectionBase OnInsert hook, so Initialize runs only once.
			// Inserts made through the IList interface go through OnInsert instead.
			InnerList.Insert(index, Series);
			NotifyChanges();
		}
		/// <summary>
		/// Create a new ChartDataSeries, add it to the collection, and return the new instance
		/// </summary>
		public ChartDataSeries AddNewSeries()
		{
			ChartDataSeries ser = new ChartDataSeries();
			this.Add(ser);
			return ser;
		}
		/// <summary>
		/// Create a new ChartDataSeries, insert it into the collection at the provided index, and 
		/// return the new instance
		/// </summary>
		public ChartDataSeries InsertNewSeries(int index)
		{
			ChartDataSeries ser = new ChartDataSeries();
			this.Insert(index, ser);
			return ser;
		}
		/// <summary>
		/// Used internally by the collection object
		/// </summary>
		protected override void OnInsert(int index, object value)
		{
			Initialize((ChartDataSeries)value);
			base.OnInsert (index, value);
		}

		/// <summary>
		/// Used internally when a ChartDataSeries is removed from this collection
		/// </summary>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete (index, value);


			// While loading, data label styles are kept rather than released, so a removal here
			// does not discard them.
			if (!forLoad)
			{
				C1.Win.C1ChartBase.baseChartStyle cont = (value as ChartDataSeries).DataLabelValue.ChartStyle;
				if (cont != null)
				{
					cont.Release();
					cont = null;
				}
			}

			RefreshChartGroups();
			NotifyChanges();
		}
		internal string[] GetLabels()
		{
			int count = Count;
			string[] labels = (string[])Array.CreateInstance(typeof(string), count);
			for (int i = 0; i < count; i++)
			{
				labels[i] = this[i].Label;
			}
			return labels;
		}
		
		/// <summary>
		/// Returns the index int value for the given ChartDataSeries object, or -1 if it is not found in the collection
		/// </summary>
		public int IndexOf(ChartDataSeries ser)
		{
			return this.InnerList.IndexOf(ser);
		}

		/// <summary>
		/// Returns the count of the data series that are not excluded 
		/// </summary>
		internal int VisibleCount
		{
			get
			{
				int cnt = 0;
				foreach (object o in this)
				{
					if (((ChartDataSeries)o).Display != SeriesDisplayEnum.Exclude)
						cnt++;
				}
				return cnt;
			}
		}

		/// <summary>
		/// Used internally 
		/// </summary>
		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
			RefreshChartGroups();
			NotifyChanges();
		}

		/// <summary>
		/// Used internally
		/// </summary>
		protected override void OnClear()
		{	
			// Styles are released before base.OnClear because ReleaseStyles reads each series
			// through the indexer.
			if (!forLoad)
				ReleaseStyles();
			base.OnClear ();
		}


		private void ReleaseStyles()
		{
			if (forLoad)
				return;

			int count = this.Count;
			for(int i = 0;i< count;i++)
			{
				C1.Win.C1ChartBase.baseChartStyle cont = this[i].DataLabelValue.ChartStyle;
				if (cont != null)
				{
					cont.Release();
					cont = null;
				}
			}

		}
		/// <summary>
		/// Used internally
		/// </summary>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete (index, value);
			NotifyChanges();
		}

		
	}
}
