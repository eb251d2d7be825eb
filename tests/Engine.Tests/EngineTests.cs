/*
 * Fits small structural models with CEngine and checks the results against values worked out
 * independently, mostly with MathNet matrices. Each test makes an engine with NewEngine, sets
 * options, starts a group with NextgroupCommand, supplies raw data or packed sample moments, and
 * adds model elements with SpecifyElement. It then fits with Fit, which runs CovPart2,
 * FitDefaultModels and FitModelByNumber in that order. Archived reads one element of an archived
 * matrix of group 1 by variable names. Cases makes the same normal data on every run for a given
 * seed.
 */
using System;
using System.IO;
using System.Linq;
using MathNet.Numerics.LinearAlgebra;
using Xunit;

public class EngineTests
{
	/// <summary>n cases of normal deviates (a fixed linear congruential stream and Box-Muller) mapped by make.</summary>
	internal static double[][] Cases(int n, int seed, Func<double[], double[]> make)
	{
		// The seed is the generator's whole starting state, so equal seeds give equal cases.
		ulong state = (ulong)seed;
		// A 64-bit linear congruential step (ulong multiplication wraps modulo 2^64); the top 53
		// bits plus 0.5, divided by 2^53, give a value strictly between 0 and 1, never 0, so the
		// Log in Normal stays finite.
		double Uniform() { state = state * 6364136223846793005UL + 1442695040888963407UL; return ((state >> 11) + 0.5) / 9007199254740992.0; }
		// Box-Muller with the cosine only, using two uniforms for each normal deviate.
		double Normal() => Math.Sqrt(-2.0 * Math.Log(Uniform())) * Math.Cos(2.0 * Math.PI * Uniform());
		// Every case draws six deviates whatever make uses, so case i depends only on the seed and
		// i.
		return Enumerable.Range(0, n).Select(i => make(Enumerable.Range(0, 6).Select(k => Normal()).ToArray())).ToArray();
	}

	internal static CEngine NewEngine(string name)
	{
		CEngine ce = new CEngine(Path.Combine(Path.GetTempPath(), "EngineTests_" + name));
		// CovPart1 must succeed before any option or group is given.
		Assert.Equal(0, ce.CovPart1());
		return ce;
	}

	internal static int Fit(CEngine ce, int model = 1)
	{
		Assert.Equal(0, ce.CovPart2());
		Assert.Equal(0, ce.FitDefaultModels());
		// Returns the fit's code instead of asserting it, so the unidentified-model test can
		// expect -6.
		return ce.FitModelByNumber(model, null, null, null, null);
	}

	/// <summary>Element (row, column) of archived matrix k of group 1, by variable names.</summary>
	internal static double Archived(CEngine ce, int k, string row, string column, int contents = 0)
	{
		int shape = 0, nr = 0, nc = 0;
		// The shape and dimensions come first, to size the buffers.
		Assert.Equal(0, ce.GetShape(1, k, ref shape, ref nr, ref nc));
		double[] v = new double[nr * nc];
		int[] rows = new int[nr], cols = new int[nc];
		// contents 0 gives the estimates; the bootstrap test also reads 1, which is compared with
		// the standard error, and 2 and 3, which bracket the estimate.
		Assert.Equal(0, ce.GetArchivedMatrixW(1, k, contents, v, rows, cols));
		// The row and column lists hold variable numbers shifted by needmo(1), so the names are
		// turned into numbers and shifted the same way before the search.
		int offset = ce.needmo(1);
		// A null column takes the first column, for matrices read by row name only.
		int i = Array.IndexOf(rows, ce.VariableNumberW(row, 1) + offset), j = Array.IndexOf(cols, column == null ? cols[0] : ce.VariableNumberW(column, 1) + offset);
		// Symmetric matrices are packed by rows of the lower triangle, so (i, j) = (2, 1) sits at
		// 2*3/2 + 1 = 4; other shapes are read row-major at i*nc + j.
		return shape == CArchivedMatrix.ShapeSymmetric ? v[Math.Max(i, j) * (Math.Max(i, j) + 1) / 2 + Math.Min(i, j)] : v[i * nc + j];
	}

