using System;
using System.Collections.Generic;
using System.Linq;
using MathNet.Numerics.LinearAlgebra;

/// <summary>
/// What one fit needs of a group: its variables (0-based), the observed slots, and the paths and
/// covariances (a variance when cL is cR) with their parameter references: r &gt; 0 is free
/// parameter r, r &lt; 0 is constant -r (CEngine.ConstantValues). Means and intercepts are paths
/// from the constant variable, which then is variable 0 with a second moment fixed at 1.
/// </summary>
internal sealed class CFitGroupSpec
{
	public group_record g;
	public int nv;
	public int[] obs;
	public int[] pTo, pFrom, pRef;
	public int[] cL, cR, cRef;
}

internal sealed class CFitSpec
{
	public CFitGroupSpec[] G;
	public int NTheta;
	public double[] Start;
}

/// <summary>Model moments of a group: A (paths), P (covariances), B = (I - A)^-1, C = B P B', and Sigma (observed part of C).</summary>
internal sealed class CGroupMoments
{
	public Matrix<double> A, P, B, C, Sigma;
}

/// <summary>
/// The numerical core: implied moments (RAM form), the ML, GLS, ULS, SLS and ADF discrepancies with
/// their gradients and information matrices, and the minimiser behind newt_zenrara.
/// The internal objective f is half the group-weighted discrepancy; fdisp turns it into CMIN.
/// </summary>
internal partial class Module1
{
	internal static readonly MatrixBuilder<double> Mb = Matrix<double>.Build;

	internal unsafe static Matrix<double> Unpack(double* p, int n)
	{
		return Mb.Dense(n, n, (i, j) => Packed(p, i, j));
	}

	internal unsafe static void Pack(Matrix<double> m, double* p)
	{
		for (int i = 0; i < m.RowCount; i++)
			for (int j = 0; j <= i; j++)
				p[i * (i + 1) / 2 + j] = m[i, j];
	}

	internal static double ParameterValue(int r, double[] x, CEngine ce)
	{
		return r > 0 ? x[r - 1] : ce.ConstantValues[-r - 1];
	}

	/// <summary>The index of a constant with this value, added when there is none yet.</summary>
	internal static int ConstantRef(double value, CEngine ce)
	{
		int k = ce.ConstantValues.IndexOf(value);
		if (k < 0) {
			ce.ConstantValues.Add(value);
			k = ce.ConstantValues.Count - 1;
		}
		return -(k + 1);
	}

	/// <summary>The user's model as fitted now: baseline references turned into model references.</summary>
	internal unsafe static CFitSpec UserModelSpec(CEngine ce)
	{
		List<CFitGroupSpec> list = new List<CFitGroupSpec>();
		for (group_record g = ce.first_group; g != null; g = g.next) {
			CFitGroupSpec s = new CFitGroupSpec { g = g, nv = g.nv, obs = new int[g.nobsvm] };
			for (int k = 0; k < g.nobsvm; k++) s.obs[k] = g.indobs[k] - 1;
			s.pTo = new int[g.npath]; s.pFrom = new int[g.npath]; s.pRef = new int[g.npath];
			for (int k = 0; k < g.npath; k++) {
				s.pTo[k] = g.ipathl[k] - 1; s.pFrom[k] = g.ipathr[k] - 1; s.pRef[k] = ce.ModelRef(g.ithp[k]);
			}
			s.cL = new int[g.ncov]; s.cR = new int[g.ncov]; s.cRef = new int[g.ncov];
			for (int k = 0; k < g.ncov; k++) {
				s.cL[k] = g.icovl[k] - 1; s.cR[k] = g.icovr[k] - 1; s.cRef[k] = ce.ModelRef(g.ithc[k]);
			}
			list.Add(s);
		}
		return new CFitSpec { G = list.ToArray(), NTheta = ce.glo_ntheta };
	}

