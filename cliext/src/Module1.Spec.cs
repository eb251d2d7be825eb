/*
 * Turns parsed group elements and data into each group's numbered variables, path and covariance
 * arrays, parameter references, sample moments and weights, then reads and compares model
 * constraints. initgr starts a group record, CloseGroup rejects a group with neither elements nor
 * data, and BuildGroup orders the variables, calls SampleMoments (which calls WeightMatrix), adds
 * default variances and covariances, assigns parameters and start values, and writes the
 * summaries. Parameter labels live in ce.ParameterLabelToIndex, so a label reused in a later group
 * or in a constraint refers to the same parameter. Constraints are stored per model as equality
 * pairs or inclusions of other models; CollectEqualities flattens them and EqualitiesImpliedBy
 * compares two flattened lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using MathNet.Numerics.LinearAlgebra;
using PXMLPackager3;

/// <summary>
/// The specification side of the core: a new group, the group's variables, default variances and
/// covariances, parameters and start values, sample moments and weight matrices, the models'
/// constraints and the nesting test of the model comparisons.
/// </summary>
internal partial class Module1
{
	/// <summary>Starts the record of a new group.</summary>
	internal static void initgr(CEngine ce)
	{
		// needmo is 1 when option 22 is set; later code treats it as the number of constant slots
		// in front of the variables, so index 1 is '%' when it is 1.
		group_record g = ce.parse1_this_group;
		g.VariableVector = new List<ZenraraVariable>();
		g.needmo = ce.GotFlags[22] != 0 ? 1 : 0;
		g.Elements = new List<CModelElement>();
	}

	/// <summary>Closes the group being specified before the next one begins.</summary>
	internal static void CloseGroup(CEngine ce)
	{
		// Either elements or data names alone let the group pass.
		if (ce.parse1_this_group != null && ce.parse1_this_group.Elements.Count == 0 && ce.parse1_this_group.DataNames == null)
		{
			throw new QError(2, ClassLibrary1.Rr.NoTranslate("A group has neither a model nor data."), ce.XmlOutput);
		}
	}

	/// <summary>Means and intercepts are modeled in every group.</summary>
	internal static void ModelMeansInAllGroups(CEngine ce)
	{
		// Only groups already linked from first_group change; a group started later by initgr
		// takes needmo from option 22 alone.
		for (group_record g = ce.first_group; g != null; g = g.next) g.needmo = 1;
	}

	private static bool SameName(string a, string b)
	{
		// Ordinal case-insensitive, so "X1" and "x1" are one variable.
		return string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
	}

	/// <summary>
	/// Builds a group from its elements and data: variables (the constant '%' first when means are
	/// modeled, then observed, then unobserved ones), default variances and covariances,
	/// parameters with their start values, sample moments, weights and the group's summaries.
	/// </summary>
	internal unsafe static void BuildGroup(group_record g, List<CParameter> pars, List<double> starts, CEngine ce)
	{
		// The data names decide which variables are observed, so nothing below can proceed without
		// them.
		if (g.DataNames == null)
		{
			throw new QError(2, ClassLibrary1.Rr.Xr("317_No data file has been specified."), ce.XmlOutput);
		}
		List<CModelElement> el = g.Elements;
		List<string> names = new List<string>();
		// Names are kept in first-appearance order without case duplicates; only paths (kind 1)
		// and covariances (kind 2) name a second variable.
		void Note(string s) { if (!names.Any(n => SameName(n, s))) names.Add(s); }
		foreach (CModelElement e in el) { Note(e.V1); if (e.Kind <= 2) Note(e.V2); }
		int Column(string s) { return Array.FindIndex(g.DataNames, d => SameName(d, s)); }
		g.VariableVector = new List<ZenraraVariable>();
		// The order gives the index ranges used throughout: 1 is '%' when means are modeled, then
		// observed variables up to nobs, then unobserved up to nv. Example: needmo 1 and elements
		// naming F, x1, x2 with x1 and x2 in the data give %=1, x1=2, x2=3, F=4, nobs=3, nv=4.
		if (g.needmo != 0) AddVariable(g, "%", 2);
		foreach (string s in names) if (Column(s) >= 0) AddVariable(g, s, 1);
		int nobs = g.VariableVector.Count;
		foreach (string s in names) if (Column(s) < 0) AddVariable(g, s, 0);
		g.nv = g.VariableVector.Count;
		g.nobsvm = nobs;
		// nobs counts the constant, so equality with needmo means no model variable matched a data
		// column.
		if (nobs == g.needmo)
		{
			throw new QError(2, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("No variable of the model of group %1 is in its data."), g.name), ce.XmlOutput);
		}
		g.indobs = (int*)malloc((ulong)nobs * 4uL);
		for (int k = 0; k < nobs; k++) g.indobs[k] = k + 1;
		int V(string s) { return chrls1Variables(s, g.VariableVector); }

		// Moments come before the parameters because StartValue reads g.scov; nobsvm must already
		// be set, as SampleMoments sizes everything from it.
		SampleMoments(g, null, ce);

		// Exogenous variables get a variance, and (except unique variables) covariances, unless given.
		bool[] endo = new bool[g.nv + 1];
		// endo marks each variable a path points to (V1); nOut counts paths leaving V2, and
		// fixedOut keeps whether the last of them was fixed.
		int[] nOut = new int[g.nv + 1];
		bool[] fixedOut = new bool[g.nv + 1];
		foreach (CModelElement e in el)
		{
			if (e.Kind != 1) continue;
			endo[V(e.V1)] = true;
			nOut[V(e.V2)]++;
			fixedOut[V(e.V2)] = e.Fixed;
		}
		// A unique variable is unobserved, exogenous and has exactly one outgoing path, with a
		// fixed weight, such as an error term; it gets a default variance but no default
		// covariances.
		bool Unique(int v) { return v > nobs && !endo[v] && nOut[v] == 1 && fixedOut[v]; }
		bool HasCov(int a, int b) { return el.Any(e => e.Kind == 2 && ((V(e.V1) == a && V(e.V2) == b) || (V(e.V1) == b && V(e.V2) == a))); }
		// The range is needmo+1..nv, so the constant never receives a default variance or
		// covariance.
		List<int> exo = Enumerable.Range(g.needmo + 1, g.nv - g.needmo).Where(v => !endo[v]).ToList();
		foreach (int v in exo)
		{
			// Defaults are appended to el, which is g.Elements itself, so they stay in the group's
			// element list and are processed below like given elements.
			if (ce.prep_GenerateDefaultVariances != 0 && !HasCov(v, v)) el.Add(new CModelElement { Kind = 2, V1 = g.VariableVector[v - 1].sname(), V2 = g.VariableVector[v - 1].sname(), Label = "" });
		}
		foreach (int a in exo)
			foreach (int b in exo)
			{
				// a < b adds each unordered pair once.
				if (ce.prep_GenerateDefaultCovariances != 0 && a < b && !Unique(a) && !Unique(b) && !HasCov(a, b)) el.Add(new CModelElement { Kind = 2, V1 = g.VariableVector[a - 1].sname(), V2 = g.VariableVector[b - 1].sname(), Label = "" });
			}

		// Parameters: a fixed value is a constant, a label names one parameter in every group.
		Array.Clear(ce.isumf, 0, ce.isumf.Length);
		// isumf rows: 0 paths, 1 covariances, 2 variances, 3 means, 4 intercepts; columns: 0
		// fixed, 1 unlabeled free, 2 labeled.
		List<int> pl = new List<int>(), pr = new List<int>(), pt = new List<int>(), cl = new List<int>(), cr = new List<int>(), ct = new List<int>();
		// With means modeled, a covariance entry (1,1) pairs the constant with itself and takes
		// the value 1.0 via ConstantRef.
		if (g.needmo != 0) { cl.Add(1); cr.Add(1); ct.Add(ConstantRef(1.0, ce)); }
		foreach (CModelElement e in el)
		{
			// Means and intercepts (kinds 3 and 4) get the constant, index 1, as right variable,
			// so they become paths from '%'.
			int a = V(e.V1), b = e.Kind <= 2 ? V(e.V2) : 1;
			int row = e.Kind == 1 ? 0 : e.Kind == 2 ? (a == b ? 2 : 1) : (endo[a] ? 4 : 3);
			int r;
			// A fixed value takes a reference from ConstantRef; a known label reuses the earlier
			// index, possibly from another group, and adds no start value; otherwise a new
			// parameter gets index pars.Count (1-based), keeping starts parallel to pars.
			if (e.Fixed)
			{
				r = ConstantRef(e.Value, ce);
				ce.isumf[row, 0]++;
			}
			else if (e.Label.Length > 0 && ce.ParameterLabelToIndex.TryGetValue(e.Label.ToLower(), out r))
			{
				ce.isumf[row, 2]++;
			}
			else
			{
				pars.Add(new CParameter(e.Label));
				starts.Add(StartValue(g, e, a, b, nobs, el, V));
				r = pars.Count;
				if (e.Label.Length > 0) ce.ParameterLabelToIndex[e.Label.ToLower()] = r;
				ce.isumf[row, e.Label.Length > 0 ? 2 : 1]++;
			}
			if (e.Kind == 2) { cl.Add(a); cr.Add(b); ct.Add(r); }
			else { pl.Add(a); pr.Add(b); pt.Add(r); }
		}
		// Paths are stored as parallel arrays: ipathl the target, ipathr the source, ithp the
		// reference; covariances likewise in icovl, icovr, ithc.
		g.npath = pl.Count;
		g.ipathl = IntArray(pl); g.ipathr = IntArray(pr); g.ithp = IntArray(pt);
		g.ncov = cl.Count;
		g.icovl = IntArray(cl); g.icovr = IntArray(cr); g.ithc = IntArray(ct);
		WriteGroupSummary(g, endo, ce);
	}

	private static void AddVariable(group_record g, string name, int role)
	{
		ZenraraVariable v = new ZenraraVariable(name);
		v.setRole(role);
		g.VariableVector.Add(v);
	}

	private unsafe static int* IntArray(List<int> l)
	{
		// One extra slot keeps a zero-length list from asking malloc for zero bytes; that slot is
		// left unset.
		int* p = (int*)malloc((ulong)(l.Count + 1) * 4uL);
		for (int i = 0; i < l.Count; i++) p[i] = l[i];
		return p;
	}

	/// <summary>
	/// Start values: paths from unobserved variables 1, other paths 0, means and intercepts of
	/// observed variables their sample means, variances of observed variables their sample
	/// variances, of unobserved variables half the variance of the first observed variable they
	/// point to, covariances 0.
	/// </summary>
	private unsafe static double StartValue(group_record g, CModelElement e, int a, int b, int nobs, List<CModelElement> el, Func<string, int> V)
	{
		int mo = g.needmo;
		// v - mo turns a variable index into the form CovFromMom expects in both layouts: with mo
		// 1 it becomes the packed index where slot 0 is the constant, with mo 0 CovFromMom
		// subtracts 1 itself. Unobserved variables give 0.
		double Var(int v) { return v <= nobs ? CovFromMom(mo, g.scov, v - mo, v - mo) : 0.0; }
		switch (e.Kind)
		{
		case 1:
			return b > nobs ? 1.0 : 0.0;
		case 3:
		case 4:
			// a - 1 is the packed slot of variable a, whose row-0 entry is its mean; without means
			// MeanFromMom gives 0.
			return a <= nobs ? MeanFromMom(mo, g.scov, a - 1) : 0.0;
		default:
			if (a != b) return 0.0;
			if (a <= nobs) return Var(a);
			double sum = 0.0;
			for (int v = mo + 1; v <= nobs; v++) sum += Var(v);
			// The fallback is the average observed variance, constant excluded; nobs > mo is
			// guaranteed by the check in BuildGroup, so there is no division by zero.
			double s = sum / (nobs - mo);
			foreach (CModelElement p in el)
			{
				if (p.Kind == 1 && V(p.V2) == a && V(p.V1) <= nobs)
				{
					// A weight fixed to a nonzero value rescales the target's variance; a free or
					// zero-fixed weight counts as 1. Example: x1 <- F fixed at 2 with var(x1) = 8
					// gives s = 8/4 = 2, start value 1.
					double c = p.Fixed && p.Value != 0.0 ? p.Value : 1.0;
					s = Var(V(p.V1)) / (c * c);
					break;
				}
			}
			return 0.5 * s;
		}
	}

	/// <summary>
	/// The group's sample moments (packed, about zero with the constant first when means are
	/// modeled) from its cases, or from the cases picked (bootstrap), or from the moments given;
	/// divisor N, or N - 1 when unbiased moments are fitted. Then the weight matrix of the
	/// estimator, and for ML the log-determinant term (detsuf).
	/// </summary>
	internal unsafe static void SampleMoments(group_record g, int[] pick, CEngine ce)
	{
		// q counts the constant slot, p only the observed variables; col maps each observed
		// variable to its data column.
		int q = g.nobsvm, mo = g.needmo, p = q - mo, n = g.nsize;
		bool unbiased = ce.GotFlags[58] != 0;
		int[] col = new int[p];
		for (int k = 0; k < p; k++) col[k] = Array.FindIndex(g.DataNames, d => SameName(d, g.VariableVector[k + mo].sname()));
		Matrix<double> S = Mb.Dense(p, p);
		double[] mean = new double[p];
		if (g.Cases != null)
		{
			double* row = (double*)malloc((ulong)(p + 1) * 8uL);
			using (CProvisionalMeans pm = new CProvisionalMeans(p))
			{
				for (int c = 0; c < n; c++)
				{
					// pick, when given, lists the case numbers of a bootstrap sample, with repeats
					// allowed.
					double[] x = g.Cases[pick == null ? c : pick[c]];
					for (int k = 0; k < p; k++)
					{
						row[k] = x[col[k]];
						if (double.IsNaN(row[k])) throw new QError(2, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The data of group %1 have missing values."), g.name), ce.XmlOutput);
					}
					pm.Increment(row);
				}
				for (int i = 0; i < p; i++)
				{
					mean[i] = pm.Means()[i];
					// Provisional means use divisor N; option 58 rescales by n/(n-1), e.g. n = 10
					// and 9.0 gives 10.0.
					for (int j = 0; j <= i; j++) S[i, j] = S[j, i] = pm.Covariances()[PackedIndex(i, j)] * (unbiased ? n / (n - 1.0) : 1.0);
				}
			}
			free(row);
		}
		else
		{
			bool inputUnbiased = ce.GotFlags[57] != 0;
			// Converts between the convention of the input (option 57) and the one fitted (option
			// 58); e.g. unbiased input fitted as divisor N is multiplied by (n-1)/n.
			double factor = inputUnbiased == unbiased ? 1.0 : (inputUnbiased ? (n - 1.0) / n : n / (n - 1.0));
			for (int i = 0; i < p; i++)
			{
				if (g.InputMeans != null) mean[i] = g.InputMeans[col[i]];
				for (int j = 0; j <= i; j++) S[i, j] = S[j, i] = g.InputCovariances[PackedIndex(col[i], col[j])] * factor;
			}
			if (mo != 0 && g.InputMeans == null) throw new QError(2, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Means are modeled, but group %1 has no sample means."), g.name), ce.XmlOutput);
		}
		// Buffers are allocated on the first call and reused by later bootstrap calls; scov_b
		// keeps the copy from the original sample.
		if (g.scov == null)
		{
			g.scov = (double*)malloc((ulong)(q * (q + 1) / 2) * 8uL);
			g.scov_b = (double*)malloc((ulong)(q * (q + 1) / 2) * 8uL);
		}
		// With means, the packed matrix is [1, m'; m, S + m m'], moments about zero. Example: one
		// variable with mean 2 and variance 3 gives [[1,2],[2,7]], and CovFromMom recovers 7 - 2*2
		// = 3.
		Matrix<double> aug = Mb.Dense(q, q, (i, j) => mo == 0 ? S[i, j] : (i == 0 && j == 0 ? 1.0 : i == 0 ? mean[j - 1] : j == 0 ? mean[i - 1] : S[i - 1, j - 1] + mean[i - 1] * mean[j - 1]));
		Pack(aug, g.scov);
		if (pick == null) memmove(g.scov_b, g.scov, (ulong)(q * (q + 1) / 2) * 8uL);
		WeightMatrix(g, aug, col, pick, ce);
		if (pick == null)
		{
			// detsuf is evaluated with kind 0 (ML) whatever the estimator, then the estimator is
			// restored before the check, so it stays set when the error is thrown.
			int keep = ce.glo_kftype;
			ce.glo_kftype = 0;
			g.detsuf = 2.0 * WeightedGroupDiscrepancy(q, g.scov, g.scov, null, 1.0, null, ce) - q;
			ce.glo_kftype = keep;
			g.detsuf += q;
			// A NaN is fatal only when ML itself is the estimator.
			if (double.IsNaN(g.detsuf) && keep == 0)
			{
				throw new QError(2, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The sample moment matrix of group %1 is not positive definite."), g.name), ce.XmlOutput);
			}
		}
	}

	/// <summary>
	/// The weight matrix of the estimator (packed): GLS the inverse of the sample moments, ULS the
	/// identity, SLS the inverse of their diagonal, ADF the inverse of the asymptotic covariance
	/// matrix of the moments (from the cases). ML needs none.
	/// </summary>
	private unsafe static void WeightMatrix(group_record g, Matrix<double> aug, int[] col, int[] pick, CEngine ce)
	{
		int q = aug.RowCount, kf = ce.glo_kftype;
		Matrix<double> w;
		switch (kf)
		{
		// Kinds: 2 ULS, 3 SLS, 4 GLS, 5 ADF; 0 (ML) returns without touching g.weight.
		case 2: w = Mb.DenseIdentity(q); break;
		case 3: w = Mb.Dense(q, q, (i, j) => i == j ? 1.0 / aug[i, i] : 0.0); break;
		case 4:
			try { w = aug.Inverse(); } catch (Exception) { w = null; }
			if (w == null || w.Enumerate().Any(double.IsNaN)) throw new QError(2, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The sample moment matrix of group %1 is not positive definite."), g.name), ce.XmlOutput);
			break;
		case 5:
			if (g.Cases == null) throw new QError(2, ClassLibrary1.Rr.NoTranslate("Asymptotically distribution-free estimation needs the raw data."), ce.XmlOutput);
			int mo = g.needmo, nm = q * (q + 1) / 2, n = g.nsize;
			double** x = (double**)malloc((ulong)n * 8uL);
			double* data = (double*)malloc((ulong)(n * q) * 8uL);
			int* ipick = (int*)malloc((ulong)q * 4uL);
			double* means = (double*)malloc((ulong)q * 8uL);
			double* gamma = (double*)malloc((ulong)(nm * (nm + 1) / 2) * 8uL);
			for (int k = 0; k < q; k++)
			{
				ipick[k] = k;
				// Means start at 0: with the constant present, products are moments about zero;
				// without it they are replaced below by column averages, so products are
				// deviations.
				means[k] = mo != 0 ? 0.0 : aug[k, 0] * 0.0;
			}
			for (int c = 0; c < n; c++)
			{
				double[] r = g.Cases[pick == null ? c : pick[c]];
				x[c] = data + c * q;
				// The test keeps col[k - mo] from being read at k = 0 when slot 0 holds the
				// constant's value 1.
				for (int k = 0; k < q; k++) x[c][k] = mo != 0 && k == 0 ? 1.0 : r[col[k - mo]];
			}
			if (mo == 0)
			{
				for (int k = 0; k < q; k++)
				{
					double s = 0.0;
					for (int c = 0; c < n; c++) s += x[c][k];
					means[k] = s / n;
				}
			}
			AsymptoticMomentCovariance(ipick, x, q, n, g.scov, means, gamma);
			Matrix<double> gm = Unpack(gamma, nm);
			// The constant's product is always 1, so its row and column of gamma are zero; the
			// unit diagonal keeps gm invertible.
			if (mo != 0) gm[0, 0] = 1.0;
			free(x); free(data); free(ipick); free(means); free(gamma);
			try { w = gm.Inverse(); } catch (Exception) { w = null; }
			if (w == null || w.Enumerate().Any(double.IsNaN)) throw new QError(2, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The asymptotic covariance matrix of the moments of group %1 is singular."), g.name), ce.XmlOutput);
			break;
		case 0:
			return;
		default:
			throw new QError(2, ClassLibrary1.Rr.NoTranslate("This estimation method is not available."), ce.XmlOutput);
		}
		int size = w.RowCount * (w.RowCount + 1) / 2;
		// Allocated once; weight_b keeps the weights of the original sample while bootstrap calls
		// overwrite weight.
		if (g.weight == null)
		{
			g.weight = (double*)malloc((ulong)size * 8uL);
			g.weight_b = (double*)malloc((ulong)size * 8uL);
		}
		Pack(w, g.weight);
		if (pick == null) memmove(g.weight_b, g.weight, (ulong)size * 8uL);
	}

	/// <summary>Notes for the group, its variable summary, parameter summary and sample moments.</summary>
	private unsafe static void WriteGroupSummary(group_record g, bool[] endo, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 pac = xo.packager;
		xo.Xml_SetGroupName(g.name);
		bool recursive = IsRecursive(g);
		xo.GroupNote(recursive ? ClassLibrary1.Rr.NoTranslate("The model is recursive.") : ClassLibrary1.Rr.NoTranslate("The model is nonrecursive."));
		xo.GroupNote(ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Sample size = %1"), g.nsize));
		XmlElement sec = pac.StartSection(xo.Xml_CurrentGroupNode(), "variablesummary", ClassLibrary1.Rr.NoTranslate("Variable Summary"), "same", 0);
		int nobs = g.nobsvm, nexo = 0, nendo = 0;
		string[] titles = { "Observed, endogenous variables", "Observed, exogenous variables", "Unobserved, endogenous variables", "Unobserved, exogenous variables" };
		for (int t = 0; t < 4; t++)
		{
			XmlElement body = pac.LittleStartTable(sec, 1, ClassLibrary1.Rr.NoTranslate(titles[t]), "same", 0);
			for (int v = g.needmo + 1; v <= g.nv; v++)
			{
				// t < 2 selects observed variables and even t endogenous ones, giving the four
				// tables in the order of titles.
				if ((v <= nobs) == (t < 2) && endo[v] == (t % 2 == 0))
				{
					pac.SprintVariableNameLeft(pac.StartRow(body, ""), g.VariableVector[v - 1].sname(), 0);
				}
			}
		}
		for (int v = g.needmo + 1; v <= g.nv; v++) { if (endo[v]) nendo++; else nexo++; }
		XmlElement counts = pac.LittleStartTable(sec, 2, ClassLibrary1.Rr.NoTranslate("Variable counts"), "same", 0);
		WriteCountRow(counts, "Number of variables in your model:", g.nv - g.needmo, pac);
		WriteCountRow(counts, "Number of observed variables:", nobs - g.needmo, pac);
		WriteCountRow(counts, "Number of unobserved variables:", g.nv - nobs, pac);
		WriteCountRow(counts, "Number of exogenous variables:", nexo, pac);
		WriteCountRow(counts, "Number of endogenous variables:", nendo, pac);
		WriteParameterSummaryTable(ce, nexo, nendo, g.needmo);
		SampleMomentsOutput(g, ce);
	}

	private static void WriteCountRow(XmlElement body, string text, int k, CXMLPackager3 pac)
	{
		XmlElement row = pac.StartRow(body, "");
		pac.SprintLeftRowHeader(row, ClassLibrary1.Rr.NoTranslate(text));
		pac.IPrint(row, k);
	}

	internal unsafe static bool IsRecursive(group_record g)
	{
		int n = g.nv;
		bool[,] reach = new bool[n + 1, n + 1];
		// reach[source, target] is set from each path; the triple loop takes the transitive
		// closure.
		for (int k = 0; k < g.npath; k++) reach[g.ipathr[k], g.ipathl[k]] = true;
		for (int m = 1; m <= n; m++)
			for (int i = 1; i <= n; i++)
				for (int j = 1; j <= n; j++)
					if (reach[i, m] && reach[m, j]) reach[i, j] = true;
		// A variable that reaches itself lies on a feedback loop, e.g. x -> y and y -> x set
		// reach[x, x]. Paths from '%' cannot close a loop as nothing points to it.
		for (int i = 1; i <= n; i++) if (reach[i, i]) return false;
		return true;
	}

	/// <summary>The sample covariances, correlations and means of the group, archived, and shown with option 24.</summary>
	private unsafe static void SampleMomentsOutput(group_record g, CEngine ce)
	{
		bool show = ce.GotFlags[24] != 0;
		XmlOutputter xo = ce.XmlOutput;
		int mo = g.needmo, p = g.nobsvm - mo;
		// The extra element keeps each buffer nonempty.
		double* cov = (double*)malloc((ulong)(p * (p + 1) / 2 + 1) * 8uL);
		double* cor = (double*)malloc((ulong)(p * (p + 1) / 2 + 1) * 8uL);
		double* mean = (double*)malloc((ulong)(p + 1) * 8uL);
		CovariancesAndMeansFromMoments(mo, g.nobsvm, g.scov, cov, mean, ce);
		for (int i = 0; i < p; i++)
			for (int j = 0; j <= i; j++) cor[PackedIndex(i, j)] = cov[PackedIndex(i, j)] / Math.Sqrt(cov[PackedIndex(i, i)] * cov[PackedIndex(j, j)]);
		XmlElement sec = show ? xo.packager.StartSection(xo.Xml_CurrentGroupNode(), "samplemoments", ClassLibrary1.Rr.NoTranslate("Sample Moments"), "same", 0) : null;
		List<ZenraraVariable> vv = g.VariableVector;
		// Skipping mo entries makes the labels start at the first observed variable rather than at
		// the constant.
		int* idx = g.indobs + mo;
		if (mo != 0)
		{
			if (show) ppml(sec, 1, p, mean, CEngine.MatrixNames[15], "", 0, ref vv, ref vv, null, idx, 1, ce);
			// Means exist only when modeled; covariances and correlations are archived always but
			// shown only with option 24, correlations also needing option 32.
			g.marcher.stow(15, CMatrixArchiver.xxtype.MC_ESTIMATES, 0, 1, p, mean, null, idx);
		}
		if (show) ppml(sec, p, p, cov, CEngine.MatrixNames[13], "", -1, ref vv, ref vv, idx, idx, 1, ce);
		g.marcher.stow(13, CMatrixArchiver.xxtype.MC_ESTIMATES, -1, p, p, cov, idx, idx);
		if (show && ce.GotFlags[32] != 0) ppml(sec, p, p, cor, CEngine.MatrixNames[14], "", -1, ref vv, ref vv, idx, idx, 1, ce);
		g.marcher.stow(14, CMatrixArchiver.xxtype.MC_ESTIMATES, -1, p, p, cor, idx, idx);
		free(cov); free(cor); free(mean);
	}

	/// <summary>
	/// Reads a model's constraints: "a = b = 1" makes a, b and the value 1 equal, a model's name
	/// includes that model's constraints.
	/// </summary>
	internal static void ParseModelConstraints(model m, string[] constraints, CEngine ce)
	{
		foreach (string item in constraints)
		{
			foreach (string piece in (item ?? "").Split(new[] { '\n', '\r', ';' }, StringSplitOptions.RemoveEmptyEntries))
			{
				string text = piece.Trim();
				if (text.Length == 0) continue;
				model other = FindModelByName(text, ce);
				// A piece without '=' that names another model includes that model's constraints;
				// a piece naming m itself is read as an equation.
				if (other != null && other != m && !text.Contains("="))
				{
					constraint c = AddConstraint(m);
					c.element_type = 2;
					c.other_model = other;
					continue;
				}
				string[] parts = text.Split('=');
				// Each later term pairs with the first one: "a = b = 1" gives (a, b) and (a, 1).
				// Only the first term is checked as a parameter number; a lone term adds no pair
				// but is still resolved.
				int first = ConstraintRef(parts[0], ce);
				for (int k = 1; k < parts.Length; k++)
				{
					constraint c = AddConstraint(m);
					c.element_type = 1;
					c.equal_pair.left = first;
					c.equal_pair.right = ConstraintRef(parts[k], ce);
					CheckConstraintParameter(m, c.equal_pair.left, ce);
				}
			}
		}
	}

	private static int ConstraintRef(string s, CEngine ce)
	{
		s = s.Trim();
		double v;
		// The invariant culture reads "1.5" the same on every locale.
		if (double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out v))
		{
			return ConstantRef(v, ce);
		}
		int r;
		// Lookup is lowercased, as BuildGroup stores labels.
		if (!ce.ParameterLabelToIndex.TryGetValue(s.ToLower(), out r))
		{
			throw new QError(2, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.Xr("716_There is no parameter called '%1'."), s), ce.XmlOutput);
		}
		return r;
	}

	/// <summary>The equality pairs of a model, with those of the models it includes.</summary>
	internal static void CollectEqualities(model m, List<int> pairs, int depth)
	{
		// The depth cap stops the recursion when models include each other in a cycle.
		if (depth > 100) return;
		for (constraint c = m.first_constraint; c != null; c = c.next)
		{
			if (c.element_type == 1) { pairs.Add(c.equal_pair.left); pairs.Add(c.equal_pair.right); }
			else if (c.element_type == 2) CollectEqualities(c.other_model, pairs, depth + 1);
		}
	}

	/// <summary>Writes the model's equality pairs from p on; returns the end.</summary>
	internal unsafe static int* WriteEqualityPairs(model m, int* p)
	{
		List<int> pairs = new List<int>();
		CollectEqualities(m, pairs, 0);
		// Two ints per pair, included models' pairs too; the caller must give room for all of
		// them.
		foreach (int k in pairs) *p++ = k;
		return p;
	}

	/// <summary>Nonzero when every pair of a (na pairs) follows from the pairs of b (nb pairs).</summary>
	internal unsafe static int EqualitiesImpliedBy(int* a, int na, int* b, int nb)
	{
		// Union-find: each number maps toward a root; one absent from parent is its own root.
		Dictionary<int, int> parent = new Dictionary<int, int>();
		int Find(int k) { int p; while (parent.TryGetValue(k, out p) && p != k) k = p; return k; }
		for (int i = 0; i < nb; i++)
		{
			int x = Find(b[2 * i]), y = Find(b[2 * i + 1]);
			if (x != y) parent[x] = y;
		}
		for (int i = 0; i < na; i++)
		{
			// Example: b = (1,2),(2,3) merges 1, 2 and 3, so a = (1,3) is implied and 1 is
			// returned; na = 0 returns 1.
			if (Find(a[2 * i]) != Find(a[2 * i + 1])) return 0;
		}
		return 1;
	}

	/// <summary>The rows of the parameter list for parameter k in one group.</summary>
	internal unsafe static void WriteParameterRows(XmlElement body, string groupName, int k, int npath, int* ipathl, int* ipathr, int* ithp, int ncov, int* icovl, int* icovr, int* ithc, List<ZenraraVariable> vv, int width, CEngine ce)
	{
		CXMLPackager3 pac = ce.XmlOutput.packager;
		// Indices below npath walk the paths, the rest the covariances; j is the position in
		// whichever arrays apply.
		for (int i = 0; i < npath + ncov; i++)
		{
			bool path = i < npath;
			int j = path ? i : i - npath;
			if ((path ? ithp[j] : ithc[j]) != k) continue;
			int l = path ? ipathl[j] : icovl[j], r = path ? ipathr[j] : icovr[j];
			XmlElement row = pac.StartRow(body, "");
			pac.IPrint(row, k);
			pictur(row, width, vv[l - 1], vv[r - 1], path ? 1 : (l == r ? 3 : 2), width, ce.XmlOutput);
			// A path whose source is '%' is a mean or intercept; a covariance with equal ends is a
			// variance.
			pac.SprintLeft(row, path ? (vv[r - 1].sname() == "%" ? "mean/intercept" : "weight") : (l == r ? "variance" : "covariance"));
			pac.SprintLeft(row, parnam(k, ce));
			pac.SprintLeft(row, groupName);
		}
	}
}