	[Fact]
	public void RegressionByMaximumLikelihoodGivesLeastSquaresAndTheResidualVarianceWithDivisorN()
	{
		// y = 1 + 2 z0 - z1 + 0.7 z2, with x1 = z0 and x2 = 0.5 z0 + z1.
		double[][] data = Cases(60, 7, z => new[] { z[0], 0.5 * z[0] + z[1], 1.0 + 2.0 * z[0] - z[1] + 0.7 * z[2] });
		CEngine ce = NewEngine("regression");
		ce.NextgroupCommand();
		ce.PutRawData(new[] { "x1", "x2", "y" }, data);
		ce.SpecifyElement(1, "y", "x1", "", 0, 0);
		ce.SpecifyElement(1, "y", "x2", "", 0, 0);
		ce.SpecifyElement(1, "y", "e", "", 1, 1);
		Assert.Equal(0, Fit(ce));

		// The design matrix has a column of ones, so b[0] is the intercept and b[1] and b[2] are
		// the slopes the engine must match.
		Matrix<double> x = Matrix<double>.Build.Dense(60, 3, (i, j) => j == 0 ? 1.0 : data[i][j - 1]);
		Vector<double> y = Vector<double>.Build.Dense(60, i => data[i][2]);
		Vector<double> b = (x.Transpose() * x).Solve(x.Transpose() * y);
		double ssr = (y - x * b).DotProduct(y - x * b);
		Assert.Equal(b[1], Archived(ce, 0, "y", "x1"), 8);
		Assert.Equal(b[2], Archived(ce, 0, "y", "x2"), 8);
		// The ML error variance divides the residual sum of squares by n = 60, not by n - 3.
		Assert.Equal(ssr / 60.0, Archived(ce, 1, "e", "e"), 8);
		Assert.Equal(0.0, ce.MinimumDiscrepancy(), 6);
		Assert.Equal(0, ce.DegreesOfFreedom());
	}

	[Fact]
	public void SaturatedModelWithMeansHasZeroDiscrepancyAndDegreesOfFreedomAndSampleMeans()
	{
		double[][] data = Cases(40, 3, z => new[] { 2.0 + z[0], -1.0 + 0.3 * z[0] + z[1], 0.5 + z[0] - z[1] + z[2] });
		CEngine ce = NewEngine("saturated");
		// Set before the group starts, so the fit includes means and intercepts.
		ce.MeansAndIntercepts();
		ce.NextgroupCommand();
		ce.PutRawData(new[] { "x1", "x2", "y" }, data);
		ce.SpecifyElement(1, "y", "x1", "", 0, 0);
		ce.SpecifyElement(1, "y", "x2", "", 0, 0);
		ce.SpecifyElement(1, "y", "e", "", 1, 1);
		ce.SpecifyElement(3, "x1", null, "", 0, 0);
		ce.SpecifyElement(3, "x2", null, "", 0, 0);
		ce.SpecifyElement(4, "y", null, "", 0, 0);
		Assert.Equal(0, Fit(ce));
		Assert.Equal(0, ce.DegreesOfFreedom());
		Assert.Equal(0.0, ce.MinimumDiscrepancy(), 6);
		// The mean of x1 is read from matrix 0 under the column "%" and must equal the sample
		// mean.
		Assert.Equal(data.Average(r => r[0]), Archived(ce, 0, "x1", "%"), 8);
		Assert.Equal(0.0, ce.CMinSaturated(), 10);
	}

	/// <summary>Covariances of four indicators of one factor with these loadings and unique variances.</summary>
	private static double[] OneFactorCovariances(double[] loading, double[] unique)
	{
		int p = loading.Length;
		// The lower triangle is packed by rows, so p = 4 gives 10 entries.
		double[] c = new double[p * (p + 1) / 2];
		for (int i = 0; i < p; i++)
			for (int j = 0; j <= i; j++) c[i * (i + 1) / 2 + j] = loading[i] * loading[j] + (i == j ? unique[i] : 0.0);
		return c;
	}