	/// <summary>
	/// Baseline models on the observed variables alone: the independence model (free variances,
	/// and free means when they are modeled) or, with zero set, the zero model (no parameters).
	/// </summary>
	internal unsafe static CFitSpec BaselineSpec(bool zero, CEngine ce)
	{
		List<CFitGroupSpec> list = new List<CFitGroupSpec>();
		List<double> start = new List<double>();
		int one = ConstantRef(1.0, ce);
		for (group_record g = ce.first_group; g != null; g = g.next) {
			int q = g.nobsvm, mo = g.needmo;
			CFitGroupSpec s = new CFitGroupSpec { g = g, nv = q, obs = new int[q] };
			List<int> pt = new List<int>(), pr = new List<int>(), cl = new List<int>(), cr = new List<int>();
			for (int k = 0; k < q; k++) s.obs[k] = k;
			if (mo != 0) { cl.Add(0); cr.Add(one); }
			for (int k = mo; k < q && !zero; k++) {
				start.Add(CovFromMom(mo, g.scov, k + 1 - mo, k + 1 - mo));
				cl.Add(k); cr.Add(start.Count);
				if (mo != 0) {
					start.Add(MeanFromMom(mo, g.scov, k));
					pt.Add(k); pr.Add(start.Count);
				}
			}
			s.pTo = pt.ToArray(); s.pFrom = new int[pt.Count]; s.pRef = pr.ToArray();
			s.cL = cl.ToArray(); s.cR = cl.ToArray(); s.cRef = cr.ToArray();
			list.Add(s);
		}
		return new CFitSpec { G = list.ToArray(), NTheta = start.Count, Start = start.ToArray() };
	}

	internal static CGroupMoments GroupMoments(CFitGroupSpec s, double[] x, CEngine ce)
	{
		int nv = s.nv;
		CGroupMoments gm = new CGroupMoments { A = Mb.Dense(nv, nv), P = Mb.Dense(nv, nv) };
		for (int k = 0; k < s.pTo.Length; k++) gm.A[s.pTo[k], s.pFrom[k]] += ParameterValue(s.pRef[k], x, ce);
		for (int k = 0; k < s.cL.Length; k++) {
			double v = ParameterValue(s.cRef[k], x, ce);
			gm.P[s.cL[k], s.cR[k]] = v;
			gm.P[s.cR[k], s.cL[k]] = v;
		}
		Matrix<double> ia = Mb.DenseIdentity(nv) - gm.A;
		if (Math.Abs(ia.Determinant()) < 1e-12) return null;
		gm.B = ia.Inverse();
		gm.C = gm.B * gm.P * gm.B.Transpose();
		gm.Sigma = Mb.Dense(s.obs.Length, s.obs.Length, (i, j) => gm.C[s.obs[i], s.obs[j]]);
		return gm;
	}

	/// <summary>
	/// The discrepancy of one group between sample moments S and model moments Sigma, for the
	/// current estimator: ML log|Sigma| + tr(S Sigma^-1); GLS, ULS, SLS 1/2 tr[(V(S - Sigma))^2]
	/// with V from the weight matrix; ADF r'Wr with r the distinct residual moments. G is the
	/// matrix with dF = tr(G dSigma); V is the weight of the information matrix (ML: Sigma^-1).
	/// Returns NaN when Sigma is not positive definite under ML.
	/// </summary>
	internal unsafe static double GroupDiscrepancy(Matrix<double> S, Matrix<double> Sigma, double* weight, CEngine ce, out Matrix<double> G, out Matrix<double> V)
	{
		int q = S.RowCount;
		G = null; V = null;
		switch (ce.glo_kftype) {
		case 0:
			MathNet.Numerics.LinearAlgebra.Factorization.Cholesky<double> ch;
			try {
				ch = Sigma.Cholesky();
			} catch (ArgumentException) {
				return double.NaN;
			}
			for (int i = 0; i < q; i++) {
				if (!(ch.Factor[i, i] > 1e-150)) return double.NaN;
			}
			V = ch.Solve(Mb.DenseIdentity(q));
			Matrix<double> vs = V * S;
			G = V - vs * V;
			return ch.DeterminantLn + vs.Trace();
		case 5: {
			int nm = q * (q + 1) / 2;
			Vector<double> r = Vector<double>.Build.Dense(nm, k => 0.0);
			for (int i = 0; i < q; i++)
				for (int j = 0; j <= i; j++) r[i * (i + 1) / 2 + j] = S[i, j] - Sigma[i, j];
			Matrix<double> w = Unpack(weight, nm);
			Vector<double> wr = w * r;
			G = Mb.Dense(q, q, (i, j) => (i == j ? -2.0 : -1.0) * wr[PackedIndex(i, j)]);
			return r.DotProduct(wr);
		}
		default:
			if (weight == null) throw new QError(2, ClassLibrary1.Rr.NoTranslate("This estimation method is not available."), ce.XmlOutput);
			V = Unpack(weight, q);
			Matrix<double> vr = V * (S - Sigma);
			G = -(vr * V);
			return 0.5 * (vr * vr).Trace();
		}
	}

