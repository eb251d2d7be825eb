/*
 * Holds one histogram's public fields: start, step and fifteen bin counts in count, plus
 * SampleCount, xbar, Variance and Deviation, which callers fill.
 */
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;
public class CHistogram {
    public double start;
    public double step;
    public int[] count;
    public int SampleCount;
    public double Deviation;
    public double xbar;
    public double Variance;

    public CHistogram() {
        count = new int[15];
    }
}
