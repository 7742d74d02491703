using System.ComponentModel;
using System.ComponentModel.Design;
using System.Xml.Serialization;

using C1.Win.C1Chart3D;
using C1.Win.C1Chart3DBase;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The Chart3DSurface class specifies the mesh type assigned to a 3-D chart style.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DSurface
	{
		#region fields
		internal int ColumnFilterValue;
		internal int RowFilterValue;

		/// <summary>
		/// Shared by every instance, since it is static.
		/// </summary>
		internal static float DefaultSpacing = 8f;

		internal Chart3DGroup OwnerGroup;

		internal bool RowMeshShown = true;
		internal bool ColumnMeshShown = true;
		#endregion fields

		#region ctors
		internal Chart3DSurface()
		{			
		}
		
		internal Chart3DSurface(Chart3DGroup group)
		{
			OwnerGroup = group;
		}

		internal Chart3DGroup Group
		{
			set { OwnerGroup = value; }
		}

		/// <summary>
		/// Builds a standalone mesh with no owner group, so changes raise no notifications.
		/// </summary>
		internal Chart3DSurface(int row, int column)
		{
			ColumnFilterValue = column;
			RowFilterValue = row;
		}
		#endregion ctors

		#region public
		/// <summary>
		/// Gets or sets the frequency with which column mesh lines are drawn.
		/// </summary>
		/// <remarks>
		/// Use the <c>ColumnMeshFilter</c> property to set the frequency with
		/// which column mesh lines are drawn. The default value is zero, which draws the outer columns of the surface.
		/// Setting a value of 1 draws all column mesh lines. Setting a value of 2 draws every other column mesh
		/// line. Setting a value of 3 draws every third, and so on.
		/// </remarks>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(0)]
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the frequency with which column mesh lines are drawn.")]
		public int ColumnMeshFilter
		{
			get { return ColumnFilterValue; }
			set 
			{ 
				// Negative values are silently ignored and the previous filter is kept.
				if (value < 0) 
					return;

				// Notifies only on a real change. The legend is updated first, then the group.
				if (ColumnFilterValue != value)
				{
					ColumnFilterValue = value;
					if (OwnerGroup != null)
						OwnerGroup.NotifyLegendEntryChanges();
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the frequency with which row mesh lines are drawn.
		/// </summary>
		/// <remarks>
		/// Use the <c>RowMeshFilter</c> property to set the frequency with
		/// which row mesh lines are drawn. The default value is zero, which draws the outer rows of the surface.
		/// Setting a value of 1 draws all row mesh lines. Setting a value of 2 draws every other row mesh
		/// line. Setting a value of 3 draws every third, and so on.
		/// </remarks>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(0)]
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the frequency with which row mesh lines are drawn.")]
		public int RowMeshFilter
		{
			get { return RowFilterValue; }
			set 
			{ 
				if (value < 0) 
					return;

				if (RowFilterValue != value)
				{
					RowFilterValue = value;
					if (OwnerGroup != null)
						OwnerGroup.NotifyLegendEntryChanges();
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the row mesh lines are to appear.
		/// </summary>
		/// <remarks>
		/// Use the <c>IsRowMeshShowing</c> property to set whether the 
		/// row mesh lines are to appear.
		/// </remarks>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(true)]
		[XmlAttribute]
		[LocalizedDescription("Gets or sets whether the row mesh lines are to appear.")]
		public bool IsRowMeshShowing		
		{
			get { return RowMeshShown; }
			// Always notifies, even when the value is unchanged.
			set
			{
                this.RowMeshShown = value;
                this.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets whether the column mesh lines are to appear.
		/// </summary>
		/// <remarks>
		/// Use the <c>IsColumnMeshShowing</c> property to set whether the 
		/// column mesh lines are to appear.
		/// </remarks>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(true)]
		[XmlAttribute]
		[LocalizedDescription("Gets or sets whether the column mesh lines are to appear.")]
		public bool IsColumnMeshShowing		
		{
			get { return ColumnMeshShown; }
			set
			{
                this.ColumnMeshShown = value;
                this.NotifyChanges();
			}
		}
		#endregion public

		#region internal
		private void NotifyChanges()
		{
			if (OwnerGroup != null)
				OwnerGroup.NotifyChanges();
		}
		/// <summary>
		/// True when both filters are 0 and both meshes are shown, which are the DefaultValue
		/// settings.
		/// </summary>
		internal bool IsDefaultMesh()
		{
			return ColumnFilterValue == 0
				&& RowFilterValue == 0
				&& RowMeshShown && ColumnMeshShown;
		}
		#endregion internal
	}
}
