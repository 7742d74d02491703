using System;
using System.ComponentModel;
using System.Drawing;

namespace C1.Pdf
{
	/// <summary>
	/// Represents an abstract class that provides base properties and methods for PDF notes.
	/// </summary>
	public abstract class PdfNoteBase
	{
		#region ** fields

		internal string ContentText;
		internal int LineWidth;
		internal Color StrokeColor;
		internal float OpacityValue;
		internal bool PopupOpenState;

		#endregion

		#region ** ctor

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfNoteBase" /> class.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected PdfNoteBase()
		{
			// The default boundary is opaque red; PdfTextNote overrides it with black.
			StrokeColor = Color.FromArgb(255, 255, 0, 0);
			LineWidth = 1;
		}

		#endregion

		#region ** properties

		/// <summary>
		/// Gets or sets the thickness of the note's boundary.
		/// </summary>
		public int Thickness
		{
			get { return LineWidth; }
			// Limited to the range 1 to 12. For example, 0 becomes 1 and 20 becomes 12.
			set { LineWidth = Math.Max(1, Math.Min(value, 12)); }
		}

		/// <summary>
		/// Gets or sets a color that is used to draw the boundary and the description text of the note.
		/// </summary>
		public Color ForeColor
		{
			get { return StrokeColor; }
			set { StrokeColor = value; }
		}

		/// <summary>
		/// Gets or sets the opacity of the note.
		/// </summary>
		/// <value> Specifies a value for opacity that can be any value ranging from 0 to 100. The default is 100.</value>
		public virtual float Opacity
		{
			// The getter clamps as well, because OpacityValue can be assigned directly. The line
			// note's 100.5 reads back as 100.
			get { return Math.Max(0f, Math.Min(OpacityValue, 100f)); }
			set { OpacityValue = Math.Max(0f, Math.Min(value, 100f)); }
		}

