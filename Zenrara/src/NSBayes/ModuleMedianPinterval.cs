/*
 * Computes the median and central probability interval of one column of a float matrix over a run
 * of consecutive rows. NewMedian and NewPinterval copy the run into a new vector before sorting,
 * so the source matrix keeps its order.
 */
using System;

namespace Zenrara.NSBayes
{
    static class ModuleMedianPinterval
    {
        private static float NewMedian0(int n, float[] x)
        {
            float f = 0;
            System.Array.Sort(x);
            if ((n % 2) == 0)
            {
                int k = n / 2;
                int k1 = k - 1;
                f = (x[k1] + x[k]) / 2f;
            }
            else
            {
                f = x[(n - 1) / 2];
            }

            return f;
        }

        private static void NewPinterval0(double p, int n, float[] x, ref float x1, ref float x2)
        {
            System.Array.Sort(x);	// Sort Ascending 
            // Trims floor(n(1-p)/2) values from each end. For example, n 1000 and p 0.9 give i =
            // 50 and i2 = 949. The tiny epsilon keeps an exact product from falling just below an
            // integer.
            int i = System.Convert.ToInt32(System.Math.Floor(n * (1 - p) * (0.5) + 0.00000001));
            int i2 = n - i - 1;
            x1 = x[i];
            x2 = x[i2];

        }



        internal static float NewMedian(float[,] x, int startRow, int column, int nElements)
        {
            float[] vec = new float[nElements];
            for (int i = 0; i < nElements; i = checked(i + 1))
            {
                vec[i] = x[checked(startRow + i), column];
            }

            return NewMedian0(nElements, vec);
        }
        internal static void NewPinterval(double p, float[,] x, int startRow, int column, int nElements,ref float x1, ref float x2)
        {
            float[] vec = new float[nElements];
            for (int i = 0; i < nElements; i = checked(i + 1))
            {
                vec[i] = x[checked(startRow + i), column];
            }

            NewPinterval0(p, nElements, vec, ref x1, ref x2 );

        }



    }
}
