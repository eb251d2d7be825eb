using System.Diagnostics;
using System.Text;

namespace Zenrara.NSBayes
{
    /// <summary>Debugging output of matrices to the trace listeners.</summary>
    internal static class ModuleMatrixPrint
    {
        /// <summary>A symmetric matrix given as its lower triangle packed by rows, one row per line.</summary>
        public static void MPrintSymmetric(string title, double[] packed)
        {
            Trace.WriteLine(title);
            int k = 0;
            for (int i = 0; k < packed.Length; i++)
            {
                StringBuilder line = new StringBuilder();
                for (int j = 0; j <= i && k < packed.Length; j++)
                {
                    line.Append(packed[k++].ToString("G6")).Append('\t');
                }
                Trace.WriteLine(line.ToString());
            }
        }
    }
}