	/// <summary>gfact times half the discrepancy of one group (packed S, Sigma and weights).</summary>
	internal unsafe static double WeightedGroupDiscrepancy(int nobsvm, double* scov, double* sig, double* workn, double gfact, double* vvb_L, CEngine ce)
	{
		Matrix<double> G, V;
		return gfact * 0.5 * GroupDiscrepancy(Unpack(scov, nobsvm), Unpack(sig, nobsvm), vvb_L, ce, out G, out V);
	}

	/// <summary>
	/// The objective at x (free parameters of spec), with its gradient g and information matrix H
	/// (expected Hessian) when they are asked for. False when the model moments cannot be had.
	/// </summary>
	internal unsafe static bool EvaluateFit(CFitSpec spec, double[] x, CEngine ce, out double f, double[] g, double[,] H)
	{
		f = 0.0;
		int n = spec.NTheta;
		if (g != null) Array.Clear(g, 0, n);
		if (H != null) Array.Clear(H, 0, H.Length);
		foreach (CFitGroupSpec s in spec.G) {
			CGroupMoments gm = GroupMoments(s, x, ce);
			if (gm == null) return false;
			int q = s.obs.Length;
			Matrix<double> G, V;
			double F = GroupDiscrepancy(Unpack(s.g.scov, q), gm.Sigma, s.g.weight, ce, out G, out V);
			if (double.IsNaN(F) || double.IsInfinity(F)) return false;
			double w = gfactfun(s.g, ce);
			f += w * 0.5 * F;
			if (g == null) continue;
			Matrix<double>[] d = SigmaDerivatives(s, gm, n);
			Matrix<double>[] m = new Matrix<double>[n];
			Matrix<double> wAdf = ce.glo_kftype == 5 ? Unpack(s.g.weight, q * (q + 1) / 2) : null;
			for (int t = 0; t < n; t++) {
				if (d[t] == null) continue;
				g[t] += w * 0.5 * G.PointwiseMultiply(d[t]).Enumerate().Sum();
				if (H != null) m[t] = wAdf != null ? wAdf * Vech(d[t]).ToColumnMatrix() : V * d[t];
			}
			if (H == null) continue;
			for (int t = 0; t < n; t++) {
				if (d[t] == null) continue;
				for (int u = 0; u <= t; u++) {
					if (d[u] == null) continue;
					double h = wAdf != null ? 2.0 * Vech(d[t]).DotProduct(m[u].Column(0)) : m[t].PointwiseMultiply(m[u].Transpose()).Enumerate().Sum();
					H[t, u] += w * 0.5 * h;
					if (u != t) H[u, t] += w * 0.5 * h;
				}
			}
		}
		return true;
	}

	/// <summary>
	/// The observed information at x (ObservedInfo): second derivatives of the objective, from central
	/// differences of its gradient, in place of the expected information.
	/// </summary>
	internal static double[,] ObservedInformation(CFitSpec spec, double[] x, CEngine ce)
	{
		int n = x.Length;
		double[,] H = new double[n, n];
		double[] gp = new double[n], gm = new double[n], y = (double[])x.Clone();
		double f;
		for (int j = 0; j < n; j++) {
			double h = 1e-5 * Math.Max(1.0, Math.Abs(x[j]));
			y[j] = x[j] + h;
			EvaluateFit(spec, y, ce, out f, gp, null);
			y[j] = x[j] - h;
			EvaluateFit(spec, y, ce, out f, gm, null);
			y[j] = x[j];
			for (int i = 0; i < n; i++) H[i, j] = (gp[i] - gm[i]) / (2.0 * h);
		}
		for (int i = 0; i < n; i++)
			for (int j = 0; j < i; j++) H[i, j] = H[j, i] = 0.5 * (H[i, j] + H[j, i]);
		return H;
	}

	internal static Vector<double> Vech(Matrix<double> m)
	{
		int q = m.RowCount;
		return Vector<double>.Build.Dense(q * (q + 1) / 2, k => {
			int i = (int)((Math.Sqrt(8.0 * k + 1.0) - 1.0) / 2.0);
			return m[i, k - i * (i + 1) / 2];
		});
	}

