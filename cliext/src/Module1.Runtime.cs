using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

/// <summary>
/// The small runtime pieces of the engine: flags, messages, keyboard interrupts, add-in hooks,
/// string and moment helpers, and the numerical helpers of the distribution and eigenvalue code.
/// </summary>
internal partial class Module1
{
	/// <summary>True while output that a physical print would repeat may be written.</summary>
	internal static bool gPhysicalPrint = true;
	/// <summary>Interrupt request: 0 none, 1 stop (Stop), 21 abort this model, 22 abort all.</summary>
	internal static int InterruptRequest;
	/// <summary>Bisection steps allowed when a noncentrality bound is searched.</summary>
	internal static long NoncentralitySearchSteps = 200;

	// No add-in library is loaded here: no add-in fit measures and no add-in bootstrap calls.
	internal static int NAddinFitMeasures = 0;
	internal unsafe static CBootstrapAddins* FirstCallToBootUser;
	internal unsafe static CFitPrePostCallsToZenrara* FirstCallToFitAddin;
	internal unsafe static CAddins* CurrentCallToAddin;

	internal static void CleanupAllAddins()
	{
	}

	internal unsafe static CBootstrapAddins* InitBootstrapAddins(CBootstrapAddins* a)
	{
		return a;
	}

	internal unsafe static void InitCallsToZenrara(CCallsToZenrara* a)
	{
	}

	internal unsafe static void FitMakeAllPreCallsToAddin(double* addinFitMeasures)
	{
	}

	internal unsafe static void FitMakeAllPostCallsToAddin(double* addinFitMeasures)
	{
	}

	/// <summary>Frees a buffer of an archived matrix.</summary>
	internal unsafe static void FreeArchivedBuffer(void* p)
	{
		free(p);
	}

	/// <summary>A message box; returns the Win32 answer code (6 = Yes).</summary>
	internal static int msgbox(string text, uint type)
	{
		return (int)System.Windows.Forms.MessageBox.Show(text, "Zenrara", (MessageBoxButtons)(type & 0xF), (MessageBoxIcon)(type & 0xF0));
	}

	internal static string itostring(int i)
	{
		return i.ToString();
	}

	/// <summary>A zero-terminated copy of s on the process heap (the caller frees it).</summary>
	internal unsafe static char* CstrFromString(string s)
	{
		return (char*)Marshal.StringToHGlobalUni(s ?? "");
	}

	internal static void doevents()
	{
		Application.DoEvents();
	}

	/// <summary>0 when no interrupt was asked for, 1 to stop this step, 2 to abandon the run.</summary>
	internal static int ZenraraKbdCheck()
	{
		return InterruptRequest == 0 ? 0 : (InterruptRequest == 1 ? 1 : 2);
	}

	// The punch file (machine-readable fit measures) is never opened here.
	internal unsafe static void NonpublicClosePunchPoint(CEngine ce)
	{
		ce.punch_point = null;
	}

	internal unsafe static void punchout(char* label, double x, CEngine ce)
	{
	}

	internal static void dak(model m, CEngine ce)
	{
	}

