/*
 * Interprets a PDF page's content stream. Run builds the page matrix and a fresh graphics state,
 * opens the content reader and calls Interpret. Interpret pushes each token onto the Operands
 * stack until it reads a name found in the static Operators table. That handler pops its operands,
 * last first, and calls a virtual hook. The base hooks keep GraphicsState, the PathBuilder and the
 * stroke and fill color state current. The drawing hooks (PaintPath, ShowText, DrawImage,
 * ApplyClip, FinishClipping, CreateImage, PaintShading) do nothing here and are left to
 * subclasses. Form XObjects re-enter Interpret with the reader and resources swapped, and
 * activeForms stops a form from running inside itself.
 */
using C1.Pdf;
using C1.Pdf.Reader;
using C1.Win.Interop;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;

internal abstract class PageContentInterpreter
{
	/// <summary>
	/// Maps each content-stream operator token to its handler. One table, filled once in the static
	/// constructor, serves every instance. A token that is not a key here is pushed as an operand.
	/// </summary>
	private static readonly Dictionary<string, OperatorHandler> Operators;

	/// <summary>
	/// Its ObjectDictionary is replaced by the form dictionary while DrawForm runs, so resource
	/// lookups made from inside a form use the form's entries.
	/// </summary>
	public PdfPage Page;

	/// <summary>
	/// Dots per inch. CreatePageMatrix divides it by 72 to get the device scale per PDF unit.
	/// </summary>
	protected double ResolutionX;

	protected double ResolutionY;

	/// <summary>
	/// Reader of the stream now being interpreted. DrawForm swaps it for the form stream and puts
	/// it back afterwards. DrawInlineImage reads the image bytes straight from it.
	/// </summary>
	protected BinaryReader contentReader;

	/// <summary>
	/// Operands are pushed in stream order, so a handler pops the last operand first.
	/// </summary>
	protected Stack<object> Operands = new Stack<object>();

	/// <summary>
	/// Holds clones pushed by q and by DrawForm. Q and the end of a form pop them back.
	/// </summary>
	protected Stack<GraphicsState> StateStack = new Stack<GraphicsState>();

	/// <summary>
	/// Replaced as a whole on restore. Handlers pass its StrokeColor and FillColor by ref so the
	/// setters can change them in place.
	/// </summary>
	public GraphicsState GraphicsState;

	/// <summary>
	/// Separation and DeviceN spaces keyed by resource name, so selecting the same name again
	/// reuses one instance. A failed ColorSpace.Create is cached as null and keeps resolving to
	/// Invalid.
	/// </summary>
	private Dictionary<string, ColorSpace> colorSpaceCache = new Dictionary<string, ColorSpace>();

	/// <summary>
	/// Page matrix set in Run. DrawForm goes back to it for forms with TilingType 3.
	/// </summary>
	protected Matrix InitialMatrix;

	/// <summary>
	/// Set by ResolveColorSpace for Separation and DeviceN. SetColorSpace copies it into the stroke
	/// or fill slot, and the SC/sc handlers copy that slot back before ToColor reads it to count
	/// and convert components.
	/// </summary>
	private ColorSpace currentColorSpace;

	private ColorSpace strokeColorSpace;

	private ColorSpace fillColorSpace;

	/// <summary>
	/// ToColor pushes pattern operands here when a Pattern color is set.
	/// </summary>
	private Stack<string> patternNames = new Stack<string>();

	/// <summary>
	/// Forms being interpreted right now. DrawForm returns at once for a form already in the set,
	/// so a form that draws itself, directly or through another form, is not entered again.
	/// </summary>
	private HashSet<PdfDictionary> activeForms = new HashSet<PdfDictionary>();

	/// <summary>
	/// Path being built. The painting and clipping operators use it. Painting operators and n reset
	/// it; W and W* leave it for the next operator.
	/// </summary>
	protected PathBuilder Path = new PathBuilder();

