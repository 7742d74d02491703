/*
 * Holds the glyph widths of the 14 standard PDF fonts, one table per face. Each factory method
 * passes a face name, a code-to-character map and a run-length width string to Create. Create
 * walks codes 32..255 in step with the width runs and keeps, keyed by character, a Member for each
 * code with a nonzero width. Faces other than Symbol and ZapfDingbats map codes through the
 * WinAnsi string, which is built once from WinAnsiHigh. Members then exposes the kept glyphs.
 */
using System.Collections.Generic;
using System.Globalization;

/// <summary>
/// The metrics of the 14 standard PDF fonts: the glyph width (1000 units per em) of each character code 32..255 in
/// the font's encoding (WinAnsiEncoding, or the built-in one of Symbol and ZapfDingbats). The widths are those of
/// the metric-compatible URW base 35 fonts' AFM files.
/// </summary>
internal partial class Handle
{
    /// <summary>
    /// One glyph: its character code in the font's encoding and its width.
    /// </summary>
    internal class Member
    {
        /// <summary>
        /// The code the glyph has in the font's own encoding; a byte is enough, as Create only
        /// gives codes 32..255.
        /// </summary>
        public byte Code;
        /// <summary>
        /// Glyph width in thousandths of an em, taken from the width string; never 0, since Create
        /// skips codes of width 0.
        /// </summary>
        public int Width;
    }

    /// <summary>
    /// The glyphs of the font, one a character code.
    /// </summary>
    internal IEnumerable<Member> Members
    {
        // The glyphs Create kept, keyed by their character, so a character mapped from two codes
        // appears once.
        get { return members.Values; }
    }

    // the characters of WinAnsiEncoding's codes 128..159 (codes 32..127 and 160..255 are the same Unicode values)
    private const string WinAnsiHigh = "\u20ac\u0000\u201a\u0192\u201e\u2026\u2020\u2021\u02c6\u2030\u0160\u2039\u0152\u0000\u017d\u0000" +
        "\u0000\u2018\u2019\u201c\u201d\u2022\u2013\u2014\u02dc\u2122\u0161\u203a\u0153\u0000\u017e\u0178";

    /// <summary>
    /// Built once when the type is first used and shared by every WinAnsi face; entry i is the
    /// character of code i + 32.
    /// </summary>
    private static readonly string WinAnsi = BuildWinAnsi();

    /// <summary>
    /// Takes codes below 128 and from 160 up as their own character values; only codes 128..159
    /// come from WinAnsiHigh, by offset code - 128.
    /// </summary>
    private static string BuildWinAnsi()
    {
        // One slot for each code 32..255: 256 - 32 = 224.
        var chars = new char[224];
        for (int code = 32; code < 256; code++)
            chars[code - 32] = code >= 128 && code < 160 ? WinAnsiHigh[code - 128] : (char)code;
        // Create indexes this string by code - 32, so it must stay exactly 224 characters long.
        return new string(chars);
    }

    /// <summary>
    /// Builds a table from its widths for the codes 32..255, written as "w" or "w*count" for a run of equal widths;
    /// chars maps each code to its character (null: the code itself). Codes of width 0 have no glyph.
    /// </summary>
    private static Handle Create(string key, string chars, string widths)
    {
        // Each call makes a new table, so factories never share member dictionaries.
        var handle = new Handle();
        handle.key = key;
        // The first entry of a width string is always code 32; each entry then moves code on by
        // its count, so the runs must cover the codes in order.
        int code = 32;
        foreach (string item in widths.Split(' '))
        {
            // "556*10" splits into width 556 and count 10 and covers ten codes; a plain "278" has
            // count 1.
            string[] parts = item.Split('*');
            // Invariant culture keeps the parse the same whatever the current culture is.
            int width = int.Parse(parts[0], CultureInfo.InvariantCulture);
            int count = parts.Length > 1 ? int.Parse(parts[1], CultureInfo.InvariantCulture) : 1;
            // Code advances together with i, so the next entry starts at the code after this run;
            // with Courier, "600*95" covers codes 32..126 and the following "0" falls on code 127.
            for (int i = 0; i < count; i++, code++)
            {
                // With no map (Symbol, ZapfDingbats) the key is the character whose value is the
                // code itself.
                char ch = chars != null ? chars[code - 32] : (char)code;
                // A zero width leaves the code out; when two codes map to one character, the first
                // code met keeps the entry and later ones are dropped.
                if (width > 0 && !handle.members.ContainsKey(ch.ToString()))
                    handle.members.Add(ch.ToString(), new Member { Code = (byte)code, Width = width });
            }
        }
        return handle;
    }

    // the oblique faces have the widths of their upright ones
    private const string CourierWidths = "600*95 0 600 0 600*11 0 600 0*2 600*12 0 600*98";

