/*
 * Sets up a barcode symbol whose options use Data Matrix enums. Prepare runs the base preparation,
 * allocates a byte array of BufferSize bytes, then calls the overridable AfterBuild hook. Margins
 * are four times m on every side.
 */
using C1.BarCode;

abstract class DataMatrixBase : BarCodeBase
{
    const int quietZoneModuleCount = 4;
    /// <summary>
    /// AllocateBuffer reads this once per Prepare, so overriding it changes the array length.
    /// </summary>
    public virtual int BufferSize { get { return 4096; } }

    protected override void Prepare()
    {
        base.Prepare();
        try
        {
            // AfterBuild is reached only if allocation did not throw.
            AllocateBuffer();
        }
        catch (BarCodeException e)
        {
            throw e;
        }
        catch
        {
            // Any other failure is rethrown as a BarCodeException.
            throw new BarCodeException();
        }
        AfterBuild();
    }

    protected virtual void AllocateBuffer()
    {
        rl = new byte[this.BufferSize];
    }

    protected virtual void AfterBuild() { }

    protected override void ApplyMargins()
    {
        // If m is 2, each side gets 8.
        double margin = this.m * quietZoneModuleCount;
        this.af.Left = margin;
        this.af.Top = margin;
        this.af.Right = margin;
        this.af.Bottom = margin;
    }

    public bool IsActive = false;

    public int Density;
    public byte ErrorCorrectionLevel;
    public bool IsChecksumEnabled;
    public const int DefaultVersion = 0;
    public DataMatrixEcc200SymbolSize SquareSymbolSize = DataMatrixEcc200SymbolSize.SquareAuto;
    public DataMatrixEcc000_140SymbolSize Ecc140SymbolSize = DataMatrixEcc000_140SymbolSize.Auto;
    public DataMatrixEcc200EncodingMode EncodingMode = DataMatrixEcc200EncodingMode.Auto;
    public DataMatrixEccMode EccMode = DataMatrixEccMode.ECC200;
}