		/// <summary>
		/// Gets or sets the body of the note that displays as text on the page.
		/// </summary>
		public virtual string Contents
		{
			// A null body reads as an empty string.
			get { return ContentText == null ? string.Empty : ContentText; }
			set { ContentText = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether the popup note window is displayed.
		/// </summary>
		public virtual bool PopupOpen
		{
			get { return PopupOpenState; }
			set { PopupOpenState = value; }
		}

		#endregion

		#region ** implementation

		/// <summary>
		/// Defaults to the PDF subtype name; subclasses may supply a friendlier label.
		/// </summary>
		internal virtual string DisplayName
		{
			get { return this.SubtypeName; }
		}

		internal abstract string SubtypeName { get; }

		internal abstract void ApplyColors(C1PdfDocumentBase pdf);

		internal abstract void WriteAppearance(C1PdfDocumentBase pdf, NoteRenderer renderer);

		#endregion
	}

	/// <summary>
	/// Represents an abstract class that provides base properties and methods for rectangular PDF notes.
	/// </summary>
	public abstract class PdfRectNote : PdfNoteBase
	{
		#region ** fields

		internal Color FillColorValue;

		#endregion

		#region ** ctor

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfRectNote" /> class.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected PdfRectNote()
		{
			// The default fill is white with zero alpha, meaning no visible fill. PdfTextNote
			// replaces it with opaque yellow.
			FillColorValue = Color.FromArgb(0, 255, 255, 255);
			OpacityValue = 100f;
		}

		#endregion

		#region ** properties

		/// <summary>
		/// Gets or sets the color of the note's area.
		/// </summary>
		public Color FillColor
		{
			get { return FillColorValue; }
			set { FillColorValue = value; }
		}

		#endregion
	}

	/// <summary>
	/// Represents a PDF note that emulates text boxes and comments.
	/// </summary>
	public class PdfTextNote : PdfRectNote
	{
		#region ** fields

		internal Font TextFont;
		internal Color BorderColorValue;
		internal StringAlignment AlignmentValue;

		#endregion

		#region ** ctor

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfTextNote" /> class.
		/// </summary>
		public PdfTextNote()
		{
			StrokeColor = Color.FromArgb(255, 0, 0, 0);
			BorderColorValue = Color.FromArgb(255, 0, 0, 0);
			FillColorValue = Color.FromArgb(255, 255, 255, 0);
			AlignmentValue = StringAlignment.Near;
		}

		#endregion

		#region ** properties

		/// <summary>
		/// Gets or sets the border color of the note.
		/// </summary>
		public Color BorderColor
		{
			get { return BorderColorValue; }
			set { BorderColorValue = value; }
		}

		/// <summary>
		/// Gets or sets the font of the note's text body.
		/// </summary>
		public Font Font
		{
			get { return TextFont; }
			set { TextFont = value; }
		}

		/// <summary>
		/// Gets or sets the alignment of the note's text body.
		/// </summary>
		/// <value>
		/// One of the <see cref="StringAlignment" /> values. Default value is <b>Near</b>.
		/// </value>
		public StringAlignment Alignment
		{
			get { return AlignmentValue; }
			set { AlignmentValue = value; }
		}

		#endregion

		#region ** implementation

		internal override string SubtypeName
		{
			get { return "FreeText"; }
		}

		internal override string DisplayName
		{
			get { return "Text Box"; }
		}

		internal override void ApplyColors(C1PdfDocumentBase pdf)
		{
			pdf.ApplyColor(BorderColorValue);
			pdf.ApplyColor(FillColorValue);
		}

		internal override void WriteAppearance(C1PdfDocumentBase pdf, NoteRenderer renderer)
		{
			// The renderer must be a NoteBounds here, or the cast throws InvalidCastException.
			RectangleF outerRect = ((NoteBounds)renderer).Rect;
			// Shrinks each side by just over one unit. For example, a 100 x 50 rectangle becomes
			// about 97.9994 x 47.9994, offset by 1.000306 on each axis.
			outerRect.Inflate(-1.000306f, -1.000306f);
			pdf.SetColor(BorderColorValue, true, "0");
			pdf.SetColor(FillColorValue, false);
			// PDF's default line width is 1, so the width operator is written only for thicker
			// boundaries.
			if (LineWidth > 1)
				pdf.Write("{0} w\r\n", LineWidth);
			pdf.Write("{0} {1} {2} {3} re\r\n", pdf.FormatNumber(outerRect.Left), pdf.FormatNumber(outerRect.Top), pdf.FormatNumber(outerRect.Width), pdf.FormatNumber(outerRect.Height));
			// B fills the rectangle with the fill colour and strokes its outline in one operation.
			pdf.Write("B\r\n");

			// draw text
			pdf.Write("q\r\n");
			pdf.Write("1 0 0 1 0 0 cm\r\n");
			pdf.Write("{0} {1} {2} {3} re\r\n", pdf.FormatNumber(outerRect.Left), pdf.FormatNumber(outerRect.Top), pdf.FormatNumber(outerRect.Width), pdf.FormatNumber(outerRect.Height));
			// W followed by n clips to the inset rectangle without painting it, so text cannot
			// draw outside the box.
			pdf.Write("W\r\n");
			pdf.Write("n\r\n");
			pdf.SetColor(StrokeColor, false, "0");
			// An empty or null body produces no text object at all, only the clipped frame.
			if (!string.IsNullOrEmpty(ContentText))
			{
				pdf.Write("BT\r\n");
				// The document is passed with "as", so any other C1PdfDocumentBase subclass
				// arrives here as null.
				renderer.SetupAppearanceText(pdf as C1PdfDocument, outerRect, ContentText, true);
				pdf.Write("ET\r\n");
			}
			pdf.Write("Q\r\n");
		}

		#endregion
	}

	/// <summary>
	/// Represents a note that emulates a line segment.
	/// </summary>
	public class PdfLineNote : PdfNoteBase
	{
		#region ** fields

		private PointF _begin;
		private PointF _end;

		#endregion

		#region ** ctor

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfLineNote" /> class.
		/// </summary>
		/// <param name="pt1">
		/// The starting point of the line in PDF coordinates.
		/// </param>
		/// <param name="pt2">
		/// The ending point of the line in PDF coordinates.
		/// </param>
		public PdfLineNote(PointF pt1, PointF pt2)
		{
			// Storing 100.5 rather than 100 keeps OpacityValue from equalling 100, so
			// WriteAppearance emits the /R0 gs reference. The Opacity getter clamps this back to
			// 100.
			OpacityValue = 100.5f;
			_begin = pt1;
			_end = pt2;
		}

		#endregion

		#region ** properties

		/// <summary>
		/// Gets the starting point of the line in PDF coordinates.
		/// </summary>
		public PointF Begin
		{
			get { return _begin; }
			internal set { _begin = value; }
		}

		/// <summary>
		/// Gets the ending point of the line in PDF coordinates.
		/// </summary>
		public PointF End
		{
			get { return _end; }
			internal set { _end = value; }
		}

		/// <summary>
		/// Gets the bounding rectangle of the line in PDF coordinates.
		/// </summary>
		public RectangleF Rectangle
		{
			get { return NoteRenderer.GetPointRect(_begin, _end); }
		}

		/// <summary>
		/// Gets or sets the opacity of the note.
		/// </summary>
		/// <value> Specifies a value for opacity that can be any value ranging from 0 to 100. The default is 100.</value>
		public override float Opacity
		{
			get { return base.Opacity; }
			set
			{
				base.Opacity = value;
				// Applies the same 100.5 substitution as the constructor. Setting 100, or anything
				// above it, ends up stored as 100.5.
				if (OpacityValue == 100)
					OpacityValue = 100.5f;
			}
		}

		#endregion

		#region ** implementation

		internal override string SubtypeName
		{
			get { return "Line"; }
		}

		internal override void ApplyColors(C1PdfDocumentBase pdf)
		{
			pdf.ApplyColor(StrokeColor);
		}

		internal override void WriteAppearance(C1PdfDocumentBase pdf, NoteRenderer renderer)
		{
			pdf.SetColor(StrokeColor, true);
			if (LineWidth > 1)
				pdf.Write("{0} w\r\n", LineWidth);
			if (OpacityValue != 100)
				pdf.Write("/R0 gs\r\n");
			var begin = Begin;
			var end = End;
			// Points are converted only for C1PdfDocument; any other document gets them exactly as
			// stored.
			if (pdf is C1PdfDocument)
			{
				begin = ((C1PdfDocument)pdf).PdfPointFromPoint(begin);
				end = ((C1PdfDocument)pdf).PdfPointFromPoint(end);
			}
			pdf.Write("{0} {1} m\r\n", pdf.FormatNumber(begin.X), pdf.FormatNumber(begin.Y));
			pdf.Write("{0} {1} l\r\n", pdf.FormatNumber(end.X), pdf.FormatNumber(end.Y));
			// S strokes the segment without filling it.
			pdf.Write("S\r\n");
		}

		#endregion
	}
}
