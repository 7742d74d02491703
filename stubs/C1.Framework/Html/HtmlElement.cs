// Stand-in for C1.Framework.Html.HtmlElement: a small HTML layout engine (paragraphs, line breaks, headings, bold, italic, underline, font colour, entities).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Net;
using System.Text.RegularExpressions;

namespace C1.Framework.Html
{
    public class HtmlElement : Element
    {
        private readonly Style style;
        private readonly string html;
        private readonly bool wordWrap;
        private readonly int fontHeight;

        /// <param name="style">The default font and brush.</param>
        /// <param name="html">The HTML text.</param>
        /// <param name="wordWrap">Breaks lines at <see cref="Width"/> (set before <see cref="Layout"/>); else only at breaks and blocks.</param>
        /// <param name="fontHeight">The default font height in pixels, or -1 for the style font's size.</param>
        public HtmlElement(Style style, string html, bool wordWrap, int fontHeight)
        {
            this.style = style;
            this.html = html ?? string.Empty;
            this.wordWrap = wordWrap;
            this.fontHeight = fontHeight;
        }

        /// <summary>Marks the output for tagged PDF; the stand-in draws the same either way.</summary>
        public bool GeneratePdfTags { get; set; }

        public int Width
        {
            get { return Bounds.Width; }
            set { Bounds.Width = value; }
        }

        public int Height
        {
            get { return Bounds.Height; }
        }

        // one word of text, a leaf of the tree
        private class Word : Element
        {
            internal string Text;
            internal Font Font;
            internal Brush Brush;
        }

        private static readonly Regex Tokens = new Regex(@"<(/?)(\w+)([^>]*)>|([^<]+)", RegexOptions.Compiled);
        private static readonly Regex ColorAttribute = new Regex(@"color\s*[=:]\s*[""']?([#\w]+)", RegexOptions.IgnoreCase);

        /// <summary>
        /// Builds the element tree (one child per line, one leaf per word) and sets Width and Height.
        /// </summary>
        public void Layout(Graphics g)
        {
            Font baseFont = style.Font ?? SystemFonts.DefaultFont;
            float px = fontHeight > 0 ? fontHeight : baseFont.SizeInPoints * 96f / 72f;
            Brush baseBrush = style.ForeBrush ?? Brushes.Black;
            int maxWidth = wordWrap ? Width : int.MaxValue;
            Children.Clear();
            var stack = new Stack<Tuple<string, FontStyle, float, Brush>>();
            FontStyle fs = baseFont.Style;
            float size = px;
            Brush brush = baseBrush;
            var format = StringFormat.GenericTypographic;
            Element line = null;
            int y = 0, x = 0, width = 0;
            // ends the current line (an empty one only when forced, as by <br>) and starts the next
            Action<bool> newLine = force =>
            {
                if (line != null)
                {
                    if (!force && !line.HasChildren)
                        return;
                    using (var font = new Font(baseFont.FontFamily, size, fs, GraphicsUnit.Pixel))
                        y += line.HasChildren ? line.Bounds.Height : (int)Math.Ceiling(font.GetHeight(g));
                    width = Math.Max(width, line.Bounds.Width);
                }
                line = new Element { Bounds = new Rectangle(0, y, 0, 0) };
                Add(line);
                x = 0;
            };
            newLine(true);
            foreach (Match m in Tokens.Matches(html))
            {
                string tag = m.Groups[2].Value.ToLowerInvariant();
                bool closing = m.Groups[1].Value == "/";
                if (m.Groups[4].Success)
                {
                    string text = Regex.Replace(WebUtility.HtmlDecode(m.Groups[4].Value), @"\s+", " ");
                    using (var font = new Font(baseFont.FontFamily, size, fs, GraphicsUnit.Pixel))
                    {
                        int space = (int)Math.Ceiling(g.MeasureString(" ", font, PointF.Empty, StringFormat.GenericDefault).Width - g.MeasureString(" ", font, PointF.Empty, format).Width);
                        int height = (int)Math.Ceiling(font.GetHeight(g));
                        foreach (string part in text.Split(' '))
                        {
                            if (part.Length == 0)
                            {
                                x += x > 0 ? space : 0;
                                continue;
                            }
                            int w = (int)Math.Ceiling(g.MeasureString(part, font, PointF.Empty, format).Width);
                            if (x > 0 && x + w > maxWidth)
                                newLine(false);
                            line.Add(new Word { Text = part, Font = (Font)font.Clone(), Brush = brush, Bounds = new Rectangle(x, 0, w, height) });
                            x += w;
                            line.Bounds.Width = x;
                            line.Bounds.Height = Math.Max(line.Bounds.Height, height);
                        }
                    }
                    continue;
                }
                // A block here starts only at p, div, li or h followed by a digit, and only b,
                // strong, i, em, u, headings and a color attribute change the text; any other tag
                // is kept on the stack and changes nothing. The library's HTML engine also lays
                // out tables, images and CSS styles.
                bool block = tag == "p" || tag == "div" || tag == "li" || tag.Length == 2 && tag[0] == 'h' && char.IsDigit(tag[1]);
                if (tag == "br" || block)
                    newLine(tag == "br");
                if (tag == "br")
                    continue;
                if (closing)
                {
                    if (stack.Count > 0)
                    {
                        var saved = stack.Pop();
                        fs = saved.Item2;
                        size = saved.Item3;
                        brush = saved.Item4;
                    }
                    continue;
                }
                stack.Push(Tuple.Create(tag, fs, size, brush));
                if (tag == "b" || tag == "strong" || block && tag[0] == 'h')
                    fs |= FontStyle.Bold;
                if (tag == "i" || tag == "em")
                    fs |= FontStyle.Italic;
                if (tag == "u")
                    fs |= FontStyle.Underline;
                if (block && tag[0] == 'h')
                    size = px * Math.Max(1f, 2.2f - 0.2f * (tag[1] - '0'));
                Match color = ColorAttribute.Match(m.Groups[3].Value);
                if (color.Success)
                    brush = new SolidBrush(ColorTranslator.FromHtml(color.Groups[1].Value));
            }
            newLine(false);
            Children.RemoveAt(Children.Count - 1);
            Bounds = new Rectangle(0, 0, wordWrap ? Width : width, y);
        }

        /// <summary>
        /// Draws the laid out words with the element's top left corner at the rectangle's.
        /// </summary>
        public void Render(Graphics g, Rectangle rect)
        {
            foreach (Element line in Children)
            {
                foreach (Word word in line.Children)
                {
                    Rectangle r = word.GetBounds(this);
                    g.DrawString(word.Text, word.Font, word.Brush, rect.X + r.X, rect.Y + r.Y, StringFormat.GenericTypographic);
                }
            }
        }
    }
}