	static PageContentInterpreter()
	{
		Operators = new Dictionary<string, OperatorHandler>();
		// Each handler pops in reverse of stream order. For "10 20 m", 10 and 20 are pushed, so y
		// = 20 is popped first and x = 10 second.
		Operators.Add("w", delegate(PageContentInterpreter p)
		{
			double width = p.PopDouble();
			p.SetLineWidth(width);
		});
		Operators.Add("J", delegate(PageContentInterpreter p)
		{
			int cap = p.PopInt();
			p.SetLineCap(cap);
		});
		Operators.Add("j", delegate(PageContentInterpreter p)
		{
			int join = p.PopInt();
			p.SetLineJoin(join);
		});
		Operators.Add("M", delegate(PageContentInterpreter p)
		{
			double limit = p.PopDouble();
			p.SetMiterLimit(limit);
		});
		// The stream gives the dash array and then the phase, so the phase is on top and comes off
		// first.
		Operators.Add("d", delegate(PageContentInterpreter p)
		{
			double phase = p.PopDouble();
			float[] dashArray = p.PopFloatArray();
			p.SetDashPattern(phase, dashArray);
		});
		// Their operands are discarded. ClearOperands empties the whole stack, not only this
		// operator's operands.
		Operators.Add("ri", (PageContentInterpreter p) => p.ClearOperands("ri"));
		Operators.Add("i", (PageContentInterpreter p) => p.ClearOperands("i"));
		Operators.Add("gs", delegate(PageContentInterpreter p)
		{
			string name = p.PopString();
			p.ApplyExtGState(name);
		});
		Operators.Add("q", delegate(PageContentInterpreter p)
		{
			p.SaveState();
		});
		Operators.Add("Q", delegate(PageContentInterpreter p)
		{
			p.RestoreState();
		});
		// PopMatrix takes the six numbers a b c d e f, popping f first.
		Operators.Add("cm", delegate(PageContentInterpreter p)
		{
			Matrix matrix = p.PopMatrix();
			p.ConcatMatrix(matrix);
		});
		Operators.Add("m", delegate(PageContentInterpreter p)
		{
			double y = p.PopDouble();
			double x = p.PopDouble();
			p.MoveTo(x, y);
		});
		Operators.Add("l", delegate(PageContentInterpreter p)
		{
			double y = p.PopDouble();
			double x = p.PopDouble();
			p.LineTo(x, y);
		});
		Operators.Add("c", delegate(PageContentInterpreter p)
		{
			double y3 = p.PopDouble();
			double x3 = p.PopDouble();
			double y2 = p.PopDouble();
			double x2 = p.PopDouble();
			double y1 = p.PopDouble();
			double x1 = p.PopDouble();
			p.CurveTo(x1, y1, x2, y2, x3, y3);
		});
		// Only the second control point and the end point are in the stream. CurveToStartControl
		// leaves it to the path builder to supply the first control point.
		Operators.Add("v", delegate(PageContentInterpreter p)
		{
			double y3 = p.PopDouble();
			double x3 = p.PopDouble();
			double y2 = p.PopDouble();
			double x2 = p.PopDouble();
			p.CurveToStartControl(x2, y2, x3, y3);
		});
		Operators.Add("y", delegate(PageContentInterpreter p)
		{
			double y3 = p.PopDouble();
			double x3 = p.PopDouble();
			double y1 = p.PopDouble();
			double x1 = p.PopDouble();
			p.CurveToEndControl(x1, y1, x3, y3);
		});
		Operators.Add("h", delegate(PageContentInterpreter p)
		{
			p.ClosePath();
		});
		// The operands are x y width height, so height comes off first.
		Operators.Add("re", delegate(PageContentInterpreter p)
		{
			double height = p.PopDouble();
			double width = p.PopDouble();
			double y = p.PopDouble();
			double x = p.PopDouble();
			p.AddRectangle(x, y, width, height);
		});
		Operators.Add("S", delegate(PageContentInterpreter p)
		{
			p.StrokePath();
		});
		Operators.Add("s", delegate(PageContentInterpreter p)
		{
			p.CloseAndStrokePath();
		});
		Operators.Add("f", delegate(PageContentInterpreter p)
		{
			p.FillPath();
		});
		Operators.Add("F", delegate(PageContentInterpreter p)
		{
			p.FillPath();
		});
		Operators.Add("f*", delegate(PageContentInterpreter p)
		{
			p.FillPathEvenOdd();
		});
		Operators.Add("B", delegate(PageContentInterpreter p)
		{
			p.FillAndStrokePath();
		});
		Operators.Add("B*", delegate(PageContentInterpreter p)
		{
			p.FillAndStrokePathEvenOdd();
		});
		Operators.Add("b", delegate(PageContentInterpreter p)
		{
			p.CloseFillAndStrokePath();
		});
		Operators.Add("b*", delegate(PageContentInterpreter p)
		{
			p.CloseFillAndStrokePathEvenOdd();
		});
		Operators.Add("n", delegate(PageContentInterpreter p)
		{
			p.EndPath();
		});
		Operators.Add("W", delegate(PageContentInterpreter p)
		{
			p.ClipNonZero();
		});
		Operators.Add("W*", delegate(PageContentInterpreter p)
		{
			p.ClipEvenOdd();
		});
		Operators.Add("BT", delegate(PageContentInterpreter p)
		{
			p.BeginText();
		});
		Operators.Add("ET", delegate(PageContentInterpreter p)
		{
			p.EndText();
		});
		Operators.Add("Tc", delegate(PageContentInterpreter p)
		{
			double spacing = p.PopDouble();
			p.SetCharSpacing(spacing);
		});
		Operators.Add("Tw", delegate(PageContentInterpreter p)
		{
			double spacing = p.PopDouble();
			p.SetWordSpacing(spacing);
		});
		Operators.Add("Tz", delegate(PageContentInterpreter p)
		{
			double scale = p.PopDouble();
			p.SetHorizontalScale(scale);
		});
		Operators.Add("TL", delegate(PageContentInterpreter p)
		{
			double leading = p.PopDouble();
			p.SetLeading(leading);
		});
		// The operands are a font resource name and then a size. The PdfFont is cached on the
		// document, keyed by its font dictionary, so every page and form that uses that dictionary
		// shares one instance. If the name is not found, the font state stays as it was, but both
		// operands are still consumed.
		Operators.Add("Tf", delegate(PageContentInterpreter p)
		{
			double size = p.PopDouble();
			string name = p.PopString();
			PdfDictionary fontDictionary = PdfDocument.FindFont(p.Page.ObjectDictionary, name);
			if (fontDictionary != null)
			{
				if (!p.Page.Document.FontCache.TryGetValue(fontDictionary, out var font))
				{
					font = PdfFont.Create(fontDictionary);
					p.Page.Document.FontCache.Add(fontDictionary, font);
				}
				p.SetFont(font, size);
			}
		});
		Operators.Add("Tr", delegate(PageContentInterpreter p)
		{
			int mode = p.PopInt();
			p.SetRenderMode(mode);
		});
		Operators.Add("Ts", delegate(PageContentInterpreter p)
		{
			double rise = p.PopDouble();
			p.SetRise(rise);
		});
		Operators.Add("Td", delegate(PageContentInterpreter p)
		{
			double ty = p.PopDouble();
			double tx = p.PopDouble();
			p.MoveTextPosition(tx, ty);
		});
		Operators.Add("TD", delegate(PageContentInterpreter p)
		{
			double ty = p.PopDouble();
			double tx = p.PopDouble();
			p.MoveTextPositionSetLeading(tx, ty);
		});
		Operators.Add("Tm", delegate(PageContentInterpreter p)
		{
			Matrix matrix = p.PopMatrix();
			p.SetTextMatrix(matrix);
		});
		Operators.Add("T*", delegate(PageContentInterpreter p)
		{
			p.NextLine();
		});
		// An empty or non-byte string is popped and then ignored.
		Operators.Add("Tj", delegate(PageContentInterpreter p)
		{
			byte[] text = p.PopBytes();
			if (text != null && text.Length != 0)
			{
				p.ShowTextSegment(text);
			}
		});
		Operators.Add("'", delegate(PageContentInterpreter p)
		{
			byte[] text = p.PopBytes();
			if (text != null && text.Length != 0)
			{
				p.NextLineShowText(text);
			}
		});
		// The stream order is word spacing, char spacing, string, so the string is popped first.
		// Both spacings are popped even when the string is empty, but they are applied only when
		// it is not.
		Operators.Add("\"", delegate(PageContentInterpreter p)
		{
			byte[] text = p.PopBytes();
			double charSpacing = p.PopDouble();
			double wordSpacing = p.PopDouble();
			if (text != null && text.Length != 0)
			{
				p.SetSpacingShowText(wordSpacing, charSpacing, text);
			}
		});
		// The array holds strings and number adjustments. A non-list operand or an empty list is
		// popped and then ignored.
		Operators.Add("TJ", delegate(PageContentInterpreter p)
		{
			if (p.Operands.Pop() is List<object> { Count: >0 } someArgs)
			{
				p.ShowTextArray(someArgs);
			}
		});
		Operators.Add("d0", (PageContentInterpreter p) => p.ClearOperands("d0"));
		Operators.Add("d1", (PageContentInterpreter p) => p.ClearOperands("d1"));
		// Selects the stroking space by name. SetColorSpace also resets the stroke color to that
		// space's initial value.
		Operators.Add("CS", delegate(PageContentInterpreter p)
		{
			string objectName = p.PopString();
			p.SetColorSpace(objectName, stroke: true, ref p.GraphicsState.StrokeColor);
		});
		Operators.Add("cs", delegate(PageContentInterpreter p)
		{
			string objectName = p.PopString();
			p.SetColorSpace(objectName, stroke: false, ref p.GraphicsState.FillColor);
		});
		// The stroke space is made current first because ToColor reads currentColorSpace for
		// Separation and DeviceN components. SC and SCN are handled the same way.
		Operators.Add("SC", delegate(PageContentInterpreter p)
		{
			p.currentColorSpace = p.strokeColorSpace;
			p.SetColor(ref p.GraphicsState.StrokeColor);
		});
		Operators.Add("SCN", delegate(PageContentInterpreter p)
		{
			p.currentColorSpace = p.strokeColorSpace;
			p.SetColor(ref p.GraphicsState.StrokeColor);
		});
		Operators.Add("sc", delegate(PageContentInterpreter p)
		{
			p.currentColorSpace = p.fillColorSpace;
			p.SetColor(ref p.GraphicsState.FillColor);
		});
		Operators.Add("scn", delegate(PageContentInterpreter p)
		{
			p.currentColorSpace = p.fillColorSpace;
			p.SetColor(ref p.GraphicsState.FillColor);
		});
		// Switches the kind to Gray for this color, whatever space cs or CS chose before. The
		// RG/rg and K/k handlers do the same for RGB and CMYK.
		Operators.Add("G", delegate(PageContentInterpreter p)
		{
			p.SetGrayColor(ref p.GraphicsState.StrokeColor);
		});
		Operators.Add("g", delegate(PageContentInterpreter p)
		{
			p.SetGrayColor(ref p.GraphicsState.FillColor);
		});
		Operators.Add("RG", delegate(PageContentInterpreter p)
		{
			p.SetRgbColor(ref p.GraphicsState.StrokeColor);
		});
		Operators.Add("rg", delegate(PageContentInterpreter p)
		{
			p.SetRgbColor(ref p.GraphicsState.FillColor);
		});
		Operators.Add("K", delegate(PageContentInterpreter p)
		{
			p.SetCmykColor(ref p.GraphicsState.StrokeColor);
		});
		Operators.Add("k", delegate(PageContentInterpreter p)
		{
			p.SetCmykColor(ref p.GraphicsState.FillColor);
		});
		Operators.Add("sh", delegate(PageContentInterpreter p)
		{
			string name = p.PopString();
			p.PaintShading(name);
		});
		// ReadInlineImage reads the dictionary and data after BI itself, so ID and EI are not
		// expected to arrive as tokens. If they do, their handlers throw
		// InvalidOperationException, and the exception leaves Run after its cleanup.
		Operators.Add("BI", delegate(PageContentInterpreter p)
		{
			p.DrawInlineImage();
		});
		Operators.Add("ID", (PageContentInterpreter p) => throw new InvalidOperationException());
		Operators.Add("EI", (PageContentInterpreter p) => throw new InvalidOperationException());
		Operators.Add("Do", delegate(PageContentInterpreter p)
		{
			p.PaintXObject();
		});
		// Marked-content and compatibility operators have no effect here apart from clearing the
		// operand stack.
		Operators.Add("MP", (PageContentInterpreter p) => p.ClearOperands("MP"));
		Operators.Add("DP", (PageContentInterpreter p) => p.ClearOperands("DP"));
		Operators.Add("BMC", (PageContentInterpreter p) => p.ClearOperands("BMC"));
		Operators.Add("BDC", (PageContentInterpreter p) => p.ClearOperands("BDC"));
		Operators.Add("EMC", (PageContentInterpreter p) => p.ClearOperands("EMC"));
		Operators.Add("BX", (PageContentInterpreter p) => p.ClearOperands("BX"));
		Operators.Add("EX", (PageContentInterpreter p) => p.ClearOperands("EX"));
	}

