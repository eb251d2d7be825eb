/*
 * Computes a median and a central interval from one column over a range of rows. It copies that
 * column out, sorts it and reads interpolated quantiles.
 */
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace ClassLibrary1;

[EditorBrowsable(EditorBrowsableState.Advanced)]
public static class ModBayesDLL
{
    public static void CredibleInterval(int variableNumberB1, int firstCaseB0, int lastCaseB0, float[,] x, double confidenceLevel, ref double lowerBound, ref double upperBound, ref double median)
    {
        int n = lastCaseB0 - firstCaseB0 + 1;
        var xSorted = ExtractArrayAndSort(variableNumberB1, firstCaseB0, lastCaseB0, x);
        // A confidenceLevel of 0.95 gives an alpha of 0.025, so the bounds are the 0.025 and 0.975
        // quantiles.
        double alpha = (1.0 - confidenceLevel) * 0.5;
        median = XFromProportion(n, xSorted, 0.5);
        lowerBound = XFromProportion(n, xSorted, alpha);
        upperBound = XFromProportion(n, xSorted, 1.0 - alpha);
    }

    private static float[] ExtractArrayAndSort(int variableNumberB1, int firstCaseB0, int lastCaseB0, float[,] x)
    {
        int n = lastCaseB0 - firstCaseB0 + 1;
        float[] xOfOneVariable = new float[n];
        for (int R = 0; R < n; R++)
        {
            // Rows run from firstCaseB0 through lastCaseB0 inclusive, and the column index is
            // variableNumberB1 minus one.
            xOfOneVariable[R] = x[firstCaseB0 + R, variableNumberB1 - 1];
        }
        Array.Sort(xOfOneVariable);
        return xOfOneVariable;
    }

    public static double XFromProportion(int n, float[] x, double p)
    {
        // Sorted value x[k] sits at proportion (2k+1)/(2n), and p outside the first or last of
        // these returns the minimum or maximum. For n = 4 and p = 0.5, i = Fix(1.5) = 1, p1 =
        // 0.375 and p2 = 0.625, giving the midpoint of x[1] and x[2].
        if (p <= 1.0 / (2 * n)) return x[0];
        if (p >= 1.0 - 1.0 / (2 * n)) return x[n - 1];
        int i = Convert.ToInt32(Conversion.Fix((2 * n * p - 1) / 2));
        double p1 = (double)(2 * i + 1) / (2 * n);
        double p2 = (double)(2 * i + 3) / (2 * n);
        return x[i] + (x[i + 1] - x[i]) * (p - p1) / (p2 - p1);
    }
}
