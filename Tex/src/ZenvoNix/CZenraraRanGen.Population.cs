using System;

namespace ZenvoNix
{
    /// <summary>
    /// Normal populations for the generator: symmetric matrices are packed by rows (lower
    /// triangle, n(n+1)/2 values, index i(i+1)/2 + j), a square root is the lower Cholesky factor
    /// packed the same way, and vectors count from 0.
    /// </summary>
    public partial class CZenraraRanGen
    {
        private double[] populationMean = new double[0];
        private double[] populationSqrt = new double[0];
        private double sqrtDeterminant = 1.0;

        /// <summary>Draws of RandomVector come from N(mean, covariances) from now on.</summary>
        public void SpecifyPopulation(double[] covariances, double[] mean)
        {
            int n = mean.Length;
            populationSqrt = new double[n * (n + 1) / 2];
            Array.Copy(covariances, populationSqrt, populationSqrt.Length);
            int rank = 0;
            InstantSqrt(n, populationSqrt, ref rank, ref sqrtDeterminant);
            populationMean = (double[])mean.Clone();
        }

        /// <summary>Replaces the packed covariances by their square root, in place; see SqrDeterminant.</summary>
        public void Sqrt(double[] covariances, int n)
        {
            int rank = 0;
            InstantSqrt(n, covariances, ref rank, ref sqrtDeterminant);
        }

        /// <summary>The square root of the determinant of the matrix of the last Sqrt or SpecifyPopulation.</summary>
        public double SqrDeterminant()
        {
            return sqrtDeterminant;
        }

        /// <summary>x[0..n-1] drawn from the population.</summary>
        public void RandomVector(double[] x, int n)
        {
            double d2 = 0.0;
            InstantRandomVectorEx(n, x, populationMean, populationSqrt, ref d2);
        }

        /// <summary>x = mean + L z with z standard normal; d2 = z'z.</summary>
        public void InstantRandomVectorEx(int n, double[] x, double[] mean, double[] sqrt, ref double d2)
        {
            double[] z = new double[n];
            d2 = 0.0;
            for (int i = 0; i < n; i++)
            {
                z[i] = NextNormal();
                d2 += z[i] * z[i];
            }
            for (int i = n - 1; i >= 0; i--)
            {
                double s = 0.0;
                for (int j = 0; j <= i; j++) s += sqrt[i * (i + 1) / 2 + j] * z[j];
                x[i] = mean[i] + s;
            }
        }

        /// <summary>
        /// The Cholesky factor of a packed matrix, in place; rank counts the pivots that are
        /// positive (a column with no positive pivot is set to 0), sqrtDet is the product of the pivots.
        /// </summary>
        public void InstantSqrt(int n, double[] packed, ref int rank, ref double sqrtDet)
        {
            rank = 0;
            sqrtDet = 1.0;
            for (int j = 0; j < n; j++)
            {
                int jj = j * (j + 1) / 2;
                double d = packed[jj + j];
                for (int k = 0; k < j; k++) d -= packed[jj + k] * packed[jj + k];
                double pivot = d > 1e-14 * Math.Max(1.0, Math.Abs(packed[jj + j])) ? Math.Sqrt(d) : 0.0;
                if (pivot > 0.0) rank++;
                sqrtDet *= pivot;
                packed[jj + j] = pivot;
                for (int i = j + 1; i < n; i++)
                {
                    int ii = i * (i + 1) / 2;
                    double s = packed[ii + j];
                    for (int k = 0; k < j; k++) s -= packed[ii + k] * packed[jj + k];
                    packed[ii + j] = pivot > 0.0 ? s / pivot : 0.0;
                }
            }
        }

        /// <summary>x := L^-1 x for a packed lower triangular L; ierr 1 when L is singular.</summary>
        public void InstantSolve(int n, double[] sqrt, double[] x, ref int ierr)
        {
            ierr = 0;
            for (int i = 0; i < n; i++)
            {
                int ii = i * (i + 1) / 2;
                double s = x[i];
                for (int j = 0; j < i; j++) s -= sqrt[ii + j] * x[j];
                if (sqrt[ii + i] == 0.0)
                {
                    ierr = 1;
                    return;
                }
                x[i] = s / sqrt[ii + i];
            }
        }