	/// <summary>
	/// Only stores its arguments. The graphics state and the reader are set up later by Run.
	/// </summary>
	public PageContentInterpreter(PdfPage page, double resolutionX, double resolutionY)
	{
		Page = page;
		ResolutionX = resolutionX;
		ResolutionY = resolutionY;
	}

	/// <summary>
	/// Accepts the full keys or the inline-image short forms /W and /H. It returns false when
	/// either dimension is missing.
	/// </summary>
	private bool TryGetImageSize(PdfDictionary image, out int width, out int height)
	{
		if (!image.TryGetInt("/Width", out width) && !image.TryGetInt("/W", out width))
		{
			height = 0;
			return false;
		}
		return image.TryGetInt("/Height", out height) || image.TryGetInt("/H", out height);
	}

	/// <summary>
	/// Only masks of subtype /Image that are unfiltered, Flate or CCITT encoded are decoded. For
	/// anything else, or for missing size, empty data or a null from CreateImage, it returns null,
	/// and the caller draws the image without this mask. A decoded mask belongs to the caller. On a
	/// decode failure it is disposed here.
	/// </summary>
	private Image LoadSoftMask(PdfDictionary mask)
	{
		if (mask.GetName("/Subtype") != "/Image")
		{
			return null;
		}
		string filter = mask.GetName("/Filter");
		if (filter != "/FlateDecode" && filter != "/CCITTFaxDecode" && filter != null)
		{
			return null;
		}
		if (!TryGetImageSize(mask, out var width, out var height))
		{
			return null;
		}
		byte[] data = mask.GetStreamBytes();
		if (data == null || data.Length == 0)
		{
			return null;
		}
		Image image = CreateImage(width, height, null);
		if (image == null)
		{
			return null;
		}
		using (MemoryStream stream = new MemoryStream(data))
		{
			if (ImageDataReader.DecodeStream(image, mask, width, height, stream, true, false))
			{
				return image;
			}
			image.Dispose();
			return null;
		}
	}

	/// <summary>
	/// Runs until ReadObject returns null at the end of the stream. Operands left over when no
	/// operator follows them stay on the stack.
	/// </summary>
	private void Interpret()
	{
		PdfDocument document = Page.Document;
		while (true)
		{
			object token = document.ReadObject(contentReader);
			if (token == null)
			{
				break;
			}
			// Only string tokens can match. Resource names passed around here carry a leading
			// slash, such as "/Pattern", and the operator keys have none, so such names are pushed
			// as operands.
			if (token is string key && Operators.TryGetValue(key, out var handler))
			{
				handler(this);
				continue;
			}
			Operands.Push(token);
		}
	}

	/// <summary>
	/// The base class returns null, so LoadImage and LoadSoftMask give null unless a subclass
	/// overrides this. fillColor is set only for stencil masks.
	/// </summary>
	protected virtual Image CreateImage(int width, int height, Color? fillColor)
	{
		return null;
	}