	/// <summary>Checks that a constraint names a parameter of the model.</summary>
	internal static void CheckConstraintParameter(model m, int i, CEngine ce)
	{
		if (i == 0 || i > ce.NumberOfBaselineParameters())
		{
			throw new QError(1, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.Xr("717_%1 is not a valid parameter number."), i), ce.XmlOutput);
		}
	}

	/// <summary>Rejects an option argument: the option keeps its earlier state.</summary>
	internal static void RejectArgument(int DollarCommandIndex, int code, string message, CEngine ce)
	{
		if (code != 0)
		{
			RestoreArgumentState(ce);
			throw new QError(1, message, ce.XmlOutput);
		}
	}

	/// <summary>Ends a run: the groups release their buffers.</summary>
	internal static void zenrara_cleanup(CEngine ce)
	{
		for (model m = ce.first_model; m != null; m = m.next)
		{
			m.Dispose();
		}
		DisposeGroups(ce);
		ce.first_group = null;
	}

	internal static void remark(int advance_level, string s, CEngine ce)
	{
		if (ce.gShowRemarks)
		{
			AddModelNote(s, 0, ce);
		}
	}

	internal static void WriteRemark(int remark_level, string StringForAmo, string StringForAmp, int HelpID, CEngine ce)
	{
		AddModelNote(StringForAmp, HelpID, ce);
	}

	/// <summary>Puts a relative file name in folder path and gives it the extension when it has none.</summary>
	internal static string PrefixPath(string fileName, string path, string extension, XmlOutputter xo)
	{
		string name = Path.IsPathRooted(fileName) ? fileName : Path.Combine(path ?? "", fileName);
		return ChangeExtensionIfNeeded(name, extension, xo);
	}

	/// <summary>Wichmann-Hill generator (AS 183), uniform on (0, 1).</summary>
	internal unsafe static double WichmannHillUniform(CWichmanRNG* r)
	{
		r->ix = 171 * (r->ix % 177) - 2 * (r->ix / 177);
		r->iy = 172 * (r->iy % 176) - 35 * (r->iy / 176);
		r->iz = 170 * (r->iz % 178) - 63 * (r->iz / 178);
		if (r->ix < 0) r->ix += 30269;
		if (r->iy < 0) r->iy += 30307;
		if (r->iz < 0) r->iz += 30323;
		double u = r->ix / 30269.0 + r->iy / 30307.0 + r->iz / 30323.0;
		return u - Math.Floor(u);
	}

	/// <summary>Continued fraction of the incomplete beta function (modified Lentz).</summary>
	internal static double BetaContinuedFraction(double a, double b, double x, XmlOutputter xo)
	{
		double qab = a + b, qap = a + 1.0, qam = a - 1.0, c = 1.0, d = 1.0 - qab * x / qap;
		if (Math.Abs(d) < 1e-300) d = 1e-300;
		d = 1.0 / d;
		double h = d;
		for (int m = 1; m <= 300; m++)
		{
			int m2 = 2 * m;
			double aa = m * (b - m) * x / ((qam + m2) * (a + m2));
			d = 1.0 + aa * d; if (Math.Abs(d) < 1e-300) d = 1e-300;
			c = 1.0 + aa / c; if (Math.Abs(c) < 1e-300) c = 1e-300;
			d = 1.0 / d; h *= d * c;
			aa = -(a + m) * (qab + m) * x / ((a + m2) * (qap + m2));
			d = 1.0 + aa * d; if (Math.Abs(d) < 1e-300) d = 1e-300;
			c = 1.0 + aa / c; if (Math.Abs(c) < 1e-300) c = 1e-300;
			d = 1.0 / d;
			double del = d * c;
			h *= del;
			if (Math.Abs(del - 1.0) < 3e-16) return h;
		}
		return h;
	}

	/// <summary>
	/// The noncentrality at which a chi-square with df degrees of freedom exceeds chi2 with
	/// probability p (0 when even the central distribution does).
	/// </summary>
	internal static double general_find_noncentrality(double df, double p, double chi2, long steps)
	{
		if (practicalChinRightTail(chi2, df, 0.0) >= p) return 0.0;
		double lo = 0.0, hi = Math.Max(1.0, chi2);
		while (practicalChinRightTail(chi2, df, hi) < p) hi *= 2.0;
		for (long i = 0; i < steps && hi - lo > 1e-10 * (1.0 + hi); i++)
		{
			double mid = 0.5 * (lo + hi);
			if (practicalChinRightTail(chi2, df, mid) < p) lo = mid; else hi = mid;
		}
		return 0.5 * (lo + hi);
	}

	/// <summary>1 when a - x b is positive definite (a and b packed symmetric, b may be null for I).</summary>
	internal unsafe static int echeck(double* a, double* b, int n, double x)
	{
		var m = MathNet.Numerics.LinearAlgebra.Matrix<double>.Build.Dense(n, n, (i, j) => Packed(a, i, j) - x * (b == null ? (i == j ? 1.0 : 0.0) : Packed(b, i, j)));
		try
		{
			var ch = m.Cholesky();
			return ch.Determinant > 0.0 ? 1 : 0;
		}
		catch (ArgumentException)
		{
			return 0;
		}
	}

	/// <summary>How many roots of |a - t b| = 0 lie above x (a, b packed symmetric, b positive definite).</summary>
	internal unsafe static int naboveFunction(double* a, double* b, int n, double x)
	{
		var bm = MathNet.Numerics.LinearAlgebra.Matrix<double>.Build.Dense(n, n, (i, j) => Packed(b, i, j));
		var l = bm.Cholesky().Factor.Inverse();
		var am = MathNet.Numerics.LinearAlgebra.Matrix<double>.Build.Dense(n, n, (i, j) => Packed(a, i, j));
		var c = l * am * l.Transpose();
		int k = 0;
		foreach (var ev in c.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric).EigenValues)
		{
			if (ev.Real > x) k++;
		}
		return k;
	}

	internal static void DebugPrintMidpoint(double x)
	{
	}

	/// <summary>Eigenvalues (real and imaginary parts) of the n x n matrix a, stored by columns.</summary>
	internal unsafe static int MatrixEigenvalues(double* a, int n, double* wr, double* wi)
	{
		var m = MathNet.Numerics.LinearAlgebra.Matrix<double>.Build.Dense(n, n, (i, j) => a[i + j * n]);
		var ev = m.Evd().EigenValues;
		for (int i = 0; i < n; i++)
		{
			wr[i] = ev[i].Real;
			wi[i] = ev[i].Imaginary;
		}
		return 0;
	}

	/// <summary>The label of a user-defined estimand, read one character at a time from the callback.</summary>
	internal static string MakeEstimandLabelFromCharacters(int selectMatrixElementRowColumn, int estimandIndex1, int groupNumber1, CEngine.FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel)
	{
		var sb = new System.Text.StringBuilder();
		if (BootUserCallBack_EstimandLabel == null) return "";
		for (int k = 0; k < 1000; k++)
		{
			int c = BootUserCallBack_EstimandLabel(selectMatrixElementRowColumn, estimandIndex1, k, groupNumber1);
			if (c <= 0) break;
			sb.Append((char)c);
		}
		return sb.ToString();
	}

	/// <summary>x := L x, with L lower triangular and packed by rows.</summary>
	internal unsafe static void ltrivec(int n, double* L, double* x)
	{
		for (int i = n - 1; i >= 0; i--)
		{
			double s = 0.0;
			for (int j = 0; j <= i; j++) s += L[i * (i + 1) / 2 + j] * x[j];
			x[i] = s;
		}
	}

	/// <summary>Packed symmetric matrix with rows and columns in the order map (0-based) gives.</summary>
	internal unsafe static void permute0(double* from, double* to, int* map, int n)
	{
		for (int i = 0; i < n; i++)
			for (int j = 0; j <= i; j++)
				to[i * (i + 1) / 2 + j] = Packed(from, map[i], map[j]);
	}

	/// <summary>Weight matrix over packed moments, permuted as permute0 permutes the moments.</summary>
	internal unsafe static void PermuteMomentWeights(double* from, double* to, int* map, int n, XmlOutputter xo)
	{
		int nm = n * (n + 1) / 2;
		int[] mm = new int[nm];
		for (int i = 0; i < n; i++)
			for (int j = 0; j <= i; j++)
				mm[i * (i + 1) / 2 + j] = PackedIndex(map[i], map[j]);
		for (int a = 0; a < nm; a++)
			for (int b = 0; b <= a; b++)
				to[a * (a + 1) / 2 + b] = Packed(from, mm[a], mm[b]);
	}

	internal unsafe static double Packed(double* p, int i, int j)
	{
		return p[PackedIndex(i, j)];
	}

	internal static int PackedIndex(int i, int j)
	{
		return i >= j ? i * (i + 1) / 2 + j : j * (j + 1) / 2 + i;
	}

	/// <summary>
	/// Covariance of observed variables i and j (1-based) from the packed moments; with means the
	/// moments are about zero and slot 0 is the constant, so the means are taken out.
	/// </summary>
	internal unsafe static double CovFromMom(int needmo, double* s, int i, int j)
	{
		if (needmo == 0) return Packed(s, i - 1, j - 1);
		return Packed(s, i, j) - Packed(s, i, 0) * Packed(s, j, 0);
	}

	internal unsafe static double MeanFromMom(int needmo, double* s, int i)
	{
		return needmo == 0 ? 0.0 : Packed(s, i, 0);
	}

	/// <summary>Copies the sample covariances (packed) and means of a group out of its moments.</summary>
	internal unsafe static int CovariancesAndMeansFromMoments(int needmo, int nv, double* s, double* cov, double* means, CEngine ce)
	{
		int p = needmo != 0 ? nv - 1 : nv;
		for (int i = 1; i <= p; i++)
		{
			for (int j = 1; j <= i; j++) cov[PackedIndex(i - 1, j - 1)] = CovFromMom(needmo, s, i, j);
			if (means != null) means[i - 1] = MeanFromMom(needmo, s, i);
		}
		return 0;
	}

	/// <summary>Means and packed covariances (divisor N) of the picked variables of cases x.</summary>
	internal unsafe static void product_moment_covariance(int* ipick, double** x, int nvariables, int ncases, double* covar, double* means)
	{
		double* row = (double*)malloc((ulong)nvariables * 8uL);
		using (var pm = new CProvisionalMeans(nvariables))
		{
			for (int c = 0; c < ncases; c++)
			{
				for (int j = 0; j < nvariables; j++) row[j] = x[c][ipick[j]];
				pm.Increment(row);
			}
			memmove(covar, pm.Covariances(), (ulong)TriangularSize(nvariables) * 8uL);
			memmove(means, pm.Means(), (ulong)nvariables * 8uL);
		}
		free(row);
	}

	internal unsafe static void product_moment_correlation(int* ipick, double** x, int nvariables, int ncases, double* covar, double* means)
	{
		product_moment_covariance(ipick, x, nvariables, ncases, covar, means);
		for (int i = nvariables - 1; i >= 0; i--)
			for (int j = 0; j <= i; j++)
				covar[PackedIndex(i, j)] /= Math.Sqrt(covar[PackedIndex(i, i)] * covar[PackedIndex(j, j)]);
	}

	/// <summary>
	/// Asymptotic covariance matrix (packed over packed moments) of the sample moments: the
	/// covariance of the products of deviations, from the raw cases (ADF weights).
	/// </summary>
	internal unsafe static void AsymptoticMomentCovariance(int* ipick, double** x, int nvariables, int ncases, double* covar, double* means, double* covcov)
	{
		int nm = TriangularSize(nvariables);
		double* z = (double*)malloc((ulong)nm * 8uL);
		using (var pm = new CProvisionalMeans(nm))
		{
			for (int c = 0; c < ncases; c++)
			{
				for (int i = 0; i < nvariables; i++)
					for (int j = 0; j <= i; j++)
						z[PackedIndex(i, j)] = (x[c][ipick[i]] - means[i]) * (x[c][ipick[j]] - means[j]);
				pm.Increment(z);
			}
			memmove(covcov, pm.Covariances(), (ulong)TriangularSize(nm) * 8uL);
		}
		free(z);
	}
}

internal partial class Module1
{
	internal unsafe static void FreeBuffer(double* p)
	{
		free(p);
	}

	// The text-output runtime of the native engine has nothing to set up or shut down here.
	internal static void FensaraTxtRteInit(int lBase, double fRelease)
	{
	}

	internal static void FensaraTxtRteTerm()
	{
	}
}
