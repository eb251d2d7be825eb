using System;
using System.Collections.Generic;
using System.IO;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Zenrara.EngineLib")]

/// <summary>One element of a group's model as the caller gives it.</summary>
internal class CModelElement
{
	/// <summary>1 path V1 &lt;--- V2, 2 covariance V1 &lt;--&gt; V2 (a variance when V1 is V2), 3 mean of V1, 4 intercept of V1.</summary>
	public int Kind;
	public string V1, V2, Label;
	public double Value;
	public bool Fixed;
}

/// <summary>
/// The engine's input side: construction, the model and data of each group, the models with their
/// constraints, and the end of the specification (CovPart2), which builds the groups and the
/// baseline parameter vector that every model's constraints start from.
/// </summary>
public partial class CEngine
{
	/// <summary>Values of the fixed parameters; constant j is parameter reference -j.</summary>
	internal List<double> ConstantValues = new List<double>();
	private readonly Dictionary<model, string[]> modelConstraints = new Dictionary<model, string[]>();
	/// <summary>The model being fitted, and the parameter values and covariance matrix of its estimates.</summary>
	internal CFitSpec CurrentFitSpec;
	internal double[] CurrentTheta;
	internal double[,] ThetaCovariance;
	internal bool SpecificationDone;

	public CEngine() : this(Path.Combine(Path.GetTempPath(), "ZenraraScratch"))
	{
	}

	/// <summary>The output document is saved as projectName plus ".ZenraraOutput".</summary>
	public unsafe CEngine(string projectName)
	{
		project_name = projectName;
		GotFlags = new int[142];
		igot = new int[142];
		fgot = new double[142];
		XmlOutput = new XmlOutputter(projectName);
		ParameterLabelToIndex = new Dictionary<string, int>();
		glfit_histogram = new CHistogram[0];
		prep_GenerateDefaultVariances = 1;
		prep_GenerateDefaultCovariances = 1;
		gShowRemarks = true;
		// Moments given as input are unbiased unless InputMLMoments says otherwise.
		GotFlags[57] = 1;
		wichmanRNG = (CWichmanRNG*)Module1.malloc((ulong)sizeof(CWichmanRNG));
		SeedRandom(1);
	}

	internal unsafe void SeedRandom(int seed)
	{
		wichmanRNG->ix = 1 + seed % 30000;
		wichmanRNG->iy = 1 + (seed * 7 + 11) % 30000;
		wichmanRNG->iz = 1 + (seed * 13 + 17) % 30000;
	}