	private static CEngine OneFactor(string name, double[] covariances, Action<CEngine> method)
	{
		CEngine ce = NewEngine(name);
		method(ce);
		ce.NextgroupCommand();
		ce.zz_InputUnbiasedMoments(0);
		ce.PutSampleMomentsW(new[] { "a", "b", "c", "d" }, covariances, null, 200);
		// Fixing the factor variance at 1 sets its scale; the sign of the loadings is still free,
		// hence Math.Abs below.
		ce.SpecifyElement(2, "F", "F", "", 1.0, 1);
		foreach (string v in new[] { "a", "b", "c", "d" })
		{
			ce.SpecifyElement(1, v, "F", "", 0, 0);
			ce.SpecifyElement(1, v, "e" + v, "", 1, 1);
		}
		return ce;
	}

	[Fact]
	public void OneFactorModelRecoversTheLoadingsByMaximumLikelihoodGlsAndUls()
	{
		double[] loading = { 0.9, 0.8, 0.7, 1.2 }, unique = { 0.3, 0.5, 0.4, 0.6 };
		foreach (Action<CEngine> method in new Action<CEngine>[] { e => e.MaximumLikelihood(), e => e.GeneralizedLeastSquares(), e => e.UnweightedLeastSquares() })
		{
			CEngine ce = OneFactor("onefactor", OneFactorCovariances(loading, unique), method);
			Assert.Equal(0, Fit(ce));
			// Four variables give 10 moments; less 8 parameters (four loadings and four unique
			// variances), that leaves 2.
			Assert.Equal(2, ce.DegreesOfFreedom());
			Assert.Equal(0.0, ce.MinimumDiscrepancy(), 8);
			string[] v = { "a", "b", "c", "d" };
			for (int i = 0; i < 4; i++)
			{
				Assert.Equal(loading[i], Math.Abs(Archived(ce, 0, v[i], "F")), 6);
				Assert.Equal(unique[i], Archived(ce, 1, "e" + v[i], "e" + v[i]), 6);
			}
		}
	}

	[Fact]
	public void GlsAndUlsChiSquaresAreTheirDiscrepanciesAtTheEstimates()
	{
		double[] c = OneFactorCovariances(new[] { 0.9, 0.8, 0.7, 1.2 }, new[] { 0.3, 0.5, 0.4, 0.6 });
		// Entry 6 is (d, a), since 3*4/2 + 0 = 6; raising it by 0.15 makes the one-factor model
		// misfit.
		c[6] += 0.15;
		// Unpacks the moments into the full symmetric 4 x 4 S with the same index rule.
		Matrix<double> s = Matrix<double>.Build.Dense(4, 4, (i, j) => c[Math.Max(i, j) * (Math.Max(i, j) + 1) / 2 + Math.Min(i, j)]);
		foreach (bool gls in new[] { true, false })
		{
			CEngine ce = OneFactor("lsfit", c, e => { if (gls) e.GeneralizedLeastSquares(); else e.UnweightedLeastSquares(); });
			// Asks for the implied moments, which are read below from archived matrix 10 as sigma.
			ce.zz_Impliedmoments(1);
			Assert.Equal(0, Fit(ce));
			string[] v = { "a", "b", "c", "d" };
			Matrix<double> sigma = Matrix<double>.Build.Dense(4, 4, (i, j) => Archived(ce, 10, v[i], v[j]));
			// GLS weights by the inverse of S, ULS by the identity.
			Matrix<double> w = gls ? s.Inverse() : Matrix<double>.Build.DenseIdentity(4);
			Matrix<double> r = w * (s - sigma);
			// The discrepancy is N times half the trace of (W(S - sigma))², with N = 200; the next
			// line makes sure the model really misfits.
			Assert.Equal(200.0 * 0.5 * (r * r).Trace(), ce.MinimumDiscrepancy(), 8);
			Assert.True(ce.MinimumDiscrepancy() > 0.1);
		}
	}

