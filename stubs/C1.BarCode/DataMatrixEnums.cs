// Stand-in for the DataMatrix options of C1.BarCode: the ECC modes, symbol sizes and encodation modes of ISO/IEC 16022.
namespace C1.BarCode
{
    public enum DataMatrixEccMode
    {
        ECC000,
        ECC050,
        ECC080,
        ECC100,
        ECC140,
        ECC200,
    }

    public enum DataMatrixEcc200SymbolSize
    {
        SquareAuto,
        RectangularAuto,
        Square10,
        Square12,
        Square14,
        Square16,
        Square18,
        Square20,
        Square22,
        Square24,
        Square26,
        Square32,
        Square36,
        Square40,
        Square44,
        Square48,
        Square52,
        Square64,
        Square72,
        Square80,
        Square88,
        Square96,
        Square104,
        Square120,
        Square132,
        Square144,
        Rectangular8x18,
        Rectangular8x32,
        Rectangular12x26,
        Rectangular12x36,
        Rectangular16x36,
        Rectangular16x48,
    }

    public enum DataMatrixEcc000_140SymbolSize
    {
        Auto,
        Square9,
        Square11,
        Square13,
        Square15,
        Square17,
        Square19,
        Square21,
        Square23,
        Square25,
        Square27,
        Square29,
        Square31,
        Square33,
        Square35,
        Square37,
        Square39,
        Square41,
        Square43,
        Square45,
        Square47,
        Square49,
    }

    public enum DataMatrixEcc200EncodingMode
    {
        Auto,
        ASCII,
        C40,
        Text,
        X12,
        EDIFACT,
        Base256,
    }
}
