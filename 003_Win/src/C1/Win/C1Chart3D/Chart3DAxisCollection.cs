using System;
using System.ComponentModel;
using System.Collections;
using System.Xml.Serialization;
using System.Drawing;


namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Represents the read-only collection of the X, Y and Z axes of a chart area.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DAxisCollection : ReadOnlyCollectionBase
	{
		/// <summary>
		/// Owning area; SetAxes, the font properties, NotifyChanges and DrawAxes all dereference
		/// it, so the parameterless constructor leaves those unusable.
		/// </summary>
		internal Chart3DArea ChartArea;

		/// <summary>
		/// For internal use only.
		/// </summary>
		internal Chart3DAxisCollection(){}
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		/// <param name="area"></param>
		internal Chart3DAxisCollection(Chart3DArea area)
		{
			ChartArea = area;
		}
		
		/// <summary>
		/// Gets a specified axis by index.
		/// </summary>
		public Chart3DAxis this[int index]   
		{
			get { return ((Chart3DAxis) InnerList[index]);}
		}
		
		/// <summary>
		/// Gets a specified axis by name.
		/// </summary>
		public Chart3DAxis this[string name]   
		{
			get
			{
				// Only the exact single letters in either case match; any other name, including "X
				// " or "xAxis", yields null rather than throwing.
				if (name.Equals("X") || name.Equals("x")) 
				{
					// Name lookup assumes the axes were added in X, Y, Z order, so index 0 is X, 1
					// is Y and 2 is Z.
					return (this[0]);
				}
				else if (name.Equals("Y") || name.Equals("y")) 
				{
					return (this[1]);
				}
				else if (name.Equals("Z") || name.Equals("z")) 
				{
					return (this[2]);
				}
				return null;
			}
		}
				
		/// <summary>
		/// For internal use only.
		/// </summary>
		/// <param name="axis"></param>
		internal void AddAxis(Chart3DAxis axis)
		{
			InnerList.Add(axis);
		}
		
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		/// <param name="autax1"></param>
		/// <param name="autax2"></param>
		/// <param name="autax3"></param>
		internal void SetAxes(Chart3DAxis autax1, Chart3DAxis autax2, Chart3DAxis autax3)
		{
			// Slots are replaced by index, so the list must already hold three axes; a null
			// argument keeps the current axis in that slot and on the area.
			if (autax1 != null)
			{
				InnerList[0] = autax1;
				ChartArea.XAxis = autax1;
			}
			if (autax2 != null)
			{
				InnerList[1] = autax2;
				ChartArea.YAxis = autax2;
			}
			if (autax3 != null)
			{
				InnerList[2] = autax3;
				ChartArea.ZAxis = autax3;
			}
			// Every axis is recomputed, not only the replaced ones, after all three slots and area
			// references are in place.
			foreach(Chart3DAxis ax in this)
			{
				ax.UpdateAutomaticAxis(ChartArea.Chart, ChartArea);
			}
			NotifyChanges();
		}
		
		/// <summary>
		/// Gets or sets font used to render axis title.
		/// </summary>
		[LocalizedDescription("Gets the axis title font"), RefreshProperties(RefreshProperties.Repaint)]
		public Font AxisTitleFont
		{
			get { return ChartArea.View.AxisTitleFont; }
			set { ChartArea.View.AxisTitleFont = value; }
		}
		
		/// <summary>
		/// Gets or sets font used to render axis label.
		/// </summary>
		[LocalizedDescription("Gets the axis label font"), RefreshProperties(RefreshProperties.Repaint)]
		public Font AxisFont
		{
			get { return ChartArea.View.AxisFont; }
			set { ChartArea.View.AxisFont = value; }
		}
		
		/// <summary>
		/// Returns a string that represents current object.
		/// </summary>
		public override string ToString()
		{
			return "(Collection)";
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		internal void NotifyChanges()
		{
			foreach(Chart3DAxis ax in this)
			{
				ax.OnAxisUpdated();
			}
			ChartArea.Invalidate();
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		/// <param name="e"></param>
		/// <param name="PrinterGraph"></param>
		internal void DrawAxes(Graphics e, bool PrinterGraph)
		{
			// Draws from the area's axis references rather than from this list, so both must be
			// kept in step as SetAxes does.
			ChartArea.XAxis.DrawAxisAnnotations(e, PrinterGraph);
			ChartArea.YAxis.DrawAxisAnnotations(e, PrinterGraph);
			ChartArea.ZAxis.DrawAxisAnnotations(e, PrinterGraph);
		}


		/// <summary>
		/// Copies collection of Chart3DAxis to existing array.
		/// </summary>
		/// <param name="array">Array to contain copied items of Chart3DAxis.</param>
		/// <param name="index">Desired start position in given array.</param>
		public void CopyTo(Chart3DAxis[] array, int index)
		{
			this.InnerList.CopyTo(array, index);
		}
	}
}