	[Fact]
	public void EqualLabelsInTwoGroupsMakeOneParameterAtTheWeightedLeastSquaresSolution()
	{
		CEngine ce = NewEngine("twogroups");
		// The two groups have different slopes; the same label b on both paths makes one shared
		// weight.
		double[][][] data = { Cases(50, 11, z => new[] { z[0], 0.8 * z[0] + z[1] }), Cases(70, 12, z => new[] { 1.5 * z[0], 0.4 * z[0] + 2.0 * z[1] }) };
		for (int g = 0; g < 2; g++)
		{
			ce.NextgroupCommand();
			ce.PutRawData(new[] { "x", "y" }, data[g]);
			ce.SpecifyElement(1, "y", "x", "b", 0, 0);
			ce.SpecifyElement(1, "y", "e", "", 1, 1);
		}
		Assert.Equal(0, Fit(ce));
		// Three moments per group give 6; b, two x variances and two error variances make 5
		// parameters, which leaves 1.
		Assert.Equal(1, ce.DegreesOfFreedom());
		double num = 0.0, den = 0.0;
		double b = Archived(ce, 0, "y", "x");
		for (int g = 0; g < 2; g++)
		{
			double n = data[g].Length, mx = data[g].Average(r => r[0]), my = data[g].Average(r => r[1]);
			double sxx = data[g].Sum(r => (r[0] - mx) * (r[0] - mx)) / n, sxy = data[g].Sum(r => (r[0] - mx) * (r[1] - my)) / n, syy = data[g].Sum(r => (r[1] - my) * (r[1] - my)) / n;
			// Each group's residual variance at the common b, which is the ML value for that b.
			double psi = syy - 2.0 * b * sxy + b * b * sxx;
			num += n * sxy / psi;
			den += n * sxx / psi;
		}
		// At the solution, b is the precision-weighted mean: the sum of n sxy/psi over the sum of
		// n sxx/psi.
		Assert.Equal(num / den, b, 8);
	}

	[Fact]
	public void UnidentifiedModelIsReportedAsMinusSix()
	{
		CEngine ce = OneFactor("unidentified", OneFactorCovariances(new[] { 0.9, 0.8, 0.7, 1.2 }, new[] { 0.3, 0.5, 0.4, 0.6 }), e => { });
		// Three more free covariances make 11 parameters for 10 moments, so the fit fails with -6.
		ce.SpecifyElement(2, "a", "b", "", 0, 0);
		ce.SpecifyElement(2, "c", "d", "", 0, 0);
		ce.SpecifyElement(2, "a", "c", "", 0, 0);
		Assert.Equal(-6, Fit(ce));
	}

	[Fact]
	public void MisfittingModelIsFittedAndObservedInfoGivesStandardErrorsFromTheSecondDerivatives()
	{
		// Var(x) fixed at 1 while the sample's is 2: the model misfits (its curvature in b is twice the
		// information), b = 1/2, and the sampling variance of b is 1/80 from the observed information,
		// 1/40 from the expected one.
		foreach (bool observed in new[] { false, true })
		{
			CEngine ce = NewEngine("observedinfo");
			ce.zz_ObservedInfo(observed ? 1 : 0);
			ce.NextgroupCommand();
			ce.zz_InputUnbiasedMoments(0);
			// The packed moments are Var(x) = 2, Cov = 1 and Var(y) = 3, with N = 100.
			ce.PutSampleMomentsW(new[] { "x", "y" }, new[] { 2.0, 1.0, 3.0 }, null, 100);
			ce.SpecifyElement(2, "x", "x", "", 1.0, 1);
			ce.SpecifyElement(1, "y", "x", "", 0, 0);
			ce.SpecifyElement(1, "y", "e", "", 1, 1);
			Assert.Equal(0, Fit(ce));
			Assert.Equal(0.5, Archived(ce, 0, "y", "x"), 6);
			// Parameter 1 is b here; its standard error is sqrt(1/80) with observed information
			// and sqrt(1/40) with expected information.
			Assert.Equal(Math.Sqrt(observed ? 1 / 80.0 : 1 / 40.0), ce.ParameterStandardErrorW(1), 5);
		}
	}

