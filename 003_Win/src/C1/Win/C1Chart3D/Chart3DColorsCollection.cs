/*
 * Holds the ordered list of colours that contour styles are built from, and tracks which
 * predefined palette, if any, the list still matches. Setting ColorSet replaces the contents with
 * one of the static palette arrays. Reading ColorSet first re-checks the contents and falls back
 * to Custom once they differ. Inserts, removes and changed assignments call Synchronize on the
 * linked contourStyles so the styles follow the colours. contourStyles must be linked before an
 * element is assigned through the indexer, because OnSetComplete uses it directly.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Xml.Serialization;
using C1.Win.C1Chart3D;


namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Special collection for use in Chart3DContourStyles.
	/// </summary>
	public class Chart3DColorsCollection: CollectionBase
	{
		/// <summary>
		/// The palettes are shared by every instance; loading one copies its Color values into the
		/// list, so later edits to the collection leave these arrays unchanged.
		/// </summary>
		internal static Color[] RainbowColors = new Color[] 
		{
			Color.Red, Color.Orange, Color.Yellow, Color.Green, Color.SkyBlue, Color.Blue, Color.Violet
		};
		internal static Color[] RevRainbowColors = new Color[] 
		{
			Color.Violet, Color.Blue, Color.SkyBlue, Color.Green, Color.Yellow, Color.Orange, Color.Red
		};
		internal static Color[] BlackWhiteColors = new Color[] 
		{
			Color.Black, Color.White
		};
		internal static Color[] WhiteBlackColors = new Color[] 
		{
			Color.White, Color.Black
		};
		internal static Color[] GreenBlueColors = new Color[]
		{
			Color.Green, Color.Blue
		};
		internal static Color[] RedWhiteColors = new Color[]
		{
			Color.Red, Color.White
		};
		internal static Color[] BluePinkColors = new Color[]
		{
			Color.Blue, Color.Pink
		};
		internal static Color[] BlueWhiteRedColors = new Color[]
		{
			Color.Blue, Color.White, Color.Red
		};
		internal static Color[] BlackRedYellowColors = new Color[]
		{
			Color.Black, Color.Red, Color.Yellow
		};
		internal static Color[] GreenPurpleYellowColors = new Color[]
		{
			Color.Green, Color.Purple, Color.Yellow
		};
		
		/// <summary>
		/// Names the palette last loaded; it is only reliable after CheckMode has compared it with
		/// the current contents.
		/// </summary>
		private ColorSetEnum m_mode = ColorSetEnum.Custom;
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		internal Chart3DContourStylesCollection contourStyles;

		/// <summary>
		/// Compares length first, then each position in order with Color.Equals, which also
		/// compares how the colour was created. For example, Color.Red and Color.FromArgb(255, 0,
		/// 0) count as different.
		/// </summary>
		private bool AreColorsEqual(Color[] clrs)
		{
			if (clrs.Length != this.Count)
				return false;
			for (int i = 0; i < clrs.Length; ++i)
			{
				if (!clrs[i].Equals(this[i]))
					return false;
			}
			return true;
		}
		
		/// <summary>
		/// Only ever demotes the mode to Custom. A Custom list that happens to equal a palette is
		/// never promoted back to that palette's name.
		/// </summary>
		private void CheckMode()
		{
			switch (m_mode)
			{
				case ColorSetEnum.Rainbow :
				if (!AreColorsEqual(RainbowColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.RevRainbow:
				if (!AreColorsEqual(RevRainbowColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.BlackWhite:
				if (!AreColorsEqual(BlackWhiteColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.WhiteBlack:
				if (!AreColorsEqual(WhiteBlackColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.BlackRedYellow:
				if (!AreColorsEqual(BlackRedYellowColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.BluePink:
				if (!AreColorsEqual(BluePinkColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.BlueWhiteRed:
				if (!AreColorsEqual(BlueWhiteRedColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.GreenBlue:
				if (!AreColorsEqual(GreenBlueColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.GreenPurpleYellow:
				if (!AreColorsEqual(GreenPurpleYellowColors))
					m_mode = ColorSetEnum.Custom;
					break;
				case ColorSetEnum.RedWhite:
				if (!AreColorsEqual(RedWhiteColors))
					m_mode = ColorSetEnum.Custom;
					break;
			}
		}

		internal ColorSetEnum ColorSet
		{
			get 
			{
				CheckMode();
				return m_mode;
			}
			set
			{
				// Choosing the current mode again does not reload its colours, unless the list
				// has been edited since.
				CheckMode();
				if (value != m_mode)
				{
					m_mode = value;
					switch (value)
					{
						case ColorSetEnum.Rainbow :
							// Clear and InnerList.AddRange do not pass through OnInsertComplete or
							// OnRemoveComplete here. Loading a palette therefore does not
							// resynchronize the styles, and Chart3DContourStyles.ColorSet calls
							// Synchronize itself afterwards. Choosing Custom matches no case, so
							// the contents are kept and only the mode changes.
							Clear();
							InnerList.AddRange(RainbowColors);
							break;
						case ColorSetEnum.RevRainbow:
							Clear();
							InnerList.AddRange(RevRainbowColors);
							break;
						case ColorSetEnum.BlackWhite:
							Clear();
							InnerList.AddRange(BlackWhiteColors);
							break;
						case ColorSetEnum.WhiteBlack:
							Clear();
							InnerList.AddRange(WhiteBlackColors);
							break;
						case ColorSetEnum.BlackRedYellow:
							Clear();
							InnerList.AddRange(BlackRedYellowColors);
							break;
						case ColorSetEnum.BluePink:
							Clear();
							InnerList.AddRange(BluePinkColors);
							break;
						case ColorSetEnum.BlueWhiteRed:
							Clear();
							InnerList.AddRange(BlueWhiteRedColors);
							break;
						case ColorSetEnum.GreenBlue:
							Clear();
							InnerList.AddRange(GreenBlueColors);
							break;
						case ColorSetEnum.GreenPurpleYellow:
							Clear();
							InnerList.AddRange(GreenPurpleYellowColors);
							break;
						case ColorSetEnum.RedWhite:
							Clear();
							InnerList.AddRange(RedWhiteColors);
							break;
					}
				}
			}
		}
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		internal Chart3DColorsCollection()
		{
		}
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		internal void EnsureDefaultColors()
		{
			// Any list with fewer than two colours, including an empty one, is replaced by Black
			// and Red. Lists with two or more colours are kept as they are.
			if (Count < 2)
			{
				Clear();
				List.Add(Color.Black);
				List.Add(Color.Red);
			}
		}

		internal void ResetToDefault()
		{
			// Unlike EnsureDefaultColors, this always rebuilds the list and clears any palette
			// name.
			m_mode = ColorSetEnum.Custom;
			Clear();
			List.Add(Color.Black);
			List.Add(Color.Red);
		}

		/// <summary>
		/// True only for exactly two entries, Black then Red in that order, so Red then Black is
		/// not default.
		/// </summary>
		internal bool IsDefaultColors()
		{
			if (Count == 2)
			{
				if (this[0].Equals(Color.Black))
				{
					if (this[1].Equals(Color.Red))
					{
						return true;
					}
				}
			}
			return false;
		}


		/// <summary>
		/// Returns color by its index i.
		/// </summary>
		public System.Drawing.Color this[int i]
		{
			get
			{
				return (System.Drawing.Color)InnerList[i];
			}
			set
			{
				System.Drawing.Color old = (System.Drawing.Color)InnerList[i];
				// Writing to InnerList skips CollectionBase's OnSet hooks. OnSetComplete is then
				// called by hand so the styles still resynchronize.
				InnerList[i] = value;	
				OnSetComplete(i, old, value);
			}
		}

		/// <summary>
		/// Adds color.
		/// </summary>
		public int Add(System.Drawing.Color clr)
		{
			return List.Add(clr);
		}
		
		/// <summary>
		/// Returns whether color is in collection.
		/// </summary>
		public bool Contains(System.Drawing.Color clr)
		{
			return List.Contains(clr);
		}

		/// <summary>
		/// Copies colors from colors collection to array.
		/// </summary>
		public void CopyTo(System.Drawing.Color[] array, int index)
		{
			List.CopyTo(array, index);
		}
		
		/// <summary>
		/// Returns index of color.
		/// </summary>
		public int IndexOf(System.Drawing.Color clr)
		{
			return List.IndexOf(clr);
		}

		/// <summary>
		/// Removes color from collection.
		/// </summary>
		public void Remove(System.Drawing.Color clr)
		{
			List.Remove(clr);
		}

		/// <summary>
		/// Inserts color at index position.
		/// </summary>
		public void Insert(int index, System.Drawing.Color clr)
		{
			List.Insert(index, clr);
		}
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		internal bool IsUpdating
		{
			get {return m_inUpdate;}
			set {m_inUpdate = value;}
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		private bool m_inUpdate;

		private bool HasSurfaceObject()
		{
			bool b = false;
			try
			{
				// Any exception while reading the owner, such as when no styles are linked yet,
				// leaves the result false, which disables syncing.
				b = (this.contourStyles.OwnerContour != null && this.contourStyles.OwnerContour.AutoDistribution);
			}
			catch
			{}
			return b;
		}
		
		private void UpdateStyles()
		{
			// Syncing needs at least two colours. IsUpdating stops inserts or removes made during
			// Synchronize from starting another one, and afterwards the mode is marked Custom.
			if (HasSurfaceObject() && !IsUpdating && Count > 1)
			{
				IsUpdating = true;
				contourStyles.Synchronize();
				m_mode = ColorSetEnum.Custom;
				IsUpdating = false;

			}
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete (index,value);
			UpdateStyles();
		}
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			UpdateStyles();
		}
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			base.OnSetComplete (index, oldValue, newValue);
			Color c1 = (Color)oldValue;
			Color c2 = (Color)newValue;

			// Assigning an equal colour does nothing. A real change always resynchronizes, without
			// the AutoDistribution and IsUpdating checks used for inserts and removes.
			if (!c1.Equals(c2))
			{
				this.contourStyles.Synchronize();
				m_mode = ColorSetEnum.Custom;
			}
		}
	}
}