	/// <summary>dSigma/dtheta_t for each free parameter t (null when t is not in this group).</summary>
	internal static Matrix<double>[] SigmaDerivatives(CFitGroupSpec s, CGroupMoments gm, int n)
	{
		int q = s.obs.Length;
		Matrix<double> ob = Mb.Dense(q, s.nv, (i, j) => gm.B[s.obs[i], j]);
		Matrix<double> oc = Mb.Dense(q, s.nv, (i, j) => gm.C[s.obs[i], j]);
		Matrix<double>[] d = new Matrix<double>[n];
		void Add(int t, Vector<double> u, Vector<double> v, bool single)
		{
			Matrix<double> uv = u.OuterProduct(v);
			Matrix<double> inc = single ? uv : uv + uv.Transpose();
			d[t - 1] = d[t - 1] == null ? inc : d[t - 1] + inc;
		}
		for (int k = 0; k < s.pTo.Length; k++) {
			if (s.pRef[k] > 0 && s.pRef[k] <= n) Add(s.pRef[k], ob.Column(s.pTo[k]), oc.Column(s.pFrom[k]), false);
		}
		for (int k = 0; k < s.cL.Length; k++) {
			if (s.cRef[k] > 0 && s.cRef[k] <= n) Add(s.cRef[k], ob.Column(s.cL[k]), ob.Column(s.cR[k]), s.cL[k] == s.cR[k]);
		}
		return d;
	}

	/// <summary>The objective with scaled parameters (x_i times scale_i); *ind 0 asks for f only.</summary>
	internal unsafe static void EvaluateScaledObjective(double* scale_L, int n, double* x_L, double* f, double* g_L, int* ind, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		double[] x = new double[n];
		for (int i = 0; i < n; i++) x[i] = x_L[i] * scale_L[i];
		double[] g = *ind != 0 && g_L != null ? new double[n] : null;
		double fv;
		bool ok = EvaluateFit(ce.CurrentFitSpec, x, ce, out fv, g, null);
		*f = ok ? fv : double.MaxValue;
		if (ok && g != null) {
			for (int i = 0; i < n; i++) g_L[i] = g[i] * scale_L[i];
		}
		*ind = ok ? 0 : 1;
	}

	/// <summary>Workspace of the minimiser: the scale factors (1) and two work vectors.</summary>
	internal unsafe static void AllocateNewtonWorkspace(CEngine ce)
	{
		int n = Math.Max(ce.glo_ntheta, ce.CurrentFitSpec.NTheta) + 1;
		ce.FwZa = (double*)malloc((ulong)n * 8uL);
		ce.FwZb = (double*)malloc((ulong)n * 8uL);
		ce.FwScale = (double*)malloc((ulong)n * 8uL);
		for (int i = 0; i < n; i++) ce.FwScale[i] = 1.0;
	}

	internal unsafe static void FreeNewtonWorkspace(CEngine ce)
	{
		free(ce.FwZa);
		free(ce.FwZb);
		free(ce.FwScale);
		ce.FwZa = ce.FwZb = ce.FwScale = null;
	}