	[Fact]
	public void BootstrapWithAFixedSeedIsRepeatable()
	{
		double[] se = new double[2];
		for (int run = 0; run < 2; run++)
		{
			CEngine ce = NewEngine("bootstrap");
			// 40 bootstrap samples from seed 123, with 90% intervals.
			ce.zz_Bootstrap(40);
			ce.zz_Seed(123);
			ce.zz_Confidencepc(90);
			ce.NextgroupCommand();
			ce.PutRawData(new[] { "x", "y" }, Cases(80, 5, z => new[] { z[0], 0.6 * z[0] + z[1] }));
			ce.SpecifyElement(1, "y", "x", "", 0, 0);
			ce.SpecifyElement(1, "y", "e", "", 1, 1);
			Assert.Equal(0, Fit(ce));
			// contents 1 is b's bootstrap standard error, which must lie within a factor of two of
			// the ML one.
			se[run] = Archived(ce, 0, "y", "x", 1);
			Assert.InRange(se[run], 0.5 * ce.ParameterStandardErrorW(1), 2.0 * ce.ParameterStandardErrorW(1));
			// contents 2 and 3 are the lower and upper bounds around the estimate.
			Assert.True(Archived(ce, 0, "y", "x", 2) < Archived(ce, 0, "y", "x") && Archived(ce, 0, "y", "x") < Archived(ce, 0, "y", "x", 3));
		}
		// The equality is exact, because the same seed must replay the same bootstrap samples.
		Assert.Equal(se[0], se[1]);
	}

	[Fact]
	public unsafe void UserDefinedEstimandIsBootstrappedThroughTheCallbacks()
	{
		CEngine ce = NewEngine("estimand");
		ce.zz_Bootstrap(30);
		ce.zz_Seed(7);
		ce.NextgroupCommand();
		ce.PutRawData(new[] { "x", "y" }, Cases(60, 9, z => new[] { z[0], 0.5 * z[0] + z[1] }));
		ce.SpecifyElement(1, "y", "x", "", 0, 0);
		ce.SpecifyElement(1, "y", "e", "", 1, 1);
		Assert.Equal(0, ce.CovPart2());
		Assert.Equal(0, ce.FitDefaultModels());
		int calls = 0;
		// Reports an estimand matrix of 0 rows and 0 columns.
		CEngine.FBootUserCallBack_InitializeDelegate init = (ref int rows, ref int columns) => { rows = columns = 0; return 0; };
		CEngine.FBootUserCallBack_CalculateEstimandDelegate calculate = (group, sample, count) =>
		{
			if (count == -1) return 1;
			int n = 0;
			ce.BootGetRegressionWeightsDimensions(ref n);
			double[] w = new double[n];
			ce.BootGetRegressionWeights(w, new int[n], new int[n]);
			// The estimand is written into resultMatrixTemp as twice the first regression weight.
			ce.resultMatrixTemp[0] = 2.0 * w[0];
			calls++;
			return 0;
		};
		// The label is given one character per call; after its 7 characters, the 0 ends it.
		CEngine.FBootUserCallBack_EstimandLabelDelegate label = (select, index, character, group) => character < 7 ? "twice b"[character] : 0;
		Assert.Equal(0, ce.FitModelByNumber(1, init, calculate, label, null));
		Assert.Equal(0, ce.CovPart4());
		ce.XmlOutput.Save();
		// The output is written by CovPart4 and Save; 32 calls means one for each of the 30
		// bootstrap samples and two others.
		Assert.Equal(2 + 30, calls);
		// The output file takes the engine's path with the .ZenraraOutput extension.
		var doc = System.Xml.Linq.XDocument.Load(Path.Combine(Path.GetTempPath(), "EngineTests_estimand.ZenraraOutput"));
		// Where the output viewer looks: the model's bootstrap summary, and each table in the group's bootstrap "scalars".
		Func<System.Xml.Linq.XElement, string, System.Xml.Linq.XElement> child = (e, ntype) => e.Elements("div").First(d => (string)d.Attribute("ntype") == ntype);
		var model = doc.Descendants("div").First(d => (string)d.Attribute("ntype") == "model");
		child(child(model, "bootstrap"), "bootstrapsummary");
		var se = child(child(child(child(model, "group"), "bootstrap"), "bootstrapstandarderrors"), "scalars").Descendants("tr")
			.Select(r => r.Elements().Select(c => (string)c).ToArray()).Where(c => c.Length > 3 && c[1] != "SE").ToList();
		double b = double.Parse(se.First(c => c[2] == "x")[3]), twice = double.Parse(se.First(c => c[0] == "twice b")[3]);
		// The estimand row's fourth cell must be twice b's, to two decimals, since each bootstrap
		// estimand is twice that sample's b.
		Assert.Equal(2.0 * b, twice, 2);
	}
}