    /// <summary>
    /// The same run-length format as CourierWidths; the Bold and BoldOblique faces both use this
    /// string.
    /// </summary>
    private const string HelveticaBoldWidths =
        "278 333 474 556*2 889 722 238 333*2 389 584 278 333 278*2 556*10 333*2 584*3 611 975 722*4 667 " +
        "611 778 722 278 556 722 611 833 722 778 667 778 722 667 611 722 667 944 667*2 611 333 278 333 " +
        "584 556 333 556 611 556 611 556 333 611*2 278*2 556 278 889 611*4 389 556 333 611 556 778 556*2 " +
        "500 389 280 389 584 0 556 0 278 556 500 1000 556*2 333 1000 667 333 1000 0 611 0*2 278*2 500*2 " +
        "350 556 1000 333 1000 556 333 944 0 500 667 278 333 556*4 280 556 333 737 370 556 584 333 737 " +
        "333 400 584 333*3 611 556 278 333*2 365 556 834*3 611 722*6 1000 722 667*4 278*4 722*2 778*5 584 " +
        "778 722*4 667*2 611 556*6 889 556*5 278*4 611*7 584 611*5 556 611 556";

    /// <summary>
    /// Shared by Helvetica and Helvetica-Oblique; only the key differs between them.
    /// </summary>
    private const string HelveticaWidths =
        "278*2 355 556*2 889 667 191 333*2 389 584 278 333 278*2 556*10 278*2 584*3 556 1015 667*2 722*2 " +
        "667 611 778 722 278 500 667 556 833 722 778 667 778 722 667 611 722 667 944 667*2 611 278*3 469 " +
        "556 333 556*2 500 556*2 278 556*2 222*2 500 222 833 556*4 333 500 278 556 500 722 500*3 334 260 " +
        "334 584 0 556 0 222 556 333 1000 556*2 333 1000 667 333 1000 0 611 0*2 222*2 333*2 350 556 1000 " +
        "333 1000 500 333 944 0 500 667 278 333 556*4 260 556 333 737 370 556 584 333 737 333 400 584 " +
        "333*3 556 537 278 333*2 365 556 834*3 611 667*6 1000 722 667*4 278*4 722*2 778*5 584 778 722*4 " +
        "667*2 611 556*6 889 500 556*4 278*4 556*7 584 611 556*4 500 556 500";

    /// <summary>
    /// The four Courier faces differ only in their key; all take CourierWidths through WinAnsi.
    /// </summary>
    private static Handle CourierBold()
    {
        return Create("Courier-Bold", Handle.WinAnsi, CourierWidths);
    }

    private static Handle CourierBoldOblique()
    {
        return Create("Courier-BoldOblique", Handle.WinAnsi, CourierWidths);
    }

    private static Handle CourierOblique()
    {
        return Create("Courier-Oblique", Handle.WinAnsi, CourierWidths);
    }

    private static Handle Courier()
    {
        return Create("Courier", Handle.WinAnsi, CourierWidths);
    }

    /// <summary>
    /// Bold and BoldOblique share one width string, like the upright and oblique Courier faces.
    /// </summary>
    private static Handle HelveticaBold()
    {
        return Create("Helvetica-Bold", Handle.WinAnsi, HelveticaBoldWidths);
    }

    private static Handle HelveticaBoldOblique()
    {
        return Create("Helvetica-BoldOblique", Handle.WinAnsi, HelveticaBoldWidths);
    }

    private static Handle HelveticaOblique()
    {
        return Create("Helvetica-Oblique", Handle.WinAnsi, HelveticaWidths);
    }

    private static Handle Helvetica()
    {
        return Create("Helvetica", Handle.WinAnsi, HelveticaWidths);
    }

    /// <summary>
    /// Symbol has no map, so its member keys are the raw codes as characters, not WinAnsi
    /// characters.
    /// </summary>
    private static Handle Symbol()
    {
        return Create("Symbol", null,
            "250 333 713 500 549 833 778 439 333*2 500 549 250 549 250 278 500*10 278*2 549*3 444 549 722 667 " +
            "722 612 611 763 603 722 333 631 722 686 889 722*2 768 741 556 592 611 690 439 768 645 795 611 " +
            "333 863 333 658 500*2 631 549*2 494 439 521 411 603 329 603 549*2 576 521 549*2 521 549 603 439 " +
            "576 713 686 493 686 494 480 200 480 549 0 790 0*31 750 620 247 549 167 713 500 753*4 1042 987 " +
            "603 987 603 400 549 411 549*2 713 494 460 549*4 1000 603 1000 658 823 686 795 987 768*2 823 " +
            "768*2 713*7 768 713 790*2 890 823 549 250 713 603*2 1042 987 603 987 603 494 329 790*2 786 713 " +
            "384*6 494*4 0 329 274 686*3 384*6 494*3 0");
    }

