/*
 * Keeps the trend lines of a chart data object behind typed wrappers over CollectionBase's list.
 * Each insert links the line back to this collection, and each completed insert, remove, clear or
 * set marks the chart layout changed and repaints it once OwnerData and its control exist. Drawing
 * does nothing for stacked groups; DrawFiltered splits lines by PlotOverData, so one call with
 * false and one with true together cover every eligible line. RecalculateAll resets every line's
 * regression.
 */
namespace C1.Win.C1Chart
{
	using System;
	using System.Collections;
	using System.Drawing;

	/// <summary>
	/// 趋势线集合
	/// </summary>
	public class TrendLinesCollection : CollectionBase
	{
		/// <summary>
		/// Null until OwnerData is set, and while null NotifyChanges does nothing.
		/// </summary>
		ChartData chartData = null;
		internal ChartData OwnerData
		{
			get
			{
				return this.chartData;
			}
			set
			{
				this.chartData = value;
			}
		}
		internal TrendLinesCollection()
		{
		}

		public TrendLine this[int i]
		{
			get
			{
				return (TrendLine)List[i];
			}
		}

		internal void DrawAll(Graphics g, ChartGroup grp)
		{
			// Stacked groups get no trend lines at all.
			if (grp.Stacked) return;
			foreach (TrendLine fl in this)
			{
				if (fl.Visible)
				{
					fl.Draw(g, grp);
				}
			}
		}
		internal void DrawFiltered(Graphics g, ChartGroup grp, bool overData)
		{
			if (grp.Stacked) return;
			foreach (TrendLine fl in this)
			{
				// Unlike DrawAll, this also requires a non-negative SeriesIndex.
				if (fl.SeriesIndex >= 0 && fl.PlotOverData == overData && fl.Visible)
				{
					fl.Draw(g, grp);
				}
			}
		}

		/// <summary>
		/// 添加一个新的趋势线元素。
		/// </summary>
		public TrendLine AddNewTrendLine()
		{
			TrendLine fl = new TrendLine();
			List.Add(fl);
			// Runs after List.Add, by which point OnInsert has already linked the line to this
			// collection.
			fl.UpdateLineColor();
			return fl;
		}

		/// <summary>
		/// 添加一个趋势线实例。
		/// </summary>
		public int Add(TrendLine tl)
		{
			// Unlike AddNewTrendLine, this does not call UpdateLineColor on the added line.
			return List.Add(tl);
		}

		/// <summary>
		/// 在集合的指定索引处插入趋势线。
		/// </summary>
		public void Insert(int index, TrendLine tl)
		{
			List.Insert(index, tl);
		}

		/// <summary>
		/// 移除某个趋势线对象。
		/// </summary>
		public void Remove(TrendLine tl)
		{
			List.Remove(tl);
		}

		/// <summary>
		/// 确定集合是否包含某个趋势线对象。
		/// </summary>
		public bool Contains(TrendLine tl)
		{
			return List.Contains(tl);
		}

		/// <summary>
		/// 从集合的指定索引处开始进行复制
		/// </summary>
		public void CopyTo(TrendLine[] array, int index)
		{
			List.CopyTo(array, index);
		}

		/// <summary>
		/// 检索集合中的指定对象的索引。
		/// </summary>
		public int IndexOf(TrendLine tl)
		{
			return List.IndexOf(tl);
		}

		/// <summary>
		/// 插入操作
		/// </summary>
		protected override void OnInsert(int index, object value)
		{
			TrendLine line = value as TrendLine;
			if (line != null)
			{
				// Values that are not TrendLine reach base.OnInsert without being linked.
				line.OwnerCollection = this;
			}
			base.OnInsert(index, value);
		}
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			NotifyChanges();
		}
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			NotifyChanges();
		}
		protected override void OnClearComplete()
		{
			base.OnClearComplete();
			NotifyChanges();
		}
		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			base.OnSetComplete(index, oldValue, newValue);
			NotifyChanges();
		}

		/// <summary>
		/// The layout is marked changed before Invalidate so the repaint this triggers lays the chart
		/// out again.
		/// </summary>
		internal void NotifyChanges()
		{
			// Both the data object and its chart control must be present, otherwise the change is
			// not shown until something else repaints.
			if (chartData != null && chartData.ChartControl != null)
			{
				chartData.ChartControl.IsLayoutChanged = true;
				chartData.ChartControl.Invalidate();
			}
		}
		internal void RecalculateAll()
		{
			foreach (TrendLine tl in this)
			{
				tl.ResetRegression();
			}
		}
	}
}
