/*
 * Node types for a parsed RTF token stream. Each node reports a TokenKind and prints itself back
 * as RTF text through ToString. Value nodes carry text or a control word, and
 * RtfNumberedControlWord adds an integer parameter.
 */
using System;

internal abstract class RtfNode2
{
	private int _index;

	public abstract TokenKind Kind { get; }

	/// <summary>
	/// Index starts at -1, which RtfReaderBase.Depth treats as unassigned.
	/// </summary>
	public RtfNode2()
	{
		_index = -1;
	}

	internal int Index
	{
		get { return _index; }
		set { _index = value; }
	}
}

internal class RtfLineBreak : RtfNode2
{
	public RtfLineBreak()
	{
	}

	public override TokenKind Kind
	{
		get { return TokenKind.LineBreak; }
	}

	public override string ToString()
	{
		return Environment.NewLine;
	}
}

internal class RtfSeparator : RtfNode2
{
	public RtfSeparator()
	{
	}

	public override TokenKind Kind
	{
		get { return TokenKind.Separator; }
	}

	public override string ToString()
	{
		return ";";
	}
}

internal class RtfGroup : RtfNode2
{
	private long _pos;
	private bool _closed;

	/// <summary>
	/// The text position doubles as GroupId, and IsClosing switches ToString between the opening
	/// and the closing brace.
	/// </summary>
	public RtfGroup(long textPos)
	{
		_pos = textPos;
		_closed = false;
	}

	internal long GroupId
	{
		get { return _pos; }
	}

	internal bool IsClosing
	{
		get { return _closed; }
		set { _closed = value; }
	}

	public override TokenKind Kind
	{
		get { return TokenKind.Group; }
	}
	
	public override string ToString()
	{
		if (!_closed)
			return "{";
		else
			return "}";
	}
}

internal class RtfIgnorableGroup : RtfGroup
{
	public RtfIgnorableGroup(long textPos) :
		base(textPos)
	{
	}

	public override TokenKind Kind
	{
		get { return TokenKind.IgnorableGroup; }
	}

	/// <summary>
	/// An ignorable group opens with the {\*\ marker and closes like an ordinary group.
	/// </summary>
	public override string ToString()
	{
		if (!IsClosing)
			return @"{\*\";
		else
			return "}";
	}
}

internal abstract class RtfValueNode : RtfNode2
{
	public RtfValueNode()
	{
	}

	/// <summary>
	/// Each subclass hides Value with new, so the result depends on the static type. Read through
	/// RtfValueNode, a numbered word gives its boxed int, a text node its string, and a plain
	/// control word null.
	/// </summary>
	public object Value
	{
		get
		{
			RtfNumberedControlWord nodeParam = this as RtfNumberedControlWord;
			if (nodeParam != null)
				return nodeParam.Value;

			RtfTextNode nodeText = this as RtfTextNode;
			if (nodeText != null)
				return nodeText.Value;

			return null;
		}
	}
}

internal class RtfTextNode : RtfValueNode
{
	private string _text;

	public RtfTextNode(string text)
	{
		_text = text;
	}

	public new string Value
	{
		get { return _text; }
	}

	public override TokenKind Kind
	{
		get { return TokenKind.Text; }
	}

	public override string ToString()
	{
		return _text;
	}
}

internal class RtfControlWord : RtfValueNode
{
	private string _controlWord;

	public RtfControlWord(string controlWord)
	{
		_controlWord = controlWord;
	}

	public new string Value
	{
		get { return _controlWord; }
	}

	public override TokenKind Kind
	{
		get { return TokenKind.ControlWord; }
	}

	public override string ToString()
	{
		return _controlWord;
	}
}

internal class RtfNumberedControlWord : RtfControlWord
{
	private int _param;

	public RtfNumberedControlWord(string controlWord, int param) :
		base(controlWord)
	{
		_param = param;
	}

	public new int Value
	{
		get { return _param; }
	}

	public override TokenKind Kind
	{
		get { return TokenKind.Integer; }
	}

	/// <summary>
	/// Name and parameter are joined with no delimiter, so fs with 24 prints fs24.
	/// </summary>
	public override string ToString()
	{
		string str = base.Value.ToString() + _param.ToString();
		return str;
	}
}