    /// <summary>
    /// Each Times face has its own width string, unlike the Courier and Helvetica families whose
    /// slanted faces reuse the upright widths.
    /// </summary>
    private static Handle TimesBold()
    {
        return Create("Times-Bold", Handle.WinAnsi,
            "250 333 555 500*2 1000 833 278 333*2 500 570 250 333 250 278 500*10 333*2 570*3 500 930 722 667 " +
            "722*2 667 611 778*2 389 500 778 667 944 722 778 611 778 722 556 667 722*2 1000 722*2 667 333 278 " +
            "333 581 500 333 500 556 444 556 444 333 500 556 278 333 556 278 833 556 500 556*2 444 389 333 " +
            "556 500 722 500*2 444 394 220 394 520 0 500 0 333 500*2 1000 500*2 333 1000 556 333 1000 0 667 " +
            "0*2 333*2 500*2 350 500 1000 333 1000 389 333 722 0 444 722 250 333 500*4 220 500 333 747 300 " +
            "500 570 333 747 333 400 570 300*2 333 556 540 250 333 300 330 500 750*3 500 722*6 1000 722 667*4 " +
            "389*4 722*2 778*5 570 778 722*5 611 556 500*6 722 444*5 278*4 500 556 500*5 570 500 556*4 500 " +
            "556 500");
    }

    private static Handle TimesBoldItalic()
    {
        return Create("Times-BoldItalic", Handle.WinAnsi,
            "250 389 555 500*2 833 778 278 333*2 500 570 250 333 250 278 500*10 333*2 570*3 500 832 667*3 722 " +
            "667*2 722 778 389 500 667 611 889 722*2 611 722 667 556 611 722 667 889 667 611*2 333 278 333 " +
            "570 500 333 500*2 444 500 444 333 500 556 278*2 500 278 778 556 500*3 389*2 278 556 444 667 500 " +
            "444 389 348 220 348 570 0 500 0 333 500*2 1000 500*2 333 1000 556 333 944 0 611 0*2 333*2 500*2 " +
            "350 500 1000 333 1000 389 333 722 0 389 611 250 389 500*4 220 500 333 747 266 500 606 333 747 " +
            "333 400 570 300*2 333 576 500 250 333 300*2 500 750*3 500 667*6 944 667*5 389*4 722*7 570 722*5 " +
            "611*2 500*7 722 444*5 278*4 500 556 500*5 570 500 556*4 444 500 444");
    }

    private static Handle TimesItalic()
    {
        return Create("Times-Italic", Handle.WinAnsi,
            "250 333 420 500*2 833 778 214 333*2 500 675 250 333 250 278 500*10 333*2 675*3 500 920 611*2 667 " +
            "722 611*2 722*2 333 444 667 556 833 667 722 611 722 611 500 556 722 611 833 611 556*2 389 278 " +
            "389 422 500 333 500*2 444 500 444 278 500*2 278*2 444 278 722 500*4 389*2 278 500 444 667 444*2 " +
            "389 400 275 400 541 0 500 0 333 500 556 889 500*2 333 1000 500 333 944 0 556 0*2 333*2 556*2 350 " +
            "500 889 333 980 389 333 667 0 389 556 250 389 500*4 275 500 333 760 276 500 675 333 760 333 400 " +
            "675 300*2 333 500 523 250 333 300 310 500 750*3 500 611*6 889 667 611*4 333*4 722 667 722*5 675 " +
            "722*5 556 611 500*7 667 444*5 278*4 500*7 675 500*5 444 500 444");
    }

    private static Handle TimesRoman()
    {
        return Create("Times-Roman", Handle.WinAnsi,
            "250 333 408 500*2 833 778 180 333*2 500 564 250 333 250 278 500*10 278*2 564*3 444 921 722 667*2 " +
            "722 611 556 722*2 333 389 722 611 889 722*2 556 722 667 556 611 722*2 944 722*2 611 333 278 333 " +
            "469 500 333 444 500 444 500 444 333 500*2 278*2 500 278 778 500*4 333 389 278 500*2 722 500*2 " +
            "444 480 200 480 541 0 500 0 333 500 444 1000 500*2 333 1000 556 333 889 0 611 0*2 333*2 444*2 " +
            "350 500 1000 333 980 389 333 722 0 444 722 250 333 500*4 200 500 333 760 276 500 564 333 760 333 " +
            "400 564 300*2 333 500 453 250 333 300 310 500 750*3 444 722*6 889 667 611*4 333*4 722*7 564 " +
            "722*6 556 500 444*6 667 444*5 278*4 500*7 564 500*8");
    }

    /// <summary>
    /// Like Symbol, keyed by the raw codes; its runs of 0 leave those codes without a glyph.
    /// </summary>
    private static Handle ZapfDingbats()
    {
        return Create("ZapfDingbats", null,
            "278 974 961 974 980 719 789 790 791 690 960 939 549 855 911 933 911 945 974 755 846 762 761 571 " +
            "677 763 760 759 754 494 552 537 577 692 786 788*2 790 793 794 816 823 789 841 823 833 816 831 " +
            "923 744 723 749 790 792 695 776 768 792 759 707 708 682 701 826 815 789*2 707 687 696 689 786 " +
            "787 713 791 785 791 873 761 762*2 759*2 892*2 788 784 438 138 277 415 392*2 668*2 0 390*2 317*2 " +
            "276*2 509*2 410*2 234*2 334*2 0*19 732 544*2 910 667 760*2 776 595 694 626 788*40 894 838 1016 " +
            "458 748 924 748 918 927 928*2 834 873 828 924*2 917 930 931 463 883 836*2 867*2 696*2 874 0 874 " +
            "760 946 771 865 771 888 967 888 831 873 927 970 918 0");
    }
}
