using System.ComponentModel;
using System.Drawing;
using C1.Win.C1Chart3D;
using System.Xml.Serialization;


namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Represents a class that defines a color scheme for contour level surfaces.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DContourStyles
	{
		/// <summary>
		/// For internal use only.
		/// </summary>
		internal Chart3DContourStylesCollection stylesCollection = new Chart3DContourStylesCollection();
		/// <summary>
		/// For internal use only.
		/// </summary>
		internal Chart3DColorsCollection colorsCollection = new Chart3DColorsCollection();

		/// <summary>
		/// For internal use only.
		/// </summary>
		internal Chart3DContourStyles()
		{
			// Links the two collections both ways so a change to either can regenerate the other.
			stylesCollection.Colors = this.colorsCollection;
			this.colorsCollection.contourStyles = stylesCollection;
		}

		/// <summary>
		/// Special collection for use in Chart3DContourStyles.
		/// </summary>
		[LocalizedDescription("Gets colors collection for contour"), RefreshProperties(RefreshProperties.Repaint), SerializedType(typeof(System.Drawing.Color))]
		[Editor(typeof(Chart3DColorsCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public Chart3DColorsCollection Colors
		{
			get { return colorsCollection; }
		}

		/// <summary>
		/// Returns whether <see cref="Colors"/> has non-default values.
		/// </summary>
		/// <returns>True if Colors has non default value.</returns>
		public bool ShouldSerializeColors()
		{
			// Colours are written only for a custom set that differs from the default black and
			// red pair; a named set is restored from ColorSet alone.
			return (ColorSet == ColorSetEnum.Custom && !colorsCollection.IsDefaultColors());
		}

		/// <summary>
		/// Gets/sets first color for contour.
		/// </summary>
		[LocalizedDescription("Gets or set first color for contour"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		internal System.Drawing.Color Color1
		{
			get { return stylesCollection.StartColor; }
			set
			{
				stylesCollection.StartColor = value;
			}
		}

		/// <summary>
		/// Gets/sets second color for contour.
		/// </summary>
		[LocalizedDescription("Gets or set second color for contour"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		internal System.Drawing.Color Color2
		{
			get { return stylesCollection.EndColor; }
			set
			{
				stylesCollection.EndColor = value;
			}
		}

		/// <summary>
		/// Returns collection of Chart3DContourStyle components, that holds attributes for each contour level surface.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedDescription("Gets contour style collection"), RefreshProperties(RefreshProperties.Repaint), SerializedType(typeof(Chart3DContourStyle))]
		[Editor(typeof(Chart3DContourStylesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public Chart3DContourStylesCollection Styles
		{
			get { return stylesCollection; }
		}
		
		/// <summary>
		/// Returns whether <see cref="Styles"/> has non-default values.
		/// </summary>
		/// <returns>True if Styles has non default value.</returns>
		public bool ShouldSerializeStyles()
		{
			return !stylesCollection.ColorsMatch;
		}

		/// <summary>
		/// Returns contour style by index i.
		/// </summary>
		public Chart3DContourStyle this[int i]
		{
			get { return Styles[i]; }
		}
		
		/// <summary>
		/// Gets/sets predefined colors used to draw contour surface. 
		/// </summary>
		/// <remarks>
		/// If ColorSet is Custom, then surface drawn with colors from Contour styles collection</remarks>
		[LocalizedDescription("Gets or sets predefined colors for contour styles"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute(), DefaultValue(ColorSetEnum.Custom)] 
		public ColorSetEnum ColorSet
		{
			get 
			{
				// When the level styles no longer match the colour list, the scheme reports Custom
				// whatever colour set was last chosen.
				if (!stylesCollection.ColorsMatch)
				{
					return ColorSetEnum.Custom;
				}
				return colorsCollection.ColorSet;
			}

			set
			{
				colorsCollection.ColorSet = value;
				// A named set always regenerates the styles; Custom does so only when at least two
				// colours exist to blend between.
				if (value != ColorSetEnum.Custom || (value == ColorSetEnum.Custom && colorsCollection.Count > 1))
				{
					stylesCollection.Synchronize();
				}
			}
		}


		internal ColorSetEnum CurrentColorSet
		{
			get { return colorsCollection.ColorSet; }
		}
		
		/// <summary>
		/// Restores attributes to default values.
		/// </summary>
		public void Reset()
		{
			// Colours and styles are reset first so that the levels, once their own styles are
			// cleared, fall back to the new defaults.
			this.colorsCollection.ResetToDefault();
			this.Styles.ResetDefaults();
			if (stylesCollection.OwnerContour != null)
			{
				if (stylesCollection.OwnerContour.Levels != null)
				{
					foreach(Chart3DContourLevel lvl in stylesCollection.OwnerContour.Levels)
					{
						lvl.styleValue = null;
					}
					stylesCollection.OwnerContour.NotifyChanges();
				}
			}
		}

		internal bool IsDefault()
		{
			return (!ShouldSerializeColors() && !ShouldSerializeStyles() && ColorSet == ColorSetEnum.Custom);
		}
	}
}
