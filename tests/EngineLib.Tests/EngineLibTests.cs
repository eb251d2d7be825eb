/*
 * Runs the estimation engine on a six-indicator, two-factor example and checks its results against
 * values computed independently in the tests. ExampleData finds the shared CSV by walking up from
 * the test binary, and ExampleModel builds and fits the equation-form model that the other tests
 * reuse. The tests compare sample covariances with Pearson correlation, the reported chi-square
 * with the maximum likelihood discrepancy, an XML-built model with the equation-built one, and the
 * analytic gradient with finite differences. Every engine is initialized with its own file name
 * under the temp directory, so each test's output stays separate.
 */
using System;
using System.IO;
using System.Linq;
using MathNet.Numerics.LinearAlgebra;
using PXMLPersist;
using SyleLia;
using Xunit;

public class EngineLibTests
{
	/// <summary>
	/// Column order in the CSV; the chi-square test uses it to line up the engine's implied matrix
	/// with the data columns.
	/// </summary>
	private static readonly string[] Observed = { "visperc", "cubes", "lozenges", "paragrap", "sentence", "wordmean" };

	/// <summary>The example's data file (examples/UserProgram/ExampleData.csv).</summary>
	internal static string ExampleData()
	{
		DirectoryInfo d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
		while (!Directory.Exists(Path.Combine(d.FullName, "examples"))) d = d.Parent;
		return Path.Combine(d.FullName, "examples", "UserProgram", "ExampleData.csv");
	}

	/// <summary>The example's two-factor model, fitted.</summary>
	internal static ZenraraEngine ExampleModel(string name)
	{
		ZenraraEngine sem = new ZenraraEngine();
		sem.Initialize(Path.Combine(Path.GetTempPath(), name + ".amw"));
		// ImpliedCovariances must be requested before fitting for the tests to read it afterwards
		// with GetEstimates.
		sem.NeedEstimates(ZenraraEngine.TMatrixID.ImpliedCovariances);
		sem.BeginGroup(ExampleData());
		// The "(1)" weights on visperc and paragrap fix each factor's scale, and every error path
		// is fixed at 1.
		sem.AStructure("visperc = (1) spatial + (1) err_v");
		sem.AStructure("cubes = spatial + (1) err_c");
		sem.AStructure("lozenges = spatial + (1) err_l");
		sem.AStructure("paragrap = (1) verbal + (1) err_p");
		sem.AStructure("sentence = verbal + (1) err_s");
		sem.AStructure("wordmean = verbal + (1) err_w");
		// FitModel returns 0 on a successful fit; any other code fails the test here instead of in
		// a later assertion.
		Assert.Equal(0, sem.FitModel(1));
		return sem;
	}

	/// <summary>
	/// The d-separation window asks for the sample covariances with no model fitted (iterations 0);
	/// their correlation is the data's Pearson correlation.
	/// </summary>
	[Fact]
	public void SampleCovariancesAreAvailableWithoutAFit()
	{
		ZenraraEngine sem = new ZenraraEngine();
		sem.Initialize(Path.Combine(Path.GetTempPath(), "EngineLibSample.amw"));
		sem.GenerateDefaultCovariances(false);
		// With zero iterations nothing is estimated, so the requested matrix can only hold sample
		// moments.
		sem.Iterations(0);
		sem.NeedEstimates(ZenraraEngine.TMatrixID.zenrara_DIC);
		sem.BeginGroup(ExampleData());
		sem.Var("visperc");
		sem.Var("cubes");
		double[,] c = null;
		sem.GetEstimates(ZenraraEngine.TMatrixID.zenrara_DIC, ref c, 1);
		sem.Dispose();
		string[] header = File.ReadAllLines(ExampleData())[0].Split(',');
		double[][] rows = File.ReadAllLines(ExampleData()).Skip(1).Select(l => l.Split(',').Select(double.Parse).ToArray()).ToArray();
		double[] x = rows.Select(r => r[Array.IndexOf(header, "visperc")]).ToArray(), y = rows.Select(r => r[Array.IndexOf(header, "cubes")]).ToArray();
		double r0 = MathNet.Numerics.Statistics.Correlation.Pearson(x, y);
		// Comparing correlations rather than raw covariances cancels whichever divisor (n or n-1)
		// the engine uses, because it divides out in c01/sqrt(c00*c11).
		Assert.Equal(r0, c[0, 1] / Math.Sqrt(c[0, 0] * c[1, 1]), 8);
	}

	[Fact]
	public void ExampleModelFitsWithTheMaximumLikelihoodChiSquareOfItsImpliedMoments()
	{
		ZenraraEngine sem = ExampleModel("EngineLibExample");
		string[] lines = File.ReadAllLines(ExampleData());
		double[][] x = lines.Skip(1).Select(l => l.Split(',').Select(double.Parse).ToArray()).ToArray();
		int n = x.Length;
		Matrix<double> data = Matrix<double>.Build.Dense(n, 6, (i, j) => x[i][j]);
		Vector<double> mean = data.ColumnSums() / n;
		// Sample covariance with divisor n, which is what the maximum likelihood discrepancy below
		// expects.
		Matrix<double> s = Matrix<double>.Build.Dense(6, 6, (i, j) => Enumerable.Range(0, n).Sum(k => (x[k][i] - mean[i]) * (x[k][j] - mean[j])) / n);
		double[,] implied = null;
		string[] names = null;
		sem.GetEstimates(ZenraraEngine.TMatrixID.ImpliedCovariances, ref implied);
		sem.RowNames(ZenraraEngine.TMatrixID.ImpliedCovariances, ref names);
		// RowNames may order variables differently from the CSV, so each observed name is mapped
		// to its row in the implied matrix.
		int[] order = Observed.Select(v => Array.IndexOf(names, v)).ToArray();
		Matrix<double> sigma = Matrix<double>.Build.Dense(6, 6, (i, j) => implied[order[i], order[j]]);
		// ML chi-square n(log|Σ| + tr(SΣ⁻¹) − log|S| − p) with p = 6 observed variables.
		double chi = n * (Math.Log(sigma.Determinant()) + (s * sigma.Inverse()).Trace() - Math.Log(s.Determinant()) - 6);
		// Six observed variables give 21 distinct moments; the model estimates 4 free loadings, 2
		// factor variances, 1 factor covariance and 6 error variances, 13 in all, leaving 21 − 13
		// = 8.
		Assert.Equal(8, sem.ce.DegreesOfFreedom());
		Assert.Equal(chi, sem.Cmin(), 6);
		Assert.Equal(ZenraraEngine.ChiSquareProbability(sem.Cmin(), 8), sem.P(), 12);
		sem.Dispose();
		// The text output file is checked after Dispose, so it has to exist once the engine is
		// released.
		Assert.True(File.Exists(sem.TextOutputFileName()));
	}

