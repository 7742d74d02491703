/*
 * Copies formatting into C1.Win.Document Style objects: StyleApplier subclasses fill a given
 * Style, and RenderSectionStyle also compares by borders and brush so that equal instances can
 * share one cached Style.
 */
using C1.Win.Document;

internal abstract class StyleApplier
{
    public abstract void SetAttributesInto(Style style);
    /// <summary>
    /// Italic and bold become style and weight, while strikeout and underline are OR-ed into one
    /// decoration, so a font with both gets LineThrough | Underline.
    /// </summary>
    protected static void SetMainAttributesInto(System.Drawing.Font font, Style style, byte[] fontData)
    {
        style.FontData = fontData;
        style.FontName = font.Name;
        style.FontStyle = font.Italic ? C1FontStyle.Italic : C1FontStyle.Normal;
        style.FontWeight = font.Bold ? C1FontWeight.Bold : C1FontWeight.Normal;
        C1TextDecoration extensionDecorations = C1TextDecoration.None;
        if (font.Strikeout)
            extensionDecorations = extensionDecorations | C1TextDecoration.LineThrough;
        if (font.Underline)
            extensionDecorations = extensionDecorations | C1TextDecoration.Underline;
        style.TextDecoration = extensionDecorations;
        style.FontSize = font.Size;
    }
}

internal class RenderSectionStyle : StyleApplier
{
    public Border Borders;
    public C1Brush Brush;

    public override int GetHashCode()
    {
        return Borders.GetHashCodeInt() & Brush.GetHashCodeInt();
    }

    /// <summary>
    /// Value equality over borders and brush lets instances with matching settings act as one
    /// dictionary key.
    /// </summary>
    public override bool Equals(object obj)
    {
        RenderSectionStyle other = obj as RenderSectionStyle;
        if (other == null)
            return false;

        return
            VisualPrimitive.Compare(Borders, other.Borders)
            && VisualPrimitive.Compare(Brush, other.Brush)
            ;
    }

    public override void SetAttributesInto(Style style)
    {
        // Swaps in clones of both values before assigning them, so the style gets new objects
        // rather than the ones this instance was given.
        Borders = (Border) Borders.Clone();
        Brush = (C1Brush) Brush.Clone();

        style.Borders = Borders;
        // A solid brush is stored only as BackColor; any other brush goes into Brush.
        C1SolidBrush brushSolid = Brush as C1SolidBrush;
        if (brushSolid != null)
            style.BackColor = brushSolid.Color;
        else 
            style.Brush = Brush;
    }
}
