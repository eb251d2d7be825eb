using System;

namespace Bayes2
{
    /// <summary>
    /// Summaries of MCMC output: univariate statistics, the Monte Carlo standard error by batch
    /// means, autocorrelations, and the moments of a block of archived draws. Every routine
    /// returns 0 when it could compute its result.
    /// </summary>
    public static class Bayes2Class
    {
        /// <summary>
        /// Statistics of x[0..n-1]: mean, standard deviation (n - 1 divisor), the sums of cubed and
        /// of fourth-power deviations from the mean (Module1.GetSkewness and GetKurtosis take
        /// these sums), minimum, maximum, and the proportions of values in the regions x &lt; -1,
        /// -1 &lt; x &lt; 0 and x &gt; 1. Returns 1 when n is below 1.
        /// </summary>
        public static int UnivariateStatistics(int n, double[] x, ref double mean, ref double sd, ref double sum3, ref double sum4, ref double min, ref double max, ref double r1, ref double r2, ref double r3)
        {
            if (n < 1)
            {
                return 1;
            }
            double total = 0;
            min = x[0];
            max = x[0];
            int below = 0, between = 0, above = 0;
            for (int i = 0; i < n; i++)
            {
                total += x[i];
                min = Math.Min(min, x[i]);
                max = Math.Max(max, x[i]);
                if (x[i] < -1) below++;
                else if (x[i] > -1 && x[i] < 0) between++;
                else if (x[i] > 1) above++;
            }
            mean = total / n;
            double s2 = 0, s3 = 0, s4 = 0;
            for (int i = 0; i < n; i++)
            {
                double d = x[i] - mean;
                s2 += d * d;
                s3 += d * d * d;
                s4 += d * d * d * d;
            }
            sd = n > 1 ? Math.Sqrt(s2 / (n - 1)) : 0.0;
            sum3 = s3;
            sum4 = s4;
            r1 = (double)below / n;
            r2 = (double)between / n;
            r3 = (double)above / n;
            return 0;
        }

        /// <summary>
        /// Standard error of the mean of x[0..n-1] by the method of batch means: the series is cut
        /// into nBatches consecutive batches of n / nBatches values (left-over values at the end
        /// are not used), and the standard error is the standard deviation of the batch means
        /// divided by the square root of nBatches. NaN when there are fewer than two batches or a
        /// batch would be empty.
        /// </summary>
        public static double BatchMeans(int n, double[] x, int nBatches)
        {
            if (nBatches < 2 || n / nBatches < 1)
            {
                return double.NaN;
            }
            int size = n / nBatches;
            double[] means = new double[nBatches];
            double grand = 0;
            for (int b = 0; b < nBatches; b++)
            {
                double s = 0;
                for (int i = b * size; i < (b + 1) * size; i++)
                {
                    s += x[i];
                }
                means[b] = s / size;
                grand += means[b];
            }
            grand /= nBatches;
            double ss = 0;
            for (int b = 0; b < nBatches; b++)
            {
                ss += (means[b] - grand) * (means[b] - grand);
            }
            return Math.Sqrt(ss / (nBatches - 1) / nBatches);
        }

        /// <summary>
        /// Autocorrelations of x[0..n-1] at lags 1..nLags: r[lag - 1] receives lag "lag". Lags of
        /// n or more, and every lag of a constant series, get 0; the result is then 1.
        /// </summary>
        public static int Autocorrelation(int n, int nLags, double[] x, double[] r)
        {
            for (int lag = 1; lag <= nLags; lag++)
            {
                r[lag - 1] = 0;
            }
            if (n < 2)
            {
                return 1;
            }
            double mean = 0;
            for (int i = 0; i < n; i++)
            {
                mean += x[i];
            }
            mean /= n;
            double c0 = 0;
            for (int i = 0; i < n; i++)
            {
                c0 += (x[i] - mean) * (x[i] - mean);
            }
            if (c0 == 0)
            {
                return 1;
            }
            for (int lag = 1; lag <= nLags && lag < n; lag++)
            {
                double c = 0;
                for (int i = 0; i + lag < n; i++)
                {
                    c += (x[i] - mean) * (x[i + lag] - mean);
                }
                r[lag - 1] = c / c0;
            }
            return nLags < n ? 0 : 1;
        }

        /// <summary>
        /// Means and covariances (n - 1 divisor) of columns 0..nCols-1 over rows start ..
        /// start + nRows - 1 of x. The covariances are the lower triangle packed by rows: (1,1),
        /// (2,1), (2,2), (3,1)... Returns 1 when fewer than two rows are given.
        /// </summary>
        public static int SampleMomentsFromArray(int start, int nRows, int nCols, float[,] x, double[] covariances, double[] means)
        {
            if (nRows < 2)
            {
                return 1;
            }
            for (int j = 0; j < nCols; j++)
            {
                double s = 0;
                for (int i = start; i < start + nRows; i++)
                {
                    s += x[i, j];
                }
                means[j] = s / nRows;
            }
            int k = 0;
            for (int j = 0; j < nCols; j++)
            {
                for (int l = 0; l <= j; l++)
                {
                    double s = 0;
                    for (int i = start; i < start + nRows; i++)
                    {
                        s += (x[i, j] - means[j]) * (x[i, l] - means[l]);
                    }
                    covariances[k++] = s / (nRows - 1);
                }
            }
            return 0;
        }
    }
}
