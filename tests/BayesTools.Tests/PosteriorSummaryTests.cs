using Bayes2;
using Xunit;

namespace BayesTools.Tests
{
    /// <summary>The posterior summaries of the Bayes window and of the derived and custom estimands.</summary>
    public class PosteriorSummaryTests
    {
        [Fact]
        public void BatchMeansGivesTheStandardErrorOfTheBatchMeans()
        {
            // Four batches of three draws whose means are 0, 1, 2 and 3; the last draw is left over.
            double[] x = { 0, 0, 0, 1, 1, 1, 2, 2, 2, 3, 3, 3, 99 };
            double se = Bayes2Class.BatchMeans(13, x, 4);
            // SD of 0..3 is sqrt(5/3); divided by sqrt(4).
            Assert.Equal(System.Math.Sqrt(5.0 / 3.0) / 2.0, se, 12);
            Assert.True(double.IsNaN(Bayes2Class.BatchMeans(3, x, 4)));
        }

        [Fact]
        public void AutocorrelationOfLagKIsInPlaceKMinusOne()
        {
            double[] x = { 1, -1, 1, -1, 1, -1, 1, -1, 1, -1 };
            double[] r = new double[3];
            Assert.Equal(0, Bayes2Class.Autocorrelation(10, 3, x, r));
            Assert.Equal(-0.9, r[0], 12);
            Assert.Equal(0.8, r[1], 12);
            Assert.Equal(-0.7, r[2], 12);
            // A constant chain has no autocorrelation to report.
            Assert.Equal(1, Bayes2Class.Autocorrelation(4, 2, new double[] { 2, 2, 2, 2 }, r));
            Assert.Equal(0, r[0]);
        }

        [Fact]
        public void SampleMomentsStartAfterBurnInAndArePackedByRows()
        {
            float[,] archive = { { 100, 100 }, { 1, 2 }, { 2, 4 }, { 3, 9 } };
            double[] cov = new double[3];
            double[] means = new double[2];
            Assert.Equal(0, Bayes2Class.SampleMomentsFromArray(1, 3, 2, archive, cov, means));
            Assert.Equal(new[] { 2.0, 5.0 }, means);
            // (1,1), (2,1), (2,2) with the n - 1 divisor.
            Assert.Equal(1.0, cov[0], 12);
            Assert.Equal(3.5, cov[1], 12);
            Assert.Equal(13.0, cov[2], 12);
        }

        [Fact]
        public void UnivariateStatisticsGiveTheSumsThatSkewnessAndKurtosisTake()
        {
            double[] x = { -2, -0.5, 0, 1, 4 };
            double mean = 0, sd = 0, sum3 = 0, sum4 = 0, min = 0, max = 0, r1 = 0, r2 = 0, r3 = 0;
            Assert.Equal(0, Bayes2Class.UnivariateStatistics(5, x, ref mean, ref sd, ref sum3, ref sum4, ref min, ref max, ref r1, ref r2, ref r3));
            Assert.Equal(0.5, mean, 12);
            double s2 = 6.25 + 1 + 0.25 + 0.25 + 12.25;
            Assert.Equal(System.Math.Sqrt(s2 / 4), sd, 12);
            Assert.Equal(-15.625 - 1 - 0.125 + 0.125 + 42.875, sum3, 9);
            Assert.Equal(-2, min);
            Assert.Equal(4, max);
            // Regions x < -1, -1 < x < 0, x > 1.
            Assert.Equal(0.2, r1, 12);
            Assert.Equal(0.2, r2, 12);
            Assert.Equal(0.2, r3, 12);
        }
    }
}
