using System;
using System.Collections;
using System.ComponentModel;
using C1.Util;
using C1.Util.VisualEffects;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents the collection of visual effects styles.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Always), 
	Browsable(true)]
	public class VisualEffects : SmartPainter
	{
		VisualEffectsStyleCollection _styles;
		internal C1Chart OwnerChart;

		/// <summary>
		/// Creates the fixed set of style names; the grid and the chart look them up by these exact
		/// strings, such as "Header.Text".
		/// </summary>
		void Populate()
		{
			_styles = new VisualEffectsStyleCollection(this);
			_styles.AddStyle(new VisualEffectsStyle(this, "Default"));
			_styles.AddStyle(new VisualEffectsStyle(this, "Group0"));
			_styles.AddStyle(new VisualEffectsStyle(this, "Group1"));
			_styles.AddStyle(new VisualEffectsStyle(this, "Header"));
			_styles.AddStyle(new VisualEffectsStyle(this, "Header.Text"));
			_styles.AddStyle(new VisualEffectsStyle(this, "Footer"));
			_styles.AddStyle(new VisualEffectsStyle(this, "Footer.Text"));
		}

		internal VisualEffects(SmartPainterCore res, C1Chart chart) : base(res)
		{
			OwnerChart = chart;
			Populate();
		}

		/// <summary>
		/// Gets the style by the specified index.
		/// </summary>
		[LocalizedDescription("Gets style by the specified index.")]
		public VisualEffectsStyle this[int i]{ get{ return _styles[i]; } }
		/// <summary>
		/// Gets the style by the specified name.
		/// </summary>
		[LocalizedDescription("Gets style by the specified name.")]
		public VisualEffectsStyle this[string name] {get{return _styles[name];}}

		/// <summary>
		/// Gets the collection of the VisualEffectsStyle.
		/// </summary>
		[LocalizedDescription("Gets the collection of the VisualEffectsStyle.")]
		[Editor(typeof(VisualEffectsStyleCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public VisualEffectsStyleCollection Styles
		{
			get{return _styles;}
		}
	}

	/// <summary>
	/// Represents the collection of visual effects styles.
	/// </summary>
	public class VisualEffectsStyleCollection : ReadOnlyCollectionBase
	{
		internal VisualEffects owner;
		internal VisualEffectsStyleCollection(VisualEffects p)
		{
			owner = p;
		}
		/// <summary>
		/// Returns the index of the new style; duplicate names are not checked, and lookup by name
		/// returns the first match.
		/// </summary>
		internal int AddStyle(VisualEffectsStyle vs)
		{
			return InnerList.Add(vs);
		}
		/// <summary>
		/// Gets the style by the specified index.
		/// </summary>
		[LocalizedDescription("Gets style by the specified index.")]
		public VisualEffectsStyle this[int i]{get{return (VisualEffectsStyle)InnerList[i];}}
		/// <summary>
		/// Gets the style by the specified name.
		/// </summary>
		[LocalizedDescription("Gets style by the specified name.")]
		public VisualEffectsStyle this[string name] 
		{
			get
			{
				foreach(VisualEffectsStyle vs in InnerList)
					if (vs.Name == name) return vs;

				// An unknown name throws rather than returning null, so callers must only use the
				// names added in Populate.
				throw new ArgumentException();
			}
		}
	}
}