	/// <summary>
	/// Device names map directly. Any other name is looked up in the current /ColorSpace resource,
	/// whose value is either an array whose first element is the family or a plain name. For
	/// example, /CS0 bound to [/ICCBased stream] whose /N is 3 gives Rgb. An ICCBased space with
	/// another /N, or one missing its stream, gives Unknown.
	/// </summary>
	protected ColorSpaceKind ResolveColorSpace(string name)
	{
		Dictionary<string, object> colorSpaces;
		switch (name)
		{
		case "/Pattern":
			return ColorSpaceKind.Pattern;
		case "/DeviceGray":
			return ColorSpaceKind.Gray;
		case "/DeviceRGB":
			return ColorSpaceKind.Rgb;
		case "/DeviceCMYK":
			return ColorSpaceKind.Cmyk;
		default:
			colorSpaces = Page.ObjectDictionary.GetDictionary("/ColorSpace");
			if (colorSpaces == null)
			{
				return ColorSpaceKind.Unknown;
			}
			break;
		}
		if (!colorSpaces.TryGetValue(name, out var value))
		{
			return ColorSpaceKind.Unknown;
		}
		List<object> array = PdfDictionary.Resolve(value) as List<object>;
		string family = null;
		if (array != null)
		{
			family = (string)array[0];
		}
		else if (value is string)
		{
			family = value as string;
		}
		if (family == null)
		{
			return ColorSpaceKind.Unknown;
		}
		switch (family)
		{
		case "/CalGray":
			return ColorSpaceKind.Gray;
		case "/CalRGB":
		case "/DeviceRGB":
		case "/Lab":
			return ColorSpaceKind.Rgb;
		case "/ICCBased":
			if (array != null && array.Count > 1)
			{
				switch (((PdfDictionary)array[1]).GetName("/N"))
				{
				case "1":
					return ColorSpaceKind.Gray;
				case "3":
					return ColorSpaceKind.Rgb;
				case "4":
					return ColorSpaceKind.Cmyk;
				}
			}
			break;
		case "/Pattern":
			return ColorSpaceKind.Pattern;
		case "/Separation":
			// For Separation and DeviceN, currentColorSpace is set as a side effect, from the
			// cache or from a new ColorSpace.Create. SetColorSpace depends on this.
			if (!colorSpaceCache.TryGetValue(name, out currentColorSpace))
			{
				currentColorSpace = ColorSpace.Create(value);
				colorSpaceCache.Add(name, currentColorSpace);
			}
			if (currentColorSpace != null)
			{
				return ColorSpaceKind.Separation;
			}
			return ColorSpaceKind.Invalid;
		case "/DeviceN":
			if (!colorSpaceCache.TryGetValue(name, out currentColorSpace))
			{
				currentColorSpace = ColorSpace.Create(value);
				colorSpaceCache.Add(name, currentColorSpace);
			}
			if (currentColorSpace != null)
			{
				return ColorSpaceKind.DeviceN;
			}
			return ColorSpaceKind.Invalid;
		}
		return ColorSpaceKind.Unknown;
	}

	/// <summary>
	/// Pops the components for the given kind, last first, and keeps the alpha passed in. If any
	/// component is missing, all three channels stay 0, giving black. For example, gray 0.5 gives
	/// (byte)127.5 = 127 in each channel.
	/// </summary>
	protected Color ToColor(byte alpha, ColorSpaceKind kind)
	{
		byte red = 0;
		byte green = 0;
		byte blue = 0;
		switch (kind)
		{
		case ColorSpaceKind.Gray:
		{
			if (TryPopNumber(out var gray))
			{
				byte level = (byte)(gray * 255.0);
				blue = level;
				green = level;
				red = level;
			}
			break;
		}
		case ColorSpaceKind.Rgb:
		{
			// Blue comes off first because it was pushed last.
			if (TryPopNumber(out var blueValue) && TryPopNumber(out var greenValue) && TryPopNumber(out var redValue))
			{
				red = (byte)(redValue * 255.0);
				green = (byte)(greenValue * 255.0);
				blue = (byte)(blueValue * 255.0);
			}
			break;
		}
		case ColorSpaceKind.Cmyk:
		{
			// CMYK is mapped to RGB by a fixed polynomial in c, m, y and k, and each channel is
			// clamped to 0..255 before the byte cast. With c = m = y = k = 0 every term vanishes
			// and each level is 255, so the result is white.
			if (TryPopNumber(out var black) && TryPopNumber(out var yellow) && TryPopNumber(out var magenta) && TryPopNumber(out var cyan))
			{
				double redLevel = cyan * (-4.387332384609988 * cyan + 54.48615194189176 * magenta + 18.82290502165302 * yellow + 212.25662451639585 * black + -285.2331026137004) + magenta * (1.7149763477362134 * magenta - 5.6096736904047315 * yellow + -17.873870861415444 * black - 5.497006427196366) + yellow * (-2.5217340131683033 * yellow - 21.248923337353073 * black + 17.5119270841813) + black * (-21.86122147463605 * black - 189.48180835922747) + 255.0;
				double greenLevel = cyan * (8.841041422036149 * cyan + 60.118027045597366 * magenta + 6.871425592049007 * yellow + 31.159100130055922 * black + -79.2970844816548) + magenta * (-15.310361306967817 * magenta + 17.575251261109482 * yellow + 131.35250912493976 * black - 190.9453302588951) + yellow * (4.444339102852739 * yellow + 9.8632861493405 * black - 24.86741582555878) + black * (-20.737325471181034 * black - 187.80453709719578) + 255.0;
				double blueLevel = cyan * (0.8842522430003296 * cyan + 8.078677503112928 * magenta + 30.89978309703729 * yellow - 0.23883238689178934 * black + -14.183576799673286) + magenta * (10.49593273432072 * magenta + 63.02378494754052 * yellow + 50.606957656360734 * black - 112.23884253719248) + yellow * (0.03296041114873217 * yellow + 115.60384449646641 * black + -193.58209356861505) + black * (-22.33816807309886 * black - 180.12613974708367) + 255.0;
				red = (byte)((redLevel > 255.0) ? 255.0 : ((redLevel < 0.0) ? 0.0 : redLevel));
				green = (byte)((greenLevel > 255.0) ? 255.0 : ((greenLevel < 0.0) ? 0.0 : greenLevel));
				blue = (byte)((blueLevel > 255.0) ? 255.0 : ((blueLevel < 0.0) ? 0.0 : blueLevel));
			}
			break;
		}
		case ColorSpaceKind.Separation:
		case ColorSpaceKind.DeviceN:
		{
			// currentColorSpace is the space last chosen by cs or CS for the colour being set, so
			// this relies on that operator having named this space.
			int count = currentColorSpace.ComponentCount;
			double[] components = new double[count];
			bool complete = true;
			for (int i = 0; i < count; i++)
			{
				if (TryPopNumber(out var component))
				{
					components[count - 1 - i] = component;
					continue;
				}
				complete = false;
				break;
			}
			if (complete)
			{
				return currentColorSpace.GetColor(components);
			}
			break;
		}
		// Pops one operand, the pattern name, and records its text. The color returned is black
		// with the alpha passed in. Any component operands below the name stay on the stack.
		case ColorSpaceKind.Pattern:
			if (Operands.Count > 0)
			{
				patternNames.Push(Operands.Pop().ToString());
			}
			break;
		}
		return C1Colors.FromArgb(alpha, red, green, blue);
	}

