/*
 * Writes the WordprocessingML styles part through an XmlWriter in three fixed stages. The first
 * stage writes document defaults built from the context's default font and the current UI culture.
 * The second writes a latent-style table driven by a hard-coded row array, and the third writes
 * one style element per style in the content model. All three stages read from the shared context
 * field, and the per-style stage hands property output to WriteParagraphProperties,
 * WriteRunProperties, WriteBorders and WriteCellMargins. Missing style ids and display names are
 * filled in on the model as the loop runs, so the collection's order decides both the generated
 * ids and which ids basedOn can reference.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml;

internal partial class DocxPackageWriter
{
    /// <summary>
    /// Writes the whole styles part: document defaults, the latent-style table, then one style
    /// element per entry in the content's style collection. It also changes the model, because
    /// empty display names and empty style ids are filled in on the style objects and stay set
    /// after this returns.
    /// </summary>
    private void WriteStyles(XmlWriter a)
    {
        // Passing true makes the XML declaration say standalone="yes".
        a.WriteStartDocument(true);
        // WriteRaw writes its text unchecked and unescaped, so this places exactly one platform
        // line break (CRLF on Windows, LF elsewhere) between the declaration and the root element.
        a.WriteRaw(Environment.NewLine);
        // The root binds prefix w to the main namespace. Every later WriteStartElement that passes
        // only a local name and this namespace reuses that in-scope prefix, so all descendants
        // come out as w: elements without declaring the namespace again.
        a.WriteStartElement("w", "styles", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // Namespace declarations are attributes, so this call must come before any child element
        // is started. Once docDefaults opens, the root element can take no more attributes.
        this.WriteNamespaceDeclarations(a, BorderFlags.Option14);

        // docDefaults gets two children, rPrDefault and then pPrDefault. Each WriteEndElement
        // below closes only the innermost open element, so every start here needs a matching end
        // in the same nesting order.
        a.WriteStartElement("docDefaults", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");

        // rPrDefault wraps a single rPr whose fonts, language and sizes act as the run defaults
        // that styles and direct formatting build on.
        a.WriteStartElement("rPrDefault", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        a.WriteStartElement("rPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // The same font supplies the Latin and complex-script faces here and the default size at
        // the sz element below.
        Font font2 = this.context.DefaultFont;
        // rFonts gets four face attributes, and three of them take the same Font.Name string,
        // which is the family name of the System.Drawing font.
        a.WriteStartElement("rFonts", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // ascii covers basic Latin text, hAnsi other Latin-script text and cs complex-script text,
        // so all three switch together if the default font changes.
        a.WriteAttributeString("w", "ascii", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", font2.Name);
        // The East Asian face is fixed and does not follow the default font.
        a.WriteAttributeString("w", "eastAsia", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "SimSun");
        a.WriteAttributeString("w", "hAnsi", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", font2.Name);
        a.WriteAttributeString("w", "cs", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", font2.Name);
        // Closes rFonts. The attributes above could only be written while it was the open element.
        a.WriteEndElement();
        // Only the eastAsia language follows the current UI culture, so the same document can
        // produce a different styles part on machines with different UI cultures. The val and bidi
        // languages are fixed.
        CultureInfo cultureInfo = CultureInfo.CurrentUICulture;
        // lang carries three language tags: val for ordinary text, eastAsia for East Asian text
        // and bidi for right-to-left text.
        a.WriteStartElement("lang", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        a.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "en-US");
        // CultureInfo.Name is a tag such as "ja-JP", so on a machine with that UI culture this
        // writes eastAsia="ja-JP" while val stays "en-US".
        a.WriteAttributeString("w", "eastAsia", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", cultureInfo.Name);
        a.WriteAttributeString("w", "bidi", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "ar-SA");
        a.WriteEndElement();
        // sz and szCs are in half-points, so the point size is doubled and then truncated. For
        // example, 11 pt gives "22", 10.5 pt gives "21", and 10.3 pt gives "20" (20.6 truncated).
        // Font.Size is in the font's own Unit, and it is treated as points here.
        string value = ((int)(2 * font2.Size)).ToString();
        // sz sets the size of ordinary runs and szCs the size of complex-script runs. Both get the
        // one string computed above, so the two can never differ in the defaults.
        a.WriteStartElement("sz", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        a.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", value);
        a.WriteEndElement();
        a.WriteStartElement("szCs", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        a.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", value);
        a.WriteEndElement();
        // These two closes end rPr and then rPrDefault, leaving docDefaults open for the paragraph
        // defaults.
        a.WriteEndElement();
        a.WriteEndElement();
        // pPrDefault holds only line spacing. No indentation, alignment or space before is set
        // here, so those take whatever a reader assumes when they are absent.
        a.WriteStartElement("pPrDefault", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        a.WriteStartElement("pPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        a.WriteStartElement("spacing", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // lineRule must stay "auto" for the 240 below to mean a proportional line. With "exact" or
        // "atLeast", the same 240 would be read as a fixed 12-point height (240 twentieths of a
        // point).
        a.WriteAttributeString("w", "lineRule", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "auto");
        // With lineRule "auto", line is in 240ths of a line, so 240 means single spacing. after is
        // 0, so there is no extra space below a paragraph.
        a.WriteAttributeString("w", "line", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "240");
        a.WriteAttributeString("w", "after", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
        // Four closes in a row end spacing, pPr, pPrDefault and docDefaults, in that order.
        a.WriteEndElement();
        a.WriteEndElement();
        a.WriteEndElement();
        a.WriteEndElement();
        // This element is written at the styles level, after docDefaults is fully closed and
        // before latentStyles opens. Its value is a fixed literal.
        a.WriteStartElement("versionOfBuiltInStylenames", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        a.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "7");
        a.WriteEndElement();
        // Each row holds: name, semi-hidden, UI priority, unhide-when-used, quick-format. The loop
        // below writes a row's attribute only where it differs from the latentStyles defaults. A
        // false semi-hidden value writes semiHidden off. A negative priority writes no priority,
        // so the default of 99 applies. A false unhide-when-used value writes unhideWhenUsed off.
        // A true quick-format value writes qformat on. The cells are read back with casts to
        // string, bool and int, so each row must keep exactly these five values of these types in
        // this order.
        object[,] array = new object[,]
        {
            {
                "Normal",
                false,
                0,
                false,
                true
            },
            {
                "heading 1",
                false,
                9,
                false,
                true
            },
            {
                "heading 2",
                false,
                9,
                false,
                true
            },
            {
                "heading 3",
                false,
                9,
                false,
                true
            },
            {
                "heading 4",
                true,
                9,
                true,
                true
            },
            {
                "heading 5",
                true,
                9,
                true,
                true
            },
            {
                "heading 6",
                true,
                9,
                true,
                true
            },
            {
                "heading 7",
                true,
                9,
                true,
                true
            },
            {
                "heading 8",
                true,
                9,
                true,
                true
            },
            {
                "heading 9",
                true,
                9,
                true,
                true
            },
            {
                "toc 1",
                true,
                39,
                true,
                true
            },
            {
                "toc 2",
                true,
                39,
                true,
                true
            },
            {
                "toc 3",
                true,
                39,
                true,
                true
            },
            {
                "toc 4",
                true,
                39,
                true,
                true
            },
            {
                "toc 5",
                true,
                39,
                true,
                true
            },
            {
                "toc 6",
                true,
                39,
                true,
                true
            },
            {
                "toc 7",
                true,
                39,
                true,
                true
            },
            {
                "toc 8",
                true,
                39,
                true,
                true
            },
            {
                "toc 9",
                true,
                39,
                true,
                true
            },
            {
                "caption",
                false,
                35,
                false,
                true
            },
            {
                "Title",
                false,
                10,
                false,
                true
            },
            {
                "Default Paragraph Font",
                true,
                -1,
                false,
                false
            },
            {
                "Subtitle",
                false,
                11,
                false,
                true
            },
            {
                "Strong",
                false,
                22,
                false,
                true
            },
            {
                "Emphasis",
                false,
                20,
                false,
                true
            },
            {
                "Table Grid",
                false,
                40,
                false,
                false
            },
            {
                "Placeholder Text",
                true,
                -1,
                false,
                false
            },
            {
                "No Spacing",
                false,
                1,
                false,
                true
            },
            {
                "B2 Light Shading",
                false,
                40,
                false,
                false
            },
            {
                "B2 Light List",
                false,
                40,
                false,
                false
            },
            {
                "B2 Light Grid",
                false,
                40,
                false,
                false
            },
            {
                "B2 Medium Shading 1",
                false,
                40,
                false,
                false
            },
            {
                "B2 Medium Shading 2",
                false,
                40,
                false,
                false
            },
            {
                "B2 Medium List 1",
                false,
                40,
                false,
                false
            },
            {
                "B2 Medium List 2",
                false,
                40,
                false,
                false
            },
            {
                "B2 Medium Grid 1",
                false,
                40,
                false,
                false
            },
            {
                "B2 Medium Grid 2",
                false,
                40,
                false,
                false
            },
            {
                "B2 Medium Grid 3",
                false,
                40,
                false,
                false
            },
            {
                "B2 Dark List",
                false,
                40,
                false,
                false
            },
            {
                "B2 Colorful Shading",
                false,
                40,
                false,
                false
            },
            {
                "B2 Colorful List",
                false,
                40,
                false,
                false
            },
            {
                "B2 Colorful Grid",
                false,
                40,
                false,
                false
            },
            {
                "B2 Light Shading Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Light List Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Light Grid Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Medium Shading 1 Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Medium Shading 2 Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Medium List 1 Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "Revision",
                true,
                -1,
                false,
                false
            },
            {
                "List Paragraph",
                false,
                34,
                false,
                true
            },
            {
                "Quote",
                false,
                29,
                false,
                true
            },
            {
                "Intense Quote",
                false,
                30,
                false,
                true
            },
            {
                "B2 Medium List 2 Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Medium Grid 1 Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Medium Grid 2 Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Medium Grid 3 Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Dark List Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Colorful Shading Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Colorful List Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Colorful Grid Accent 1",
                false,
                41,
                false,
                false
            },
            {
                "B2 Light Shading Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Light List Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Light Grid Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Medium Shading 1 Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Medium Shading 2 Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Medium List 1 Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Medium List 2 Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Medium Grid 1 Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Medium Grid 2 Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Medium Grid 3 Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Dark List Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Colorful Shading Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Colorful List Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Colorful Grid Accent 2",
                false,
                42,
                false,
                false
            },
            {
                "B2 Light Shading Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Light List Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Light Grid Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Medium Shading 1 Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Medium Shading 2 Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Medium List 1 Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Medium List 2 Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Medium Grid 1 Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Medium Grid 2 Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Medium Grid 3 Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Dark List Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Colorful Shading Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Colorful List Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Colorful Grid Accent 3",
                false,
                43,
                false,
                false
            },
            {
                "B2 Light Shading Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Light List Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Light Grid Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Medium Shading 1 Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Medium Shading 2 Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Medium List 1 Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Medium List 2 Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Medium Grid 1 Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Medium Grid 2 Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Medium Grid 3 Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Dark List Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Colorful Shading Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Colorful List Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Colorful Grid Accent 4",
                false,
                44,
                false,
                false
            },
            {
                "B2 Light Shading Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Light List Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Light Grid Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Medium Shading 1 Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Medium Shading 2 Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Medium List 1 Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Medium List 2 Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Medium Grid 1 Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Medium Grid 2 Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Dark List Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Colorful Shading Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Colorful List Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Colorful Grid Accent 5",
                false,
                45,
                false,
                false
            },
            {
                "B2 Light Shading Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Light List Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Light Grid Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Medium Shading 1 Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Medium Shading 2 Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Medium List 1 Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Medium List 2 Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Medium Grid 1 Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Medium Grid 2 Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Medium Grid 3 Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Dark List Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Colorful Shading Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Colorful List Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "B2 Colorful Grid Accent 6",
                false,
                46,
                false,
                false
            },
            {
                "Subtle Emphasis",
                false,
                19,
                false,
                true
            },
            {
                "Intense Emphasis",
                false,
                21,
                false,
                true
            },
            {
                "Subtle Reference",
                false,
                31,
                false,
                true
            },
            {
                "Intense Reference",
                false,
                32,
                false,
                true
            },
            {
                "Book Title",
                false,
                33,
                false,
                true
            }
        };
        // The styles schema expects docDefaults, then latentStyles, then the style elements, and
        // this method writes them in that order.
        a.WriteStartElement("latentStyles", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // No row ever writes a locked attribute, so defLockedState off applies to every listed
        // style as well as the unlisted ones.
        a.WriteAttributeString("w", "defLockedState", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "off");
        // These defaults cover every built-in style not listed in the table: priority 99,
        // semi-hidden, unhidden when used, not quick-format, not locked.
        a.WriteAttributeString("w", "defUIPriority", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "99");
        // Because defSemiHidden is on, the loop only ever needs to write semiHidden off. Changing
        // this default without changing the loop would flip the meaning of every row marked true.
        a.WriteAttributeString("w", "defSemiHidden", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "on");
        // Rows marked true in the unhide-when-used column rely on this "on" value and write
        // nothing of their own.
        a.WriteAttributeString("w", "defUnhideWhenUsed", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "on");
        // With defQFormat off, only rows whose quick-format cell is true need an attribute, and
        // those write qFormat on.
        a.WriteAttributeString("w", "defQFormat", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "off");
        // The count is the fixed string "256". Adding or removing table rows does not change it.
        a.WriteAttributeString("w", "count", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "256");
        // GetLength(0) counts the rows of the two-dimensional array, giving one lsdException per
        // row in table order. The second index covers the five columns 0 to 4.
        for (int i = 0; i < array.GetLength(0); i++)
        {
            // Each lsdException is opened, given its attributes and closed in one pass, so every
            // attribute write below happens while it is the current element.
            a.WriteStartElement("lsdException", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            // The name column is cast to string. A cell of another type would throw
            // InvalidCastException here and stop the styles part partway through.
            a.WriteAttributeString("w", "name", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", (string)array[i, 0]);
            // Rows marked true write nothing here and inherit defSemiHidden "on".
            if (!(bool)array[i, 1])
            {
                // For example, the Normal row has false in this column and writes semiHidden off,
                // while heading 4 has true and writes nothing.
                a.WriteAttributeString("w", "semiHidden", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "off");
            }
            // A priority of -1 marks rows that take defUIPriority. Zero is still written, as for
            // "Normal".
            if ((int)array[i, 2] >= 0)
            {
                // Worked through: heading 1 holds 9 and writes uiPriority "9"; Placeholder Text
                // holds -1 and writes nothing, leaving defUIPriority 99 in force.
                a.WriteAttributeString("w", "uiPriority", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ((int)array[i, 2]).ToString());
            }
            // Column 3 is unhide-when-used. The rows toc 1 to toc 9 hold true and rely on
            // defUnhideWhenUsed on, while caption holds false and writes unhideWhenUsed off.
            if (!(bool)array[i, 3])
            {
                a.WriteAttributeString("w", "unhideWhenUsed", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "off");
            }
            // Table Grid holds false here, so it writes no qFormat and inherits defQFormat off;
            // Quote holds true and writes qFormat on.
            if ((bool)array[i, 4])
            {
                a.WriteAttributeString("w", "qFormat", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "on");
            }
            // Closes this row's lsdException so the next row starts as a sibling.
            a.WriteEndElement();
        }
        // Closes latentStyles after the last row. The style elements that follow are its siblings
        // under the root.
        a.WriteEndElement();
        // Counter for generated style ids. Starting at -1 gives the first unnamed style "a", and
        // later ones "a0", "a1", and so on. For example, three unnamed styles get "a", "a0", "a1".
        int num = -1;
        // Styles are visited in the collection's own order. Running the method twice on the same
        // model generates no new ids the second time, because names set on the first run stay on
        // the style objects.
        foreach (Style2 style in this.context.Content.Styles)
        {
            // text serves both as the w:type attribute value and as the switch key, so one string
            // controls both what the element declares itself to be and which formatting block
            // follows.
            string text = string.Empty;
            // The type string chosen here also selects the formatting block in the switch below. A
            // style that is none of these four types keeps the empty type and writes no
            // formatting.
            if (style is ListStyle)
            {
                // The is checks run in this order, so an object that matched more than one of
                // these types would take the first branch it meets.
                text = "numbering";
                // IsBlockContainer is what gets written as the display name in w:name. An empty
                // value gets the usual name for that style type.
                if (string.IsNullOrEmpty(style.DisplayName))
                {
                    // The fallback is assigned to the style's own property rather than to a local,
                    // and the w:name written further down reads it back from there.
                    style.DisplayName = "No List";
                }
            }
            else if (style is TableStyle)
            {
                text = "table";
                // A table style without a display name takes the fallback Normal Table. This
                // branch leaves Name alone, because ids are handled for every type after the type
                // checks.
                if (string.IsNullOrEmpty(style.DisplayName))
                {
                    style.DisplayName = "Normal Table";
                }
            }
            else if (style is ParagraphStyle)
            {
                text = "paragraph";
                if (string.IsNullOrEmpty(style.DisplayName))
                {
                    // Worked case: a ParagraphStyle whose DisplayName is null leaves this branch
                    // with text "paragraph" and DisplayName "Normal".
                    style.DisplayName = "Normal";
                }
            }
            else if (style is CharacterStyle)
            {
                text = "character";
                if (string.IsNullOrEmpty(style.DisplayName))
                {
                    style.DisplayName = "Default Paragraph Font";
                }
            }
            // Both null and empty names get a generated id.
            if (string.IsNullOrEmpty(style.Name))
            {
                // num only advances when an id is generated, so named styles in between use up no
                // numbers. For example, the sequence unnamed, named, unnamed gives "a" and then
                // "a0".
                style.Name = ((num < 0) ? "a" : ("a" + num));
                num++;
            }
            // Each style becomes one w:style element. All of its attributes (type, default and
            // styleId) must be written before its first child, name, is started.
            a.WriteStartElement("style", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            a.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", text);
            // Any style without a parent is flagged as a default style, and it gets no basedOn.
            if (style.ParentStyle == null)
            {
                // default="1" is an attribute on the style element itself, so it has to be written
                // here, between type and styleId, rather than later with the children.
                a.WriteAttributeString("w", "default", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "1");
            }
            // styleId carries Name, which cannot be null or empty at this point. This is the value
            // that other styles' basedOn elements refer to.
            a.WriteAttributeString("w", "styleId", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", style.Name);
            a.WriteStartElement("name", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            // w:name carries DisplayName, which is filled in above for the four known types. A
            // style of any other type writes whatever DisplayName it already had.
            a.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", style.DisplayName);
            a.WriteEndElement();
            if (style.ParentStyle != null)
            {
                // basedOn is written only for styles with a parent, which is exactly the set that
                // did not get default="1" above.
                a.WriteStartElement("basedOn", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                // This reads the parent's Name as it is right now. An unnamed parent only gets its
                // generated id when its own turn comes in this loop, so a parent must come before
                // its children for basedOn to carry that id.
                a.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", style.ParentStyle.Name);
                a.WriteEndElement();
            }
            // Zero and negative values write no uiPriority element.
            if (style.UiPriority > 0)
            {
                // uiPriority follows name and basedOn, as the style schema orders these children.
                // A UiPriority of 15 writes val "15".
                a.WriteStartElement("uiPriority", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                a.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", style.UiPriority.ToString());
                a.WriteEndElement();
            }
            // The switch has no default branch, so a style with an empty type string also ends
            // right after its uiPriority.
            switch (text)
            {
                case "paragraph":
                {
                    // The cast gives null when there is no parent or the parent is not a paragraph
                    // style, and then null is passed as the parent formatting below.
                    ParagraphStyle parentStyle = style.ParentStyle as ParagraphStyle;
                    // Every paragraph style is written with qFormat, whatever its own settings
                    // are.
                    a.WriteStartElement("qFormat", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    // qFormat is written as an empty element, and it comes before pPr and rPr
                    // because the style schema places these flags ahead of the property blocks.
                    a.WriteEndElement();
                    // This cast cannot fail, because "paragraph" is only chosen for a
                    // ParagraphStyle.
                    ParagraphStyle paragraphStyle = (ParagraphStyle)style;
                    // Paragraph properties are read from ChildStyles on the style and, when the
                    // parent is a paragraph style, from ChildStyles on the parent as well. The
                    // last two arguments are the fixed flags true and false.
                    this.WriteParagraphProperties(a, paragraphStyle.ChildStyles, (parentStyle != null) ? parentStyle.ChildStyles : null, true, false);
                    // Run properties follow, read from Formatting on the style and on its
                    // paragraph parent, with all three flags false. Writing pPr before rPr matches
                    // the schema order inside a style.
                    this.WriteRunProperties(a, paragraphStyle.Formatting, (parentStyle != null) ? parentStyle.Formatting : null, false, false, false);
                    break;
                }
                // Character styles get only the hidden flags, and no run properties are written
                // for them.
                case "character":
                    // Both flags are written as empty elements, semiHidden before unhideWhenUsed,
                    // so every character style is written as semi-hidden and unhidden when used,
                    // whatever the style object itself holds.
                    a.WriteStartElement("semiHidden", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    a.WriteEndElement();
                    a.WriteStartElement("unhideWhenUsed", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    a.WriteEndElement();
                    break;
                // Numbering styles match no case, so they end after name, basedOn and uiPriority.
                case "table":
                {
                    // This direct cast matches the earlier branch, which chose "table" only for a
                    // TableStyle, so it does not throw.
                    TableStyle tableStyle = (TableStyle)style;
                    // Table styles get the same two flags as character styles, written before
                    // tblPr as the style schema orders them.
                    a.WriteStartElement("semiHidden", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    a.WriteEndElement();
                    a.WriteStartElement("unhideWhenUsed", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    a.WriteEndElement();
                    // tblPr collects the indentation, the optional borders and the optional cell
                    // margins, in that order.
                    a.WriteStartElement("tblPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    // tblInd takes its width from the style's Row.Left, passed through ToTwips to
                    // get the string written as w:w.
                    a.WriteStartElement("tblInd", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    // With type "dxa" the width is in twentieths of a point, so ToTwips must
                    // return that unit.
                    a.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(tableStyle.Row.Left));
                    a.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
                    a.WriteEndElement();
                    // The border block is written only when the style's table has a border.
                    if (tableStyle.Grid.HasAnyBorder)
                    {
                        // WriteBorders receives the element name to use, tblBorders, and the Grid
                        // whose borders it writes.
                        this.WriteBorders(a, "tblBorders", tableStyle.Grid);
                    }
                    // Cell margins are written only when at least one of the four values is above
                    // zero. When all are zero or negative, tblCellMar is left out.
                    if (tableStyle.Cell.LeftPadding > 0f || tableStyle.Cell.TopPadding > 0f || tableStyle.Cell.RightPadding > 0f || tableStyle.Cell.BottomPadding > 0f)
                    {
                        // WriteCellMargins receives tblCellMar as its element name. A single
                        // positive padding, such as 0.5 on the left with the other three at zero,
                        // is enough to reach this call.
                        this.WriteCellMargins(a, "tblCellMar", tableStyle.Cell);
                    }
                    // Closes tblPr. No trPr, tcPr or conditional table formatting is written for a
                    // table style.
                    a.WriteEndElement();
                    break;
                }
            }
            // Closes the style element for every type, including styles that matched no switch
            // case.
            a.WriteEndElement();
        }
        // Closes the root styles element once every style in the collection has been written.
        a.WriteEndElement();
        // Closes anything still open and ends the document after the root styles element.
        a.WriteEndDocument();
    }
}
