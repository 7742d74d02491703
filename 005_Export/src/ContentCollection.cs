/// <summary>
/// Holds a paragraph's inline content, and differs from its base mainly in how items come in and go
/// out. ReadText fills text runs from the reader and adds a run only once it holds text.
/// ValidateItem flattens a nested Paragraph2 into its parts. WriteRtf writes the non-empty nodes
/// while thinning out consecutive empty text runs. TotalTextLength sums only the text-run lengths.
/// </summary>
class ContentCollection: ParagraphCollection
{
    internal ContentCollection(RtfNode parent):
            base(parent)
    {
    }
    /// <summary>
    /// Only TextRun nodes add to the total; every other node counts as zero.
    /// </summary>
    internal int TotalTextLength
    {
        get
        {
            int length = 0;
            for (int index = 0; index < base.Count; ++index)
            {
                RtfNode node = this[index];
                if (node is TextRun)
                {
                    length += (((TextRun)node).Text).Length;
                }
            }
            return length;
        }
    }
    internal TextRun ReadText(RtfReader reader, TextRun run = null)
    {
        int depth = reader.Depth;
        // A new run takes the reader's culture at the current depth and its current font; a run
        // passed in keeps what it has.
        if (run == null)
        {
            run = new TextRun(this);
            run.Culture = reader.CultureAt(depth);
            run.Font = reader.Font;
        }
        run.ReadRtf(reader);
        // A run with text is added and null is returned, so the next call starts a fresh run. An
        // empty run is handed back instead, so the caller can pass it in again rather than
        // creating a new one.
        if ((run.Text).Length > 0)
        {
            this.Add(run);
            return null;
        }
        return run;
    }
    internal override void WriteRtf(RtfWriter writer)
    {
        bool lastHadText = true;
        for (int index = 0; index < base.Count; ++index)
        {
            RtfNode node = this[index];
            if (!node.IsEmpty)
            {
                TextRun run = node as TextRun;
                if (run != null)
                {
                    // An empty run directly after another empty run is skipped, and the flag is
                    // reset. Of three empty runs in a row, the first and third are written.
                    if (!lastHadText && (run.Text).Length == 0)
                    {
                        lastHadText = true;
                        continue;
                    }
                    lastHadText = (run.Text).Length > 0;
                }
                node.WriteRtf(writer);
            }
        }
    }
    internal override bool ValidateItem(RtfNode item)
    {
        // ListItem is tested first, so a ListItem that is also a Paragraph2 is not flattened.
        if (item is ListItem)
        {
            return base.ValidateItem(item);
        }
        else if (item is Paragraph2)
        {
            // The nested paragraph's contents are added one by one to this collection, and false
            // is returned instead of deferring to the base check.
            foreach (RtfNode node in ((Paragraph2)item).Contents)
            {
                this.Add(node);
            }
            return false;
        }
        else if (item is ILayoutable || item is DrawingNode)
        {
            return base.ValidateItem(item);
        }
        else
        {
            // Any other node type is rejected with an exception.
            throw new System.ArgumentException("Collection for only IParagraphContent objects.");
        }
    }
}