	[Fact]
	public void ModelFromXmlFitsLikeTheSameModelFromEquations()
	{
		CMultigroupModel m = new CMultigroupModel();
		CGroup g = m.AddGroup();
		g.Name = "Students";
		MiscZenraraTypes.CDatabaseFormat format = MiscZenraraTypes.CDatabaseFormat.Ascii;
		string file = ExampleData(), table = "", groupingVariable = "";
		object value = "";
		g.DataTable.SetDataTable(ref format, ref file, ref table, ref groupingVariable, ref value);
		foreach (string v in Observed) g.AddObserved().NameOrCaption = v;
		// Unobserved variables follow the six observed ones: spatial is 7, verbal 8, and err_v,
		// err_c, err_l, err_p, err_s, err_w are 9 to 14.
		foreach (string v in new[] { "spatial", "verbal" }.Concat(Observed.Select(o => "err_" + o.Substring(0, 1)))) g.AddUnobserved().NameOrCaption = v;
		void AddPath(int from, int to, string weight)
		{
			CElement p = g.AddPath();
			p.Index1 = from;
			p.Index2 = to;
			p.PutValue1NonNumericString(weight);
		}
		for (int i = 1; i <= 6; i++)
		{
			// Indicators 1–3 load on spatial (7) and 4–6 on verbal (8); the weights for i = 1 and
			// i = 4 are fixed at "1", matching the equation form, and the rest stay free.
			AddPath(i <= 3 ? 7 : 8, i, i == 1 || i == 4 ? "1" : "");
			// Error 8 + i feeds indicator i with a fixed weight of 1.
			AddPath(8 + i, i, "1");
		}
		CElement c = g.AddCovariance();
		c.Index1 = 7;
		c.Index2 = 8;
		CAnalysisProperties a = new CAnalysisProperties { DiscrepOption = "Ml", UseBiasOption = "ML" };
		CMultigroupModel copy = new CMultigroupModel();
		copy.InitializeFromXML(m.GetXML());
		// Round trip: reloading the model from its own XML must reproduce the same XML before that
		// copy is sent to the engine.
		Assert.Equal(m.GetXML(), copy.GetXML());

		ZenraraEngine sem = new ZenraraEngine();
		sem.Initialize(Path.Combine(Path.GetTempPath(), "EngineLibXml.amw"));
		sem.PutXML("<Model>" + a.GetXML() + copy.GetXML() + "</Model>");
		Assert.Equal(0, sem.FitModel(1));
		Assert.Equal("Students", sem.GetGroupName(1));
		ZenraraEngine same = ExampleModel("EngineLibEquations");
		Assert.Equal(same.Cmin(), sem.Cmin(), 8);
		Assert.Equal(same.GetEstimate(ZenraraEngine.TMatrixID.PathsMeansIntercepts, "wordmean", "verbal"), sem.GetEstimate(ZenraraEngine.TMatrixID.PathsMeansIntercepts, "wordmean", "verbal"), 8);
		sem.Dispose();
		same.Dispose();
	}

	[Fact]
	public void GradientOfEvaluate1IsTheDerivativeOfEvaluate0()
	{
		ZenraraEngine sem = ExampleModel("EngineLibGradient");
		double[] theta = null, gradient = null;
		sem.ParameterVector(ref theta);
		// Each parameter is scaled by a different factor (1.05, 1.10, ...) to leave the optimum,
		// where the gradient would be near zero and a poor test.
		double[] moved = theta.Select((t, k) => t * (1.0 + 0.05 * (k + 1))).ToArray();
		int status = 0;
		double fit = 0;
		sem.PutParameterVector(moved);
		sem.Evaluate1(ref status, ref fit, ref gradient);
		Assert.Equal(0, status);
		for (int k = 0; k < theta.Length; k++)
		{
			// Central difference with step 1e-5 scaled to the parameter's size; PutParameterValue
			// takes 1-based indices, hence k + 1.
			double h = 1e-5 * Math.Max(1.0, Math.Abs(moved[k])), up = 0, down = 0;
			sem.PutParameterValue(k + 1, moved[k] + h);
			sem.Evaluate0(ref status, ref up);
			sem.PutParameterValue(k + 1, moved[k] - h);
			sem.Evaluate0(ref status, ref down);
			// Restoring the value keeps the next parameter's difference taken around the same
			// moved point used for the analytic gradient.
			sem.PutParameterValue(k + 1, moved[k]);
			Assert.Equal((up - down) / (2 * h), gradient[k], 3);
		}
		sem.Dispose();
	}
}