	/// <summary>
	/// Returns null when the top is not a byte array. Stack.Pop throws on an empty stack.
	/// </summary>
	protected byte[] PopBytes()
	{
		return Operands.Pop() as byte[];
	}

	/// <summary>
	/// Pops the six numbers f e d c b a. A missing or non-numeric value becomes 0. For example, "1
	/// 0 0 1 50 100 cm" gives a translation of (50, 100).
	/// </summary>
	protected Matrix PopMatrix()
	{
		TryPopNumber(out var offsetY);
		TryPopNumber(out var offsetX);
		TryPopNumber(out var m22);
		TryPopNumber(out var m21);
		TryPopNumber(out var m12);
		TryPopNumber(out var m11);
		return new Matrix(m11, m12, m21, m22, offsetX, offsetY);
	}

	protected string PopString()
	{
		return Operands.Pop().ToString();
	}

	protected int PopInt()
	{
		return ObjectConverter.ToInt(Operands.Pop());
	}

	protected double PopDouble()
	{
		return ObjectConverter.ToDouble(Operands.Pop());
	}

	/// <summary>
	/// Returns false without popping when the stack is empty. A non-numeric token is still popped,
	/// and the method then returns false.
	/// </summary>
	protected bool TryPopNumber(out double v)
	{
		v = 0.0;
		if (Operands.Count <= 0)
		{
			return false;
		}
		return ObjectConverter.TryGetDouble(Operands.Pop(), out v);
	}

	protected double[] PopDoubleArray()
	{
		List<object> list = (List<object>)Operands.Pop();
		double[] array = new double[list.Count];
		for (int i = 0; i < array.Length; i++)
		{
			array[i] = ObjectConverter.ToDouble(list[i]);
		}
		return array;
	}

	protected float[] PopFloatArray()
	{
		List<object> list = (List<object>)Operands.Pop();
		float[] array = new float[list.Count];
		for (int i = 0; i < array.Length; i++)
		{
			array[i] = (float)ObjectConverter.ToDouble(list[i]);
		}
		return array;
	}

	/// <summary>
	/// Virtual so a subclass can see which operator was skipped. The base class drops every pending
	/// operand.
	/// </summary>
	protected virtual void ClearOperands(string operatorName)
	{
		Operands.Clear();
	}

	protected virtual void SetLineWidth(double width)
	{
		GraphicsState.LineWidth = width;
	}

	protected virtual void SetLineCap(int cap)
	{
		GraphicsState.LineCap = (LineCap)cap;
	}

	protected virtual void SetLineJoin(int join)
	{
		GraphicsState.LineJoin = (LineJoin)join;
	}

	protected virtual void SetMiterLimit(double limit)
	{
		GraphicsState.MiterLimit = limit;
	}

	protected virtual void SetDashPattern(double phase, float[] dashArray)
	{
		GraphicsState.DashPhase = phase;
		GraphicsState.DashArray = dashArray;
	}

	/// <summary>
	/// Looks up the named entry under /ExtGState, which may be a plain dictionary or a
	/// PdfDictionary. Only LW, LC, LJ, ML, CA and ca are applied, through the same virtual setters
	/// the operators use. CA 0.5 gives Math.Round(127.5) = 128, because of round-to-even, as the
	/// stroke alpha. Later color setters keep that alpha, since they pass the current A to ToColor.
	/// </summary>
	protected virtual void ApplyExtGState(string name)
	{
		if (Page.ObjectDictionary.GetDictionary("/ExtGState") == null || !Page.ObjectDictionary.GetDictionary("/ExtGState").TryGetValue(name, out var value))
		{
			return;
		}
		Dictionary<string, object> dictionary = value as Dictionary<string, object>;
		if (dictionary == null)
		{
			dictionary = (value as PdfDictionary)?.Entries;
			if (dictionary == null)
			{
				return;
			}
		}
		foreach (KeyValuePair<string, object> item in dictionary)
		{
			switch (item.Key)
			{
			case "/LW":
				SetLineWidth(ObjectConverter.ToDouble(item.Value));
				break;
			case "/LC":
				SetLineCap(ObjectConverter.ToInt(item.Value));
				break;
			case "/LJ":
				SetLineJoin(ObjectConverter.ToInt(item.Value));
				break;
			case "/ML":
				SetMiterLimit(ObjectConverter.ToDouble(item.Value));
				break;
			case "/CA":
			{
				Color strokeColor = GraphicsState.StrokeColor.Color;
				GraphicsState.StrokeColor.Color = C1Colors.FromArgb((byte)Math.Round(ObjectConverter.ToDouble(item.Value) * 255.0), strokeColor.R, strokeColor.G, strokeColor.B);
				break;
			}
			case "/ca":
			{
				Color fillColor = GraphicsState.FillColor.Color;
				GraphicsState.FillColor.Color = C1Colors.FromArgb((byte)Math.Round(ObjectConverter.ToDouble(item.Value) * 255.0), fillColor.R, fillColor.G, fillColor.B);
				break;
			}
			}
		}
	}

	/// <summary>
	/// Pushes a clone, so later changes to the live state do not alter the saved one.
	/// </summary>
	protected virtual void SaveState()
	{
		StateStack.Push(GraphicsState.Clone());
	}

	/// <summary>
	/// Clips added since the matching q are undone by one FinishClipping each. For example,
	/// ClipCount 1 at q and 3 at Q gives two calls. An unbalanced Q makes Pop throw.
	/// </summary>
	protected virtual void RestoreState()
	{
		int clipCount = GraphicsState.ClipCount;
		GraphicsState = StateStack.Pop();
		for (int i = GraphicsState.ClipCount; i < clipCount; i++)
		{
			FinishClipping();
		}
	}

	/// <summary>
	/// The new matrix is combined with the current transform as matrix.Multiply(current), so cm
	/// takes effect in the current user space.
	/// </summary>
	protected virtual void ConcatMatrix(Matrix matrix)
	{
		GraphicsState.Transform = matrix.Multiply(GraphicsState.Transform);
	}

