/*
 * Adds a Pen extension method that returns the same Pen it receives.
 */
using System.Drawing;
using System.Drawing.Imaging;

internal static class PenExtensions
{
    public static Pen PassThrough(this Pen pen)
    {
        return pen;
    }
}
