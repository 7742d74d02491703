/*
 * Base for RTF readers: it holds stacks of fonts, colours and parsed nodes plus the shared
 * DocumentContext. The Current properties read the node on top of the node stack. GetEncoding
 * derives a text encoding from a character set, taken from the group level or, when that is zero,
 * from the current font.
 */
using System;
using System.Collections.Generic;

using System.Drawing;
using System.Text;

internal abstract class RtfReaderBase : IDisposable
{
	protected Stack<Font> fontStack;
	protected Stack<Color> colorStack;
	protected Stack<RtfNode2> stateStack;

	protected DocumentContext context;
	protected int groupLevel;

	public abstract void Dispose();

	public RtfReaderBase(DocumentContext context)
	{
		this.context = context;

		stateStack = new Stack<RtfNode2>();
		colorStack = new Stack<Color>();
		fontStack = new Stack<Font>();
	}

	/// <summary>
	/// Negative group levels read back as 0, while the stored value stays as it was set.
	/// </summary>
	public int Level
	{
		get
		{ 
			if (groupLevel <= 0)
				return 0;
			return groupLevel;
		}
		set
		{
			groupLevel = value;
		}
	}

	#region internal implementation
	/// <summary>
	/// Uses the current node's Index once it has been assigned, otherwise the node stack's size.
	/// </summary>
	public int Depth
	{
		get
		{
			if (Current != null && Current.Index != -1)
				return Current.Index;

			return stateStack.Count;
		}
	}

	public RtfNode2 Current
	{
		get
		{
			if (stateStack.Count <= 0)
				return null;

			return stateStack.Peek();
		}
	}

	public TokenKind CurrentKind
	{
		get
		{
			if (Current != null)
				return Current.Kind;
			return TokenKind.None;
		}
	}

	/// <summary>
	/// Numbered control words are RtfControlWords too, so this returns their name without the
	/// parameter.
	/// </summary>
	public string CurrentText
	{
		get
		{
			RtfControlWord nodeControl = Current as RtfControlWord;
			if (nodeControl == null)
				return string.Empty;

			return nodeControl.Value;
		}
	}

	/// <summary>
	/// Text nodes yield their text and numbered control words their parameter as decimal text. A
	/// plain control word or an empty stack gives an empty string.
	/// </summary>
	public string CurrentValue
	{
		get
		{
			RtfValueNode nodeKeyword = Current as RtfValueNode;
			if (nodeKeyword == null)
				return string.Empty;

			RtfTextNode nodeText = nodeKeyword as RtfTextNode;
			if (nodeText != null)
				return nodeText.Value;

			RtfNumberedControlWord nodeParam = nodeKeyword as RtfNumberedControlWord;
			if (nodeParam != null)
				return nodeParam.Value.ToString();

			return "";
		}
	}

	public DocumentContext Context
	{
		get
		{
			return context;
		}
	}

	public bool IsSkipped(int c)
	{
		return false;
	}

	/// <summary>
	/// A non-zero Level is used directly as the character set. At zero, an RtfReader first pushes
	/// its Font into the context and resets its properties, so this call changes state before the
	/// font's GdiCharSet is read.
	/// </summary>
	public int GetGdiCharSet()
	{
		int fontId = Level;
		
		if (fontId == 0)
		{
			Font mfont = context.CurrentFontValue;

			RtfReader tree = this as RtfReader;
			if (tree != null)
			{
				mfont = tree.Font;
				context.SetFont(mfont, false);
				tree.ResetProperties();
			}

			fontId = mfont.GdiCharSet;
		}

		return fontId;
	}
	
	// General Text:
	public Encoding GetEncoding()
	{
		return GetEncodingForCharSet(GetGdiCharSet(), context.Culture);
	}

	public Encoding GetEncodingFor(int codePage)
	{
		return GetEncodingForCharSet(codePage, context.Culture);
	}

	/// <summary>
	/// Only the five listed character sets give UTF-16; every other value, 0 included, gives UTF-8.
	/// </summary>
	public static Encoding GetEncodingForCharSet(int codePage, System.Globalization.CultureInfo defaultCulture)
	{
		switch (codePage)
		{
			default:
				return Encoding.GetEncoding("utf-8");

			case 128: // FontCharSet.SHIFTJIS
			case 129: // FontCharSet.HANGEUL 
			case 130: // FontCharSet.JOHAB
			case 134: // FontCharSet.GB2312
			case 136: // FontCharSet.CHINESEBIG5
				return Encoding.GetEncoding("utf-16");
		}
	}
	#endregion
}
