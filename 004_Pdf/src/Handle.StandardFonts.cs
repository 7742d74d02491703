/*
 * Fills a shared dictionary that maps each of the fourteen standard PDF font names to a Handle
 * built by a matching factory method. The runtime runs this static constructor once, before Handle
 * is first used.
 */
using System.Collections.Generic;
using System.Security.Cryptography;

internal partial class Handle
{
    static Handle()
    {
        // Dictionary.Add throws on a repeated key, so each font name below must be unique.
        handles = new Dictionary<string, Handle>();

        ///////////////////////////////////////////////////////////////////////////
        // standard PDF fonts
        handles.Add("Courier-Bold", CourierBold());
        handles.Add("Courier-BoldOblique", CourierBoldOblique());
        handles.Add("Courier-Oblique", CourierOblique());
        handles.Add("Courier", Courier());

        handles.Add("Helvetica-Bold", HelveticaBold());
        handles.Add("Helvetica-BoldOblique", HelveticaBoldOblique());
        handles.Add("Helvetica-Oblique", HelveticaOblique());
        handles.Add("Helvetica", Helvetica());

        // Symbol and ZapfDingbats add one entry each, with no bold or oblique variants.
        handles.Add("Symbol", Symbol());

        handles.Add("Times-Bold", TimesBold());
        handles.Add("Times-BoldItalic", TimesBoldItalic());
        handles.Add("Times-Italic", TimesItalic());
        handles.Add("Times-Roman", TimesRoman());

        handles.Add("ZapfDingbats", ZapfDingbats());
    }
}
