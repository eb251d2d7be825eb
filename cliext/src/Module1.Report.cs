/*
 * Fits one model and writes its results into the XML output. FitAndReportModel checks the degrees
 * of freedom and minimises through covan. It turns the Hessian into the covariance of the
 * estimates, adds chi-square notes and per-group fit measures, and then hands over to the
 * presentation and bootstrap steps. ScalarEstimates flattens each group's paths and covariances
 * into CEstimateRow records, which resou writes as tables. summa archives and shows the group
 * matrices and checks admissibility and stability. infout shows the covariances of the estimates
 * and the modification indices. WriteModelFitSection builds the fit tables across all fitted
 * models. These methods share ce.CurrentFitSpec, ce.CurrentTheta and ce.ThetaCovariance, which
 * FitAndReportModel sets and the later ones read, plus the static summaShow flag.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using MathNet.Numerics.LinearAlgebra;
using PXMLPackager3;

/// <summary>One scalar estimate of a group: its table, variables, value, parameter and archive place.</summary>
internal sealed class CEstimateRow
{
	public group_record g;
	/// <summary>
	/// table indexes EstimateTables; a and b are 1-based variable indices, because Add adds one;
	/// pref &gt; 0 is a 1-based free-parameter number into ThetaCovariance, and 0 marks a derived
	/// value with no standard error; matrix, row and col give the 0-based place in an archived
	/// matrix.
	/// </summary>
	public int table, a, b, itype, pref, matrix, row, col;
	public double value;
}

/// <summary>
/// Fitting one model (FitAndReportModel) and its output: estimates with standard errors, standardized
/// estimates, matrices, fit measures, modification indices and the bootstrap.
/// </summary>
internal partial class Module1
{
	/// <summary>
	/// The position in this array is CEstimateRow.table; resou gives the full
	/// Estimate/S.E./C.R./P/Label columns only to positions 0, 2, 3, 4 and 6.
	/// </summary>
	internal static readonly string[] EstimateTables = { "Regression Weights:", "Standardized Regression Weights:", "Means:", "Intercepts:", "Covariances:", "Correlations:", "Variances:", "Squared Multiple Correlations:" };

	/// <summary>The sample size that multiplies the discrepancy: N - G with unbiased moments, else N less the ChiCorrect value.</summary>
	internal static double EffectiveN(CEngine ce)
	{
		// Example: 200 cases in 2 groups with flag 58 set gives 198; without it, an igot[61] of 1
		// gives 199. This value scales both the parameter covariance and the modification indices.
		return ce.GotFlags[58] != 0 ? ce.glo_nstot - ce.glo_ngroup : ce.glo_nstot - ce.igot[61];
	}

	/// <summary>
	/// Fits model m: puts its constraints on the baseline parameters, minimises, and presents the
	/// results, then runs the bootstrap when one was asked for. Returns 0, 1 when the iteration
	/// limit was reached, 3 when the model cannot be evaluated, 6 when it is unidentified.
	/// </summary>
	internal unsafe static int FitAndReportModel(model m, int nth_baseline, List<CParameter> ParameterVectorBaseline, double* theta_L, double* th_baseline, int* int_baseline, CEngine.FBootUserCallBack_InitializeDelegate BootUserCallBack_Initialize, CEngine.FBootUserCallBack_CalculateEstimandDelegate BootUserCallBack_CalculateEstimand, CEngine.FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		// Clearing the identification flag and ThetaCovariance first means an early return leaves
		// no stale standard errors for resou or infout to use.
		ValidateBootstrapOptions(ce);
		ce.glo_ModelIsIdentified = 0;
		ce.ThetaCovariance = null;
		xo.Xml_NewModelNode(m.name);
		// ApplyModel builds the fit specification that every later step reads through
		// ce.CurrentFitSpec.
		ce.CurrentFitSpec = ce.ApplyModel(m, theta_L);
		int n = ce.glo_ntheta;
		m.nparams = n;
		// Example: 20 sample moments and 23 parameters give ndf = -3, so the note asks for 3 more
		// constraints and 6 is returned, unless flag 30 is set.
		m.ndf = ce.DegreesOfFreedomModel - n;
		rmsr_gfi_initialize(m);
		ResetNoncentrality(m);
		WriteDegreesOfFreedomTable(ce);
		if (m.ndf < 0 && ce.GotFlags[30] == 0)
		{
			ce.glo_ModelIsIdentified = 1;
			AddModelNote(UnidentifiedNote(-m.ndf), 0, ce);
			// An nparams of -1 marks the model as not fitted, so WriteModelFitSection leaves it
			// out of every fit table.
			m.nparams = -1;
			return 6;
		}
		ce.TimeAtMinimizationStart = second();
		double f = 0.0;
		int iterations = 0;
		// covan reports 0 when a minimum is reached and 1 at the iteration limit; 2 or more means
		// the model could not be evaluated.
		int ind = covan(theta_L, &f, 1, &iterations, passValue, ce);
		ce.TimeAtMinimizationEnd = ce.TimeAtBootstrapStart = ce.TimeAtBootstrapEnd = second();
		if (ind >= 2)
		{
			AddModelNote(ClassLibrary1.Rr.NoTranslate("The model could not be fitted: its implied moments cannot be computed from the start values."), 0, ce);
			m.nparams = -1;
			// Only 2 is mapped to the "cannot be evaluated" code 3; other failure codes are
			// returned unchanged.
			return ind == 2 ? 3 : ind;
		}
		// FwHessian is a flat row-major n x n array, so entry (i, j) sits at i * n + j.
		double[,] H = new double[n, n];
		for (int i = 0; i < n; i++)
			for (int j = 0; j < n; j++) H[i, j] = ce.FwHessian[i * n + j];
		// A deficient Hessian only marks the model unidentified here; fitting and reporting go on,
		// and the status turns into return code 6 at the end.
		int deficient = DeficientDirections(H, n);
		if (deficient > 0)
		{
			ce.glo_ModelIsIdentified = 1;
			AddModelNote(UnidentifiedNote(deficient), 0, ce);
		}
		else if (IsWeightedOrMlEstimation(ce) != 0)
		{
			// With the observed-information option the Hessian is replaced before inversion;
			// either way the inverse is divided by EffectiveN to give the covariance of the
			// estimates.
			if (ce.gotflags_ObservedInfo) H = ObservedInformation(ce.CurrentFitSpec, ce.CurrentTheta, ce);
			Matrix<double> cov = Mb.DenseOfArray(H).Inverse() / EffectiveN(ce);
			ce.ThetaCovariance = cov.ToArray();
		}
		m.FitValue = fdisp(f, ce);
		// When ndf is 0, probability is set to -1, and the fit tables later show it as blank.
		m.probability = m.ndf > 0 ? ChiSquareCdf(m.FitValue, m.ndf) : -1.0;
		AddModelNote(ind == 0 ? ClassLibrary1.Rr.NoTranslate("Minimum was achieved") : ClassLibrary1.Rr.NoTranslate("Iteration limit reached"), 0, ce);
		AddModelNote(ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Chi-square = %1"), m.FitValue.ToString("0.000")), 0, ce);
		AddModelNote(ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Degrees of freedom = %1"), m.ndf), 0, ce);
		if (m.ndf > 0 && ShouldUseFitMeasures(ce) != 0)
		{
			AddModelNote(ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Probability level = %1"), m.probability.ToString("0.000")), 0, ce);
		}
		// Each group adds to the measures of m through fit_measures, so the accumulators reset by
		// rmsr_gfi_initialize above must not be touched between these calls.
		for (group_record g = ce.first_group; g != null; g = g.next)
		{
			fit_measures(m, g.weight, g.scov, g.sigma_previous, g.nobsvm, gfactfun(g, ce), ce);
		}
		PresentEstimationResults(ind, f, m, theta_L, passValue, ce);
		UserEstimands(0, BootUserCallBack_Initialize, BootUserCallBack_CalculateEstimand, BootUserCallBack_EstimandLabel, ce);
		// The bootstrap runs only when flag 42 is set and igot[42] is positive; otherwise both
		// bootstrap times keep the value they got at the end of minimisation.
		if (ce.GotFlags[42] != 0 && ce.igot[42] > 0)
		{
			ce.TimeAtBootstrapStart = second();
			Bootstrap(theta_L, BootUserCallBack_Initialize, BootUserCallBack_CalculateEstimand, BootUserCallBack_EstimandLabel, ce);
			ce.TimeAtBootstrapEnd = second();
		}
		// A request to stop this minimisation is used up; one to abandon the run stays.
		if (InterruptRequest == 1) InterruptRequest = 0;
		// A model found unidentified returns 6 even when the minimum was achieved, unless flag 30
		// is set.
		if (ce.glo_ModelIsIdentified != 0 && ce.GotFlags[30] == 0) return 6;
		return ind;
	}

	private static string UnidentifiedNote(int k)
	{
		return ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The model is probably unidentified. In order to achieve identifiability, it will probably be necessary to impose %1 additional constraint(s)."), k);
	}

	/// <summary>How many directions of the information matrix are (nearly) singular.</summary>
	internal static int DeficientDirections(double[,] H, int n)
	{
		if (n == 0) return 0;
		int bad = 0;
		double[] d = new double[n];
		double max = 0.0;
		for (int i = 0; i < n; i++) max = Math.Max(max, H[i, i]);
		for (int i = 0; i < n; i++)
		{
			// The negated comparison also counts NaN and negative diagonals as deficient; those
			// rows get a scale of 0.
			if (!(H[i, i] > 1e-13 * max)) bad++;
			d[i] = H[i, i] > 1e-13 * max ? 1.0 / Math.Sqrt(H[i, i]) : 0.0;
		}
		Matrix<double> r = Mb.Dense(n, n, (i, j) => H[i, j] * d[i] * d[j]);
		foreach (var ev in r.Evd(Symmetricity.Symmetric).EigenValues)
		{
			if (ev.Real < 1e-10) bad++;
		}
		return Math.Min(bad, n);
	}

	private static CFitGroupSpec SpecOf(group_record g, CEngine ce)
	{
		// Enumerable.First throws when the current fit specification has no entry for g.
		return ce.CurrentFitSpec.G.First(s => s.g == g);
	}

	/// <summary>Covariances of the variables from the moments about zero (the constant is variable 0 when means are modeled).</summary>
	internal static Matrix<double> CovariancesOf(Matrix<double> c, int mo)
	{
		// When means are modeled, row and column 0 hold the constant, so c[i,0] is the mean of i.
		// Example: c[1,1] = 13 with mean 3 gives a variance of 13 - 9 = 4.
		return mo == 0 ? c : Mb.Dense(c.RowCount, c.ColumnCount, (i, j) => c[i, j] - c[i, 0] * c[j, 0]);
	}

	internal static bool[] Endogenous(CFitGroupSpec s)
	{
		bool[] e = new bool[s.nv];
		// A path from the constant carries a mean or intercept, not a regression, so it does not
		// make its target endogenous.
		for (int k = 0; k < s.pTo.Length; k++) if (!(s.g.needmo != 0 && s.pFrom[k] == 0)) e[s.pTo[k]] = true;
		return e;
	}

	/// <summary>An unobserved exogenous variable with one path out, of fixed weight (an error term).</summary>
	internal static bool[] UniqueVariables(CFitGroupSpec s)
	{
		bool[] endo = Endogenous(s), u = new bool[s.nv];
		int[] nOut = new int[s.nv];
		bool[] fixedOut = new bool[s.nv];
		// A pRef below zero marks a fixed path. Since u also requires exactly one outgoing path,
		// the value stored for that one path is the one that counts.
		for (int k = 0; k < s.pTo.Length; k++) { nOut[s.pFrom[k]]++; fixedOut[s.pFrom[k]] = s.pRef[k] < 0; }
		// The loop starts at needmo so the constant is never treated as a unique variable.
		for (int v = s.g.needmo; v < s.nv; v++) u[v] = Array.IndexOf(s.obs, v) < 0 && !endo[v] && nOut[v] == 1 && fixedOut[v];
		return u;
	}

	/// <summary>Every scalar estimate of every group at x, in table order.</summary>
	internal static List<CEstimateRow> ScalarEstimates(CEngine ce, double[] x)
	{
		List<CEstimateRow> rows = new List<CEstimateRow>();
		foreach (CFitGroupSpec s in ce.CurrentFitSpec.G)
		{
			CGroupMoments gm = GroupMoments(s, x, ce);
			// A group whose moments cannot be computed contributes no rows, and its tables are
			// then skipped in resou.
			if (gm == null) continue;
			int mo = s.g.needmo;
			Matrix<double> cov = CovariancesOf(gm.C, mo);
			bool[] endo = Endogenous(s), unique = UniqueVariables(s);
			void Add(int table, int a, int b, int itype, double v, int pref, int matrix, int row, int col)
			{
				rows.Add(new CEstimateRow { g = s.g, table = table, a = a + 1, b = b + 1, itype = itype, value = v, pref = pref, matrix = matrix, row = row, col = col });
			}
			for (int k = 0; k < s.pTo.Length; k++)
			{
				int i = s.pTo[k], j = s.pFrom[k];
				double v = ParameterValue(s.pRef[k], x, ce);
				// A path from the constant becomes an intercept (table 3) when its target is
				// endogenous, and a mean (table 2) otherwise.
				if (mo != 0 && j == 0) Add(endo[i] ? 3 : 2, i, i, 3, v, s.pRef[k], 0, i, 0);
				else Add(0, i, j, 1, v, s.pRef[k], 0, i, j);
			}
			if (ce.GotFlags[32] != 0)
			{
				for (int k = 0; k < s.pTo.Length; k++)
				{
					int i = s.pTo[k], j = s.pFrom[k];
					if (mo != 0 && j == 0) continue;
					// Standardized weight = A[i,j] * sd_j / sd_i. Example: a weight of 0.5 with
					// var(j) = 4 and var(i) = 1 gives 0.5 * 2 / 1 = 1.0. pref 0 means no standard
					// error.
					Add(1, i, j, 1, gm.A[i, j] * Math.Sqrt(cov[j, j] / cov[i, i]), 0, 2, i, j);
				}
			}
			for (int k = 0; k < s.cL.Length; k++)
			{
				int l = s.cL[k], r = s.cR[k];
				// Only off-diagonal pairs are covariances; the diagonal entries become variances
				// in table 6 below.
				if (l != r) Add(4, l, r, 2, ParameterValue(s.cRef[k], x, ce), s.cRef[k], 1, l, r);
			}
			if (ce.GotFlags[32] != 0)
			{
				for (int k = 0; k < s.cL.Length; k++)
				{
					int l = s.cL[k], r = s.cR[k];
					if (l != r) Add(5, l, r, 2, gm.P[l, r] / Math.Sqrt(gm.P[l, l] * gm.P[r, r]), 0, 3, l, r);
				}
			}
			for (int k = 0; k < s.cL.Length; k++)
			{
				int l = s.cL[k];
				// The constant's own variance entry is skipped when means are modeled.
				if (l == s.cR[k] && !(mo != 0 && l == 0)) Add(6, l, l, 3, ParameterValue(s.cRef[k], x, ce), s.cRef[k], 1, l, l);
			}
			if (ce.GotFlags[47] != 0)
			{
				for (int v = mo; v < s.nv; v++)
				{
					if (!endo[v]) continue;
					double unexplained = gm.P[v, v];
					for (int u = mo; u < s.nv; u++) if (unique[u]) unexplained += gm.A[v, u] * gm.A[v, u] * gm.P[u, u];
					// R² = 1 - (residual variance + variance passed on by unique variables) /
					// total variance. Example: P[v,v] = 0 and one error term with weight 1 and
					// variance 0.36, against a total of 1, give 0.64.
					Add(7, v, v, 3, 1.0 - unexplained / cov[v, v], 0, 4, v, 0);
				}
			}
		}
		return rows;
	}

	/// <summary>The estimates of each group, with standard errors, critical ratios, P and labels.</summary>
	internal unsafe static void resou(double f, model m, int k, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 pac = xo.packager;
		// All estimates are computed once at the current estimates and then filtered by group and
		// table, so row order within a table follows ScalarEstimates.
		List<CEstimateRow> rows = ScalarEstimates(ce, ce.CurrentTheta);
		for (group_record g = ce.first_group; g != null; g = g.next)
		{
			xo.Xml_SetCurrentGroup(g.index);
			XmlElement est = xo.Xml_EstimatesChildOf(xo.Xml_CurrentSubmodelGroupNode());
			WriteEstimationMethodHeader(est, ce);
			XmlElement sc = xo.Xml_ScalarsChildOf(est);
			for (int t = 0; t < EstimateTables.Length; t++)
			{
				List<CEstimateRow> tr = rows.Where(r => r.g == g && r.table == t).ToList();
				if (tr.Count == 0) continue;
				bool full = t == 0 || t == 2 || t == 3 || t == 4 || t == 6;
				XmlElement body = EstimateTable(sc, ClassLibrary1.Rr.NoTranslate(EstimateTables[t]), full ? new[] { "Estimate", "S.E.", "C.R.", "P", "Label" } : new[] { "Estimate" }, ce);
				foreach (CEstimateRow r in tr)
				{
					XmlElement row = pac.StartRow(body, "");
					pictur(row, 0, g.VariableVector[r.a - 1], g.VariableVector[r.b - 1], r.itype, 0, xo);
					// A NaN estimate is written as double.MinValue, the same value se takes below
					// when no standard error exists.
					dout93(row, double.IsNaN(r.value) ? double.MinValue : r.value, pac);
					if (!full) continue;
					// Only free parameters (pref > 0) have a standard error, taken as the square
					// root of the matching diagonal of ThetaCovariance; without that matrix every
					// S.E. is blank.
					double se = r.pref > 0 && ce.ThetaCovariance != null ? Math.Sqrt(ce.ThetaCovariance[r.pref - 1, r.pref - 1]) : double.MinValue;
					dout93(row, se, pac);
					// The critical ratio is the estimate times 1/se, and it stays blank when se is
					// blank.
					dout93(row, MultiplyIfValid(r.value, CloseToLEAVE_BLANK(se) ? double.MinValue : 1.0 / se), pac);
					if (CloseToLEAVE_BLANK(se)) pac.Sprint(row, "");
					else if (TwoTailedP(r.value / se) < 0.001) pac.Sprint(row, "***");
					else pac.FPrint(row, TwoTailedP(r.value / se));
					pac.SprintLeft(row, r.pref > 0 ? parnam(r.pref, ce) : "");
				}
			}
		}
	}

	/// <summary>A table with a heading row: three name columns, then the given columns.</summary>
	private static XmlElement EstimateTable(XmlElement parent, string title, string[] columns, CEngine ce)
	{
		CXMLPackager3 pac = ce.XmlOutput.packager;
		XmlElement above = null, table = null, head = null;
		// The table gets three name columns before the given ones; the first header cell below
		// spans all three.
		XmlElement body = pac.StartTableH(parent, ref above, ref table, ref head, 3 + columns.Length, title, "same", 0);
		XmlElement row = pac.StartRow(head, "");
		ce.XmlOutput.Xml_SetAttribute(pac.SprintLeftClassColumnHeader(row, "", 0, "B1"), "colspan", "3");
		foreach (string c in columns) pac.SprintClassColumnHeader(row, ClassLibrary1.Rr.NoTranslate(c), 0, "B2");
		return body;
	}

	/// <summary>
	/// The matrices of each group (archived; shown as the options ask), and the admissibility and
	/// stability of the estimates.
	/// </summary>
	internal unsafe static void summa(double* theta_L, model m, bool show, ref int admiss, ref int stable, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		// summaShow is static and read by Show, so it holds for every Show call until the next
		// summa.
		summaShow = show;
		// admiss and stable start at 1, and any group can only clear them.
		admiss = 1;
		stable = 1;
		int[] got = ce.GotFlags;
		foreach (CFitGroupSpec s in ce.CurrentFitSpec.G)
		{
			group_record g = s.g;
			xo.Xml_SetCurrentGroup(g.index);
			CGroupMoments gm = GroupMoments(s, ce.CurrentTheta, ce);
			if (gm == null) continue;
			int mo = g.needmo, nv = s.nv;
			Matrix<double> cov = CovariancesOf(gm.C, mo);
			bool[] endo = Endogenous(s), unique = UniqueVariables(s);
			// Negative implied variances are clamped to 0, so their standard deviation is 0 and
			// std yields 0 for those rows.
			Matrix<double> sd = Mb.Dense(nv, 1, (i, j) => Math.Sqrt(Math.Max(cov[i, i], 0.0)));
			// std scales entry (i,j) by sd_j / sd_i, the same rule as the standardized weights in
			// ScalarEstimates.
			Matrix<double> std(Matrix<double> x) => Mb.Dense(x.RowCount, x.ColumnCount, (i, j) => sd[i, 0] > 0 ? x[i, j] * sd[j, 0] / sd[i, 0] : 0.0);
			Matrix<double> cor(Matrix<double> x) => Mb.Dense(x.RowCount, x.ColumnCount, (i, j) => x[i, i] > 0 && x[j, j] > 0 ? x[i, j] / Math.Sqrt(x[i, i] * x[j, j]) : 0.0);
			int[] all = Enumerable.Range(0, nv).ToArray();
			// Matrix types 0 to 4 are always archived for every variable, whatever the display
			// options.
			Archive(g, 0, gm.A, all, all, false);
			Archive(g, 1, gm.P, all, all, true);
			Archive(g, 2, std(gm.A), all, all, false);
			Archive(g, 3, cor(gm.P), all, all, true);
			Archive(g, 4, Mb.Dense(nv, 1, (i, j) => endo[i] && cov[i, i] > 0 ? ScalarSmc(gm, cov, unique, i, mo) : 0.0), all, new[] { 0 }, false);

			int[] vars, obs, rows, cols, latent;
			EstimateVariables(s, out vars, out obs, out rows, out cols, out latent);
			// Every matrix is archived for the engine's callers; the options decide what is shown.
			if (rows.Length > 0 && cols.Length > 0)
			{
				// The indirect effects are whatever part of the total effects the direct paths do
				// not carry.
				Matrix<double> total = gm.B - Mb.DenseIdentity(nv), direct = gm.A, indirect = total - direct;
				// Standardized effects need both the effects option (51) and the standardized
				// option (32).
				bool effects = got[51] != 0, standardized = effects && got[32] != 0;
				Show(EMatrixType.TotalEffects, g, total, rows, cols, false, ce, effects);
				Show(EMatrixType.DirectEffects, g, direct, rows, cols, false, ce, effects);
				Show(EMatrixType.IndirectEffects, g, indirect, rows, cols, false, ce, effects);
				Show(EMatrixType.StandardizedTotalEffects, g, std(total), rows, cols, false, ce, standardized);
				Show(EMatrixType.StandardizedDirectEffects, g, std(direct), rows, cols, false, ce, standardized);
				Show(EMatrixType.StandardizedIndirectEffects, g, std(indirect), rows, cols, false, ce, standardized);
			}
			Matrix<double> so = Mb.Dense(obs.Length, obs.Length, (i, j) => cov[obs[i], obs[j]]);
			// Factor score weights are cov(latent, observed) times the inverse of the observed
			// covariance; they are skipped when that covariance has an exact zero determinant.
			if (latent.Length > 0 && Math.Abs(so.Determinant()) > 0.0)
			{
				// w is nv x nv, but only the latent rows and observed columns are filled, matching
				// the rows and columns passed to Show.
				Matrix<double> w = Mb.Dense(nv, nv);
				Matrix<double> fsw = Mb.Dense(latent.Length, obs.Length, (i, j) => cov[latent[i], obs[j]]) * so.Inverse();
				for (int i = 0; i < latent.Length; i++)
					for (int j = 0; j < obs.Length; j++) w[latent[i], obs[j]] = fsw[i, j];
				Show(EMatrixType.FactorScoreWeights, g, w, latent, obs, false, ce, got[55] != 0);
			}
			ShowMoments(EMatrixType.AllImpliedCovariances, g, gm.C, cov, vars, cor, ce, got[50] != 0);
			ShowMoments(EMatrixType.ImpliedCovariances, g, gm.C, cov, obs, cor, ce, got[33] != 0);
			if (got[34] != 0 && show)
			{
				Matrix<double> sm = Mb.Dense(nv, nv);
				for (int i = 0; i < s.obs.Length; i++)
					for (int j = 0; j < s.obs.Length; j++) sm[s.obs[i], s.obs[j]] = Packed(g.scov, i, j);
				// Residuals are sample minus implied covariances, using the same
				// moment-to-covariance conversion on both sides.
				Matrix<double> res = CovariancesOf(sm, mo) - cov;
				XmlElement mat = xo.Xml_MatricesChildOf(xo.Xml_EstimatesChildOf(xo.Xml_CurrentSubmodelGroupNode()));
				ShowMatrix(mat, "614_Residual Covariances", g, res, obs, obs, true, ce);
				if (mo != 0) ShowMatrix(mat, "616_Residual Means", g, Mb.Dense(1, nv, (i, j) => sm[j, 0] - gm.C[j, 0]), new[] { 0 }, obs, false, ce);
			}
			// Admissible: the variances and covariances of every group form a positive
			// semidefinite matrix. Stable: a nonrecursive system has all eigenvalues inside the unit circle.
			int[] pv = vars.Where(v => gm.P[v, v] != 0.0).ToArray();
			if (pv.Length > 0)
			{
				// Packed storage needs k(k+1)/2 doubles; for k = 3 that is 6.
				double* pp = (double*)malloc((ulong)(pv.Length * (pv.Length + 1) / 2) * 8uL);
				Pack(Mb.Dense(pv.Length, pv.Length, (i, j) => gm.P[pv[i], pv[j]]), pp);
				double eig = 0.0;
				int pdef = 0;
				smallestEigenvalue(pp, null, pv.Length, &eig, &pdef, 1);
				free(pp);
				// The solution is inadmissible only if the check reports no failure flag (pdef ==
				// 0) and the smallest eigenvalue is below -1e-10, which leaves room for rounding.
				if (pdef == 0 && eig < -1e-10)
				{
					admiss = 0;
					if (show) AddModelNote(ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The covariance matrix of the exogenous variables of group %1 is not positive definite: this solution is not admissible."), g.name), 0, ce);
				}
			}
			if (!IsRecursive(g))
			{
				double* a = (double*)malloc((ulong)(nv * nv) * 8uL), wr = (double*)malloc((ulong)nv * 8uL), wi = (double*)malloc((ulong)nv * 8uL);
				for (int i = 0; i < nv; i++)
					for (int j = 0; j < nv; j++) a[i + j * nv] = mo != 0 && j == 0 ? 0.0 : gm.A[i, j];
				int ierr = 0, nn = nv;
				ComputeEigenvalues(&nn, a, wr, wi, null, null, &ierr);
				double index = 0.0;
				// The index is the largest eigenvalue modulus. Example: 0.6 ± 0.8i gives 1.000,
				// which makes the solution not stable because the test is >= 1.
				for (int i = 0; i < nv; i++) index = Math.Max(index, Math.Sqrt(wr[i] * wr[i] + wi[i] * wi[i]));
				free(a); free(wr); free(wi);
				if (show) xo.GroupNote(ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Stability index = %1"), index.ToString("0.000")));
				if (index >= 1.0) stable = 0;
			}
		}
	}

	/// <summary>
	/// The variables (0-based, without the constant) of a group's matrices: all, observed, the
	/// rows (endogenous) and columns (with effects, not unique) of the effects, and the rows
	/// (unobserved, not unique) of the factor score weights.
	/// </summary>
	internal static void EstimateVariables(CFitGroupSpec s, out int[] vars, out int[] obs, out int[] rows, out int[] cols, out int[] latent)
	{
		bool[] endo = Endogenous(s), unique = UniqueVariables(s);
		int mo = s.g.needmo;
		// Starting at needmo drops the constant from every list.
		vars = Enumerable.Range(mo, s.nv - mo).ToArray();
		// The first needmo entries of s.obs are dropped here, in the same way the constant is
		// dropped from vars.
		obs = s.obs.Skip(mo).ToArray();
		rows = vars.Where(v => endo[v]).ToArray();
		// A column needs at least one outgoing path, and unique variables are excluded even when
		// they have one.
		cols = vars.Where(v => !unique[v] && s.pFrom.Where((f, k) => f == v).Any()).ToArray();
		int[] o = s.obs;
		latent = vars.Where(v => Array.IndexOf(o, v) < 0 && !unique[v]).ToArray();
	}

	/// <summary>
	/// Uses the same R² rule as table 7 of ScalarEstimates, for the archived SMC vector.
	/// </summary>
	private static double ScalarSmc(CGroupMoments gm, Matrix<double> cov, bool[] unique, int v, int mo)
	{
		double unexplained = gm.P[v, v];
		for (int u = mo; u < unique.Length; u++) if (unique[u]) unexplained += gm.A[v, u] * gm.A[v, u] * gm.P[u, u];
		return 1.0 - unexplained / cov[v, v];
	}

	/// <summary>Implied covariances (t), correlations (t + 1) and, when means are modeled, means (t + 2).</summary>
	private static void ShowMoments(EMatrixType t, group_record g, Matrix<double> c, Matrix<double> cov, int[] vars, Func<Matrix<double>, Matrix<double>> cor, CEngine ce, bool display)
	{
		// Means are the constant's column, laid out as a 1 x nv row with the constant as its only
		// row label.
		if (g.needmo != 0) Show(t + 2, g, Mb.Dense(1, c.ColumnCount, (i, j) => c[j, 0]), new[] { 0 }, vars, false, ce, display);
		Show(t, g, cov, vars, vars, true, ce, display);
		// Implied correlations are shown only with the standardized option (32), and they are not
		// passed on at all when SkipStandardizedImpliedMoments is set.
		if (!ce.SkipStandardizedImpliedMoments) Show(t + 1, g, cor(cov), vars, vars, true, ce, display && ce.GotFlags[32] != 0);
	}

	/// <summary>False while summa only archives (an evaluation for the engine's caller).</summary>
	private static bool summaShow = true;

	/// <summary>Archives the rows x columns part of x (0-based variable indices), and writes it when display is set.</summary>
	private unsafe static void Show(EMatrixType t, group_record g, Matrix<double> x, int[] rows, int[] cols, bool symmetric, CEngine ce, bool display)
	{
		// While summa only archives, or when the option is off, the matrix is stowed instead of
		// written.
		if (!summaShow || !display)
		{
			Archive(g, (int)t, x, rows, cols, symmetric);
			return;
		}
		int m = rows.Length, n = cols.Length;
		// Buffer and VariableIndices allocate unmanaged memory, which is freed right after the
		// write.
		double* p = Buffer(x, rows, cols, symmetric);
		int* ri = VariableIndices(rows), ci = VariableIndices(cols);
		List<ZenraraVariable> vv = g.VariableVector;
		WriteEstimateMatrix(t, g, m, n, p, symmetric ? -1 : 0, ref vv, ref vv, ri, ci, 1, ce);
		free(p); free(ri); free(ci);
	}

	private unsafe static void ShowMatrix(XmlElement parent, string title, group_record g, Matrix<double> x, int[] rows, int[] cols, bool symmetric, CEngine ce)
	{
		double* p = Buffer(x, rows, cols, symmetric);
		int* ri = VariableIndices(rows), ci = VariableIndices(cols);
		List<ZenraraVariable> vv = g.VariableVector;
		ppml(parent, rows.Length, cols.Length, p, title, "", symmetric ? -1 : 0, ref vv, ref vv, ri, ci, 1, ce);
		free(p); free(ri); free(ci);
	}

	private unsafe static void Archive(group_record g, int type, Matrix<double> x, int[] rows, int[] cols, bool symmetric)
	{
		double* p = Buffer(x, rows, cols, symmetric);
		int* ri = VariableIndices(rows), ci = VariableIndices(cols);
		// A symmetric matrix is stowed as packed lower triangle, marked by -1, with 1-based row
		// and column indices.
		g.marcher.stow(type, CMatrixArchiver.xxtype.MC_ESTIMATES, symmetric ? -1 : 0, rows.Length, cols.Length, p, ri, ci);
		free(p); free(ri); free(ci);
	}

	private unsafe static double* Buffer(Matrix<double> x, int[] rows, int[] cols, bool symmetric)
	{
		int m = rows.Length, n = cols.Length;
		// One spare slot keeps the allocation non-empty when rows or cols is empty. Symmetric data
		// is packed row by row at i(i+1)/2 + j; for example, (2,1) lands at 4.
		double* p = (double*)malloc((ulong)(m * n + 1) * 8uL);
		for (int i = 0; i < m; i++)
			for (int j = 0; j < (symmetric ? i + 1 : n); j++)
				p[symmetric ? i * (i + 1) / 2 + j : i * n + j] = x[rows[i], cols[j]];
		return p;
	}

	private unsafe static int* VariableIndices(int[] v)
	{
		// Indices are made 1-based here, the form that ppml and the archiver expect.
		int* p = (int*)malloc((ulong)(v.Length + 1) * 4uL);
		for (int i = 0; i < v.Length; i++) p[i] = v[i] + 1;
		return p;
	}

	/// <summary>
	/// A labelled matrix: rows and columns named by the variables labr/labc at the 1-based indices
	/// indobr/indobc (or the first ones), or by the user-defined estimand's labels. nbig -1: x is
	/// packed symmetric; otherwise rows of length nbig (0: n). Blank values are left empty.
	/// </summary>
	internal unsafe static XmlElement ppml(XmlElement ParentNode, int m, int n, double* x_L, string UntranslatedTitle1, string UntranslatedTitle2, int nbig, ref List<ZenraraVariable> labr_L, ref List<ZenraraVariable> labc_L, int* indobr_L, int* indobc_L, int labfl, CEngine.FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel, int groupNumber1, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 pac = xo.packager;
		string title = ClassLibrary1.Rr.Xr(UntranslatedTitle1) + (string.IsNullOrEmpty(UntranslatedTitle2) ? "" : " " + ClassLibrary1.Rr.Xr(UntranslatedTitle2));
		XmlElement above = null, table = null, head = null;
		XmlElement body = pac.StartTableH(ParentNode, ref above, ref table, ref head, n + 1, title, "same", 0);
		xo.Xml_SetAttribute(above, "ntype", "ppml");
		List<ZenraraVariable> lr = labr_L, lc = labc_L;
		string Name(bool row, int i)
		{
			if (BootUserCallBack_EstimandLabel != null) return MakeEstimandLabelFromCharacters(row ? 2 : 3, i + 1, groupNumber1, BootUserCallBack_EstimandLabel);
			int* ind = row ? indobr_L : indobc_L;
			List<ZenraraVariable> l = row ? lr : lc;
			// With an index list, the 1-based entry picks the label; without one, position i is
			// used directly.
			int k = ind != null ? ind[i] - 1 : i;
			// When labels are off or the index is out of range, the 1-based position is printed
			// instead of a name.
			return labfl != 0 && l != null && k < l.Count ? l[k].sname() : (i + 1).ToString();
		}
		XmlElement hr = pac.StartRow(head, "");
		pac.SprintClass(hr, "", 0, "B1");
		for (int j = 0; j < n; j++) pac.SprintVariableNameClassColumnHeader(hr, Name(false, j), 0, "B2");
		for (int i = 0; i < m; i++)
		{
			XmlElement row = pac.StartRow(body, "");
			pac.SprintVariableNameLeftClassRowHeader(row, Name(true, i), 0, "B3");
			for (int j = 0; j < n; j++)
			{
				// Packed symmetric input has no upper triangle, so those cells are left empty.
				if (nbig == -1 && j > i) { pac.Sprint(row, ""); continue; }
				// Non-symmetric input uses a row stride of nbig, or of n when nbig is 0.
				double v = nbig == -1 ? x_L[i * (i + 1) / 2 + j] : x_L[i * (nbig > 0 ? nbig : n) + j];
				if (CloseToLEAVE_BLANK(v) || double.IsNaN(v)) pac.Sprint(row, "");
				else WriteRowValue(row, v, pac);
			}
		}
		return above;
	}

	/// <summary>
	/// Results that need the information matrix: the covariances and correlations of the estimates,
	/// critical ratios for differences, and modification indices.
	/// </summary>
	internal unsafe static void infout(int ntheta, double* theta_L, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		double[,] v = ce.ThetaCovariance;
		if (v != null && (ce.GotFlags[35] != 0 || ce.GotFlags[36] != 0 || ce.GotFlags[37] != 0))
		{
			// A parameter with no name is shown as par_k, using its 1-based number.
			List<ZenraraVariable> names = Enumerable.Range(1, ntheta).Select(k => new ZenraraVariable(parnam(k, ce) == "" ? "par_" + k : parnam(k, ce))).ToList();
			XmlElement sec = xo.packager.StartSection(xo.Xml_CurrentSubmodelNode(), "", ClassLibrary1.Rr.NoTranslate("Estimates of the parameters"), "same", 0);
			Matrix<double> c = Mb.DenseOfArray(v);
			Matrix<double> se = Mb.Dense(ntheta, 1, (i, j) => Math.Sqrt(c[i, i]));
			if (ce.GotFlags[35] != 0) ShowParameterMatrix(sec, "Covariances of Estimates", c, names, ce);
			if (ce.GotFlags[36] != 0) ShowParameterMatrix(sec, "Correlations of Estimates", Mb.Dense(ntheta, ntheta, (i, j) => c[i, j] / (se[i, 0] * se[j, 0])), names, ce);
			if (ce.GotFlags[37] != 0)
			{
				// CR for a difference = (θi - θj) / sqrt(var i + var j - 2 cov). Example: 0.8 and
				// 0.5 with variances 0.01, 0.01 and covariance 0.005 give 0.3 / 0.1 = 3.0.
				ShowParameterMatrix(sec, "Critical Ratios for Differences between Parameters", Mb.Dense(ntheta, ntheta, (i, j) => i == j ? 0.0 : (ce.CurrentTheta[i] - ce.CurrentTheta[j]) / Math.Sqrt(c[i, i] + c[j, j] - 2.0 * c[i, j])), names, ce);
			}
		}
		if (ce.GotFlags[31] != 0) ModificationIndices(ce);
	}

	private unsafe static void ShowParameterMatrix(XmlElement sec, string title, Matrix<double> x, List<ZenraraVariable> names, CEngine ce)
	{
		int n = names.Count;
		double* p = Buffer(x, Enumerable.Range(0, n).ToArray(), Enumerable.Range(0, n).ToArray(), true);
		ppml(sec, n, n, p, ClassLibrary1.Rr.NoTranslate(title), "", -1, ref names, ref names, null, null, 1, ce);
		free(p);
	}

	/// <summary>
	/// Modification indices: for each covariance between exogenous variables and each regression
	/// weight that the model leaves out, the drop in chi-square expected when it is freed (score
	/// test) and its expected value, shown when at least the threshold (option 31).
	/// </summary>
	private static void ModificationIndices(CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CFitSpec spec = ce.CurrentFitSpec;
		// extra counts the candidate parameters; they get the references n+1, n+2, ... in the
		// order they are added to cand.
		int n = spec.NTheta, extra = 0;
		List<Tuple<CFitGroupSpec, int, int, int>> cand = new List<Tuple<CFitGroupSpec, int, int, int>>();
		List<CFitGroupSpec> groups = new List<CFitGroupSpec>();
		foreach (CFitGroupSpec s in spec.G)
		{
			bool[] endo = Endogenous(s), unique = UniqueVariables(s);
			int mo = s.g.needmo;
			// Copies are extended so that the model's own specification in ce.CurrentFitSpec is
			// left as it is.
			List<int> pt = s.pTo.ToList(), pf = s.pFrom.ToList(), prf = s.pRef.ToList(), cl = s.cL.ToList(), cr = s.cR.ToList(), crf = s.cRef.ToList();
			for (int a = mo; a < s.nv; a++)
				for (int b = mo; b < s.nv; b++)
				{
					bool hasCov = Enumerable.Range(0, cl.Count).Any(k => (cl[k] == a && cr[k] == b) || (cl[k] == b && cr[k] == a));
					bool hasPath = Enumerable.Range(0, pt.Count).Any(k => (pt[k] == a && pf[k] == b) || (pt[k] == b && pf[k] == a));
					// a < b keeps each exogenous pair once. Candidates added earlier in this loop
					// already count as existing covariances or paths.
					if (a < b && !endo[a] && !endo[b] && !hasCov)
					{
						cl.Add(a); cr.Add(b); crf.Add(n + ++extra);
						cand.Add(Tuple.Create(s, 2, a, b));
					}
					// Because hasPath looks both ways and sees earlier candidates, once a ← b has
					// been added the reverse b ← a is not added.
					if (a != b && endo[a] && !unique[b] && !hasPath)
					{
						pt.Add(a); pf.Add(b); prf.Add(n + ++extra);
						cand.Add(Tuple.Create(s, 1, a, b));
					}
				}
			groups.Add(new CFitGroupSpec { g = s.g, nv = s.nv, obs = s.obs, pTo = pt.ToArray(), pFrom = pf.ToArray(), pRef = prf.ToArray(), cL = cl.ToArray(), cR = cr.ToArray(), cRef = crf.ToArray() });
		}
		int nt = n + extra;
		double[] x = new double[nt], g = new double[nt];
		double[,] H = new double[nt, nt];
		// The candidates start at 0, so the model is evaluated at its own estimates with every
		// added parameter still zero.
		Array.Copy(ce.CurrentTheta, x, n);
		double f;
		// EvaluateFit fills the gradient g and Hessian H of the augmented model. Nothing is shown
		// when there are no candidates or the evaluation fails.
		if (extra == 0 || !EvaluateFit(new CFitSpec { G = groups.ToArray(), NTheta = nt }, x, ce, out f, g, H)) return;
		Matrix<double> hm = Mb.DenseOfArray(H);
		Matrix<double> h11 = n > 0 ? hm.SubMatrix(0, n, 0, n).Inverse() : null;
		double threshold = ce.fgot[31];
		// Covariances (kind 2) are listed before regression weights (kind 1), each group in turn.
		for (int kind = 2; kind >= 1; kind--)
		{
			foreach (CFitGroupSpec s in spec.G)
			{
				List<string[]> lines = new List<string[]>();
				XmlElement body = null;
				for (int c = 0; c < cand.Count; c++)
				{
					if (cand[c].Item1 != s || cand[c].Item2 != kind) continue;
					// Candidate c was given reference n + c + 1, so its 0-based position in g and
					// H is n + c.
					int t = n + c;
					double hcc = hm[t, t];
					if (n > 0)
					{
						Vector<double> h = hm.Row(t).SubVector(0, n);
						// The Schur complement removes what the existing parameters already
						// explain: hcc = H_tt - h' H11⁻¹ h.
						hcc -= h.DotProduct(h11 * h);
					}
					if (!(hcc > 1e-12)) continue;
					// MI = N_eff * g² / hcc. Example: N_eff = 200, g = 0.1 and hcc = 0.5 give 4.0,
					// and the expected change shown next is -0.1 / 0.5 = -0.2.
					double mi = EffectiveN(ce) * g[t] * g[t] / hcc;
					if (mi < threshold) continue;
					// The table is created only when the first candidate of this group and kind
					// passes the threshold.
					if (body == null)
					{
						xo.Xml_SetCurrentGroup(s.g.index);
						XmlElement sec = ChildSection(xo.Xml_CurrentSubmodelGroupNode(), "modificationindices", "Modification Indices", ce);
						XmlElement above = null, table = null, head = null;
						body = xo.packager.StartTableH(sec, ref above, ref table, ref head, 5, ClassLibrary1.Rr.NoTranslate(kind == 2 ? "Covariances:" : "Regression Weights:"), "same", 0);
						WriteMiHeader(head, "", "", xo);
					}
					XmlElement row = xo.packager.StartRow(body, "");
					pictur(row, 0, s.g.VariableVector[cand[c].Item3], s.g.VariableVector[cand[c].Item4], kind == 2 ? 2 : 1, 0, xo);
					xo.packager.FPrint(row, mi);
					xo.packager.FPrint(row, -g[t] / hcc);
				}
			}
		}
	}

	private static XmlElement ChildSection(XmlElement parent, string ntype, string caption, CEngine ce)
	{
		// Reusing an existing section with the same ntype keeps the covariance and
		// regression-weight tables of one group under a single section.
		foreach (XmlNode c in parent.ChildNodes)
		{
			if (c is XmlElement e && e.GetAttribute("ntype") == ntype) return e;
		}
		return ce.XmlOutput.packager.StartSection(parent, ntype, ClassLibrary1.Rr.NoTranslate(caption), "same", 0);
	}

	/// <summary>
	/// The model fit section: for every fitted model with the saturated and independence models,
	/// CMIN, RMR and GFI, the baseline comparisons, parsimony-adjusted measures, NCP, FMIN, RMSEA,
	/// AIC, ECVI and HOELTER.
	/// </summary>
	internal unsafe static void WriteModelFitSection(model null_model, model saturated_model, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 pac = xo.packager;
		if (ce.first_group == null || xo.Xml_SuppressingOutput()) return;
		List<model> models = new List<model>();
		// Models that failed or were unidentified (nparams < 0) never appear in any fit table.
		for (model m = ce.first_model; m != null; m = m.next) if (m.nparams >= 0) models.Add(m);
		if (models.Count == 0) return;
		XmlElement sec = pac.StartSection(xo.Xml_GetRootNode(), "modelfit", ClassLibrary1.Rr.NoTranslate("Model Fit"), "same", 0);
		double n = CountFreeDataPoints(ce), N = ce.glo_nstot;
		bool chi = ShouldUseFitMeasures(ce) != 0;
		double nmom = ce.DegreesOfFreedomModel;
		double blank = double.MinValue;
		// The baseline comparisons are written only when the independence model itself was fitted.
		model nul = null_model != null && null_model.nparams >= 0 ? null_model : null;
		double Cb = nul != null ? nul.FitValue : blank, db = nul != null ? nul.ndf : 0;
		double bccFactor = 0.0, bccWeight = 0.0;
		for (group_record g = ce.first_group; g != null; g = g.next)
		{
			int p = g.nobsvm - g.needmo;
			// p excludes the constant. Example: one group with n = 100 and p = 4 gives 100·4·7/94
			// ≈ 29.79 against a weight of 28, so BCC multiplies the AIC penalty by about 1.064.
			bccFactor += g.nsize * p * (p + 3.0) / Math.Max(g.nsize - p - 2.0, 1.0);
			bccWeight += p * (p + 3.0);
		}
		void Table(string title, string[] cols, Func<model, double[]> values, params int[] integers)
		{
			XmlElement above = null, table = null, head = null;
			XmlElement body = pac.StartTableH(sec, ref above, ref table, ref head, cols.Length + 1, ClassLibrary1.Rr.NoTranslate(title), "same", 0);
			XmlElement hr = pac.StartRow(head, "");
			pac.SprintLeftClassColumnHeader(hr, ClassLibrary1.Rr.Xr("695_Model"), 0, "B1");
			foreach (string c in cols) pac.SprintClassColumnHeader(hr, c, 0, "B2");
			foreach (model m in models)
			{
				XmlElement row = pac.StartRow(body, "");
				pac.SprintLeftClassRowHeader(row, m.name, 0, "B3");
				double[] v = values(m);
				for (int i = 0; i < v.Length; i++)
				{
					// Columns listed in integers are written as integers; NaN or infinite values
					// in the other columns are shown blank.
					if (integers.Contains(i)) WriteFitMeasureInteger(row, m, null, v[i], 0, ce);
					else WriteFitMeasure(row, m, null, double.IsNaN(v[i]) || double.IsInfinity(v[i]) ? blank : v[i], 0, ce);
				}
			}
		}
		// NPAR (column 0) and DF (column 2) are the integer columns. P and CMIN/DF are blank when
		// df is 0, and P is also blank without the chi-square flag.
		Table("CMIN", new[] { "NPAR", "CMIN", "DF", "P", "CMIN/DF" }, m => new[] { m.nparams, m.FitValue, m.ndf, chi && m.ndf > 0 ? m.probability : blank, m.ndf > 0 ? m.FitValue / m.ndf : blank }, 0, 2);
		// RMR and GFI are left out when any group models means, or when glo_kftype is 5.
		if (AnyGroupNeedsMoments(ce) == 0 && ce.glo_kftype != 5)
		{
			Table("RMR, GFI", new[] { "RMR", "GFI", "AGFI", "PGFI" }, m =>
			{
				double gfi = m.gfi_d > 0 ? 1.0 - m.gfi_n / m.gfi_d : blank;
				// AGFI = 1 - (1 - GFI)·moments/df and PGFI = GFI·df/moments; both are blank for a
				// saturated model.
				return new[] { m.rmsr_d > 0 ? Math.Sqrt(m.rmsr_n / m.rmsr_d) : blank, gfi, m.ndf > 0 && gfi != blank ? 1.0 - (1.0 - gfi) * nmom / m.ndf : blank, m.ndf > 0 && gfi != blank ? gfi * m.ndf / nmom : blank };
			});
		}
		if (nul != null)
		{
			Func<model, double> nfi = m => 1.0 - m.FitValue / Cb;
			// CFI uses d = max(Cb - db, C - df, 0). Example: Cb = 500, db = 10, C = 30 and df = 8
			// give 1 - 22/490 ≈ 0.955. A d of 0 gives 1.
			Func<model, double> cfi = m => { double d = Math.Max(Math.Max(Cb - db, m.FitValue - m.ndf), 0.0); return d > 0 ? 1.0 - Math.Max(m.FitValue - m.ndf, 0.0) / d : 1.0; };
			Table("Baseline Comparisons", new[] { "NFI Delta1", "RFI rho1", "IFI Delta2", "TLI rho2", "CFI" }, m => new[] {
				nfi(m),
				m.ndf > 0 && db > 0 ? 1.0 - (m.FitValue / m.ndf) / (Cb / db) : blank,
				chi ? (Cb - m.FitValue) / (Cb - m.ndf) : blank,
				chi && m.ndf > 0 && db > 0 ? (Cb / db - m.FitValue / m.ndf) / (Cb / db - 1.0) : blank,
				chi ? cfi(m) : blank });
			// A baseline df of 0 makes these ratios infinite or NaN, which Table shows as blank.
			Table("Parsimony-Adjusted Measures", new[] { "PRATIO", "PNFI", "PCFI" }, m => new[] { m.ndf / db, m.ndf / db * nfi(m), chi ? m.ndf / db * cfi(m) : blank });
		}
		// NCP, FMIN, RMSEA, AIC, ECVI and HOELTER are written only when the chi-square based
		// measures apply.
		if (!chi) return;
		foreach (model m in models) ComputeNoncentrality(m);
		Table("NCP", new[] { "NCP", "LO 90", "HI 90" }, m => new[] { m.noncentrality, m.ndf > 0 ? m.noncentrality_lo : blank, m.ndf > 0 ? m.noncentrality_hi : blank });
		Table("FMIN", new[] { "FMIN", "F0", "LO 90", "HI 90" }, m => new[] { m.FitValue / n, m.noncentrality / n, m.ndf > 0 ? m.noncentrality_lo / n : blank, m.ndf > 0 ? m.noncentrality_hi / n : blank });
		Table("RMSEA", new[] { "RMSEA", "LO 90", "HI 90", "PCLOSE" }, m => m.ndf > 0 && ShouldReportNoncentrality(ce) != 0 ? new[] {
			Math.Sqrt(m.noncentrality / n / m.ndf), Math.Sqrt(m.noncentrality_lo / n / m.ndf), Math.Sqrt(m.noncentrality_hi / n / m.ndf),
			practicalChinRightTail(m.FitValue, m.ndf, n * 0.0025 * m.ndf) } : new[] { blank, blank, blank, blank });
		// AIC = C + 2q, BIC = C + q ln N and CAIC = C + q(ln N + 1); BCC scales the 2q penalty by
		// the group factor above.
		Table("AIC", new[] { "AIC", "BCC", "BIC", "CAIC" }, m => new[] {
			m.FitValue + 2.0 * m.nparams, m.FitValue + 2.0 * m.nparams * bccFactor / bccWeight,
			m.FitValue + m.nparams * Math.Log(N), m.FitValue + m.nparams * (Math.Log(N) + 1.0) });
		Table("ECVI", new[] { "ECVI", "LO 90", "HI 90", "MECVI" }, m => new[] {
			(m.FitValue + 2.0 * m.nparams) / n,
			m.ndf > 0 ? (m.noncentrality_lo + m.ndf + 2.0 * m.nparams) / n : blank,
			m.ndf > 0 ? (m.noncentrality_hi + m.ndf + 2.0 * m.nparams) / n : blank,
			(m.FitValue + 2.0 * m.nparams * bccFactor / bccWeight) / n });
		// This is the same correction that EffectiveN subtracts from the total sample size.
		int correct = ce.GotFlags[58] != 0 ? ce.glo_ngroup : ce.igot[61];
		Table("HOELTER", new[] { "HOELTER .05", "HOELTER .01" }, m => m.ndf > 0 ? new[] {
			HoelterValue(SearchChiUpperBound(0.05, m.ndf, m.FitValue, ce.glo_nstot, correct)),
			HoelterValue(SearchChiUpperBound(0.01, m.ndf, m.FitValue, ce.glo_nstot, correct)) } : new[] { blank, blank }, 0, 1);
	}

	private static double HoelterValue(double x)
	{
		// A negative search result is shown blank; otherwise the largest whole sample size not
		// above it is shown.
		return x < 0.0 ? double.MinValue : Math.Floor(x);
	}
}
