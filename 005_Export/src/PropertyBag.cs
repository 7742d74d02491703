/// <summary>
/// Stores named values in insertion order. values holds them, indices maps each name to its slot,
/// and Remove shifts the later slots down to keep the two in step. ReadRtf fills the bag from sp
/// groups holding an sn name and an sv value, turning each value's text into a typed object through
/// ParseValue. WriteRtf writes each entry back in slot order in the same group shape, formatting
/// plain values with ValueToString. The two converters mirror each other for colours and for both
/// array forms.
/// </summary>
class PropertyBag: RtfNode, System.Collections.IEnumerable
{
    System.Collections.Generic.List<object> values;
    System.Collections.Generic.Dictionary<string, int> indices;
    internal PropertyBag(RtfNode parent) :
        base(parent)
    {
        this.indices = new System.Collections.Generic.Dictionary<string, int>();
        this.values = new System.Collections.Generic.List<object>();
    }
    /// <summary>
    /// Enumerates the values only, not the names.
    /// </summary>
    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return (System.Collections.IEnumerator)this.values.GetEnumerator();
    }
    public int Count
    {
        get
        {
            return this.values.Count;
        }
    }
    /// <summary>
    /// Finds the name whose slot equals index by scanning every name; an unused index gives an
    /// empty string.
    /// </summary>
    public virtual string this[int index]
    {
        get
        {
            foreach (string key in this.indices.Keys)
            {
                if (this.indices[key] == index)
                {
                    return key;
                }
            }
            return string.Empty;
        }
    }
    public virtual object this[string name]
    {
        get
        {
            if (this.indices.ContainsKey(name))
            {
                int index = this.indices[name];
                if (index >= 0 && index < this.values.Count)
                {
                    return this.values[index];
                }
            }
            return null;
        }
        set
        {
            // An existing name keeps its slot and only its value changes; a new name is appended
            // at the end.
            if (this.indices.ContainsKey(name))
            {
                int index = this.indices[name];
                if (index >= 0 && index < this.values.Count)
                {
                    this.values[index] = value;
                }
            }
            else
            {
                int newIndex = this.values.Count;
                this.values.Add(value);
                this.indices.Add(name, newIndex);
            }
        }
    }
    public virtual void Clear()
    {
        this.values.Clear();
        this.indices.Clear();
    }
    public bool Contains2(string name)
    {
        return this.indices.ContainsKey(name);
    }
    public int IndexOf(string name)
    {
        if (this.indices.ContainsKey(name))
        {
            return this.indices[name];
        }
        return -1;
    }
    public void Remove(string name)
    {
        // After the value is removed, every slot above it moves down by one, so each name still
        // points at its own value. Removing b from a=0, b=1, c=2 leaves a=0, c=1.
        if (this.indices.ContainsKey(name))
        {
            int index = this.indices[name];
            if (index >= 0 && index < this.values.Count)
            {
                this.values.RemoveAt(index);
                // The keys are copied first because the dictionary's entries are changed inside
                // the loop.
                foreach (string key in new System.Collections.Generic.List<string>(this.indices.Keys))
                {
                    if (this.indices[key] > index)
                    {
                        this.indices[key]--;
                    }
                }
            }
            this.indices.Remove(name);
        }
    }
    internal override void ReadRtf(RtfReader reader)
    {
        string name = null;
        int depth = reader.Depth;
        // These flags record whether the next text is a name (after sn) or a value (after sv);
        // text arriving with neither flag set is skipped.
        bool readingName = false;
        bool readingValue = false;
        while (reader.Read(false, false))
        {
            switch (reader.CurrentKind)
            {
                case TokenKind.Text:
                    if (reader.CurrentValue != string.Empty)
                    {
                        if (readingName)
                        {
                            name = reader.CurrentValue;
                        }
                        else if (readingValue)
                        {
                            // A value needs a name read before it, and this check goes to
                            // ThrowIfNotRtf. name is not cleared after use, so a value without a
                            // new sn is stored under the previous name.
                            DocumentContext.ThrowIfNotRtf(name != null && name.Length > 0);
                            this[name] = PropertyBag.ParseValue(name, reader.CurrentValue);
                            readingValue = false;
                        }
                        else
                        {
                            WordDocument.SkipUnknown(reader);
                        }
                    }
                    // Any text token clears readingName, even empty text, so the name must be the
                    // first non-empty text after sn.
                    readingName = false;
                    continue;
                case TokenKind.ControlWord:
                    switch (reader.CurrentText)
                    {
                        case "sp":
                            continue;
                        case "sn":
                            readingName = true;
                            continue;
                        case "sv":
                            readingValue = true;
                            // For the name pib, the value is read as a Picture2 straight from the
                            // reader and stored under that name.
                            if (string.IsNullOrEmpty(name) == false && name == "pib")
                            {
                                Picture2 picture = new Picture2(this.Parent);
                                picture.ReadRtf(reader);
                                this[name] = picture;
                            }
                            continue;
                    }
                    WordDocument.SkipUnknown(reader);
                    continue;
                case TokenKind.Integer:
                    WordDocument.SkipUnknown(reader);
                    continue;
                case TokenKind.Group:
                    RtfGroup group = (RtfGroup)reader.Current;
                    // Only a closing group below the starting depth ends the bag; deeper groups
                    // are passed over.
                    if (depth > reader.Depth && group.IsClosing)
                    {
                        return;
                    }
                    else
                    {
                        continue;
                    }
                case TokenKind.LineBreak:
                    continue;
            }
            WordDocument.SkipUnknown(reader);
        }
    }
    internal override void WriteRtf(RtfWriter writer)
    {
        // Entries are written in slot order, and an entry with an empty name or a null value is
        // skipped. Each entry becomes an outer group holding sp, an sn group with the name, and an
        // sv group with the value.
        for (int index = 0; index < this.Count; index++)
        {
            string name = this[index];
            object value = this[name];
            if (!string.IsNullOrEmpty(name) && value != null)
            {
                writer.WriteGroupStart();
                writer.WriteControlWord("sp");
                writer.WriteGroupStart();
                writer.WriteControlWord("sn");
                writer.WriteText(name, true, false);
                writer.WriteGroupEnd();
                writer.WriteGroupStart();
                writer.WriteControlWord("sv");
                // RtfNode values write themselves, byte arrays go out as hex, and anything else is
                // written as text from ValueToString.
                if (value is RtfNode)
                {
                    ((RtfNode)value).WriteRtf(writer);
                }
                else if (value is byte[])
                {
                    writer.WriteHex((byte[])value);
                }
                else
                {
                    writer.WriteText(PropertyBag.ValueToString(value), true, false);
                }
                writer.WriteGroupEnd();
                writer.WriteGroupEnd();
            }
        }
    }
    internal override void ReadXml(System.Xml.XmlReader reader)
    {
    }
    internal override void WriteXml(System.Xml.XmlWriter writer)
    {
    }
    internal override void ReadText(System.IO.TextReader reader)
    {
    }
    internal override void WriteText(System.IO.TextWriter writer)
    {
    }
    internal override void Reset()
    {
        base.Reset();
        this.Clear();
    }
    internal static string ValueToString(object value)
    {
        if (value == null)
        {
            return string.Empty;
        }
        if (value is bool)
        {
            bool flag = (bool)value;
            if (!flag)
            {
                return "0";
            }
            return "1";
        }
        if (value is ShapeKind)
        {
            // These enum values are written as their integer value.
            return ((int)value).ToString();
        }
        if (value is WrapType)
        {
            return ((int)value).ToString();
        }
        if (value is RelativePosition)
        {
            return ((int)value).ToString();
        }
        if (value is System.Drawing.Color)
        {
            System.Drawing.Color color = (System.Drawing.Color)value;
            // Colours are packed with red in the low byte and blue in the high byte. Red 255,
            // green 128, blue 0 gives 33023, and alpha is dropped.
            return (color.B << 16 | color.G << 8 | color.R).ToString();
        }
        if (value is float)
        {
            float single = (float)value;
            // Floats and doubles are scaled by 20 and rounded to an integer, so 1.5 becomes 30.
            // ParseValue reads the result back as an int, not as a float.
            return ((int)System.Math.Round(20F * single)).ToString();
        }
        if (value is double)
        {
            double number = (double)value;
            return ((int)System.Math.Round(20D * number)).ToString();
        }
        int[] array = value as int[];
        if (array != null)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            int length = array.Length;
            // Integer arrays use 2;count;values, so {4, 7} becomes 2;2;4;7.
            text.Append("2;").Append(length);
            for (int index = 0; index < length; index++)
            {
                text.Append(';').Append(array[index].ToString());
            }
            return text.ToString();
        }
        int[,] pairs = value as int[,];
        if (pairs != null)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            int length = pairs.GetLength(0);
            // Pair arrays use 8;count;(a,b) entries, so {{1,2},{3,4}} becomes 8;2;(1,2);(3,4).
            text.Append("8;").Append(length);
            for (int index = 0; index < length; index++)
            {
                text.Append(';').Append('(');
                text.Append(pairs[index, 0].ToString());
                text.Append(',');
                text.Append(pairs[index, 1].ToString());
                text.Append(')');
            }
            return text.ToString();
        }
        return value.ToString();
    }
    /// <summary>
    /// Picks the type from the text and the name: text that is all digits is a number, text
    /// starting with 2; or 8; is an array, and digits under a name ending in Color become a colour.
    /// A negative number such as -5 contains a non-digit and comes back as a string. Empty text
    /// counts as all digits and reaches Convert.ToInt32, which throws a FormatException.
    /// </summary>
    internal static object ParseValue(string name, string text)
    {
        bool isNumber = true;
        for (int index = 0; index < text.Length; index++)
        {
            if (!char.IsDigit(text, index))
            {
                isNumber = false;
                break;
            }
        }
        if (!isNumber && text.StartsWith("2;"))
        {
            int offset = 1;
            string[] parts = text.Split(';');
            int count = parts.Length - 1;
            // When the second part has no comma, it is the count and the values start after it.
            // Otherwise the count is every part after the prefix. The count is then clamped to the
            // parts present, so 2;5;1;2 reads only two values.
            if (!parts[1].Contains(","))
            {
                count = System.Convert.ToInt32(parts[1]);
                ++offset;
            }
            count = System.Math.Max(0, System.Math.Min(count, parts.Length - offset));
            int[] array = new int[count];
            for (int index = 0; index < count; index++)
            {
                array[index] = System.Convert.ToInt32(parts[index + offset], 10);
            }
            return array;
        }
        if (!isNumber && text.StartsWith("8;"))
        {
            int offset = 1;
            string[] parts = text.Split(';');
            int count = parts.Length - 1;
            if (!parts[1].Contains(","))
            {
                count = System.Convert.ToInt32(parts[1]);
                ++offset;
            }
            count = System.Math.Max(0, System.Math.Min(count, parts.Length - offset));
            int[,] pairs = new int[count, 2];
            for (int index = 0; index < count; index++)
            {
                string[] pair = parts[index + offset].Split(',');
                // Each pair part is split on its comma with the brackets trimmed, so (3,4) gives 3
                // and 4.
                pairs[index, 0] = System.Convert.ToInt32(pair[0].TrimStart('('));
                pairs[index, 1] = System.Convert.ToInt32(pair[1].TrimEnd(')'));
            }
            return pairs;
        }
        // For a name such as fA, meaning f followed by a non-lowercase character, the text 0 or 1
        // becomes a bool. Any other text under such a name falls through to the checks below.
        if (name.Length > 1 && name.StartsWith("f") && !char.IsLower(name, 1))
        {
            if (text == "0" || text == "1")
            {
                return text == "1";
            }
        }
        if (isNumber && name.EndsWith("Color"))
        {
            // Unpacks in the reverse of ValueToString: 33023 gives red 255, green 128 and blue 0,
            // fully opaque.
            int rgb = System.Convert.ToInt32(text, 10);
            byte red = (byte)(rgb & 255);
            byte green = (byte)((rgb >> 8) & 255);
            byte blue = (byte)((rgb >> 16) & 255);
            return System.Drawing.Color.FromArgb(255, red, green, blue);
        }
        if (isNumber)
        {
            // A digit string too large for Int32 makes Convert.ToInt32 throw an OverflowException.
            return System.Convert.ToInt32(text, 10);
        }
        return text;
    }
}
