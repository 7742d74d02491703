/*
 * Provides the shared appearance and navigation state for report objects that are drawn: border,
 * background brush, border split modes, outline label, outline parent and bookmark. The border and
 * background are subscribed to, so editing them in place takes the same path as replacing them.
 * Both paths call NotifyStyleChanged, which clears the relevant style in a StyleBinder while one
 * exists, and then OnPropertyChanged. The StyleBinder is created by CreateStyleObserver against
 * the parent report's document style and dropped by ReleaseStyleObserver. A name-keyed property
 * table reads and writes each property, writing most of them only when they differ from their
 * defaults. As IScriptOwner, the object gives its script values the report's scope stack and turns
 * their change notices into property notifications.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using C1.Win.FlexReport;

using C1.Win.Document;
using C1.Win.FlexReport.ScriptEngine;

namespace C1.Win.FlexReport
{
	public abstract class VisualReportObject : ReportObject, IScriptOwner
	{
		#region Fields
		internal const string TransparentColorName = "Transparent";
		const BordersSplitMode DefaultBordersSplitVertMode = BordersSplitMode.SplitSmart;
		const BordersSplitMode DefaultBordersSplitHorzMode = BordersSplitMode.SplitSmart;

		BordersSplitMode bordersSplitVertMode;
		BordersSplitMode bordersSplitHorzMode;
		C1Brush background;
		Border border;
		ScriptStringValue outlineLabel;
		string outlineParent;
		ScriptStringValue bookmark;
		/// <summary>
		/// Null until CreateStyleObserver runs and again after ReleaseStyleObserver;
		/// NotifyStyleChanged checks for null, so it can be called at any time.
		/// </summary>
		internal StyleBinder styleObserver;

		internal static readonly Color TransparentColor = C1.Win.Interop.C1Colors.Transparent;
		#endregion

		#region Constructor

		public VisualReportObject()
		{
			// The handlers are attached here so that edits to the default border and brush raise
			// the same notifications as assigning new ones.
			border = new Border();
			border.PropertyChanged += new PropertyChangedEventHandler(border_PropertyChanged);
			background = new C1SolidBrush(TransparentColor);
			background.PropertyChanged += new PropertyChangedEventHandler(background_PropertyChanged);
			// Host is set so the script values can reach this object as their script host.
			outlineLabel = new ScriptStringValue() { Host = this };
			bookmark = new ScriptStringValue() { Host = this };
		}
		#endregion

		#region Serializaion Logic

		#region const

		const string ConstBordersSplitVertMode = "BordersSplitVertMode";
		const string ConstBordersSplitHorzMode = "BordersSplitHorzMode";
		const string ConstBorder = "Border";
		const string ConstBackground = "Background";

		const string ConstOutlineLabel = "OutlineLabel";
		const string ConstOutlineParent = "OutlineParent";
		const string ConstBookmark = "Bookmark";

		#endregion

		/// <summary>
		/// Each entry pairs a writer and a reader under one property name. The writers skip the
		/// border, outline label and bookmark when their ShouldSerialize checks say they are at
		/// defaults. The background is read by reference together with its change handler, because
		/// reading may replace the brush instance.
		/// </summary>
		internal class VisualObjectPropertyRegistry<T> : ReportObject.PropertyTable<T> where T : VisualReportObject
		{
			public VisualObjectPropertyRegistry()
			{
				RegisterProp(ConstBordersSplitVertMode, (w, o) => w.WriteEnum(ConstBordersSplitVertMode, o.bordersSplitVertMode, BordersSplitMode.SplitSmart), (r, o) => o.bordersSplitVertMode = r.ReadEnum<BordersSplitMode>());
				RegisterProp(ConstBordersSplitHorzMode, (w, o) => w.WriteEnum(ConstBordersSplitHorzMode, o.bordersSplitHorzMode, BordersSplitMode.SplitSmart), (r, o) => o.bordersSplitHorzMode = r.ReadEnum<BordersSplitMode>());
				RegisterProp(ConstBorder, (w, o) => { if (o.border.ShouldSerialize()) w.WriteObject(ConstBorder, o.border); }, (r, o) => r.ReadObject(o.border));
				RegisterProp(ConstBackground, (w, o) => w.WriteBrush(ConstBackground, o.background, TransparentColor), (r, o) => r.ReadBrush(ref o.background, o.background_PropertyChanged));
				RegisterProp(ConstOutlineLabel, (w, o) => { if (o.outlineLabel.ShouldSerialize(null)) w.WriteObject(ConstOutlineLabel, o.outlineLabel, false, false, true); }, (r, o) => r.ReadObject(o.outlineLabel));
				RegisterProp(ConstOutlineParent, (w, o) => w.WriteIfNotNullOrEmpty(ConstOutlineParent, o.outlineParent), (r, o) => o.outlineParent = r.ReadString());
				RegisterProp(ConstBookmark, (w, o) => { if (o.ShouldSerializeBookmark()) w.WriteObject(ConstBookmark, o.bookmark); }, (r, o) => r.ReadObject(o.bookmark));
			}
		}

		#endregion

		#region Object Model

		#region Border

		internal bool ShouldSerializeBorder()
		{
			return border.ShouldSerialize();
		}

		internal void ResetBorder()
		{
			border.Reset();
		}

		[C1Category("Appearance")]
		[C1Description("VisualReportObject.Border", "Determines the border around the object.")]
		public Border Border
		{
			get { return border; }
			set
			{
				// Null is rejected, so the border field is never null.
				if (value == null)
					throw new ArgumentException();

				if (border == value)
					return;

				// The handler is moved from the old border to the new one, so later edits to the
				// old instance no longer notify this object.
				border.PropertyChanged -= new PropertyChangedEventHandler(border_PropertyChanged);
				border = value;
				border.PropertyChanged += new PropertyChangedEventHandler(border_PropertyChanged);
				NotifyStyleChanged();
				OnPropertyChanged();
			}
		}

		[DefaultValue(BordersSplitMode.SplitSmart)]
		[C1Category("Appearance")]
		[C1Description("VisualReportObject.BordersSplitVertMode", "Determines how borders are drawn if the object is too high and is split between pages.")]
		public BordersSplitMode BordersSplitVertMode
		{
			get { return bordersSplitVertMode; }
			set
			{
				if (bordersSplitVertMode == value)
					return;

				bordersSplitVertMode = value;
				OnPropertyChanged();
			}
		}

		[DefaultValue(BordersSplitMode.SplitSmart)]
		[C1Category("Appearance")]
		[C1Description("VisualReportObject.BordersSplitHorzMode", "Determines how borders are drawn if the object is too wide and is split between pages.")]
		public BordersSplitMode BordersSplitHorzMode
		{
			get { return bordersSplitHorzMode; }
			set
			{
				if (bordersSplitHorzMode == value)
					return;

				bordersSplitHorzMode = value;
				OnPropertyChanged();
			}
		}
		#endregion

		#region Background

		/// <summary>
		/// A solid transparent brush counts as the default and is not written; a brush of any other
		/// kind is always written.
		/// </summary>
		internal bool ShouldSerializeBackground()
		{
			if (Background == null)
				return false;

			C1SolidBrush solidBrush = Background as C1SolidBrush;

			if (solidBrush == null)
				return true;

			return !C1.Win.Interop.C1Colors.IsTransparent(solidBrush.Color);
		}

		internal void ResetBackground()
		{
			Background = new C1SolidBrush(TransparentColor);
		}

		[C1Category("Appearance")]
		[C1Description("VisualReportObject.Background", "The object's background (solid or gradient).")]
		public C1Brush Background
		{
			get { return background; }
			set
			{
				if (value == null)
					throw new ArgumentException();

				if (background == value)
					return;

				background.PropertyChanged -= new PropertyChangedEventHandler(background_PropertyChanged);
				background = value;
				background.PropertyChanged += new PropertyChangedEventHandler(background_PropertyChanged);
				NotifyStyleChanged();
				OnPropertyChanged();
			}
		}

		[DefaultValue(typeof(Color), "Transparent")]
		[C1Category("Appearance")]
		[C1Description("VisualReportObject.BackColor", "Specifies the background color of the object.")]
		public Color BackColor
		{
			// A gradient or other non-solid background reports Transparent.
			get
			{
				C1SolidBrush br = Background as C1SolidBrush;
				if (br != null)
				{
					return br.Color;
				}
				return TransparentColor;
			}
			set
			{
				C1SolidBrush br = Background as C1SolidBrush;
				// A non-solid brush is replaced with a new solid one through the Background
				// setter, which raises the notifications. An existing solid brush is recolored in
				// place and relies on its own PropertyChanged event to notify this object.
				if (br == null)
				{
					Background = new C1SolidBrush(value);
				}
				else
				{
					br.Color = value;
				}
			}
		}
		#endregion

		#region Navigation

		[C1Category("Navigation")]
		[C1Description("VisualReportObject.OutlineLabel", "Text or expression yielding the label associated with the object in the outline tree.")]
		public ScriptStringValue OutlineLabel
		{
			get { return outlineLabel; }
			set
			{
				// TryAssign returns true only when something changed, so unchanged values raise no
				// notification.
				if (outlineLabel.TryAssign(value))
					OnPropertyChanged();
			}
		}

		[C1Category("Navigation")]
		[C1Description("VisualReportObject.OutlineParent", "The name of the object to use as the parent of the current object in the outline tree. Clear to use the report hierarchy to determine the parent.")]
		public string OutlineParent
		{
			get { return outlineParent; }
			set
			{
				if (outlineParent == value) 
					return;

				outlineParent = value;
				OnPropertyChanged();
			}
		}

		[C1Category("Navigation")]
		[C1Description("VisualReportObject.Bookmark", "Text or expression yielding the bookmark associated with the current object.")]
		public ScriptStringValue Bookmark
		{
			get { return bookmark; }
			set
			{
				// Follows the same rule as OutlineLabel: a notification is raised only when
				// TryAssign reports a change.
				if (bookmark.TryAssign(value))
					OnPropertyChanged();
			}
		}

		bool ShouldSerializeBookmark()
		{
			return bookmark.ShouldSerialize(null);
		}

		void ResetBookmark()
		{
			bookmark.Reset();
		}
		#endregion

		#endregion

		#region Implementation

		#region Internal notifications

		/// <summary>
		/// Any change inside the border invalidates the cached style before observers are told
		/// about the property change.
		/// </summary>
		void border_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			NotifyStyleChanged();
			OnPropertyChanged();
		}

		void background_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			NotifyStyleChanged();
			OnPropertyChanged();
		}
		#endregion

		#region Apply changes

		internal virtual void CreateStyleObserver()
		{
			// Requires ParentReport and its InternalDocument to be set; the binder is built over
			// the document style's children.
			styleObserver = new StyleBinder(ParentReport.InternalDocument.Style.Children);
		}

		internal virtual void ReleaseStyleObserver()
		{
			styleObserver = null;
			// The script values are invalidated alongside the binder so they do not keep results
			// computed while it was bound.
			outlineLabel.Invalidate();
			bookmark.Invalidate();
		}
	
		internal virtual void NotifyStyleChanged()
		{
			if (styleObserver != null)
				styleObserver.NullRelevantStyle();
		}
		#endregion

		#region Assign

		/// <summary>
		/// Split modes, outline parent, border and script values are copied straight into the
		/// existing fields and instances without per-property notifications, so the border
		/// subscription stays in place. The background goes through the setter with a clone, so the
		/// two objects never share a brush and the normal notifications fire.
		/// </summary>
		public override void AssignFrom(ReportObject source, bool assignName)
		{
			base.AssignFrom(source, assignName);

			VisualReportObject vro = source as VisualReportObject;
			if (vro != null)
			{
				bordersSplitVertMode = vro.bordersSplitVertMode;
				bordersSplitHorzMode = vro.bordersSplitHorzMode;
				outlineLabel.AssignFrom(vro.outlineLabel);
				outlineParent = vro.outlineParent;
				border.AssignFrom(vro.border);
				bookmark.AssignFrom(vro.bookmark);
				Background = (C1Brush)vro.Background.Clone();
			}
		}
		#endregion

		#endregion

		#region IScriptOwner Members

		C1.Win.FlexReport.ScriptEngine.ReportScriptContextBase IScriptOwner.ScriptContext
		{
			// Script values owned by this object are evaluated in the parent report's scope stack,
			// so ParentReport must be set.
			get { return ParentReport.ScopeStack; }
		}

		void IScriptOwner.NotifyChanged(object propertyOwner)
		{
			// A change reported by any owned script value becomes one property-changed
			// notification; the propertyOwner argument is not read.
			OnPropertyChanged();
		}
		#endregion
	}
}