	protected virtual void MoveTo(double x, double y)
	{
		Path.MoveTo(x, y);
	}

	protected virtual void LineTo(double x, double y)
	{
		Path.LineTo(x, y);
	}

	protected virtual void CurveTo(double x1, double y1, double x2, double y2, double x3, double y3)
	{
		Path.CurveTo(x1, y1, x2, y2, x3, y3);
	}

	protected virtual void CurveToStartControl(double x2, double y2, double x3, double y3)
	{
		Path.CurveToShort(x2, y2, x3, y3);
	}

	/// <summary>
	/// The second control point is set equal to the end point.
	/// </summary>
	protected virtual void CurveToEndControl(double x1, double y1, double x3, double y3)
	{
		Path.CurveTo(x1, y1, x3, y3, x3, y3);
	}

	protected virtual void ClosePath()
	{
		Path.Close();
	}

	protected virtual void AddRectangle(double x, double y, double width, double height)
	{
		Path.AddRectangle(x, y, width, height);
	}

	/// <summary>
	/// A null fillRule means stroke only. stroke true together with a rule means fill and stroke in
	/// one call. The base class draws nothing.
	/// </summary>
	protected virtual void PaintPath(PathBuilder path, bool stroke, FillRule? fillRule)
	{
	}

	protected virtual void StrokePath()
	{
		PaintPath(Path, stroke: true, null);
		Path.Reset();
	}

	protected virtual void CloseAndStrokePath()
	{
		ClosePath();
		StrokePath();
		Path.Reset();
	}

	protected virtual void FillPath()
	{
		PaintPath(Path, stroke: false, FillRule.NonZero);
		Path.Reset();
	}

	protected virtual void FillPathEvenOdd()
	{
		PaintPath(Path, stroke: false, FillRule.EvenOdd);
		Path.Reset();
	}

	/// <summary>
	/// One PaintPath call carries both the stroke flag and the fill rule.
	/// </summary>
	protected virtual void FillAndStrokePath()
	{
		PaintPath(Path, stroke: true, FillRule.NonZero);
		Path.Reset();
	}

	protected virtual void FillAndStrokePathEvenOdd()
	{
		PaintPath(Path, stroke: true, FillRule.EvenOdd);
		Path.Reset();
	}

	protected virtual void CloseFillAndStrokePath()
	{
		ClosePath();
		PaintPath(Path, stroke: true, FillRule.NonZero);
		Path.Reset();
	}

	protected virtual void CloseFillAndStrokePathEvenOdd()
	{
		ClosePath();
		PaintPath(Path, stroke: true, FillRule.EvenOdd);
		Path.Reset();
	}

	protected virtual void EndPath()
	{
		Path.Reset();
	}

	/// <summary>
	/// An empty path adds no clip and leaves ClipCount unchanged. The path is not reset here, so
	/// the following n or painting operator still uses it. ClipCount counts the ApplyClip calls
	/// that FinishClipping must later undo.
	/// </summary>
	protected virtual void ClipNonZero()
	{
		if (Path != null && Path.Figures.Count > 0)
		{
			ApplyClip(Path, FillRule.NonZero);
			GraphicsState.ClipCount++;
		}
	}

	protected virtual void ClipEvenOdd()
	{
		if (Path != null && Path.Figures.Count > 0)
		{
			ApplyClip(Path, FillRule.EvenOdd);
			GraphicsState.ClipCount++;
		}
	}

	/// <summary>
	/// Both matrices go back to identity at every BT, so text positions never carry over from one
	/// text object to the next.
	/// </summary>
	protected virtual void BeginText()
	{
		GraphicsState.TextState.TextMatrix = Matrix.Identity;
		GraphicsState.TextState.LineMatrix = Matrix.Identity;
	}

	protected virtual void EndText()
	{
	}

	protected virtual void SetCharSpacing(double spacing)
	{
		GraphicsState.TextState.CharSpacing = spacing;
	}

	protected virtual void SetWordSpacing(double spacing)
	{
		GraphicsState.TextState.WordSpacing = spacing;
	}

	/// <summary>
	/// Tz takes a percentage, so 100 is stored as 1.0.
	/// </summary>
	protected virtual void SetHorizontalScale(double scale)
	{
		GraphicsState.TextState.HorizontalScale = scale / 100.0;
	}

	protected virtual void SetLeading(double leading)
	{
		GraphicsState.TextState.Leading = leading;
	}

	protected virtual void SetFont(PdfFont font, double size)
	{
		GraphicsState.TextState.FontSize = size;
		GraphicsState.TextState.Font = font;
	}

	protected virtual void SetRenderMode(int mode)
	{
		GraphicsState.TextState.RenderMode = (TextRenderMode)mode;
	}

	protected virtual void SetRise(double rise)
	{
		GraphicsState.TextState.Rise = rise;
	}

	/// <summary>
	/// Translates by (tx, ty) from the start of the current line, not from the current text
	/// position, and then sets both matrices to the result. For example, "0 -14 Td" after BT moves
	/// the offset to (0, -14).
	/// </summary>
	protected virtual void MoveTextPosition(double tx, double ty)
	{
		Matrix identity = Matrix.Identity;
		identity.OffsetX = tx;
		identity.OffsetY = ty;
		GraphicsState.TextState.TextMatrix = identity.Multiply(GraphicsState.TextState.LineMatrix);
		GraphicsState.TextState.LineMatrix = GraphicsState.TextState.TextMatrix;
	}

	/// <summary>
	/// TD also sets the leading to -ty, so "0 -12 TD" gives a leading of 12 and then moves down 12.
	/// </summary>
	protected virtual void MoveTextPositionSetLeading(double tx, double ty)
	{
		SetLeading(0.0 - ty);
		MoveTextPosition(tx, ty);
	}

	protected virtual void SetTextMatrix(Matrix matrix)
	{
		GraphicsState.TextState.TextMatrix = matrix;
		GraphicsState.TextState.LineMatrix = matrix;
	}

	/// <summary>
	/// Moves to the start of the next line, at (0, -leading) from the current line start.
	/// </summary>
	protected virtual void NextLine()
	{
		MoveTextPosition(0.0, 0.0 - GraphicsState.TextState.Leading);
	}

	/// <summary>
	/// Hook for drawing a string. Every text operator reaches it, through ShowTextSegment or
	/// ShowTextArray.
	/// </summary>
	protected virtual void ShowText(byte[] text)
	{
	}

	protected virtual void ShowTextSegment(byte[] text)
	{
		ShowText(text);
	}

	protected virtual void NextLineShowText(byte[] text)
	{
		NextLine();
		ShowTextSegment(text);
	}

