using System;
using System.ComponentModel;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Defines the element of the internal representation of point data in the <see cref="C1Chart3D"/> control.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DPointSeries
	{
		/// <summary>
		/// Position of this series' first point in the owner's flat point array. It is set by
		/// RebuildPoints, ReindexPoints and InsertSeries.
		/// </summary>
		internal int pointOffset;
		internal Chart3DDataSetPoint owner;
		internal bool isConnected;
		/// <summary>
		/// Holds the style while the series has no chart. When the series is attached, the style
		/// moves into the chart's style list and this is reset to null.
		/// </summary>
		internal Chart3DStyle ownStyle;
		/// <summary>
		/// Cached position in the owner's collection, where -1 means unknown. SeriesIndex
		/// recomputes it lazily.
		/// </summary>
		internal int cachedIndex = -1;
		internal string label = "";
		internal Chart3DPoint[] pointValues = new Chart3DPoint[0];
		internal bool isVisible = true;
		/// <summary>
		/// Index into the chart's shared style list, where -1 means unassigned. EnsureStyleIndex
		/// picks a slot on first use.
		/// </summary>
		internal int styleSlot = -1;

		/// <summary>
		/// Creates an instance of <see cref="Chart3DPointSeries"/> object.
		/// </summary>
		public Chart3DPointSeries()
		{
		}
		internal Chart3DPointSeries(Chart3DDataSetPoint ds)
		{
			this.owner	= ds;
			// While InsertSeries is running, the series is not yet in the collection, so IndexOf
			// returns -1 and SeriesIndex recomputes the index later.
			cachedIndex		= owner.SeriesCollection.IndexOf(this);
		}
		private void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}
		/// <summary>
		/// Retrieves text representation of series object.
		/// </summary>
		/// <returns>Text representation of series object.</returns>
		public override string ToString()
		{
			return label;
		}
		internal int PointCount
		{
			get 
			{
				if (pointValues == null)
					return 0;
				return pointValues.Length;
			}
		}
		///<exclude/>
		[XmlAttribute] 
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedDescription("Gets the series point number.")]
		public int Count
		{
			get {return PointCount;}
		}
		/// <summary>
		/// Gets or sets the label of series.
		/// </summary>
		[XmlAttribute] 
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedDescription("Gets or sets the series label.")]
		public string Label
		{
			get {return label;}
			set {label = value; NotifyChanges();}
		}
		internal int SeriesIndex
		{
			get
			{
				if (cachedIndex == -1 && owner != null)
					cachedIndex = owner.SeriesCollection.IndexOf(this);
				if (owner == null)
					cachedIndex = -1;
				return cachedIndex;
			}
		}
		internal Chart3DSymbolStyle ResolvedSymbolStyle
		{
			get
			{
				EnsureStyleIndex();
				// This requires an owner attached to a chart. Without one it throws, unlike the
				// Style property.
				return owner.fParent.Chart.ChartGroups.ChartStyles.GetStyle(styleSlot).SymbolStyle;
			}
		}
		internal Chart3DLineStyle ResolvedLineStyle
		{
			get
			{
				EnsureStyleIndex();
				return owner.fParent.Chart.ChartGroups.ChartStyles.GetStyle(styleSlot).LineStyle;
			}
		}
		/// <summary>
		/// Returns the style of the chart series.
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("Gets the series style.")]
		public Chart3DStyle Style
		{
			get 
			{
				// A detached series returns a private style, so settings made before attaching are
				// kept and moved into the chart's list later.
				if(owner != null && owner.fParent != null && owner.fParent.Chart != null)
				{
					EnsureStyleIndex();
					return owner.fParent.Chart.ChartGroups.ChartStyles.GetStyle(styleSlot);
				}
				else
				{
					if (ownStyle == null)
						ownStyle = new Chart3DStyle();
					return ownStyle;
				}	
			}
		}

		/// <summary>
		/// Gets or sets the visible value of series.
		/// </summary>
		[XmlAttribute] 
		[DefaultValue(true)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedDescription("Gets or sets the series visibility.")]
		public bool Visible
		{
			get {return isVisible;}
			set
			{
				if (isVisible != value)
				{
					isVisible = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets if the series is connected with the connecting lines.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(false)]
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedDescription("Gets or sets whether the series points are connected with lines.")]
		public bool Connected
		{
			get {return isConnected;}
			set
			{
				if (isConnected != value)
				{
					isConnected = value;
					NotifyChanges();
				}
			}
		}
		/// <summary>
		/// Gets or sets array of points of series.
		/// </summary>
		[RefreshProperties(RefreshProperties.All)]
		[LocalizedDescription("Gets the series points.")]
		public Chart3DPoint[] Points
		{
			get { return pointValues; }
			set 
			{
				// Stores the caller's array without copying, then rebuilds the owner's flat point
				// list.
				pointValues = value; 
				if (owner != null)
				{
					owner.RebuildPoints();
					owner.NotifyChanges();
				}
			}
		}
		/// <summary>
		/// Gets or sets Chart3DPoint at specified index.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Chart3DPoint this[int i]
		{
			get {return pointValues[i];}
			set {
				// Writes into the shared array and then rebuilds the whole flat list, which costs
				// time in proportion to the total number of points.
				pointValues[i] = value;
				if (owner != null)
				{
					owner.RebuildPoints();
					owner.NotifyChanges();
				}
			}
		}
		///<exclude/>
		[XmlAttribute]
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public int StyleIndex
		{
			get { return styleSlot; }
			set { styleSlot = value; }
		}
		internal void EnsureStyleIndex()
		{
			// Picks the lowest style index not used by any sibling series. If all are taken, it
			// picks the next index after the end of the list.
			if (styleSlot == -1)
			{
				Chart3DStylesCollection cs = null;
				if (owner != null && owner.fParent != null && owner.fParent.Chart != null)
					cs = owner.fParent.Chart.ChartGroups.ChartStyles;
				
				if (cs != null)
				{
					for (int i=0; i<cs.Count; i++)
					{
						bool taken = false;
						foreach(object o in owner.SeriesCollection)
						{
							if (((Chart3DPointSeries)o).styleSlot == i)
							{
								taken = true;
								break;
							}
						}
						if (!taken)
						{
							styleSlot = i;
							break;
						}
					}
				}
					
				// Assigns an index one past the current end of the list, without adding a style
				// there.
				if (styleSlot == -1 && cs != null)
					styleSlot = owner.fParent.Chart.ChartGroups.ChartStyles.Count;
					
			}
		}
	}
}
