/*
 * Copies the current group's estimates into arrays the caller supplies, and offers calls that
 * evaluate, inspect, revise and re-feed the model fitted last. Each moment or effect call builds a
 * fresh CState from CurrentFitSpec, CurrentTheta and the current group (first_group when none is
 * set), so results follow any parameter values put since the fit. Each value call has a Dimensions
 * partner that gives the array sizes to allocate first, and both must see the same group and
 * parameter values. Internal 0-based variable positions are handed out 1-based.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MathNet.Numerics.LinearAlgebra;

/// <summary>
/// The values of the current estimates (after a fit, in a bootstrap sample, or at parameter
/// values put by the caller) of the current group, for user-defined estimands (BootGet*), and
/// the evaluation, parameter and sample-moment calls of the engine library.
/// Variable indices are 1-based positions in the group's variable list.
/// </summary>
public partial class CEngine
{
	/// <summary>
	/// Snapshot of the current group at CurrentTheta; State builds a new one on every call and
	/// nothing is cached between calls.
	/// </summary>
	private sealed class CState
	{
		public group_record g;
		public CFitGroupSpec s;
		public CGroupMoments gm;
		public Matrix<double> cov;
		public bool[] endo, unique;
		public int[] vars, obs, rows, cols, latent;
	}

	private CState State()
	{
		CState st = new CState { g = Module1.GetExportCurrentGroup(this) ?? first_group };
		if (CurrentFitSpec == null || CurrentTheta == null) {
			throw new QError(1, ClassLibrary1.Rr.NoTranslate("No model has been fitted yet."), XmlOutput);
		}
		// First throws if the current group has no entry in the fit specification.
		st.s = CurrentFitSpec.G.First(x => x.g == st.g);
		st.gm = Module1.GroupMoments(st.s, CurrentTheta, this);
		st.cov = Module1.CovariancesOf(st.gm.C, st.g.needmo);
		st.endo = Module1.Endogenous(st.s);
		st.unique = Module1.UniqueVariables(st.s);
		Module1.EstimateVariables(st.s, out st.vars, out st.obs, out st.rows, out st.cols, out st.latent);
		return st;
	}

	/// <summary>Scalar estimates of the current group of one table (Module1.EstimateTables order).</summary>
	private List<CEstimateRow> Scalars(int table)
	{
		group_record g = Module1.GetExportCurrentGroup(this) ?? first_group;
		// Flags 32 and 47 are forced to 1 only while ScalarEstimates runs and are then restored,
		// so the caller's settings are unchanged.
		int[] keep = { GotFlags[32], GotFlags[47] };
		GotFlags[32] = GotFlags[47] = 1;
		List<CEstimateRow> rows = Module1.ScalarEstimates(this, CurrentTheta).Where(r => r.g == g && r.table == table).ToList();
		GotFlags[32] = keep[0];
		GotFlags[47] = keep[1];
		return rows;
	}

	/// <summary>
	/// values needs rows.Count entries, and each optional array left null is skipped. a and b are
	/// copied as stored in the rows, the group becomes 1-based, and entry is the 1-based position
	/// in the list.
	/// </summary>
	private static void Put(List<CEstimateRow> rows, double[] values, int[] a, int[] b, int[] group, int[] entry)
	{
		for (int i = 0; i < rows.Count; i++) {
			values[i] = rows[i].value;
			if (a != null) a[i] = rows[i].a;
			if (b != null) b[i] = rows[i].b;
			if (group != null) group[i] = rows[i].g.index + 1;
			if (entry != null) entry[i] = i + 1;
		}
	}

	/// <summary>
	/// Lower triangle packed by rows: element (i, j) with j &lt;= i goes to i(i+1)/2 + j, so (2, 1)
	/// lands at 3 + 1 = 4; packed needs v.Length(v.Length+1)/2 entries.
	/// </summary>
	private static void PutSymmetric(Matrix<double> m, int[] v, double[] packed, int[] indices)
	{
		for (int i = 0; i < v.Length; i++) {
			indices[i] = v[i] + 1;
			for (int j = 0; j <= i; j++) packed[i * (i + 1) / 2 + j] = m[v[i], v[j]];
		}
	}

	/// <summary>
	/// x must be at least r.Length by c.Length; rows come from r and columns from c.
	/// </summary>
	private static void PutRectangular(Matrix<double> m, int[] r, int[] c, double[,] x, int[] ri, int[] ci)
	{
		for (int i = 0; i < r.Length; i++) ri[i] = r[i] + 1;
		for (int j = 0; j < c.Length; j++) ci[j] = c[j] + 1;
		for (int i = 0; i < r.Length; i++)
			for (int j = 0; j < c.Length; j++) x[i, j] = m[r[i], c[j]];
	}

	private static Matrix<double> Correlations(Matrix<double> c)
	{
		// r_ij = c_ij / sqrt(c_ii c_jj); with c_11 = 4, c_22 = 9 and c_12 = 2 this gives 2/6 =
		// 0.333. A zero variance yields NaN or infinity rather than an error.
		return Module1.Mb.Dense(c.RowCount, c.ColumnCount, (i, j) => c[i, j] / Math.Sqrt(c[i, i] * c[j, j]));
	}

	private Matrix<double> Standardized(CState st, Matrix<double> x)
	{
		// Scales the effect of j on i by sd_j / sd_i taken from the implied covariances, so x may
		// not exceed cov in either dimension. For example, 0.5 with var_j = 4 and var_i = 1
		// becomes 1.0.
		return Module1.Mb.Dense(x.RowCount, x.ColumnCount, (i, j) => x[i, j] * Math.Sqrt(st.cov[j, j] / st.cov[i, i]));
	}

	/// <summary>
	/// Spreads the packed sample covariances of the observed variables over a full nv by nv matrix
	/// at their model positions; all other entries stay 0.
	/// </summary>
	private unsafe Matrix<double> SampleMoments(CState st)
	{
		int q = st.s.obs.Length;
		Matrix<double> m = Module1.Mb.Dense(st.s.nv, st.s.nv);
		for (int i = 0; i < q; i++)
			for (int j = 0; j < q; j++) m[st.s.obs[i], st.s.obs[j]] = Module1.Packed(st.g.scov, i, j);
		return m;
	}

	/// <summary>
	/// Tables 0 to 7 are, in order, regression weights, standardized weights, means, intercepts,
	/// covariances, correlations, variances and squared multiple correlations. Each call reruns
	/// ScalarEstimates.
	/// </summary>
	public void BootGetRegressionWeightsDimensions(ref int n) { n = Scalars(0).Count; }
	public void BootGetRegressionWeights(double[] weights, int[] to, int[] from) { Put(Scalars(0), weights, to, from, null, null); }
	public void BootGetStandardizedRegressionWeightsDimensions(ref int n) { n = Scalars(1).Count; }
	public void BootGetStandardizedRegressionWeights(double[] values, int[] left, int[] right) { Put(Scalars(1), values, left, right, null, null); }
	public void BootGetMeansDimensions(ref int n) { n = Scalars(2).Count; }
	public void BootGetMeans(double[] values, int[] variables, int[] groups) { Put(Scalars(2), values, variables, null, groups, null); }
	public void BootGetInterceptsDimensions(ref int n) { n = Scalars(3).Count; }
	public void BootGetIntercepts(double[] values, int[] variables, int[] uVariables) { Put(Scalars(3), values, variables, uVariables, null, null); }
	public void BootGetCovariancesDimensions(ref int n) { n = Scalars(4).Count; }
	public void BootGetCovariances(double[] values, int[] left, int[] right, int[] groups, int[] entries) { Put(Scalars(4), values, left, right, groups, entries); }
	public void BootGetCorrelationsDimensions(ref int n) { n = Scalars(5).Count; }
	public void BootGetCorrelations(double[] values, int[] left, int[] right, int[] groups, int[] entries) { Put(Scalars(5), values, left, right, groups, entries); }
	public void BootGetVariancesDimensions(ref int n) { n = Scalars(6).Count; }
	public void BootGetVariances(double[] values, int[] variables, int[] groups) { Put(Scalars(6), values, variables, null, groups, null); }
	public void BootGetSmcDimensions(ref int n) { n = Scalars(7).Count; }
	public void BootGetSmc(double[] values, int[] variables, int[] uVariables) { Put(Scalars(7), values, variables, uVariables, null, null); }

	/// <summary>
	/// The "All" calls cover every variable in vars; the calls without it and the sample calls
	/// cover only the observed ones in obs.
	/// </summary>
	public void BootGetAllImpliedCovariancesMatrixDimensions(ref int n) { n = State().vars.Length; }
	public void BootGetAllImpliedCovariancesMatrix(double[] packed, int[] indices) { CState st = State(); PutSymmetric(st.cov, st.vars, packed, indices); }
	public void BootGetAllImpliedCorrelationsMatrixDimensions(ref int n) { n = State().vars.Length; }
	public void BootGetAllImpliedCorrelationsMatrix(double[] packed, int[] indices) { CState st = State(); PutSymmetric(Correlations(st.cov), st.vars, packed, indices); }
	public void BootGetAllImpliedMeansVectorDimensions(ref int n) { n = State().vars.Length; }
	public void BootGetAllImpliedMeansVector(double[] values, int[] indices) { CState st = State(); PutMeans(st.gm.C, st.vars, st.g.needmo, values, indices); }
	public void BootGetImpliedCovariancesMatrixDimensions(ref int n) { n = State().obs.Length; }
	public void BootGetImpliedCovariancesMatrix(double[] packed, int[] indices) { CState st = State(); PutSymmetric(st.cov, st.obs, packed, indices); }
	public void BootGetImpliedCorrelationsMatrixDimensions(ref int n) { n = State().obs.Length; }
	public void BootGetImpliedCorrelationsMatrix(double[] packed, int[] indices) { CState st = State(); PutSymmetric(Correlations(st.cov), st.obs, packed, indices); }
	public void BootGetImpliedMeansVectorDimensions(ref int n) { n = State().obs.Length; }
	public void BootGetImpliedMeansVector(double[] values, int[] indices) { CState st = State(); PutMeans(st.gm.C, st.obs, st.g.needmo, values, indices); }
	public void BootGetSampleCovariancesMatrixDimensions(ref int n) { n = State().obs.Length; }
	public void BootGetSampleCovariancesMatrix(double[] packed, int[] indices) { CState st = State(); PutSymmetric(Module1.CovariancesOf(SampleMoments(st), st.g.needmo), st.obs, packed, indices); }
	public void BootGetSampleCorrelationsMatrixDimensions(ref int n) { n = State().obs.Length; }
	public void BootGetSampleCorrelationsMatrix(double[] packed, int[] indices) { CState st = State(); PutSymmetric(Correlations(Module1.CovariancesOf(SampleMoments(st), st.g.needmo)), st.obs, packed, indices); }
	public void BootGetSampleMeansVectorDimensions(ref int n) { n = State().obs.Length; }
	public void BootGetSampleMeansVector(double[] values, int[] indices) { CState st = State(); PutMeans(SampleMoments(st), st.obs, st.g.needmo, values, indices); }

	/// <summary>
	/// When means are not modeled (needmo 0) every value is 0.0; otherwise the mean is read from
	/// column 0 of c at the variable's row.
	/// </summary>
	private static void PutMeans(Matrix<double> c, int[] v, int needmo, double[] values, int[] indices)
	{
		for (int i = 0; i < v.Length; i++) {
			indices[i] = v[i] + 1;
			values[i] = needmo != 0 ? c[v[i], 0] : 0.0;
		}
	}

	private Matrix<double> Effects(CState st, int kind)
	{
		// Total effects are B minus the identity, direct effects are A, and indirect effects are
		// their difference. With a total of 0.6 and a direct effect of 0.4, the indirect effect is
		// 0.2.
		Matrix<double> total = st.gm.B - Module1.Mb.DenseIdentity(st.s.nv);
		return kind == 0 ? total : kind == 1 ? st.gm.A : total - st.gm.A;
	}

	/// <summary>
	/// All six effect matrices, standardized or not, share the rows-by-cols shape.
	/// </summary>
	public void BootGetTotalEffectsMatrixDimensions(ref int nRows, ref int nColumns) { CState st = State(); nRows = st.rows.Length; nColumns = st.cols.Length; }
	public void BootGetDirectEffectsMatrixDimensions(ref int nRows, ref int nColumns) { BootGetTotalEffectsMatrixDimensions(ref nRows, ref nColumns); }
	public void BootGetIndirectEffectsMatrixDimensions(ref int nRows, ref int nColumns) { BootGetTotalEffectsMatrixDimensions(ref nRows, ref nColumns); }
	public void BootGetStandardizedTotalEffectsMatrixDimensions(ref int nRows, ref int nColumns) { BootGetTotalEffectsMatrixDimensions(ref nRows, ref nColumns); }
	public void BootGetStandardizedDirectEffectsMatrixDimensions(ref int nRows, ref int nColumns) { BootGetTotalEffectsMatrixDimensions(ref nRows, ref nColumns); }
	public void BootGetStandardizedIndirectEffectsMatrixDimensions(ref int nRows, ref int nColumns) { BootGetTotalEffectsMatrixDimensions(ref nRows, ref nColumns); }
	public void BootGetTotalEffectsMatrix(double[,] x, int[] rows, int[] columns) { CState st = State(); PutRectangular(Effects(st, 0), st.rows, st.cols, x, rows, columns); }
	public void BootGetDirectEffectsMatrix(double[,] x, int[] rows, int[] columns) { CState st = State(); PutRectangular(Effects(st, 1), st.rows, st.cols, x, rows, columns); }
	public void BootGetIndirectEffectsMatrix(double[,] x, int[] rows, int[] columns) { CState st = State(); PutRectangular(Effects(st, 2), st.rows, st.cols, x, rows, columns); }
	public void BootGetStandardizedTotalEffectsMatrix(double[,] x, int[] rows, int[] columns) { CState st = State(); PutRectangular(Standardized(st, Effects(st, 0)), st.rows, st.cols, x, rows, columns); }
	public void BootGetStandardizedDirectEffectsMatrix(double[,] x, int[] rows, int[] columns) { CState st = State(); PutRectangular(Standardized(st, Effects(st, 1)), st.rows, st.cols, x, rows, columns); }
	public void BootGetStandardizedIndirectEffectsMatrix(double[,] x, int[] rows, int[] columns) { CState st = State(); PutRectangular(Standardized(st, Effects(st, 2)), st.rows, st.cols, x, rows, columns); }

	public void BootGetFactorScoreWeightsMatrixDimensions(ref int nRows, ref int nColumns) { CState st = State(); nRows = st.latent.Length; nColumns = st.obs.Length; }

	public void BootGetFactorScoreWeightsMatrix(double[,] x, int[] rows, int[] columns)
	{
		CState st = State();
		// Inverse of the implied covariance matrix among the observed variables only.
		Matrix<double> so = Module1.Mb.Dense(st.obs.Length, st.obs.Length, (i, j) => st.cov[st.obs[i], st.obs[j]]).Inverse();
		Matrix<double> w = Module1.Mb.Dense(st.s.nv, st.s.nv);
		// w[latent, obs_j] = sum over k of cov[latent, obs_k] · so[k, j], that is Cov(latent,
		// observed) times the inverse observed covariance; the rest of w stays 0.
		for (int i = 0; i < st.latent.Length; i++)
			for (int j = 0; j < st.obs.Length; j++)
				for (int k = 0; k < st.obs.Length; k++) w[st.latent[i], st.obs[j]] += st.cov[st.latent[i], st.obs[k]] * so[k, j];
		PutRectangular(w, st.latent, st.obs, x, rows, columns);
	}

	public unsafe int BootGetIndobs(int i)
	{
		// i indexes indobs directly, with no 1-based conversion.
		return (Module1.GetExportCurrentGroup(this) ?? first_group).indobs[i];
	}

	/// <summary>Makes group GroupNumber the one that BootGet* and user-defined estimands read.</summary>
	public void SetCurrentGroup(int GroupNumber)
	{
		Module1.SetExportCurrentGroup(Module1.GroupRecordFromGroupNumber(GroupNumber, this), this);
	}

	/// <summary>
	/// Evaluates the model fitted last at its current parameter values: fit on the -2 log L scale
	/// (CMIN), its gradient, and its Hessian (the information matrix, packed), or with invert the
	/// covariance matrix of the estimates (the inverse of half the Hessian). With extended the
	/// archived matrices, admissibility and stability follow the new values. Returns 0, or 1
	/// when the model moments cannot be had.
	/// </summary>
	public unsafe int EvaluateW(ref double fit, double[] gradient, double[] packedHessian, bool invert, bool extended)
	{
		// Work buffers for the gradient and Hessian are allocated only when the caller asks for
		// them.
		int n = glo_ntheta;
		double[] g = gradient != null ? new double[n] : null;
		double[,] h = packedHessian != null ? new double[n, n] : null;
		double f;
		// On failure fit and the output arrays are left untouched.
		if (CurrentFitSpec == null || !Module1.EvaluateFit(CurrentFitSpec, CurrentTheta, this, out f, g, h)) {
			return 1;
		}
		// The gradient and Hessian are scaled by 2N; with N = 100, a raw gradient of 0.01 becomes
		// 2.0. fit is scaled separately by fdisp.
		double scale = 2.0 * Module1.EffectiveN(this);
		fit = Module1.fdisp(f, this);
		for (int i = 0; i < n && g != null; i++) gradient[i] = scale * g[i];
		if (h != null) {
			Matrix<double> hm = Module1.Mb.DenseOfArray(h) * scale;
			if (invert) {
				// Inverse of half the scaled Hessian; a scaled [[8]] gives 1/4 = 0.25.
				hm = (hm * 0.5).Inverse();
			}
			// Same packed lower-triangle layout as PutSymmetric, so packedHessian needs n(n+1)/2
			// entries.
			for (int i = 0; i < n; i++)
				for (int j = 0; j <= i; j++) packedHessian[i * (i + 1) / 2 + j] = hm[i, j];
		}
		if (extended) {
			// Stores the implied moments and reruns summa, so the archived matrices and the
			// admissibility and stability results reflect the new values.
			Module1.StoreImpliedMoments(this, null);
			Module1.summa(null, MostRecentModel, false, ref MostRecentModel_AdmissResult, ref MostRecentModel_StabilityResult, null, this);
		}
		return 0;
	}

	/// <summary>Sets parameter k (1-based) of the model fitted last.</summary>
	public void PutParameterValueW(int k, double value)
	{
		// A k outside 1..CurrentTheta.Length is silently ignored.
		if (CurrentTheta != null && k >= 1 && k <= CurrentTheta.Length) {
			CurrentTheta[k - 1] = value;
		}
	}

	/// <summary>
	/// Group, kind (3 path, 2 covariance, 1 variance, mean or intercept) and variables (1-based,
	/// the constant not counted) of parameter k, at its first place in the model.
	/// </summary>
	public int ParameterInfoW(int k, ref int group, ref int type, ref int left, ref int right)
	{
		// Returns 1 when there is no fit or k is not found. Groups are searched in order, paths
		// before covariances, and the first match wins.
		if (CurrentFitSpec == null) return 1;
		foreach (CFitGroupSpec s in CurrentFitSpec.G) {
			int mo = s.g.needmo;
			for (int i = 0; i < s.pRef.Length; i++) {
				if (s.pRef[i] != k) continue;
				group = s.g.index + 1;
				// When means are modeled, source position 0 is the constant, so a path from it is
				// a mean or intercept: type 1 with right equal to left.
				bool fromConstant = mo != 0 && s.pFrom[i] == 0;
				type = fromConstant ? 1 : 3;
				// Subtracting mo drops the constant from the count: with mo = 1 and pTo = 3, left
				// is 3; with mo = 0 it is 4.
				left = s.pTo[i] + 1 - mo;
				right = fromConstant ? left : s.pFrom[i] + 1 - mo;
				return 0;
			}
			for (int i = 0; i < s.cRef.Length; i++) {
				if (s.cRef[i] != k) continue;
				group = s.g.index + 1;
				type = s.cL[i] == s.cR[i] ? 1 : 2;
				left = s.cL[i] + 1 - mo;
				right = s.cR[i] + 1 - mo;
				return 0;
			}
		}
		return 1;
	}

	/// <summary>Gives an existing model new constraints.</summary>
	public int ReviseModelW(string name, string[] constraints)
	{
		try {
			model m = Module1.FindModelByName(name, this);
			if (m == null) {
				throw new QError(1, ClassLibrary1.Rr.Xr("712_There is no model with this name."), XmlOutput);
			}
			// The old constraints are dropped in both cases. Before the specification is done, the
			// new ones wait in modelConstraints for CovPart2 to parse.
			m.first_constraint = m.last_constraint = null;
			if (SpecificationDone) {
				Module1.ParseModelConstraints(m, constraints, this);
			} else {
				modelConstraints[m] = constraints;
			}
			return 0;
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}

	/// <summary>
	/// New sample covariances (packed) and means of group GroupNumber, the observed variables in
	/// the order of the implied moments; with the specification done they replace the sample moments.
	/// </summary>
	public unsafe int ReplaceSampleMomentsW(int GroupNumber, double[] packedCovariances, double[] means)
	{
		try {
			group_record g = Module1.GroupRecordFromGroupNumber(GroupNumber, this);
			if (!SpecificationDone) {
				// Before the specification is done, this hands the group's existing names and size
				// to PutSampleMomentsW.
				return PutSampleMomentsW(g.DataNames, packedCovariances, means, g.nsize);
			}
			// Names run from position needmo to nobsvm - 1, which skips the constant; with needmo
			// = 1 and nobsvm = 4 they come from positions 1 to 3.
			g.DataNames = Enumerable.Range(g.needmo, g.nobsvm - g.needmo).Select(k => g.VariableVector[k].sname()).ToArray();
			// Clearing Cases makes SampleMoments use the input covariances and means.
			g.Cases = null;
			g.InputCovariances = packedCovariances;
			g.InputMeans = means;
			// Flag 57 (input moments unbiased) takes flag 58's value (fit on unbiased moments)
			// only while the new moments are read, then it is restored.
			int keep = GotFlags[57];
			GotFlags[57] = GotFlags[58];
			Module1.SampleMoments(g, null, this);
			GotFlags[57] = keep;
			// Recomputed over all groups as in CovPart2: weight nsize - 1 when flag 58 is set,
			// otherwise nsize. Group sizes 100 and 50 with flag 58 set give 99·d1 + 49·d2.
			detsuc_detsuf = 0.0;
			for (group_record h = first_group; h != null; h = h.next) {
				detsuc_detsuf += (GotFlags[58] != 0 ? h.nsize - 1 : h.nsize) * h.detsuf;
			}
			return 0;
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}
}