	protected virtual void SetSpacingShowText(double wordSpacing, double charSpacing, byte[] text)
	{
		SetWordSpacing(wordSpacing);
		SetCharSpacing(charSpacing);
		NextLineShowText(text);
	}

	/// <summary>
	/// Strings are shown in order. Numbers are adjustments in thousandths of a text-space unit.
	/// They are negated and scaled by font size and horizontal scale. For example, -250 at size 12
	/// and scale 1 gives an offset of 3.0, which goes to Advance.
	/// </summary>
	protected virtual void ShowTextArray(List<object> items)
	{
		for (int i = 0; i < items.Count; i++)
		{
			if (items[i] is byte[] text)
			{
				ShowText(text);
			}
			else
			{
				double offset = -ObjectConverter.ToDouble(items[i]) * GraphicsState.TextState.FontSize / 1000.0 * GraphicsState.TextState.HorizontalScale;
				GraphicsState.TextState.Advance(offset);
			}
		}
	}

	/// <summary>
	/// Records the resolved space in the stroke or fill slot and resets the color. Gray, RGB, CMYK,
	/// Separation and DeviceN become black with the alpha kept. Pattern gives transparent black for
	/// stroke and opaque black for fill. Unknown becomes fully transparent. Invalid leaves the
	/// color as it was.
	/// </summary>
	protected virtual void SetColorSpace(string name, bool stroke, ref ColorState colorState)
	{
		colorState.Kind = ResolveColorSpace(name);
		if (stroke)
		{
			strokeColorSpace = currentColorSpace;
		}
		else
		{
			fillColorSpace = currentColorSpace;
		}
		switch (colorState.Kind)
		{
		case ColorSpaceKind.Gray:
		case ColorSpaceKind.Rgb:
		case ColorSpaceKind.Cmyk:
		case ColorSpaceKind.Separation:
		case ColorSpaceKind.DeviceN:
			colorState.Color = C1Colors.FromArgb(colorState.Color.A, 0, 0, 0);
			break;
		case ColorSpaceKind.Pattern:
			colorState.Color = (stroke ? C1Colors.FromArgb(0, 0, 0, 0) : C1Colors.FromArgb(255, 0, 0, 0));
			break;
		case ColorSpaceKind.Unknown:
			colorState.Color = C1Colors.FromArgb(0, 0, 0, 0);
			break;
		}
	}

	/// <summary>
	/// The current alpha is passed through, so an alpha set by ExtGState survives later sc/SC
	/// operators, except for Separation and DeviceN, whose color comes whole from GetColor.
	/// </summary>
	protected virtual void SetColor(ref ColorState state)
	{
		state.Color = ToColor(state.Color.A, state.Kind);
	}

	protected virtual void SetGrayColor(ref ColorState state)
	{
		state.Kind = ColorSpaceKind.Gray;
		state.Color = ToColor(state.Color.A, state.Kind);
	}

	protected virtual void SetRgbColor(ref ColorState state)
	{
		state.Kind = ColorSpaceKind.Rgb;
		state.Color = ToColor(state.Color.A, state.Kind);
	}

	protected virtual void SetCmykColor(ref ColorState state)
	{
		state.Kind = ColorSpaceKind.Cmyk;
		state.Color = ToColor(state.Color.A, state.Kind);
	}

	protected virtual void PaintShading(string name)
	{
	}

	/// <summary>
	/// ReadInlineImage reads the inline dictionary and data from contentReader, so Interpret
	/// carries on after the image.
	/// </summary>
	protected virtual void DrawInlineImage()
	{
		PdfDictionary image = Page.Document.ReadInlineImage(contentReader, Page.ObjectDictionary);
		if (image != null)
		{
			DrawImage(image);
		}
	}

	/// <summary>
	/// Pops the name only after checking that /XObject exists and that an operand is present.
	/// Subtypes other than /Image and /Form are ignored.
	/// </summary>
	protected virtual void PaintXObject()
	{
		if (Page.ObjectDictionary.GetDictionary("/XObject") == null)
		{
			return;
		}
		if (Operands.Count < 1)
		{
			return;
		}
		PdfDictionary xObject = null;
		string key = Operands.Pop() as string;
		if (Page.ObjectDictionary.GetDictionary("/XObject").TryGetValue(key, out var value))
		{
			xObject = value as PdfDictionary;
		}
		if (xObject == null)
		{
			return;
		}
		if (Equals(xObject.GetValue("/Subtype"), "/Image"))
		{
			DrawImage(xObject);
		}
		else if (Equals(xObject.GetValue("/Subtype"), "/Form"))
		{
			DrawForm(xObject);
		}
	}

	protected virtual void DrawImage(PdfDictionary image)
	{
	}

	/// <summary>
	/// The steps run in this order: guard against re-entry, save the state, apply the form matrix,
	/// point Page at the form's resources with the previous resources as its Parent, interpret the
	/// form stream, and then undo each step in reverse. For example, /Matrix [1 0 0 1 10 20] shifts
	/// the form's content by (10, 20) in the caller's space.
	/// </summary>
	protected virtual void DrawForm(PdfDictionary form)
	{
		if (!activeForms.Add(form))
		{
			return;
		}
		StateStack.Push(GraphicsState.Clone());
		// With TilingType 3 the transform first goes back to the page matrix, dropping the
		// caller's cm changes.
		if (form.TryGetInt("/TilingType", out var tilingType) && tilingType == 3)
		{
			GraphicsState.Transform = InitialMatrix;
		}
		List<object> list = form.GetArray("/Matrix");
		if (list != null)
		{
			GraphicsState.Transform = new Matrix(ObjectConverter.ToDouble(list[0]), ObjectConverter.ToDouble(list[1]), ObjectConverter.ToDouble(list[2]), ObjectConverter.ToDouble(list[3]), ObjectConverter.ToDouble(list[4]), ObjectConverter.ToDouble(list[5])).Multiply(GraphicsState.Transform);
		}
		PdfDictionary resources = Page.ObjectDictionary;
		PdfDictionary parent = form.Parent;
		BinaryReader reader = contentReader;
		Page.ObjectDictionary = form;
		form.Parent = resources;
		// Taken after the push, so only clips added inside the form are finished below.
		int clipCount = GraphicsState.ClipCount;
		using (MemoryStream input = new MemoryStream(PdfDocument.GetStreamData(form)))
		{
			using BinaryReader binaryReader = new BinaryReader(input, Encoding.Default);
			contentReader = binaryReader;
			Interpret();
		}
		contentReader = reader;
		form.Parent = parent;
		Page.ObjectDictionary = resources;
		// Each clip the form added is undone here, before the saved state is popped back.
		while (GraphicsState.ClipCount > clipCount)
		{
			FinishClipping();
			GraphicsState.ClipCount--;
		}
		GraphicsState = StateStack.Pop();
		activeForms.Remove(form);
	}

