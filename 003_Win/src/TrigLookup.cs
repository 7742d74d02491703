/*
 * Returns the cosine, sine and tangent of whole degrees from three 360-entry tables, each filled
 * on the first use of its function. Any int angle is first folded into 0..359, so -30 reads entry
 * 330 and 725 reads entry 5.
 */
using static System.Math;
using System;

internal class TrigLookup
{
    private static double[] cosines;
    private static double[] sines;
    private static double[] tangents;

    public static double Cosine(int degrees)
    {
        if (cosines == null)
        {
            cosines = new double[360];
            for (int i = 0; i < 360; i++)
            {
                cosines[i] = Cos(i * Math.PI / 180.0);
            }
        }
        degrees = degrees % 360;
        if (degrees < 0)
            degrees += 360;
        return cosines[degrees];
    }

    public static double Sine(int degrees)
    {
        if (sines == null)
        {
            sines = new double[360];
            for (int i = 0; i < 360; i++)
            {
                sines[i] = Sin(i * Math.PI / 180.0);
            }
        }
        degrees = degrees % 360;
        if (degrees < 0)
            degrees += 360;
        return sines[degrees];
    }

    public static double Tangent(int degrees)
    {
        if (tangents == null)
        {
            tangents = new double[360];
            for (int i = 0; i < 360; i++)
            {
                // At 90 and 270 degrees the radian value is not exactly pi/2 or 3pi/2 in floating
                // point, so these entries hold very large finite values rather than infinity.
                tangents[i] = Tan(i * Math.PI / 180.0);
            }
        }
        degrees = degrees % 360;
        if (degrees < 0)
            degrees += 360;
        return tangents[degrees];
    }
}
