/*
 * Runs a case-resampling bootstrap of the fitted model and of the user-defined estimands.
 * Bootstrap stops early when any group lacks raw cases; otherwise it seeds the random generator
 * and records the estimates and estimands at the data. For each replication it resamples every
 * group's cases with replacement, refits from those estimates and keeps the results of each
 * successful fit. Afterwards it restores the group matrices, theta and implied moments, writes a
 * summary, and for each group passes estimates and replicates to BootstrapOutput and
 * ArchiveBootstrap. BootInterval supplies the bounds used both for the interval rows and for the
 * archive.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using PXMLPackager3;

/// <summary>
/// The bootstrap: resampled cases, the model refitted to each sample, standard errors and
/// percentile and bias-corrected intervals of the estimates and of the user-defined estimands.
/// </summary>
internal partial class Module1
{
	/// <summary>
	/// Values of the user-defined estimands of group g (from the callbacks) for sample b (0: the
	/// data); null without estimands. rows and columns give the shape of a matrix of estimands.
	/// </summary>
	private unsafe static double[] UserEstimandValues(group_record g, int b, CEngine.FBootUserCallBack_InitializeDelegate init, CEngine.FBootUserCallBack_CalculateEstimandDelegate calc, ref int rows, ref int columns, CEngine ce)
	{
		// Without a calculate callback there are no estimands, and the null result makes callers
		// skip the group.
		if (calc == null) return null;
		// The current group is set first so that the callbacks compute for g.
		SetExportCurrentGroup(g, ce);
		rows = columns = 0;
		if (init != null) xInitialize(ref rows, ref columns, init);
		// When Initialize declares a shape, count is its size; for example, 2 rows by 3 columns
		// gives 6 values.
		int count = rows * columns;
		if (count <= 0)
		{
			count = xCountEstimands(null, calc, b, ce);
			// Otherwise the count callback gives a list of scalars, held as rows with columns 0,
			// which UserEstimands then writes as a one-column table rather than a matrix.
			rows = count;
			columns = 0;
		}
		if (count <= 0) return null;
		double* buffer = (double*)malloc((ulong)count * 8uL);
		// The buffer is zeroed, so any value the callback leaves unset reads as 0.
		for (int i = 0; i < count; i++) buffer[i] = 0.0;
		xCalculateEstimand(buffer, calc, b, ce);
		double[] v = new double[count];
		// The values are copied to a managed array so the unmanaged buffer can be freed before
		// returning.
		for (int i = 0; i < count; i++) v[i] = buffer[i];
		ce.resultMatrixTemp = null;
		free(buffer);
		return v;
	}

	/// <summary>Shows the user-defined estimands of each group at the estimates.</summary>
	internal unsafe static void UserEstimands(int b, CEngine.FBootUserCallBack_InitializeDelegate init, CEngine.FBootUserCallBack_CalculateEstimandDelegate calc, CEngine.FBootUserCallBack_EstimandLabelDelegate label, CEngine ce)
	{
		if (calc == null) return;
		XmlOutputter xo = ce.XmlOutput;
		for (group_record g = ce.first_group; g != null; g = g.next)
		{
			int rows = 0, columns = 0;
			double[] v = UserEstimandValues(g, b, init, calc, ref rows, ref columns, ce);
			if (v == null) continue;
			xo.Xml_SetCurrentGroup(g.index);
			XmlElement sec = ChildSection(xo.Xml_EstimatesChildOf(xo.Xml_CurrentSubmodelGroupNode()), "userestimands", UserEstimandName(label), ce);
			fixed (double* p = v)
			{
				// A positive column count comes only from the Initialize shape and selects matrix
				// output.
				if (columns > 0)
				{
					MatrixOut(sec, rows, columns, p, xLabelForEstimandMatrix(g.index + 1, label), "", label, g.index + 1, ce);
				}
				else
				{
					XmlElement body = EstimateTable(sec, UserEstimandName(label), new[] { "Estimate" }, ce);
					for (int i = 0; i < rows; i++)
					{
						XmlElement row = xo.packager.StartRow(body, "");
						// Each scalar is labelled by its 1-based index and the 1-based group
						// number.
						pictur(row, 0, new ZenraraVariable(xLabelForEstimandScalar(i + 1, g.index + 1, label)), null, 3, 0, xo);
						WriteRowValue(row, v[i], xo.packager);
					}
				}
			}
		}
	}

	/// <summary>
	/// Draws igot[42] bootstrap samples of the cases of every group (seed option 44), refits the
	/// model to each from the estimates, and shows and archives the bootstrap results.
	/// </summary>
	internal unsafe static void Bootstrap(double* theta_L, CEngine.FBootUserCallBack_InitializeDelegate init, CEngine.FBootUserCallBack_CalculateEstimandDelegate calc, CEngine.FBootUserCallBack_EstimandLabelDelegate label, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		// Every group is checked before anything is seeded or fitted, so a single group without
		// cases stops the whole bootstrap.
		for (group_record g = ce.first_group; g != null; g = g.next)
		{
			if (g.Cases == null)
			{
				AddModelNote(ClassLibrary1.Rr.NoTranslate("The bootstrap needs the raw data of every group."), 0, ce);
				return;
			}
		}
		// Without option 44 the seed is 1, so repeated runs draw the same samples.
		ce.SeedRandom(ce.GotFlags[44] != 0 ? ce.igot[44] : 1);
		int n = ce.glo_ntheta;
		// The clone is needed because each refit replaces CurrentTheta; thetaHat is the start of
		// every refit and is restored at the end.
		double[] thetaHat = (double[])ce.CurrentTheta.Clone();
		// Each replicate's array is read by position in est, so ScalarEstimates must list the same
		// rows in the same order at every theta.
		List<CEstimateRow> est = ScalarEstimates(ce, thetaHat);
		Dictionary<group_record, double[]> userHat = new Dictionary<group_record, double[]>();
		Dictionary<group_record, List<double[]>> userSamples = new Dictionary<group_record, List<double[]>>();
		for (group_record g = ce.first_group; g != null; g = g.next)
		{
			int r = 0, c = 0;
			// b = 0 asks for the estimands at the data; groups without estimands get no entry and
			// therefore collect no replicates.
			double[] u = UserEstimandValues(g, 0, init, calc, ref r, ref c, ce);
			if (u != null) { userHat[g] = u; userSamples[g] = new List<double[]>(); }
		}
		List<double[]> samples = new List<double[]>();
		double* x = (double*)malloc((ulong)(n + ce.glo_nconst + 1) * 8uL);
		int failed = 0;
		for (int b = 1; b <= ce.igot[42]; b++)
		{
			for (group_record g = ce.first_group; g != null; g = g.next)
			{
				int[] pick = new int[g.nsize];
				// Draws with replacement; Math.Min keeps a uniform draw of exactly 1 inside range,
				// so with nsize 50 every index lies in 0..49.
				for (int i = 0; i < g.nsize; i++) pick[i] = Math.Min((int)(WichmannHillUniform(ce.wichmanRNG) * g.nsize), g.nsize - 1);
				// The group's sample moments become those of the picked cases, which is why
				// RestoreGroupMatrices is called after the loop.
				SampleMoments(g, pick, ce);
			}
			// Every refit starts from the full-data estimates, not from the previous replicate.
			for (int i = 0; i < n; i++) x[i] = thetaHat[i];
			double f = 0.0;
			int iterations = 0, ind;
			try
			{
				ind = RunCovanQuietly(x, &f, &iterations, null, ce);
			}
			catch (QError)
			{
				// A QError during fitting counts as a failed fit.
				ind = 2;
			}
			// Any nonzero code, including an iteration-limit stop, discards the replicate, so
			// fewer than igot[42] samples can be kept.
			if (ind != 0)
			{
				failed++;
				continue;
			}
			samples.Add(ScalarEstimates(ce, ce.CurrentTheta).Select(r => r.value).ToArray());
			foreach (group_record g in userSamples.Keys)
			{
				int r = 0, c = 0;
				// Estimands are collected only for replicates that were kept, so each list stays
				// aligned with samples.
				userSamples[g].Add(UserEstimandValues(g, b, init, calc, ref r, ref c, ce));
			}
			// A code of 2 from the key check ends the loop early; the samples drawn so far are
			// still reported.
			if (ZenraraKbdCheck() == 2) break;
		}
		free(x);
		RestoreGroupMatrices(ce);
		ce.CurrentTheta = thetaHat;
		StoreImpliedMoments(ce, null);
		ce.gBootstrapActualNreps = samples.Count;
		// The model's own bootstrap section (its summary) tells the output viewer that there are bootstrap results.
		XmlElement summary = ChildSection(ChildSection(xo.Xml_CurrentSubmodelNode(), "bootstrap", "Bootstrap", ce), "bootstrapsummary", "Summary of Bootstrap Iterations", ce);
		xo.packager.AddTabIndex(xo.packager.AddLine(summary, ClassLibrary1.Su.Macro2(ClassLibrary1.Rr.NoTranslate("Bootstrap samples used: %1; samples the model could not be fitted to: %2."), samples.Count.ToString(), failed.ToString()), 0));
		// With fewer than two samples the n - 1 divisor of the standard errors would be zero or
		// undefined, so no tables are written.
		if (samples.Count < 2) return;
		for (group_record g = ce.first_group; g != null; g = g.next)
		{
			xo.Xml_SetCurrentGroup(g.index);
			List<int> idx = Enumerable.Range(0, est.Count).Where(i => est[i].g == g).ToList();
			// Transposes the replicates: s[j] holds every replicate of the j-th estimate of g.
			double[][] s = idx.Select(i => samples.Select(v => v[i]).ToArray()).ToArray();
			double[] e = idx.Select(i => est[i].value).ToArray();
			List<Tuple<string, ZenraraVariable, ZenraraVariable, int>> names = idx.Select(i => Tuple.Create(EstimateTables[est[i].table], g.VariableVector[est[i].a - 1], g.VariableVector[est[i].b - 1], est[i].itype)).ToList();
			if (userSamples.ContainsKey(g))
			{
				double[] u = userHat[g];
				for (int k = 0; k < u.Length; k++)
				{
					// User estimands are appended after the group's scalar estimates, with no
					// second variable and type 3.
					e = e.Concat(new[] { u[k] }).ToArray();
					s = s.Concat(new[] { userSamples[g].Select(v => v[k]).ToArray() }).ToArray();
					names.Add(Tuple.Create(UserEstimandName(label), new ZenraraVariable(xLabelForEstimandScalar(k + 1, g.index + 1, label)), (ZenraraVariable)null, 3));
				}
			}
			BootstrapOutput(g, e, s, names, ce);
			// The estimate rows of g come in the same order as idx, so s[i] matches rows[i]; the
			// appended estimand rows of s are never read there.
			ArchiveBootstrap(g, est.Where(r => r.g == g).ToList(), s, ce);
		}
	}

	/// <summary>
	/// Standard errors, and the percentile and bias-corrected intervals asked for, of one group; their
	/// tables sit in a "scalars" section, where the output viewer looks for the bootstrap of each table.
	/// </summary>
	private unsafe static void BootstrapOutput(group_record g, double[] e, double[][] s, List<Tuple<string, ZenraraVariable, ZenraraVariable, int>> names, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 pac = xo.packager;
		int count = e.Length, nrep = s.Length > 0 ? s[0].Length : 0;
		// Each buffer has one spare element, so a zero count still gives a nonzero allocation.
		double* pe = (double*)malloc((ulong)(count + 1) * 8uL), ps = (double*)malloc((ulong)(count * nrep + 1) * 8uL);
		for (int i = 0; i < count; i++)
		{
			pe[i] = e[i];
			// Replicate-major layout: with count 3, replicate 2 of estimate 1 sits at 2*3+1 = 7.
			for (int r = 0; r < nrep; r++) ps[r * count + i] = s[i][r];
		}
		thing_to_bootstrap tt = new thing_to_bootstrap { estimates = pe, samples = ps, count = count };
		XmlElement boot = ChildSection(xo.Xml_CurrentSubmodelGroupNode(), "bootstrap", "Bootstrap", ce);
		// The first count entries are the first variables and the next count are the second ones,
		// falling back to the first; Tables indexes them as i+1 and count+i+1.
		List<ZenraraVariable> vv = names.Select(t => t.Item2).Concat(names.Select(t => t.Item3 ?? t.Item2)).ToList();
		Tables(ChildSection(ChildSection(boot, "bootstrapstandarderrors", "Bootstrap standard errors", ce), "scalars", "Scalars", ce), true, names, vv, &tt, nrep, ce);
		XmlElement conf = ChildSection(boot, "bootstrapconfidence", "Bootstrap Confidence", ce);
		if (ce.GotFlags[82] != 0)
		{
			tt.confidence = ce.fgot[82];
			Tables(ChildSection(ChildSection(conf, "percentile", ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Percentile method (%1 percent)"), ce.fgot[82].ToString()), ce), "scalars", "Scalars", ce), false, names, vv, &tt, nrep, ce);
		}
		if (ce.GotFlags[83] != 0)
		{
			// The flag is set only after the percentile tables are written, so the two branches
			// must stay in this order.
			tt.biasCorrected = 1;
			tt.confidence = ce.fgot[83];
			Tables(ChildSection(ChildSection(conf, "biascorrected", ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("Bias-corrected percentile method (%1 percent)"), ce.fgot[83].ToString()), ce), "scalars", "Scalars", ce), false, names, vv, &tt, nrep, ce);
		}
		free(pe);
		free(ps);
	}

	/// <summary>The bootstrap tables of one group, one for each table of estimates.</summary>
	private unsafe static void Tables(XmlElement parent, bool se, List<Tuple<string, ZenraraVariable, ZenraraVariable, int>> names, List<ZenraraVariable> vv, thing_to_bootstrap* tt, int nrep, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 pac = xo.packager;
		int count = tt->count;
		// One table for each distinct title, in order of first appearance, holding only the rows
		// with that title.
		foreach (string title in names.Select(t => t.Item1).Distinct())
		{
			XmlElement above = null, table = null, head = null;
			XmlElement body = pac.StartTableH(parent, ref above, ref table, ref head, se ? 8 : 7, ClassLibrary1.Rr.NoTranslate(title), "same", 0);
			if (se) WriteStandardErrorTableHeader(head, xo); else WriteEstimateTableHeader(head, xo);
			for (int i = 0; i < count; i++)
			{
				if (names[i].Item1 != title) continue;
				if (se) WriteBootstrapSeRowByIndex(body, i + 1, count + i + 1, ref vv, names[i].Item4, 0, tt, i + 1, nrep, ce);
				else WriteBootstrapRowByIndex(body, i + 1, count + i + 1, ref vv, names[i].Item4, 0, tt, i + 1, nrep, xo);
			}
		}
	}

	/// <summary>A bootstrap interval of one estimate: lower and upper bound and two-tailed P.</summary>
	private static void BootInterval(double[] values, double estimate, double confidence, bool biasCorrected, out double lower, out double upper, out double p, XmlOutputter xo)
	{
		// Works on a sorted copy, so the caller's array keeps its order.
		double[] v = values.OrderBy(a => a).ToArray();
		int n = v.Length;
		int nbelow0 = v.Count(a => a < 0.0), nabove0 = v.Count(a => a > 0.0), nties0 = n - nbelow0 - nabove0;
		// pja0 is the smallest positive replicate and pjb0 the largest negative one, each 0 when
		// there are none.
		double pja0 = nabove0 > 0 ? v.Where(a => a > 0.0).Min() : 0.0, pjb0 = nbelow0 > 0 ? v.Where(a => a < 0.0).Max() : 0.0;
		int nabovepja0 = v.Count(a => a > pja0), ntiespja0 = v.Count(a => a == pja0), nbelowpjb0 = v.Count(a => a < pjb0), ntiespjb0 = v.Count(a => a == pjb0);
		double pl, pr;
		// This value stays in every output when the bias-corrected interval cannot be formed.
		lower = upper = p = 1.7E+307;
		unsafe
		{
			if (biasCorrected)
			{
				int nbelow = v.Count(a => a < estimate);
				// When every replicate lies on one side of the estimate (proportion 0 or 1), no
				// bias correction is possible.
				if (nbelow == 0 || nbelow == n) return;
				// For example, 40 of 100 replicates below the estimate gives a proportion of 0.4.
				ComputeConfidenceBounds((double)nbelow / n, confidence, &pl, &pr, xo);
				p = ComputePercentileBound(nbelow, nbelow0, nabove0, pja0, pjb0, nabovepja0, nbelowpjb0, ntiespja0, ntiespjb0, nties0, n, xo);
			}
			else
			{
				ComputeTailProbabilities(confidence, &pl, &pr);
				p = ComputeTwoTailedSignificance(nbelow0, nabove0, pja0, pjb0, nabovepja0, nbelowpjb0, ntiespja0, ntiespjb0, nties0, n);
			}
		}
		// With n = 1000 and pl = pr = 0.05, the lower bound is v[50] and the upper bound is
		// v[949], both clamped to 0..n-1.
		lower = v[Math.Min(Math.Max((int)Math.Floor(pl * n), 0), n - 1)];
		upper = v[Math.Min(Math.Max((int)Math.Ceiling((1.0 - pr) * n) - 1, 0), n - 1)];
	}

	/// <summary>One row of a bootstrap interval table: estimate, lower and upper bound, P.</summary>
	internal unsafe static void WriteBootstrapRow(XmlElement TableBodyNode, ZenraraVariable vn1, ZenraraVariable vn2, int itype, int longn, thing_to_bootstrap* tt, int indexp1, int nrep, XmlOutputter xo)
	{
		CXMLPackager3 pac = xo.packager;
		double[] v = new double[nrep];
		// Reads column indexp1-1 of the replicate-major buffer.
		for (int r = 0; r < nrep; r++) v[r] = tt->samples[r * tt->count + indexp1 - 1];
		double e = tt->estimates[indexp1 - 1], lower, upper, p;
		// The confidence and the bias-corrected flag come from tt, which BootstrapOutput sets
		// before each Tables call.
		BootInterval(v, e, tt->confidence, tt->biasCorrected != 0, out lower, out upper, out p, xo);
		XmlElement row = pac.StartRow(TableBodyNode, "");
		pictur(row, 0, vn1, vn2, itype, longn, xo);
		WriteRowValue(row, e, pac);
		WriteRowValue(row, lower, pac);
		WriteRowValue(row, upper, pac);
		WriteRowValue(row, p, pac);
	}

	/// <summary>One row of the bootstrap standard errors: SE, SE of the SE, mean, bias, SE of the bias.</summary>
	internal unsafe static void WriteBootstrapSeRow(XmlElement TableBodyNode, ZenraraVariable vn1, ZenraraVariable vn2, int itype, int longn, thing_to_bootstrap* tt, int indexp1, int nrep, CEngine ce)
	{
		CXMLPackager3 pac = ce.XmlOutput.packager;
		double mean = 0.0, ss = 0.0;
		for (int r = 0; r < nrep; r++) mean += tt->samples[r * tt->count + indexp1 - 1] / nrep;
		for (int r = 0; r < nrep; r++) { double d = tt->samples[r * tt->count + indexp1 - 1] - mean; ss += d * d; }
		// Sample standard deviation with divisor nrep - 1; Bootstrap guarantees nrep is at least
		// 2.
		double se = Math.Sqrt(ss / (nrep - 1));
		XmlElement row = pac.StartRow(TableBodyNode, "");
		pictur(row, 0, vn1, vn2, itype, longn, ce.XmlOutput);
		pac.FPrint(row, se);
		// For example, nrep 201 gives se/20.
		pac.FPrint(row, se / Math.Sqrt(2.0 * (nrep - 1)));
		pac.FPrint(row, mean);
		// The bias is the mean of the replicates minus the estimate.
		pac.FPrint(row, mean - tt->estimates[indexp1 - 1]);
		pac.FPrint(row, se / Math.Sqrt(nrep));
	}

	/// <summary>Bootstrap standard errors and bounds of the archived matrices 0 to 4 (paths, covariances, standardized, SMC).</summary>
	private unsafe static void ArchiveBootstrap(group_record g, List<CEstimateRow> rows, double[][] s, CEngine ce)
	{
		for (int type = 0; type <= 4; type++)
		{
			CArchivedMatrix a = g.marcher.GetMatrix(type);
			int m = a.m_nrows, n = a.m_ncolumns;
			if (m == 0) continue;
			bool sym = a.m_shape == CArchivedMatrix.ShapeSymmetric;
			// A symmetric matrix is stored packed, so m = 4 gives 10 elements.
			int size = sym ? m * (m + 1) / 2 : m * n;
			double*[] buf = new double*[5];
			for (int k = 0; k < 5; k++)
			{
				buf[k] = (double*)malloc((ulong)(size + 1) * 8uL);
				// There are five buffers: SE, percentile lower and upper, and bias-corrected lower
				// and upper. Elements with no free estimate keep double.MinValue.
				for (int i = 0; i < size; i++) buf[k][i] = double.MinValue;
			}
			for (int i = 0; i < rows.Count; i++)
			{
				CEstimateRow r = rows[i];
				if (r.matrix != type) continue;
				int at = sym ? PackedIndex(r.row, r.col) : r.row * n + r.col;
				double mean = s[i].Average();
				buf[0][at] = Math.Sqrt(s[i].Sum(v => (v - mean) * (v - mean)) / (s[i].Length - 1));
				double lo, hi, p;
				// Unlike BootstrapOutput, the archive always computes both intervals and uses 90
				// percent when the option is not set.
				BootInterval(s[i], r.value, ce.GotFlags[82] != 0 ? ce.fgot[82] : 90.0, false, out lo, out hi, out p, ce.XmlOutput);
				buf[1][at] = lo; buf[2][at] = hi;
				BootInterval(s[i], r.value, ce.GotFlags[83] != 0 ? ce.fgot[83] : 90.0, true, out lo, out hi, out p, ce.XmlOutput);
				buf[3][at] = lo; buf[4][at] = hi;
			}
			for (int k = 0; k < 5; k++)
			{
				// Buffer k is stowed as xxtype k+1; the shape argument is -1 for a symmetric
				// matrix and 0 otherwise.
				g.marcher.stow(type, (CMatrixArchiver.xxtype)(k + 1), sym ? -1 : 0, m, n, buf[k], a.m_RowMap, a.m_ColumnMap);
				free(buf[k]);
			}
		}
	}
}