	/// <summary>
	/// Stencil masks (/ImageMask or /IM true) are created with the current fill color. Other images
	/// are inverted when /Decode is [1 0]. A soft mask (/SMask) and then a /Mask dictionary are
	/// applied when present. Returns null on a missing size, a null from CreateImage or a failed
	/// decode. The caller owns the returned image.
	/// </summary>
	protected Image LoadImage(PdfDictionary image)
	{
		if (!TryGetImageSize(image, out var width, out var height))
		{
			return null;
		}
		Color? maskColor = null;
		// The boolean is compared as the token text "true".
		if (Equals(image.GetValue("/ImageMask") ?? image.GetValue("/IM"), "true"))
		{
			maskColor = GraphicsState.FillColor.Color;
		}
		Image result = CreateImage(width, height, maskColor);
		if (result == null)
		{
			return null;
		}
		if (!ImageDataReader.Decode(result, Page.ObjectDictionary.GetDictionary("/ColorSpace"), image))
		{
			result.Dispose();
			return null;
		}
		if (!maskColor.HasValue)
		{
			if (image.GetValue("/Decode") is List<object> { Count: 2 } decode && ObjectConverter.ToInt(decode[0]) == 1 && ObjectConverter.ToInt(decode[1]) == 0)
			{
				result.Invert();
			}
		}
		PdfDictionary softMaskDictionary = image.GetPdfDictionary("/SMask");
		if (softMaskDictionary != null)
		{
			Image softMask = LoadSoftMask(softMaskDictionary);
			if (softMask != null)
			{
				result.ApplyMask(softMask);
				softMask.Dispose();
			}
		}
		PdfDictionary maskDictionary = image.GetPdfDictionary("/Mask");
		if (maskDictionary != null && TryGetImageSize(maskDictionary, out width, out height))
		{
			Image mask = CreateImage(width, height, null);
			if (mask != null)
			{
				using (mask)
				{
					if (ImageDataReader.Decode(mask, Page.ObjectDictionary.GetDictionary("/ColorSpace"), maskDictionary))
					{
						result.ApplyMask(mask);
					}
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Each counted ApplyClip is matched by one FinishClipping, called from Q, at the end of a form
	/// or at the end of Run.
	/// </summary>
	protected virtual void ApplyClip(PathBuilder path, FillRule fillRule)
	{
	}

	protected virtual void FinishClipping()
	{
	}

	/// <summary>
	/// Builds the text rendering matrix. Font size is scaled horizontally by Tz and rise is the
	/// vertical offset, then the text matrix and the current transform are applied. For example,
	/// size 12, scale 0.5 and rise 2 give [6 0 0 12 0 2] before the multiplications.
	/// </summary>
	public Matrix GetTextMatrix()
	{
		Matrix identity = Matrix.Identity;
		identity.M11 = GraphicsState.TextState.FontSize * GraphicsState.TextState.HorizontalScale;
		identity.M22 = GraphicsState.TextState.FontSize;
		identity.OffsetY = GraphicsState.TextState.Rise;
		identity = identity.Multiply(GraphicsState.TextState.TextMatrix);
		return identity.Multiply(GraphicsState.Transform);
	}

	/// <summary>
	/// The font width is in thousandths of a unit, and char and word spacing are added per counted
	/// character and space. For example, width 5000 with 4 chars, 1 space, Tc 0.5 and Tw 2 gives 5
	/// + 2 + 2 = 9. The result is not scaled by font size.
	/// </summary>
	public double MeasureTextWidth(byte[] text)
	{
		PdfFont font = GraphicsState.TextState.Font;
		if (font == null)
		{
			PdfDocument.ReportError("Font is not specified.");
		}
		font.Measure(text, out var width, out var charCount, out var spaceCount);
		return width / 1000.0 + (double)charCount * GraphicsState.TextState.CharSpacing + (double)spaceCount * GraphicsState.TextState.WordSpacing;
	}

	/// <summary>
	/// Must run before any member that reads GraphicsState. The finally block finishes any clips
	/// still open, clears activeForms and disposes the reader, even when an operator throws.
	/// </summary>
	public void Run()
	{
		InitialMatrix = CreatePageMatrix(Page, ResolutionX, ResolutionY);
		GraphicsState = new GraphicsState();
		GraphicsState.Transform = InitialMatrix;
		try
		{
			contentReader = Page.Document.OpenContentReader(Page.ObjectDictionary);
			Interpret();
		}
		finally
		{
			for (int i = 0; i < GraphicsState.ClipCount; i++)
			{
				FinishClipping();
			}
			activeForms.Clear();
			contentReader?.Dispose();
		}
	}

	/// <summary>
	/// Returns null when /Annots is missing or empty. Entries that are not dictionaries, or that
	/// Annotation.Create rejects, are skipped, so the list can come back empty.
	/// </summary>
	public AnnotationList GetAnnotations()
	{
		if (Page.ObjectDictionary.GetArray("/Annots") is List<object> { Count: >0 } list)
		{
			AnnotationList annotations = new AnnotationList();
			foreach (object item in list)
			{
				if (item is PdfDictionary dictionary && Annotation.Create(dictionary) is Annotation annotation)
				{
					annotations.Add(annotation);
				}
			}
			return annotations;
		}
		return null;
	}

	/// <summary>
	/// Scale is dpi / 72, so 144 dpi gives 2. Rotation is normalised to 0..359, so -90 becomes 270.
	/// Only exact 90, 180 and 270 get rotated matrices. Any other value flips y so the origin is
	/// top-left. For example, a 792-unit-high page at 72 dpi maps y = 0 to 792 and y = 792 to 0.
	/// </summary>
	public static Matrix CreatePageMatrix(PdfPage page, double resolutionX, double resolutionY)
	{
		Rect bounds = page.Bounds;
		double scaleX = resolutionX / 72.0;
		double scaleY = resolutionY / 72.0;
		int rotation = (int)page.Rotation % 360;
		if (rotation < 0)
		{
			rotation += 360;
		}
		switch (rotation)
		{
		case 90:
			return new Matrix(0.0, scaleX, scaleY, 0.0, 0.0, 0.0);
		case 180:
			return new Matrix(0.0 - scaleX, 0.0, 0.0, scaleY, bounds.Width * scaleX, 0.0);
		case 270:
			return new Matrix(0.0, 0.0 - scaleX, 0.0 - scaleY, 0.0, bounds.Width * scaleX, bounds.Height * scaleY);
		default:
			return new Matrix(scaleX, 0.0, 0.0, 0.0 - scaleY, 0.0, bounds.Height * scaleY);
		}
	}
}