        /// <summary>The squared Mahalanobis distance of x from mean, given the Cholesky factor of the covariances.</summary>
        public void MahalanobisD2(int n, double[] sqrt, double[] mean, double[] x, ref double d2, ref int ierr)
        {
            double[] r = new double[n];
            for (int i = 0; i < n; i++) r[i] = x[i] - mean[i];
            InstantSolve(n, sqrt, r, ref ierr);
            d2 = 0.0;
            for (int i = 0; i < n; i++) d2 += r[i] * r[i];
        }

        /// <summary>
        /// Inverts a packed symmetric positive definite matrix in place (work: n values); rank is the
        /// number of pivots at or below tol (0 when the inversion succeeded); sqrtDet as InstantSqrt.
        /// </summary>
        public void ChversInPlace(int n, double[] packed, double[] work, ref double sqrtDet, double tol, ref int rank)
        {
            double[] l = (double[])packed.Clone();
            int full = 0;
            InstantSqrt(n, l, ref full, ref sqrtDet);
            rank = 0;
            for (int i = 0; i < n; i++) if (l[i * (i + 1) / 2 + i] <= tol) rank++;
            if (rank != 0) return;
            for (int c = 0; c < n; c++)
            {
                for (int i = 0; i < n; i++) work[i] = i == c ? 1.0 : 0.0;
                int ierr = 0;
                InstantSolve(n, l, work, ref ierr);
                for (int i = n - 1; i >= 0; i--)
                {
                    double s = work[i];
                    for (int j = i + 1; j < n; j++) s -= l[j * (j + 1) / 2 + i] * work[j];
                    work[i] = s / l[i * (i + 1) / 2 + i];
                }
                for (int i = c; i < n; i++) packed[i * (i + 1) / 2 + c] = work[i];
            }
        }

        /// <summary>y = S v for a packed symmetric S.</summary>
        public void SVMult(int n, double[] packed, double[] v, double[] y)
        {
            for (int i = 0; i < n; i++)
            {
                double s = 0.0;
                for (int j = 0; j < n; j++) s += packed[i >= j ? i * (i + 1) / 2 + j : j * (j + 1) / 2 + i] * v[j];
                y[i] = s;
            }
        }

        /// <summary>
        /// The sample covariances (packed, divisor n) and means of n cases drawn from N(mean,
        /// covariances) of p variables, written over the arguments; returns 0. The population of
        /// RandomVector (the sampler's steps) stays as it was.
        /// </summary>
        public int RandomMoments(double[] covariances, double[] mean, int p, int n)
        {
            double[] x = new double[p], d = new double[p], m = new double[p], c = new double[p * (p + 1) / 2];
            double[] sqrt = new double[c.Length], mu = (double[])mean.Clone();
            Array.Copy(covariances, sqrt, sqrt.Length);
            int rank = 0;
            double sqrtDet = 0.0, d2 = 0.0;
            InstantSqrt(p, sqrt, ref rank, ref sqrtDet);
            for (int k = 1; k <= n; k++)
            {
                InstantRandomVectorEx(p, x, mu, sqrt, ref d2);
                for (int i = 0; i < p; i++)
                {
                    d[i] = x[i] - m[i];
                    m[i] += d[i] / k;
                }
                for (int i = 0; i < p; i++)
                    for (int j = 0; j <= i; j++) c[i * (i + 1) / 2 + j] += d[i] * (x[j] - m[j]);
            }
            for (int i = 0; i < p; i++)
            {
                mean[i] = m[i];
                for (int j = 0; j <= i; j++) covariances[i * (i + 1) / 2 + j] = c[i * (i + 1) / 2 + j] / n;
            }
            return 0;
        }
    }
}
