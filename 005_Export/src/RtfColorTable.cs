/*
 * Holds the document's RTF color table as ThemeColor entries. ReadRtf parses the colortbl group,
 * WriteRtf writes it, and Clone copies the entries into the target document's own Colors.
 */
using System.Xml;
using System.IO;

internal class RtfColorTable : RtfObjectCollection
{
	internal RtfColorTable(WordDocument tb)
		: base(tb)
	{
	}

	internal override void ReadRtf(RtfReader r)
	{
		// The first color entry is dropped unless a separator came before it; after either of
		// these, every entry is added.
		bool bFirst = true;
		while (r.ReadRtfToken(true, false))
		{
			switch (r.CurrentKind)
			{
				case TokenKind.ControlWord:
				case TokenKind.Integer:
					r.ReadToken();
					ThemeColor clr = new ThemeColor();
					clr.ReadRtf(r);
					if (!bFirst) this.Add(clr);
					bFirst = false;
					break;

				case TokenKind.Group:
					// A closing brace ends the table.
					if (((RtfGroup)r.Current).IsClosing)
						return;
					DocumentContext.ThrowIfNotRtf(false);
					break;

				case TokenKind.Separator:
					bFirst = false;
					break;

				case TokenKind.LineBreak:
				case TokenKind.Text:
					break;

				default:
					DocumentContext.ThrowIfNotRtf(false);
					break;
			}
		}
	}

	internal override void WriteRtf(RtfWriter w)
	{
		w.WriteStartF();
		w.WriteKeyword("colortbl");
		w.WriteEnd();
		w.WriteLine();

		foreach (ThemeColor c in this)
		{
			c.WriteRtf(w);
			w.WriteLine();
		}
		w.WriteEndF();
	}

	internal override void ReadXml(XmlReader r)
	{
	}

	internal override void WriteXml(XmlWriter w)
	{
	}

	internal override void ReadText(TextReader r)
	{
	}

	internal override void WriteText(TextWriter w)
	{
	}

	/// <summary>
	/// Gets or sets a color.
	/// </summary>
	/// <param name="index">An index of the color to get or set.</param>
	public new ThemeColor this[int index]
	{
		get
		{
			return (ThemeColor)base[index];
		}
		set
		{
			base[index] = value;
		}
	}

	public override RtfObjectCollection Clone(RtfNode owner)
	{
		WordDocument c = owner as WordDocument;
		if (c == null)
			throw new System.FormatException("The owner is RTF document main section only.");

		RtfColorTable colors = c.Colors;
		// The target's own table is emptied before copying, so the returned collection is the
		// owner's and holds clones of this table's colors only.
		colors.Clear();
		for (int nC = 0; nC < this.Count; ++nC)
		{
			ThemeColor clr = (ThemeColor)this[nC].Clone();
			colors.Add(clr);
		}

		return colors;
	}

	internal override bool ValidateItem(RtfNode a)
	{
		// Only ThemeColor items are accepted; anything else throws ArgumentException before the
		// base check.
		if(!(a is ThemeColor))
			throw new System.ArgumentException("Collection for only RtfColor objects.");

		return base.ValidateItem(a);
	}
}