	/// <summary>
	/// The Newton iteration: Fisher scoring (the information matrix as Hessian) with
	/// Levenberg-Marquardt damping, from x to a minimum of the current fit specification. On return
	/// f, g (gradient) and h (information, n x n) hold their values at x; *ind is 0 at a minimum,
	/// 1 when the iteration limit was reached, 2 when the objective cannot be evaluated at the
	/// start, 7 or 8 when interrupted.
	/// </summary>
	internal unsafe static void NewtonIteration(double* za, double* zb, double* scale, int n, double* x_L, double* y_L, double* g_L, double* h_L, double* d_L, double* e_L, double* f, int* ind, int* iter, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		CFitSpec spec = ce.CurrentFitSpec;
		int maxit = ce.GotFlags[48] != 0 ? ce.igot[48] : 1000;
		double[] x = new double[n], g = new double[n];
		double[,] H = new double[n, n];
		for (int i = 0; i < n; i++) x[i] = x_L[i];
		*iter = 0;
		double fx;
		if (!EvaluateFit(spec, x, ce, out fx, g, H)) {
			*ind = 2;
			*f = double.MaxValue;
			return;
		}
		*ind = 1;
		double lambda = 1e-3;
		while (*iter < maxit && n > 0) {
			int k = ZenraraKbdCheck();
			if (k != 0) {
				*ind = k == 1 ? 7 : 8;
				break;
			}
			Matrix<double> hm = Mb.DenseOfArray(H);
			Vector<double> gv = Vector<double>.Build.Dense(g);
			Vector<double> step = null;
			double fn = fx;
			bool accepted = false;
			while (lambda < 1e12) {
				Matrix<double> hd = hm.Clone();
				for (int i = 0; i < n; i++) hd[i, i] += lambda * Math.Max(hm[i, i], 1e-8) + 1e-14;
				try {
					step = -hd.Cholesky().Solve(gv);
				} catch (ArgumentException) {
					lambda = Math.Max(lambda * 10.0, 1e-6);
					continue;
				}
				for (int i = 0; i < n; i++) za[i] = x[i] + step[i];
				int fonly = 0;
				EvaluateScaledObjective(scale, n, za, &fn, null, &fonly, passValue, ce);
				// A step must win a tenth of the decrease it promises: where the information matrix is
				// well below the curvature (a misfitting model), a full scoring step overshoots to a point
				// hardly better, and the iteration would swing between two such points.
				double promised = -gv.DotProduct(step);
				if (fonly == 0 && IsFitNotWorse(fn, fx) != 0 && (fx - fn >= 0.1 * promised || promised <= 1e-14 * (1.0 + Math.Abs(fx)))) {
					accepted = true;
					break;
				}
				lambda = Math.Max(lambda * 10.0, 1e-6);
			}
			(*iter)++;
			if (!accepted) {
				*ind = gv.AbsoluteMaximum() < 1e-6 ? 0 : 1;
				break;
			}
			double decrement = -gv.DotProduct(step);
			double fold = fx;
			for (int i = 0; i < n; i++) x[i] += step[i];
			EvaluateFit(spec, x, ce, out fx, g, H);
			lambda = lambda < 1e-9 ? 0.0 : lambda * 0.1;
			bool small = step.AbsoluteMaximum() <= 1e-9 * (1.0 + Vector<double>.Build.Dense(x).AbsoluteMaximum());
			if (decrement <= 1e-18 * (1.0 + Math.Abs(fx)) || (small && fold - fx <= 1e-14 * (1.0 + Math.Abs(fx)))) {
				*ind = 0;
				break;
			}
		}
		if (n == 0) *ind = 0;
		for (int i = 0; i < n; i++) {
			x_L[i] = x[i];
			g_L[i] = g[i];
			for (int j = 0; j < n; j++) h_L[i * n + j] = H[i, j];
		}
		*f = fx;
	}

	/// <summary>
	/// Minimises the current fit specification from theta: the workspace is made on the first call;
	/// returns the code of NewtonIteration.
	/// </summary>
	internal unsafe static int covan(double* theta_L, double* f, int show, int* iterations, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		int n = ce.CurrentFitSpec.NTheta;
		FreeFitWorkspace(ce);
		ce.FwGradient = (double*)malloc((ulong)(n + 1) * 8uL);
		ce.FwHessian = (double*)malloc((ulong)(n * n + 1) * 8uL);
		ce.FwWork1 = (double*)malloc((ulong)(n + 1) * 8uL);
		ce.FwWork2 = (double*)malloc((ulong)(n + 1) * 8uL);
		ce.FwWork3 = (double*)malloc((ulong)(n + 1) * 8uL);
		ce.FwBbb = ce.fw_bwork_L = null;
		int ind = 0;
		newt_zenrara(n, theta_L, ce.FwWork1, ce.FwGradient, ce.FwHessian, ce.FwWork2, ce.FwWork3, f, &ind, iterations, passValue, ce);
		if (ind <= 1) {
			double[] x = new double[n];
			for (int i = 0; i < n; i++) x[i] = theta_L[i];
			ce.CurrentTheta = x;
			StoreImpliedMoments(ce, passValue);
		}
		return ind;
	}

	/// <summary>One more step of the minimiser on model m from theta.</summary>
	internal unsafe static int IterateOnce(double* theta_L, model m, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		int keep = ce.GotFlags[48], keepi = ce.igot[48], iterations = 0;
		ce.GotFlags[48] = 1;
		ce.igot[48] = 1;
		double f = 0.0;
		int ind = covan(theta_L, &f, 0, &iterations, passValue, ce);
		ce.GotFlags[48] = keep;
		ce.igot[48] = keepi;
		m.FitValue = fdisp(f, ce);
		return ind;
	}

