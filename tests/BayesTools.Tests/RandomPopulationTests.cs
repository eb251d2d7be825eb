using System;
using Xunit;
using ZenvoNix;

namespace BayesTools.Tests
{
    /// <summary>Normal populations of the random generator: data simulation's cases and the fit summary's replicate moments.</summary>
    public class RandomPopulationTests
    {
        /// <summary>Means and packed covariances (divisor n) of cases drawn as CDataSimulator.WriteOneFile draws them.</summary>
        private static void Moments(CZenraraRanGen rang, int n, double[] mean, double[] cov)
        {
            double[] x = new double[2];
            double[,] s = new double[n, 2];
            for (int c = 0; c < n; c++)
            {
                rang.RandomVector(x, 2);
                s[c, 0] = x[0];
                s[c, 1] = x[1];
                mean[0] += x[0] / n;
                mean[1] += x[1] / n;
            }
            for (int c = 0; c < n; c++)
            {
                cov[0] += (s[c, 0] - mean[0]) * (s[c, 0] - mean[0]) / n;
                cov[1] += (s[c, 1] - mean[1]) * (s[c, 0] - mean[0]) / n;
                cov[2] += (s[c, 1] - mean[1]) * (s[c, 1] - mean[1]) / n;
            }
        }

        [Fact]
        public void SimulatedCasesHaveThePopulationsMomentsAndReplicateMomentsLeaveThePopulation()
        {
            CZenraraRanGen rang = new CZenraraRanGen();
            rang.Initialize(20);
            // Covariances packed by rows (4; 1.2, 1), means 10 and -5; as CDataSimulator passes them.
            double[] cov = { 4, 1.2, 1 };
            rang.SpecifyPopulation(cov, new[] { 10.0, -5.0 });
            double[] m = new double[2], c = new double[3];
            Moments(rang, 20000, m, c);
            Assert.Equal(10.0, m[0], 1);
            Assert.Equal(-5.0, m[1], 1);
            Assert.InRange(c[0], 3.8, 4.2);
            Assert.InRange(c[1], 1.1, 1.3);
            Assert.InRange(c[2], 0.95, 1.05);

            // The fit summary's replicate data set (RandomMoments) of another population, written over its arguments ...
            double[] rc = { 1, 0, 9 }, rm = { 0, 100 };
            Assert.Equal(0, rang.RandomMoments(rc, rm, 2, 20000));
            Assert.Equal(0.0, rm[0], 1);
            Assert.InRange(rm[1], 99.9, 100.1);
            Assert.InRange(rc[2], 8.6, 9.4);
            // ... leaves the population of the sampler's steps as it was.
            m = new double[2];
            c = new double[3];
            Moments(rang, 20000, m, c);
            Assert.Equal(10.0, m[0], 1);
            Assert.InRange(c[0], 3.8, 4.2);
        }
    }
}