	public int zz_Bootstrap(int n)
	{
		try {
			return Module1.ReadNonNegativeInteger(42, n, this);
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}

	public int zz_InputUnbiasedMoments(int tf)
	{
		return DollarYesOrNo(57, tf);
	}

	public int zz_FitUnbiasedMoments(int tf)
	{
		return DollarYesOrNo(58, tf);
	}

	/// <summary>
	/// Adds an element to the current group: kind 1 path v1 &lt;--- v2, 2 covariance (a variance
	/// when v1 is v2), 3 mean of v1, 4 intercept of v1; fixed at value, or free with an optional label.
	/// </summary>
	public int SpecifyElement(int kind, string v1, string v2, string label, double value, int isFixed)
	{
		try {
			if (parse1_this_group == null) {
				NextgroupCommand();
			}
			if (string.IsNullOrWhiteSpace(v1) || ((kind == 1 || kind == 2) && string.IsNullOrWhiteSpace(v2))) {
				throw new QError(2, ClassLibrary1.Rr.NoTranslate("A variable name is missing."), XmlOutput);
			}
			if ((kind == 3 || kind == 4) && GotFlags[22] == 0) {
				throw new QError(1, ClassLibrary1.Rr.NoTranslate("Means and intercepts can be specified only when they are modeled."), XmlOutput);
			}
			parse1_this_group.Elements.Add(new CModelElement { Kind = kind, V1 = v1.Trim(), V2 = (v2 ?? v1).Trim(), Label = (label ?? "").Trim(), Value = value, Fixed = isFixed != 0 });
			return 0;
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}

	/// <summary>The cases (rows) of the current group's data; a missing value is NaN.</summary>
	public int PutRawData(string[] names, double[][] cases)
	{
		try {
			if (parse1_this_group == null) {
				NextgroupCommand();
			}
			parse1_this_group.DataNames = names;
			parse1_this_group.Cases = cases;
			parse1_this_group.nsize = cases.Length;
			return 0;
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}

	/// <summary>The current group's sample covariances (packed by rows) and means (null when absent).</summary>
	public int PutSampleMomentsW(string[] names, double[] packedCovariances, double[] means, int sampleSize)
	{
		try {
			if (parse1_this_group == null) {
				NextgroupCommand();
			}
			parse1_this_group.DataNames = names;
			parse1_this_group.Cases = null;
			parse1_this_group.InputCovariances = packedCovariances;
			parse1_this_group.InputMeans = means;
			parse1_this_group.nsize = sampleSize;
			return 0;
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}

	/// <summary>
	/// A model: the baseline model with the constraints, each "a = b", "a = 1", "a = b = c", or the
	/// name of another model whose constraints are included.
	/// </summary>
	public int ModelW(string name, string[] constraints)
	{
		try {
			if (Module1.FindModelByName(name, this) != null) {
				throw new QError(1, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("There is more than one model called '%1'."), name), XmlOutput);
			}
			model m = Module1.model_create(name, this);
			modelConstraints[m] = constraints ?? new string[0];
			return 0;
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}

	internal int NumberOfBaselineParameters()
	{
		return nth_baseline;
	}

	/// <summary>The current model's parameter reference for a baseline reference (see CFitSpec).</summary>
	internal unsafe int ModelRef(int baselineRef)
	{
		return baselineRef > 0 ? int_baseline[baselineRef - 1] : baselineRef;
	}

	/// <summary>
	/// Ends the specification: builds each group (variables, defaults, parameters, sample moments),
	/// the baseline parameter vector, the models' constraints, and the group summaries.
	/// </summary>
	public unsafe int CovPart2()
	{
		try {
			if (SpecificationDone) {
				return 0;
			}
			if (first_group == null) {
				throw new QError(2, ClassLibrary1.Rr.Xr("317_No data file has been specified."), XmlOutput);
			}
			ParameterVectorBaseline = new List<CParameter>();
			List<double> starts = new List<double>();
			glo_nstot = 0;
			DegreesOfFreedomModel = 0;
			for (group_record g = first_group; g != null; g = g.next) {
				XmlOutput.Xml_SetCurrentGroup(g.index);
				Module1.BuildGroup(g, ParameterVectorBaseline, starts, this);
				glo_nstot += g.nsize;
				DegreesOfFreedomModel += g.nobsvm * (g.nobsvm + 1) / 2 - g.needmo;
			}
			detsuc_detsuf = 0.0;
			for (group_record g = first_group; g != null; g = g.next) {
				detsuc_detsuf += (GotFlags[58] != 0 ? g.nsize - 1 : g.nsize) * g.detsuf;
			}
			Module1.SummarizeGroups(this);
			nth_baseline = ParameterVectorBaseline.Count;
			th_baseline = (double*)Module1.malloc((ulong)(nth_baseline + 1) * 8uL);
			int_baseline = (int*)Module1.malloc((ulong)(nth_baseline + 1) * 4uL);
			for (int k = 0; k < nth_baseline; k++) {
				th_baseline[k] = starts[k];
				int_baseline[k] = k + 1;
			}
			foreach (KeyValuePair<model, string[]> mc in modelConstraints) {
				Module1.ParseModelConstraints(mc.Key, mc.Value, this);
			}
			if (first_model == null) {
				Module1.model_create(ClassLibrary1.Rr.Xr("183_Default model"), this);
			}
			// Room for the free parameters, the constants, and the constants that constraints add.
			theta_L_ForEngine = (double*)Module1.malloc((ulong)(2 * nth_baseline + ConstantValues.Count + 1) * 8uL);
			glo_ntheta = nth_baseline;
			glo_nconst = ConstantValues.Count;
			ParameterVector = Module1.CopyParameterList(ParameterVectorBaseline);
			if (GotFlags[86] != 0) {
				Module1.parmlist(this);
			}
			SpecificationDone = true;
			return 0;
		} catch (QError qe) {
			EngineState = StateFatalErrorHasOccurred;
			return UsualCatch(qe);
		}
	}

	/// <summary>
	/// Puts the constraints of model m on the baseline parameters: parameters made equal share one
	/// free parameter, parameters set to a value become constants. Fills int_baseline, glo_ntheta,
	/// ParameterVector and the start values in theta, and returns the fit specification.
	/// </summary>
	internal unsafe CFitSpec ApplyModel(model m, double* theta)
	{
		int n = nth_baseline;
		int[] parent = new int[n + 1];
		for (int k = 1; k <= n; k++) parent[k] = k;
		int[] fixedTo = new int[n + 1];
		int Find(int k) { while (parent[k] != k) k = parent[k] = parent[parent[k]]; return k; }
		List<int> pairs = new List<int>();
		Module1.CollectEqualities(m, pairs, 0);
		for (int i = 0; i < pairs.Count; i += 2) {
			int a = pairs[i], b = pairs[i + 1];
			if (a < 0 && b < 0) continue;
			if (a < 0) { int t = a; a = b; b = t; }
			int ra = Find(a);
			if (b < 0) {
				if (fixedTo[ra] != 0 && ConstantValues[-fixedTo[ra] - 1] != ConstantValues[-b - 1]) {
					throw new QError(1, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The constraints of model %1 contradict each other."), m.name), XmlOutput);
				}
				fixedTo[ra] = b;
			} else {
				int rb = Find(b);
				if (ra == rb) continue;
				if (fixedTo[ra] != 0 && fixedTo[rb] != 0 && ConstantValues[-fixedTo[ra] - 1] != ConstantValues[-fixedTo[rb] - 1]) {
					throw new QError(1, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.NoTranslate("The constraints of model %1 contradict each other."), m.name), XmlOutput);
				}
				parent[rb] = ra;
				if (fixedTo[ra] == 0) fixedTo[ra] = fixedTo[rb];
			}
		}
		int[] newIndex = new int[n + 1];
		ParameterVector = new List<CParameter>();
		List<double> start = new List<double>();
		for (int k = 1; k <= n; k++) {
			int r = Find(k);
			if (fixedTo[r] != 0) {
				int_baseline[k - 1] = fixedTo[r];
				continue;
			}
			if (newIndex[r] == 0) {
				ParameterVector.Add(new CParameter(ParameterVectorBaseline[k - 1]));
				start.Add(th_baseline[k - 1]);
				newIndex[r] = ParameterVector.Count;
			} else if (ParameterVector[newIndex[r] - 1].label() == "") {
				ParameterVector[newIndex[r] - 1] = new CParameter(ParameterVectorBaseline[k - 1]);
			}
			int_baseline[k - 1] = newIndex[r];
		}
		glo_ntheta = ParameterVector.Count;
		glo_nconst = ConstantValues.Count;
		for (int t = 0; t < glo_ntheta; t++) theta[t] = start[t];
		for (int c = 0; c < glo_nconst; c++) theta[glo_ntheta + c] = ConstantValues[c];
		return Module1.UserModelSpec(this);
	}
}

public partial class CEngine
{
	/// <summary>
	/// Copies part contents (CMatrixArchiver.xxtype) of archived matrix MatrixNumber of a group:
	/// the values (packed when symmetric, else by rows) and the 1-based variable numbers of its
	/// rows and columns; see GetShape for the sizes.
	/// </summary>
	public unsafe int GetArchivedMatrixW(int GroupNumber, int MatrixNumber, int contents, double[] values, int[] rows, int[] columns)
	{
		try {
			CArchivedMatrix a = Module1.GetArchivedMatrix(Module1.GroupRecordFromGroupNumber(GroupNumber, this), MatrixNumber, this);
			double*[] parts = { a.m_estimates, a.m_StandardErrors, a.m_PCLowerBounds, a.m_PCUpperBounds, a.m_BCLowerBounds, a.m_BCUpperBounds };
			double* p = parts[contents];
			if (p == null) {
				throw new QError(1, ClassLibrary1.Rr.Xr("719_This matrix is not available. Be sure to use the NeedEstimates method."), XmlOutput);
			}
			int size = a.m_shape == CArchivedMatrix.ShapeSymmetric ? a.m_nrows * (a.m_nrows + 1) / 2 : a.m_nrows * a.m_ncolumns;
			for (int i = 0; i < size && values != null; i++) values[i] = p[i];
			for (int i = 0; i < a.m_nrows && rows != null; i++) rows[i] = a.m_RowMap[i];
			for (int j = 0; j < a.m_ncolumns && columns != null; j++) columns[j] = a.m_ColumnMap[j];
			return 0;
		} catch (QError qe) {
			return UsualCatch(qe);
		}
	}

	/// <summary>The value of parameter k (1-based) of the model fitted last.</summary>
	public double ParameterValueW(int k)
	{
		return CurrentTheta != null && k >= 1 && k <= CurrentTheta.Length ? CurrentTheta[k - 1] : double.NaN;
	}

	/// <summary>The standard error of parameter k, NaN when there is none.</summary>
	public double ParameterStandardErrorW(int k)
	{
		return ThetaCovariance != null && k >= 1 && k <= ThetaCovariance.GetLength(0) ? Math.Sqrt(ThetaCovariance[k - 1, k - 1]) : double.NaN;
	}
}

public partial class CEngine
{
	/// <summary>P(X &gt; chiSquare) for a chi-square with df degrees of freedom.</summary>
	public static double ChiSquareUpperTail(double chiSquare, double df)
	{
		return Module1.ChiSquareCdf(chiSquare, df);
	}
}