	/// <summary>Keeps each group's model moments at the current estimates (packed, in sigma_previous).</summary>
	internal unsafe static void StoreImpliedMoments(CEngine ce, CEngine.F_PassValueDelegate passValue)
	{
		foreach (CFitGroupSpec s in ce.CurrentFitSpec.G) {
			CGroupMoments gm = GroupMoments(s, ce.CurrentTheta, ce);
			if (gm == null) continue;
			int q = s.obs.Length;
			free(s.g.sigma_previous);
			s.g.sigma_previous = (double*)malloc((ulong)(q * (q + 1) / 2) * 8uL);
			Pack(gm.Sigma, s.g.sigma_previous);
			interact_show_sig(s.g.sigma_previous, s.g, passValue, ce);
		}
	}

	/// <summary>
	/// Adds a model's residuals to its RMR and GFI sums: squared residual moments, and the GFI
	/// numerator and denominator of the estimator, weighted by gfact.
	/// </summary>
	internal unsafe static void fit_measures(model m, double* weight, double* scov, double* sig, int nobsvm, double gfact, CEngine ce)
	{
		int q = nobsvm;
		Matrix<double> S = Unpack(scov, q), Sigma = Unpack(sig, q), R = S - Sigma;
		for (int i = 0; i < q; i++)
			for (int j = 0; j <= i; j++) m.rmsr_n += R[i, j] * R[i, j];
		m.rmsr_d += q * (q + 1) / 2;
		Matrix<double> num, den;
		switch (ce.glo_kftype) {
		case 0:
			Matrix<double> a;
			try {
				a = Sigma.Inverse() * S;
			} catch (Exception) {
				return;
			}
			num = a - Mb.DenseIdentity(q);
			den = a;
			break;
		case 5:
			return;
		default:
			Matrix<double> v = Unpack(weight, q);
			num = v * R;
			den = v * S;
			break;
		}
		m.gfi_n += gfact * (num * num).Trace();
		m.gfi_d += gfact * (den * den).Trace();
	}

	/// <summary>Fits a baseline model (built by builder) and gives it its fit measures.</summary>
	internal unsafe static model FitBaselineModel(string name, delegate*<CEngine, CFitSpec> builder, double* ptr, double* ptr2, CEngine ce)
	{
		CFitSpec keep = ce.CurrentFitSpec;
		double[] keepTheta = ce.CurrentTheta;
		model m = model_create(name, ce);
		CFitSpec spec = builder(ce);
		ce.CurrentFitSpec = spec;
		int n = spec.NTheta;
		double* x = (double*)malloc((ulong)(n + 1) * 8uL);
		for (int i = 0; i < n; i++) x[i] = spec.Start[i];
		double f = 0.0;
		int iterations = 0;
		int ind = RunCovanQuietly(x, &f, &iterations, null, ce);
		free(x);
		if (ind <= 1) {
			m.FitValue = fdisp(f, ce);
			m.nparams = n;
			m.ndf = ce.DegreesOfFreedomModel - n;
			m.probability = m.ndf > 0 ? ChiSquareCdf(m.FitValue, m.ndf) : -1.0;
			foreach (CFitGroupSpec s in spec.G) {
				fit_measures(m, s.g.weight, s.g.scov, s.g.sigma_previous, s.g.nobsvm, gfactfun(s.g, ce), ce);
			}
		}
		ce.CurrentFitSpec = keep;
		ce.CurrentTheta = keepTheta;
		return m;
	}

	internal unsafe static model FitMlBaselineModel(int kind, string name, double* ptr, double* ptr2, CEngine ce)
	{
		return FitBaselineModel(name, &IndependenceSpecMlGls, ptr, ptr2, ce);
	}

	// The baseline models of each estimator: the independence model (ML, GLS, ADF and WLS, SLS,
	// ULS) and the zero model.
	internal static CFitSpec IndependenceSpecMlGls(CEngine ce) { return BaselineSpec(false, ce); }
	internal static CFitSpec IndependenceSpecAdfWls(CEngine ce) { return BaselineSpec(false, ce); }
	internal static CFitSpec IndependenceSpecSls(CEngine ce) { return BaselineSpec(false, ce); }
	internal static CFitSpec IndependenceSpecUls(CEngine ce) { return BaselineSpec(false, ce); }
	internal static CFitSpec ZeroModelSpec(CEngine ce) { return BaselineSpec(true, ce); }

	// The baseline models are fitted to the same sample moments as the user's models.
	internal static void make_all_unbiassed(CEngine ce)
	{
	}

	internal static void make_all_biassed(CEngine ce)
	{
	}
}
