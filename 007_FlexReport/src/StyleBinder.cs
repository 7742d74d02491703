/*
 * Caches one Style per distinct StyleApplier, using the applier's equality, so equal appliers
 * share one Style; SetRelevantStyle selects it and Style returns it.
 */
using System.Collections.Generic;
using C1.Win.Document;

// Class for storing Style variables.
internal class StyleBinder
{
    private Style relevantStyle;
    private StyleCollection styleCollection;
    private Dictionary<StyleApplier, Style> cells = new Dictionary<StyleApplier, Style>();
    public StyleBinder(StyleCollection aStyleCollection)
    {
        styleCollection = aStyleCollection;
    }
    public void NullRelevantStyle()
    {
        relevantStyle = null;
    }
    public void SetRelevantStyle(StyleApplier cellProperties)
    {
        // On a miss the new Style is owned by the collection, filled by the applier and then
        // cached under that applier.
        if (!cells.TryGetValue(cellProperties, out relevantStyle))
        {
            relevantStyle = new Style
            {
                Owner = styleCollection
            };

            cellProperties.SetAttributesInto(relevantStyle);
            cells.Add(cellProperties, relevantStyle);
        }
    }
    public Style Style
    {
        get { return relevantStyle; }
    }
}
