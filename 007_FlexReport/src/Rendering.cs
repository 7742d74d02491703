/*
 * Wraps image and RTF report fields as layout items for the pagination engine. Images never
 * shorten a cut: leading and trailing splits accept the whole offered extent. Each such split
 * produces a twin that draws the same RenderImage through a new fragment, with break flags set on
 * both pieces. RTF text is cut by character count: BeginSplit measures how many characters fit in
 * the offered height, and ApplyLeadingSplit gives those characters to a new item and advances this
 * one's first character index. CollectBreaks measures the text with the same call, run by run, to
 * mark break points at the accumulated heights.
 */
using System;
using C1.Win.Document;
using C1.Win.FlexReport;

#region Implementation
internal class ImageLayoutItem : FieldLayoutItem
{
	public ImageLayoutItem(FieldBase ownerReportElem) : base(ownerReportElem) { }
	#region FlexReport basic objects overrides
	protected internal override FieldSplitResult BeginSplit(double calc_height, SplitRequest request, MeasureContext context)
	{
		return new FieldSplitResult()
		{
			Extent = calc_height,
		};
	}
	/// <summary>
	/// The new item inherits the trailing-break flag, and both pieces are marked with a leading
	/// break.
	/// </summary>
	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldSplitResult clone_info)
	{
		ImageLayoutItem fragment = new ImageLayoutItem(Field) { Image = this.Image };
		fragment.ImageFragment = new RenderImageFragment(fragment.Image);
		fragment.TrailingBreak = TrailingBreak;
		fragment.LeadingBreak = true;
		this.LeadingBreak = true;
		return fragment;
	}
	protected internal override FieldSplitResult BeginTrailingSplit(double maxchildheight, SplitRequest request, MeasureContext context)
	{
		return new FieldSplitResult()
		{
			Extent = maxchildheight,
		};
	}
	/// <summary>
	/// The new item keeps this item's leading-break flag, and both pieces get a trailing break.
	/// </summary>
	protected internal override FieldLayoutItem ApplyTrailingSplit(FieldSplitResult measure_info)
	{
		ImageLayoutItem fragment = new ImageLayoutItem(Field) { Image = this.Image };
		fragment.ImageFragment = new RenderImageFragment(fragment.Image);
		fragment.LeadingBreak = LeadingBreak;
		fragment.TrailingBreak = true;
		this.TrailingBreak = true;
		return fragment;
	}
	public override LayoutItem CloneEmpty()
	{
		return new ImageLayoutItem(Field);
	}
	#endregion FlexReport basic objects overrides
	public RenderImage Image
	{
		get { return (RenderImage)this.Render; }
		set { this.Render = value; }
	}
	public RenderImageFragment ImageFragment
	{
		get { return (RenderImageFragment)this.Fragment; }
		set { this.Fragment = value; }
	}
}
internal class RtfLayoutItem : FieldLayoutItem
{
	#region private/protected mbrs
	/// <summary>
	/// Flag bit for IsContinued.
	/// </summary>
	private const int c_flag_KTP = 4;
	protected const int ExtraFlag = 8;
	#endregion
	public int OverflowHeight;
	#region Constructors/Cloners
	public RtfLayoutItem(FieldBase ownerReportElem) : base(ownerReportElem) { }
	/// <summary>
	/// The clone shares Rtf and starts at this fragment's first character. A continued item is not
	/// cut: the clone takes the same length and both pieces get a leading break.
	/// </summary>
	protected internal override FieldLayoutItem ApplyLeadingSplit(FieldSplitResult clone_info)
	{
		RtfLayoutItem.RtfMeasure rtfclone = (RtfLayoutItem.RtfMeasure)clone_info;
		RtfLayoutItem clone = new RtfLayoutItem(Field);
		clone.Rtf = this.Rtf;
		clone.RtfFragment = (C1.Win.Document.RenderRtfFragment)this.RtfFragment.CreateSame();
		clone.RtfFragment.FirstCharIndex = this.RtfFragment.FirstCharIndex;
		if (IsContinued)
		{
			clone.IsContinued = true;
			clone.LeadingBreak = true;
			this.LeadingBreak = true;
			clone.RtfFragment.Length = this.RtfFragment.Length;
		}
		else
		{
			clone.IsContinued = false;
			clone.LeadingBreak = false;
			this.LeadingBreak = false;
			// With overflow, the clone gets the FittedChars that fit, and this item resumes after
			// them with Length -1, the same length CollectBreaks passes when measuring from a
			// start index onward. When all text fitted, the clone takes Length -1 and this item is
			// left with Length 0, which BeginSplit then accepts at full height without measuring.
			if (rtfclone.HasOverflow)
			{
				clone.RtfFragment.Length = rtfclone.FittedChars;
				this.RtfFragment.FirstCharIndex += rtfclone.FittedChars;
				this.RtfFragment.Length = -1;
			}
			else
			{
				clone.RtfFragment.Length = -1;
				this.RtfFragment.FirstCharIndex += rtfclone.FittedChars;
				this.RtfFragment.Length = 0;
			}
		}
		return clone;
	}
	protected internal override FieldSplitResult BeginSplit(double calc_height, SplitRequest request, MeasureContext context)
	{
		// Continued items and empty fragments are not measured and take the whole height.
		if (this.IsContinued)
			return new RtfMeasure() { Extent = calc_height };

		if (this.RtfFragment.Length == 0)
			return new RtfMeasure() { Extent = calc_height };
		using (C1.Win.Document.Util.C1RichText richText = new C1.Win.Document.Util.C1RichText())
		{
			richText.SetRtf(this.Rtf.Rtf);
			richText.DetectUrls = this.Rtf.DetectUrls;
			// The text is laid out from FirstCharIndex in a box of ContentWidth by calc_height.
			C1.Win.Interop.Rect bounds = new C1.Win.Interop.Rect(0.0, 0.0,
										C1.Win.Document.Unit.Convert(ContentWidth, C1.Win.Document.UnitTypeEnum.Twips, C1.Win.Document.UnitTypeEnum.Twips),
										C1.Win.Document.Unit.Convert(calc_height, C1.Win.Document.UnitTypeEnum.Twips, C1.Win.Document.UnitTypeEnum.Twips));
			C1.Win.Document.Util.C1RichText.MeasureInfo info = richText.DrawOrMeasure(context.ReportInstance.Graphics.Graphics, context.ReportInstance.Graphics.Graphics, bounds,
										RtfFragment.FirstCharIndex, RtfFragment.Length, true);
			// If no character fits, or the text is taller than the box by more than 15, the split
			// fails. A box of 1000 with text measuring 1020 gives −20 and fails.
			if (info.FittedCharsCount <= 0)
				return null;
			if ((bounds.Height - info.BoundsRectTw.Height) < -15)
				return null;

			RtfMeasure measure = new RtfMeasure();
			measure.FittedChars = info.FittedCharsCount;
			measure.HasOverflow = !info.AllCharsFitted;
			// With overflow the extent shrinks to the measured text height; otherwise the full
			// offered height is kept.
			if (measure.HasOverflow)
				measure.Extent = C1.Win.Document.Unit.Convert(info.BoundsRectTw.Height, C1.Win.Document.UnitTypeEnum.Twips, C1.Win.Document.UnitTypeEnum.Twips);
			else
				measure.Extent = calc_height;
			return measure;
		}
	}
	public override LayoutItem CloneEmpty()
	{
		return new RtfLayoutItem(Field);
	}
	public override void CopyFrom(LayoutItem fragment)
	{
		base.CopyFrom(fragment);
		RtfLayoutItem other = fragment as RtfLayoutItem;
		if (other != null)
		{
			this.OverflowHeight = other.OverflowHeight;
		}
	}
	#endregion
	#region Page breaks
	public override void CollectBreaks(BraneLia rpt, PageBreakList breaks,
							double xLeft, double yTop, double xRight, double yBottom)
	{
		base.CollectBreaks(rpt, breaks, xLeft, yTop, xRight, yBottom);
		GraphicsHolder gh = rpt.Graphics;
		using (C1.Win.Document.Util.C1RichText t = new C1.Win.Document.Util.C1RichText())
		{
			t.SetRtf(this.Rtf.Rtf);
			t.DetectUrls = this.Rtf.DetectUrls;
			int begin = this.RtfFragment.FirstCharIndex;
			double used_height = 0;

			// Each pass measures from begin with unbounded height. The loop stops when all
			// remaining text fits or when nothing fits. Otherwise it adds the pass's height and
			// advances begin by the fitted characters. It then sets a break at that height below
			// the field's top spacing when the break lies above yBottom.
			while (true)
			{
				C1.Win.Interop.Rect rect = new C1.Win.Interop.Rect(0.0, 0.0,
										C1.Win.Document.Unit.Convert(ContentWidth, C1.Win.Document.UnitTypeEnum.Twips, C1.Win.Document.UnitTypeEnum.Twips),
										double.PositiveInfinity);
				C1.Win.Document.Util.C1RichText.MeasureInfo mi = t.DrawOrMeasure(gh.Graphics, gh.Graphics, rect, begin, -1, true);
				if (mi.AllCharsFitted)
					break; //The whole fragment fits
				if (mi.FittedCharsCount <= 0)
					break;//nothing will ever fit inside even on new page...
				used_height += mi.BoundsRectTw.Height;
				begin += mi.FittedCharsCount;

				double renderedHeight = C1.Win.Document.Unit.Convert(used_height, C1.Win.Document.UnitTypeEnum.Twips, C1.Win.Document.UnitTypeEnum.Twips);
				double the_box_bottom = yTop + TopSpacing + renderedHeight;
				if (C1.Win.FlexReport.Rendering.DoubleExtensions.IsLess(the_box_bottom, yBottom))
				{
					breaks.SetBreak(the_box_bottom, DrawMode.None, true);
				}
			}
		}
	}
	#endregion
	#region Custom members
	public RenderRtf Rtf
	{
		get { return (RenderRtf)this.Render; }
		set { this.Render = value; }
	}
	public RenderRtfFragment RtfFragment
	{
		get { return (RenderRtfFragment)this.Fragment; }
		set { this.Fragment = value; }
	}
	public bool IsContinued
	{
		get { return this.GetFlag(c_flag_KTP); }
		set { this.SetFlag(c_flag_KTP, value); }
	}
	#endregion
	#region Support-classes
	/// <summary>
	/// Result of BeginSplit: FittedChars characters fit, and HasOverflow is set when not all of the
	/// text did.
	/// </summary>
	public class RtfMeasure : FieldSplitResult
	{
		public int FittedChars;//chars count
		public bool HasOverflow;
	}
	#endregion
}
#endregion
