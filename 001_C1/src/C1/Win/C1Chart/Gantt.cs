using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;
using C1.Win.C1Chart;
using System.Collections.Generic;
using System.Drawing.Printing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// This event notifies the application when a user selects point style.
	/// </summary>
	/// <seealso cref="PointStyle"/>
	/// <seealso cref="PointStylesCollection"/>
	public class PointStyleSelectEventArgs : EventArgs
	{
		private int _seriesIndex;
		private int _pointIndex;
		private bool _selected;

		/// <summary>
		/// Only the indices are set here; Selected starts false, so a handler that leaves it
		/// untouched does not select the style.
		/// </summary>
		internal PointStyleSelectEventArgs(int seriesIndex, int pointIndex)
		{
			this._seriesIndex = seriesIndex;
			this._pointIndex = pointIndex;
		}

		/// <summary>
		/// Gets the index of data series.
		/// </summary>
		public int SeriesIndex
		{
			get
			{
				return _seriesIndex;
			}
		}

		/// <summary>
		/// Gets the index of data point.
		/// </summary>
		public int PointIndex
		{
			get
			{
				return _pointIndex;
			}
		}

		/// <summary>
		/// Gets or sets whether the specified point is selected.
		/// </summary>
		public bool Selected
		{
			get
			{
				return _selected;
			}
			set
			{
				_selected = value;
			}
		}
	}

	/// <summary>
	/// Provides properties that define point style in Fins plot.
	/// </summary>
	public class PointStyle : iNotifyChanges, ChartElement, ICloneable
	{
		/// <summary>
		/// The symbol and line styles are cloned and re-parented to the copy, so edits to the copy
		/// never reach this instance. The fill style, the owner collection and the Select handlers
		/// are not copied.
		/// </summary>
		object ICloneable.Clone()
		{
			PointStyle ps = new PointStyle();
			ps._legendEntry = this._legendEntry;
			// Line style
			if (_lineStyle != null)
			{
				ps._lineStyle = (ChartLineStyle) ((ICloneable)_lineStyle).Clone();
				ps._lineStyle.SetParent(ps);
			}
			ps._offset = this._offset;
			ps._pe = this._pe;
			ps._se = this._se;
			// Selection
			ps._selection = this._selection;
			// Symbol style
			if (_symbolStyle != null)
			{
				ps._symbolStyle = (ChartSymbolStyle)((ICloneable)_symbolStyle).Clone();
				ps._symbolStyle.SetParent(ps);
			}
			ps._label = this._label;
			return ps;
		}

		/// <summary>
		/// Initializes new instance of the <see cref="PointStyle"/> class.
		/// </summary>
		public PointStyle()
		{
			_symbolStyle = new ChartSymbolStyle();
			_lineStyle = new ChartLineStyle();
			_label = "";
			_notify = true;
			_fillStyle = new FillStyle();
			_init();
		}

		/// <summary>
		/// Initializes new instance of the <see cref="PointStyle"/> class based on data series
		/// and data point indices.
		/// </summary>
		/// <param name="seriesIndex">Index of data series.</param>
		/// <param name="pointIndex">Index of data point.</param>
		public PointStyle(int seriesIndex, int pointIndex)
		{
			_symbolStyle = new ChartSymbolStyle();
			_lineStyle = new ChartLineStyle();
			_label = "";
			_notify = true;
			_fillStyle = new FillStyle();
			_init();

			this._se = seriesIndex;
			this._pe = pointIndex;
		}

		/// <summary>
		/// The owner's selectHandlerCount is adjusted in the add and remove accessors, and again in
		/// Add, Insert and OnRemove. The count is only kept right if handlers are attached while
		/// the style belongs to a collection.
		/// </summary>
		private event PointStyleSelectEventHandler _select;

		/// <summary>
		/// Notifies the application when the style is selected.
		/// </summary>
		public event PointStyleSelectEventHandler Select
		{
			add
			{
				_select += value;
				if (_parent != null)
					_parent.selectHandlerCount++;
				NotifyChanges();
			}
			remove
			{
				_select -= value;
				// This decrements even when the delegate being removed was never subscribed, so
				// the count can drift below the real number of handlers.
				if (_parent != null)
					_parent.selectHandlerCount--;
				NotifyChanges();
			}
		}

		internal bool HasSelectHandlers
		{
			get
			{
				return _select != null;
			}
		}

		private FillStyle _fillStyle;
		/// <summary>
		/// Gets or sets the fill style.
		/// </summary>
		[LocalizedDescription("Gets or sets the fill style.")]
		[LocalizedCategory("Appearance")]
		public FillStyle FillStyle
		{
			get
			{
				return _fillStyle;
			}
			set
			{
				if (_fillStyle != value)
				{
					_fillStyle = value;
					// Setting the notifier lets edits made inside the fill style reach this
					// style's NotifyChanges. A null value is stored without a notifier.
					if (_fillStyle != null)
						_fillStyle.changeNotifier = this;
					NotifyChanges();
				}
			}
		}

		private PointStylesCollection _parent;
		internal PointStylesCollection OwnerCollection
		{
			get
			{
				return _parent;
			}
			set
			{
				_parent = value;
			}
		}

		private int _se;
		/// <summary>
		/// Gets or sets the index of data series associated with the point style.
		/// </summary>
		[TypeConverter(typeof(IndexTypeConverter))]
		[DefaultValue(0)]
		[LocalizedDescription("Gets or sets the index of data series associated with the point style.")]
		public int SeriesIndex
		{
			get
			{
				return _se;
			}
			set
			{
				if (_se != value)
				{
					_se = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// This throws if the style has no owner collection or the collection has no ChartData.
		/// </summary>
		internal int SeriesCount
		{
			get
			{
				return OwnerCollection.OwnerChartData.SeriesList.Count;
			}
		}

		private int _pe;
		/// <summary>
		/// Gets or sets the index of data point associated with the point style.
		/// </summary>
		[TypeConverter(typeof(IndexTypeConverter))]
		[DefaultValue(0)]
		[LocalizedDescription("Gets or sets the index of data point associated with the point style.")]
		public int PointIndex
		{
			get
			{
				return _pe;
			}
			set
			{
				if (_pe != value)
				{
					_pe = value;
					NotifyChanges();
				}
			}
		}

		internal int PointCount
		{
			get
			{
				// An out-of-range SeriesIndex gives 0 rather than throwing.
				ChartDataSeriesCollection c = OwnerCollection.OwnerChartData.SeriesList;
				if (this.SeriesIndex >= 0 && this.SeriesIndex < c.Count)
					return c[this.SeriesIndex].Length;

				return 0;
			}
		}

		private ChartSymbolStyle _symbolStyle;
		/// <summary>
		/// Gets or sets the symbol style. 
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol style.")]
		[LocalizedCategory("Appearance")]
		public ChartSymbolStyle SymbolStyle
		{
			get
			{
				return _symbolStyle;
			}
			set
			{
				if (_symbolStyle != value)
				{
					_symbolStyle = value;
					if (_symbolStyle != null)
					{
						_symbolStyle.SetParent(this);
					}
					NotifyChanges();
				}
			}
		}

		private ChartLineStyle _lineStyle;
		/// <summary>
		/// Gets or sets the line style.
		/// </summary>
		[LocalizedDescription("Gets or sets the line style.")]
		[LocalizedCategory("Appearance")]
		public ChartLineStyle LineStyle
		{
			get
			{
				return _lineStyle;
			}
			set
			{
				if (_lineStyle != value)
				{
					_lineStyle = value;
					if (_lineStyle != null)
					{
						// Assigning a line style marks it as non-default, so it is treated as
						// explicitly set.
						_lineStyle._isDefault = false;
						_lineStyle.SetParent(this);
					}
					NotifyChanges();
				}
			}
		}

		private int _offset;
		/// <summary>
		/// Gets or sets the offset for appropriate charts.
		/// </summary>
		[DefaultValue(0)]
		[LocalizedDescription("Gets or sets the offset for appropriate charts.")]
		[LocalizedCategory("Appearance")]
		public int Offset
		{
			get
			{
				return _offset;
			}
			set
			{
				if (_offset != value)
				{
					_offset = value;
					NotifyChanges();
				}
			}
		}

		private PointStyleSelectionEnum _selection;
		/// <summary>
		/// Gets or sets the selection method for the point style.
		/// </summary>
		[DefaultValue(PointStyleSelectionEnum.Index)]
		[LocalizedDescription("Gets or sets the selection method for the point style.")]
		public PointStyleSelectionEnum Selection
		{
			get
			{
				return _selection;
			}
			set
			{
				if (_selection != value)
				{
					_selection = value;
					NotifyChanges();
				}
			}
		}

		private bool _legendEntry;
		/// <summary>
		/// Gets or sets whether the point style appears in the legend.
		/// </summary>
		[DefaultValue(false)]
		[LocalizedCategory("Appearance")]
		[LocalizedDescription("Gets or sets whether the point style appears in the legend.")]
		public bool LegendEntry
		{
			get
			{
				return _legendEntry;
			}
			set
			{
				if (_legendEntry != value)
				{
					_legendEntry = value;
					NotifyChanges();
				}
			}
		}

		private string _label;
		/// <summary>
		/// Gets or sets the point style label.
		/// </summary>
		[DefaultValue("")]
		[LocalizedCategory("Appearance")]
		[LocalizedDescription("Gets or sets the point style label.")]
		public string Label
		{
			get
			{
				return _label;
			}
			set
			{
				if (_label != value)
				{
					_label = value;
					NotifyChanges();
				}
			}
		}

		private bool _notify;
		/// <summary>
		/// Sends notification that some elements of the current instance have been changed.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public void NotifyChanges()
		{
			// Notifications go nowhere until the style belongs to a collection, and they are
			// suppressed while a Select handler runs.
			if (_parent != null && _notify)
				_parent.NotifyChanges();
		}

		/// <summary>
		/// This must run after the constructor has created the symbol and line styles. It sets the
		/// defaults: ControlText colour, dot symbol and dot line pattern.
		/// </summary>
		private void _init()
		{
			this._symbolStyle.Color = SystemColors.ControlText;
			this._symbolStyle.Shape = SymbolShapeEnum.Dot;
			this._symbolStyle.SetParent(this);
			this._lineStyle.Color = SystemColors.ControlText;
			this._lineStyle.Pattern = this._lineStyle.PreferredPattern = LinePatternEnum.Dot;
			this._lineStyle.SetParent(this);
			this.FillStyle.changeNotifier = this;
		}

		internal void DrawSymbol(Graphics g, PointF pt)
		{
			PointMarker ps = new PointMarker(
				(SymbolShape)this.SymbolStyle.Shape,
				this.SymbolStyle.Color, 
				this.SymbolStyle.Size,
				null);
			if (!SymbolStyle.OutlineColor.IsEmpty)
			{
				ps.OutlineColor = SymbolStyle.OutlineColor;
				ps.OutlineWidth = SymbolStyle.OutlineWidth;
			}
			ps.DrawMarker(g, pt);
			// The marker is created anew for each call and is released right after drawing.
			ps.ReleaseResources();
		}

		internal ChartDataSeries TargetSeries
		{
			get
			{
				if (this.SeriesIndex >= 0 &&
					this.SeriesIndex < this.OwnerCollection.OwnerChartData.SeriesList.Count)
					return this.OwnerCollection.OwnerChartData[this.SeriesIndex];
				else
					return null;
			}
		}

		internal void RaiseSelect(PointStyleSelectEventArgs e)
		{
			if (_select != null)
			{
				_select(this, e);
			}
		}

		/// <summary>
		/// Notifications are muted while handlers run, so property changes made inside a handler do
		/// not trigger a redraw.
		/// </summary>
		internal bool TrySelect(int seriesIndex, int pointIndex)
		{
			var args = new PointStyleSelectEventArgs(seriesIndex, pointIndex);
			// If a handler throws, _notify stays false and this style stops notifying its
			// collection.
			_notify = false;
			RaiseSelect(args);
			_notify = true;

			return args.Selected;
		}
	}

	#region -------------------- PointStylesCollection

	/// <summary>
	/// Serves as a collection of <see cref="PointStyle"/> objects used in Fins and Gantt number plots.
	/// </summary>
	public class PointStylesCollection : CollectionBase
	{
		private ChartData _parent;
		internal int selectHandlerCount;

		internal ChartData OwnerChartData
		{
			get
			{
				return _parent;
			}
			set
			{
				_parent = value;
			}
		}

		/// <summary>
		/// Gets the specified <see cref="PointStyle"/> from the collection by numeric index.
		/// </summary>
		[LocalizedDescription("Gets the specified PointStyle from the collection by numeric index.")]
		public PointStyle this[int i]
		{
			get
			{
				return (PointStyle)List[i];
			}
		}

		/// <summary>
		/// Adds a new <see cref="PointStyle"/> to this collection.
		/// </summary>
		public int Add(PointStyle ps)
		{
			// A style that already has Select handlers adds to the count here. Handlers attached
			// later are counted by the event accessor once OwnerCollection is set.
			if (ps.HasSelectHandlers)
				selectHandlerCount++;
			return List.Add(ps);
		}

		/// <summary>
		/// Adds a new <see cref="PointStyle"/> to this collection.
		/// </summary>
		public PointStyle AddNewPointStyle()
		{
			var ps = new PointStyle();
			List.Add(ps);
			return ps;
		}

		/// <summary>
		/// Inserts a new <see cref="PointStyle"/> to this collection at the specified index.
		/// </summary>
		public void Insert(int index, PointStyle ps)
		{
			if (ps.HasSelectHandlers)
				selectHandlerCount++;
			List.Insert(index, ps);
		}

		/// <summary>
		/// Removes an existing <see cref="PointStyle"/> from this collection.
		/// </summary>
		public void Remove(PointStyle ps)
		{
			List.Remove(ps);
		}

		/// <summary>
		/// Determines whether this collection contains the specified <see cref="PointStyle"/>.
		/// </summary>
		public bool Contains(PointStyle ps)
		{
			return List.Contains(ps);
		}

		/// <summary>
		/// Copies all of elements of this collection to the specified array.
		/// </summary>
		public void CopyTo(PointStyle[] array, int index)
		{
			List.CopyTo(array, index);
		}

		/// <summary>
		/// Returns the index of the specified <see cref="PointStyle"/> in this collection.
		/// </summary>
		public int IndexOf(PointStyle ps)
		{
			return List.IndexOf(ps);
		}

		/// <summary>
		/// Inserts specified object to the collection at specified index.
		/// </summary>
		protected override void OnInsert(int index, object value)
		{
			// The owner is assigned before insertion so the style can notify the collection and
			// update selectHandlerCount from then on.
			PointStyle ps = value as PointStyle;
			if (ps != null)
			{
				ps.OwnerCollection = this;
			}
			base.OnInsert (index, value);
			this.NotifyChanges();
		}

		/// <summary>
		/// Clears the collection.
		/// </summary>
		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
			// Clear does not call OnRemove for each item, so the handler count is reset directly
			// here.
			selectHandlerCount = 0;
			this.NotifyChanges();
		}

		/// <summary>
		/// Removes the specified object from the collection.
		/// </summary>
		protected override void OnRemove(int index, object value)
		{
			// This runs before removal, so the style is still in the list. Its OwnerCollection is
			// not cleared.
			if (((PointStyle)value).HasSelectHandlers)
				selectHandlerCount--;
		}

		/// <summary>
		/// Removes the specified object from the collection.
		/// </summary>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete (index, value);
			this.NotifyChanges();
		}

		internal void NotifyChanges()
		{
			if (_parent != null && _notify)
				_parent.NotifyChanges();
		}

		bool _notify = true;

		internal PointStyle FindSelectedPointStyle(int seriesIndex)
		{
			if (_parent != null && _parent.HighlightStore != null && _parent.HighlightStore.IsActive)
			{
				var ps = _parent.HighlightStore.HighlightPointStyle;
				if (_parent.HighlightStore.PlotElement == PlotElementEnum.Series)
				{
					if (ps.SeriesIndex == seriesIndex)
					{
						return ps;
					}
				}
			}

			return null;
		}

		/// <summary>
		/// These are sentinels meaning "not yet computed". The _maxY and _minY properties fill them
		/// in lazily, and _resetCachedY resets them.
		/// </summary>
		private double _cachedMaxY = Double.MinValue;
		private double _cachedMinY = Double.MaxValue;

		private void _resetCachedY()
		{
			_cachedMaxY = Double.MinValue;
			_cachedMinY = Double.MaxValue;
		}

		private double _maxY
		{
			get
			{
				// Only series that are neither Excluded nor Hidden count. Hole values are skipped.
				// If every value is a hole, the sentinel stays and the scan repeats on the next
				// read.
				if (_cachedMaxY == Double.MinValue &&
					this._parent != null)
				{
					foreach (ChartDataSeries ds in this._parent.SeriesList)
					{
						if (ds.Display != SeriesDisplayEnum.Exclude &&
							ds.Display != SeriesDisplayEnum.Hide)
						{
							double y = ds.CachedMaxY;
							if (!_parent.IsHole(y))
								if (y > _cachedMaxY)
									_cachedMaxY = y;
						}
					}
				}
				return _cachedMaxY;
			}
		}

		private double _minY
		{
			get
			{
				if (_cachedMinY == Double.MaxValue &&
					this._parent != null)
				{
					foreach (ChartDataSeries ds in this._parent.SeriesList)
					{
						if (ds.Display != SeriesDisplayEnum.Exclude &&
							ds.Display != SeriesDisplayEnum.Hide)
						{
							double y = ds.CachedMinY;
							if (!_parent.IsHole(y))
								if (y < _cachedMinY)
									_cachedMinY = y;
						}
					}
				}
				return _cachedMinY;
			}
		}

		/// <summary>
		/// The order of precedence is: first a highlighted active selection, then the first
		/// matching style in collection order, then null.
		/// </summary>
		internal PointStyle GetPointStyleAt(int seriesIndex, int pointIndex)
		{
			if (_parent != null && _parent.HighlightStore != null && _parent.HighlightStore.IsActive)
			{
				var ps = _parent.HighlightStore.HighlightPointStyle;
				// A series-level selection matches every point of its series.
				if (_parent.HighlightStore.PlotElement == PlotElementEnum.Points)
				{
					if (ps.SeriesIndex == seriesIndex &&
						ps.PointIndex == pointIndex)
					{
						return ps;
					}
				}
				else if (ps.SeriesIndex == seriesIndex)
				{
					return ps;
				}
			}

			// _notify is forced back on in case an earlier Custom handler threw while it was
			// false.
			_notify = true;
			if (this.Count > 0)
			{
				// Any seriesIndex outside the list gives null, so _parent[seriesIndex] below is
				// always in range. _parent must be set when Count > 0.
				if (!(seriesIndex >= 0 && seriesIndex < _parent.SeriesList.Count))
					return null;

				// The Y extremes are recomputed on each call, so they reflect the current data.
				_resetCachedY();
				for (int i = 0; i < this.Count; i++)
				{
					PointStyle ps = this[i];
					switch (ps.Selection)
					{
						case PointStyleSelectionEnum.Custom:
							var args = new PointStyleSelectEventArgs(seriesIndex, pointIndex);
							_notify = false;
							ps.RaiseSelect(args);
							_notify = true;
							if (args.Selected)
								return ps;
							break;
						case PointStyleSelectionEnum.Index:
							if (ps.SeriesIndex == seriesIndex &&
								ps.PointIndex == pointIndex)
								return ps;
							break;
						case PointStyleSelectionEnum.DataMaxX:
							// The Data* cases compare against extremes taken over all series. The
							// Series* cases compare only when the style's SeriesIndex matches. XY
							// selects the coordinate: 0 for X, 1 for Y.
							if (MatchesDataValue(seriesIndex, pointIndex, _parent.MaxX, 0))
								return ps;
							break;
						case PointStyleSelectionEnum.DataMinX:
							if (MatchesDataValue(seriesIndex, pointIndex, _parent.MinX, 0))
								return ps;
							break;
						case PointStyleSelectionEnum.DataMaxY:
							if (MatchesDataValue(seriesIndex, pointIndex, _maxY, 1))
								return ps;
							break;
						case PointStyleSelectionEnum.DataMinY:
							if (MatchesDataValue(seriesIndex, pointIndex, _minY, 1))
								return ps;
							break;
						case PointStyleSelectionEnum.SeriesMaxX:
							if (seriesIndex == ps.SeriesIndex &&
								MatchesDataValue(seriesIndex, pointIndex, _parent[seriesIndex].CachedMaxX, 0))
								return ps;
							break;
						case PointStyleSelectionEnum.SeriesMinX:
							if (seriesIndex == ps.SeriesIndex &&
								MatchesDataValue(seriesIndex, pointIndex, _parent[seriesIndex].CachedMinX, 0))
								return ps;
							break;
						case PointStyleSelectionEnum.SeriesMaxY:
							if (seriesIndex == ps.SeriesIndex &&
								MatchesDataValue(seriesIndex, pointIndex, _parent[seriesIndex].CachedMaxY, 1))
								return ps;
							break;
						case PointStyleSelectionEnum.SeriesMinY:
							if (seriesIndex == ps.SeriesIndex &&
								MatchesDataValue(seriesIndex, pointIndex, _parent[seriesIndex].CachedMinY, 1))
								return ps;
							break;
					}
				}
			}

			return null;
		}

		/// <summary>
		/// The comparison uses exact double equality, so only a value equal to the extreme matches.
		/// The Y lookup assumes the Y list is at least as long as the X list.
		/// </summary>
		internal bool MatchesDataValue(int seriesIndex, int pointIndex, double val, int XY)
		{
			ChartDataSeries ds = _parent[seriesIndex];
			if ( pointIndex >= 0 &&
				pointIndex < ds.X.Count )
			{
				if ( System.Convert.ToDouble( XY == 0 ? ds.X[pointIndex] : ds.Y[pointIndex] ) == val )
					return true;
			}
			return false;
		}

		/// <summary>
		/// The result is never below 0, so negative offsets are ignored. An empty collection gives
		/// 0.
		/// </summary>
		internal int MaxOffset()
		{
			int maxOffset = 0;
			for (int i = 0; i < this.Count; i++)
			{
				PointStyle ps = this[i];
				if (ps.Offset > maxOffset)
					maxOffset = ps.Offset;
			}
			return maxOffset;
		}

		/// <summary>
		/// This returns null when the collection is empty or the series index is invalid; otherwise
		/// it returns a possibly empty array. Only Index and Custom styles whose line is drawn are
		/// included. Custom styles are included without raising Select.
		/// </summary>
		internal PointStyle[] GetVisiblePointStyles(int seriesIndex, int pointIndex1, int pointIndex2)
		{
			PointStyle[] ret = null;

			if (this.Count > 0)
			{
				if (!(seriesIndex >= 0 && seriesIndex < _parent.SeriesList.Count))
					return null;

				ArrayList l = new ArrayList();
				for (int i = 0; i < this.Count; i++)
				{
					PointStyle ps = this[i];
					switch (ps.Selection)
					{
						case PointStyleSelectionEnum.Index:
							if (ps.SeriesIndex == seriesIndex &&
								 ps.PointIndex >= pointIndex1 && ps.PointIndex <= pointIndex2 &&
								 ps.LineStyle.Pattern != LinePatternEnum.None)
								l.Add(ps);
							break;

						case PointStyleSelectionEnum.Custom:
							if(ps.LineStyle.Pattern != LinePatternEnum.None)
								l.Add(ps);
							break;
					}
				}
				ret = (PointStyle[])l.ToArray(typeof(PointStyle));
			}

			return ret;
		}
	}
	#endregion -------------------- PointStylesCollection
}
