/*
 * Fits models through the engine object ce and reads results from Engine. Every fit, and every
 * read of an archived matrix, first goes through Specify, which ends the specification and
 * prepares the user estimand callbacks. The fits then pass those callbacks and
 * CallBacks.PassValueCallback to ce, and Shown reports the chi-square or the failure code.
 * Parameter methods number parameters from 1, the Evaluate variants differ only in the flags they
 * pass to one private method, and estimates come back as flat archived buffers with row and column
 * maps that are unpacked into arrays.
 */
using System;
using System.Linq;
using ClassLibrary1;

namespace SyleLia
{
    /// <summary>Fitting the models and reading the results.</summary>
    public partial class ZenraraEngine
    {
        /// <summary>
        /// These are null until PrepareUserDefinedEstimand assigns them, and each fit passes them
        /// to the engine as they are.
        /// </summary>
        private CEngine.FBootUserCallBack_InitializeDelegate estimandInitialize;
        private CEngine.FBootUserCallBack_CalculateEstimandDelegate estimandCalculate;
        private CEngine.FBootUserCallBack_EstimandLabelDelegate estimandLabel;

        /// <summary>Ends the specification once (groups, baseline models) before the first fit.</summary>
        private void Specify()
        {
            // Does nothing once Engine reports that the specification is done. Otherwise each
            // step's code goes to Check, and the estimand callbacks are prepared last, before any
            // fit reads the fields.
            if (Engine.SpecificationDone) return;
            Check(ce.CovPart2());
            Check(ce.FitDefaultModels());
            PrepareUserDefinedEstimand();
        }

        partial void PrepareUserDefinedEstimand();

        /// <summary>Fits model number k (1-based); 0 on success, -6 when it is unidentified, another negative code when it cannot be fitted.</summary>
        public int FitModel(int modelNumber)
        {
            // Specify runs before the call's arguments are evaluated, so the callback fields
            // passed below already hold what PrepareUserDefinedEstimand assigned.
            Specify();
            Show(Rr.NoTranslate("Fitting model ") + modelNumber);
            return Shown(ce.FitModelByNumber(modelNumber, estimandInitialize, estimandCalculate, estimandLabel, CallBacks.PassValueCallback));
        }

        public int FitModel(string modelName)
        {
            Specify();
            Show(Rr.NoTranslate("Fitting model ") + modelName);
            return Shown(ce.FitModelByNameW(modelName, estimandInitialize, estimandCalculate, estimandLabel, CallBacks.PassValueCallback));
        }

        public int FitAllModels()
        {
            Specify();
            Show(Rr.NoTranslate("Fitting all models"));
            return Shown(ce.FitAllModels(estimandInitialize, estimandCalculate, estimandLabel, CallBacks.PassValueCallback));
        }

        private int Shown(int result)
        {
            // For example, result 0 with a discrepancy of 12.3456 shows "Chi-square = 12.346", and
            // result -6 shows "Not fitted: -6". The code is returned unchanged.
            Show(result == 0 ? Rr.NoTranslate("Chi-square = ") + ce.MinimumDiscrepancy().ToString("0.000") : Rr.NoTranslate("Not fitted: ") + result);
            return result;
        }

        public double Cmin() { return Engine.MinimumDiscrepancy(); }
        public double P() { return Engine.Probability(); }
        public bool Admissible() { return Engine.Admissible() != 0; }
        public bool Stable() { return Engine.Stable() != 0; }
        public int NumberOfGroups() { return Engine.glo_ngroup; }
        public int NumberOfParameters() { return Engine.NumberOfParameters(); }
        public int NumberOfVariables(int groupNumber = 1) { return Engine.NumberOfVariables(groupNumber); }

        public string VariableName(int variableNumber, int groupNumber = 1)
        {
            string name = "";
            Check(Engine.VariableNameW(variableNumber, groupNumber, ref name));
            return name;
        }

        public string GetGroupName(int groupNumber)
        {
            string name = "";
            Check(Engine.GetGroupNameW(groupNumber, ref name));
            return name;
        }

        public static double ChiSquareProbability(double chiSquare, double df)
        {
            return CEngine.ChiSquareUpperTail(chiSquare, df);
        }

        #region Parameters

        public string ParameterName(int k)
        {
            string name = "";
            Check(Engine.ParameterNameW(k, ref name));
            return name;
        }

        public int ParameterNumber(string name) { return Engine.ParameterNumberW(name); }
        public double ParameterValue(int k) { return Engine.ParameterValueW(k); }
        /// <summary>
        /// The number returned for the name goes to ParameterValueW without any check.
        /// </summary>
        public double ParameterValue(string name) { return Engine.ParameterValueW(ParameterNumber(name)); }
        public void PutParameterValue(int k, double value) { Engine.PutParameterValueW(k, value); }
        /// <summary>
        /// Does the same as PutParameterValue.
        /// </summary>
        public void TutorNewParam(int k, double value) { Engine.PutParameterValueW(k, value); }

        /// <summary>The parameter values, counting from 0.</summary>
        public void ParameterVector(ref double[] values)
        {
            int n = NumberOfParameters();
            // Always replaces the caller's array with a new one of NumberOfParameters values;
            // values[0] holds parameter 1.
            values = Enumerable.Range(1, n).Select(k => Engine.ParameterValueW(k)).ToArray();
        }

        public void PutParameterVector(double[] values)
        {
            // Writes one parameter for each entry, parameter k taking values[k - 1], however many
            // parameters the model has.
            for (int k = 1; k <= values.Length; k++) Engine.PutParameterValueW(k, values[k - 1]);
        }

        /// <summary>Group, kind (1 variance, mean or intercept, 2 covariance, 3 path) and variables of parameter k.</summary>
        public void ParameterInfo(int k, ref int groupNumber, ref int parameterType, ref int leftVariable, ref int rightVariable)
        {
            Engine.ParameterInfoW(k, ref groupNumber, ref parameterType, ref leftVariable, ref rightVariable);
        }

        #endregion

        #region Evaluation at the current parameter values

        // The fit is on the -2 log L scale (CMIN); status 0 when it could be evaluated. The Ex
        // forms also bring the estimates, admissibility and stability up to date.
        private void Evaluate(ref int status, ref double fit, ref double[] gradient, ref double[] hessian, bool wantGradient, bool wantHessian, bool invert, bool extended)
        {
            int n = NumberOfParameters();
            // A caller's array is reused when it is big enough and replaced otherwise; the Hessian
            // is packed into n(n+1)/2 values, for example 6 for 3 parameters.
            if (wantGradient && (gradient == null || gradient.Length < n)) gradient = new double[n];
            if (wantHessian && (hessian == null || hessian.Length < n * (n + 1) / 2)) hessian = new double[n * (n + 1) / 2];
            status = Engine.EvaluateW(ref fit, wantGradient ? gradient : null, wantHessian ? hessian : null, invert, extended);
            // Only a call that wants the Hessian and inverts it (EvaluateEx2a) sets this to true;
            // every other call sets it back to false.
            wasInverted = wantHessian && invert;
        }

        public void Evaluate0(ref int status, ref double fit) { double[] g = null, h = null; Evaluate(ref status, ref fit, ref g, ref h, false, false, false, false); }
        public void Evaluate1(ref int status, ref double fit, ref double[] gradient) { double[] h = null; Evaluate(ref status, ref fit, ref gradient, ref h, true, false, false, false); }
        /// <summary>
        /// 2a and 2e differ only in the extended flag, and EvaluateEx2a is the only form that
        /// inverts, so its last array holds covariances of the estimates.
        /// </summary>
        public void Evaluate2a(ref int status, ref double fit, ref double[] gradient, ref double[] hessian) { Evaluate(ref status, ref fit, ref gradient, ref hessian, true, true, false, false); }
        public void Evaluate2e(ref int status, ref double fit, ref double[] gradient, ref double[] hessian) { Evaluate(ref status, ref fit, ref gradient, ref hessian, true, true, false, true); }
        public void EvaluateEx0(ref int status, ref double fit) { double[] g = null, h = null; Evaluate(ref status, ref fit, ref g, ref h, false, false, false, true); }
        public void EvaluateEx1(ref int status, ref double fit, ref double[] gradient) { double[] h = null; Evaluate(ref status, ref fit, ref gradient, ref h, true, false, false, true); }
        public void EvaluateEx2a(ref int status, ref double fit, ref double[] gradient, ref double[] covariances) { Evaluate(ref status, ref fit, ref gradient, ref covariances, true, true, true, true); }

        /// <summary>True when the last evaluation gave the covariance matrix of the estimates rather than the Hessian.</summary>
        public bool WasInverted() { return wasInverted; }

        #endregion

        #region Estimates

        public void NeedEstimates(TMatrixID id)
        {
            // Ids at or beyond the number of matrix names are ignored instead of being passed to
            // the engine.
            if ((int)id < CEngine.MatrixNames.Length) Check(Engine.NeedMatrix((int)id, CMatrixArchiver.xxtype.MC_ESTIMATES));
        }

        /// <summary>Symmetric matrices come from GetEstimates(id, ref double[]) packed (the default) or square.</summary>
        public void PackSymmetricEstimates(bool pack)
        {
            packSymmetric = pack;
        }

        private double[] Archived(TMatrixID id, int groupNumber, out int shape, out int rows, out int columns, out int[] rowMap, out int[] columnMap)
        {
            Specify();
            shape = rows = columns = 0;
            // The shape and size are read first, so the buffer and the two maps can be allocated
            // to rows*columns values, rows and columns before the matrix in archive slot 0 is
            // copied into them.
            Check(Engine.GetShape(groupNumber, (int)id, ref shape, ref rows, ref columns));
            double[] v = new double[rows * columns];
            rowMap = new int[rows];
            columnMap = new int[columns];
            Check(ce.GetArchivedMatrixW(groupNumber, (int)id, 0, v, rowMap, columnMap));
            return v;
        }

        public void GetEstimates(TMatrixID id, ref double[,] x, int groupNumber = 1)
        {
            int shape, m, n;
            int[] r, c;
            double[] v = Archived(id, groupNumber, out shape, out m, out n, out r, out c);
            // Symmetric storage is the lower triangle by rows, so (i, j) is at max*(max+1)/2 +
            // min. For example, (0, 2) and (2, 0) both read index 3, and (2, 1) reads index 4.
            bool symmetric = shape == CArchivedMatrix.ShapeSymmetric;
            x = new double[m, n];
            for (int i = 0; i < m; i++)
                for (int j = 0; j < n; j++)
                    x[i, j] = symmetric ? v[Math.Max(i, j) * (Math.Max(i, j) + 1) / 2 + Math.Min(i, j)] : v[i * n + j];
        }

        public void GetEstimates(TMatrixID id, ref double[] x, int groupNumber = 1)
        {
            int shape, m, n;
            int[] r, c;
            double[] v = Archived(id, groupNumber, out shape, out m, out n, out r, out c);
            if (shape == CArchivedMatrix.ShapeSymmetric && packSymmetric)
            {
                // Only the first m(m+1)/2 values of the buffer are the packed triangle, 6 for m =
                // 3.
                x = v.Take(m * (m + 1) / 2).ToArray();
                return;
            }
            double[,] full = null;
            GetEstimates(id, ref full, groupNumber);
            // A rectangular array enumerates by rows, so the result is the square or rectangular
            // matrix in row-major order.
            x = full.Cast<double>().ToArray();
        }

        private string[] Names(int[] map, int groupNumber)
        {
            int mo = Engine.needmo(groupNumber);
            // Map entries at or below the offset from needmo become "%"; the others are shifted
            // down to variable numbers. With an offset of 1, the map [1, 2, 3] gives "%", the name
            // of variable 1 and the name of variable 2.
            return map.Select(k => k - mo <= 0 ? "%" : VariableName(k - mo, groupNumber)).ToArray();
        }

        public void RowNames(TMatrixID id, ref string[] names, int groupNumber = 1)
        {
            int shape, m, n;
            int[] r, c;
            // The matrix is read again only for its maps, and its values are discarded.
            Archived(id, groupNumber, out shape, out m, out n, out r, out c);
            names = Names(r, groupNumber);
        }

        public void ColumnNames(TMatrixID id, ref string[] names, int groupNumber = 1)
        {
            int shape, m, n;
            int[] r, c;
            Archived(id, groupNumber, out shape, out m, out n, out r, out c);
            names = Names(c, groupNumber);
        }

        public int NumberOfColumns(TMatrixID id, int groupNumber = 1)
        {
            int shape = 0, m = 0, n = 0;
            // Unlike Archived, this does not call Specify first.
            Check(Engine.GetShape(groupNumber, (int)id, ref shape, ref m, ref n));
            return n;
        }

        /// <summary>One estimate by row and column variable names (a vector: by the one name).</summary>
        public double GetEstimate(TMatrixID id, string row, string column = null, int groupNumber = 1)
        {
            double[,] x = null;
            string[] rn = null, cn = null;
            // The matrix is read three times, once for the values and once for each name list.
            GetEstimates(id, ref x, groupNumber);
            RowNames(id, ref rn, groupNumber);
            ColumnNames(id, ref cn, groupNumber);
            // A single-row matrix read with one name treats that name as the column; for example,
            // GetEstimate(id, "x") on a mean vector finds column "x" in the one row.
            if (rn.Length == 1 && column == null)
            {
                column = row;
                row = rn[0];
            }
            int i = Array.FindIndex(rn, s => string.Equals(s, row, StringComparison.OrdinalIgnoreCase));
            // Names match without regard to case, and the first match wins; with no column name
            // the first column is used.
            int j = column == null ? 0 : Array.FindIndex(cn, s => string.Equals(s, column, StringComparison.OrdinalIgnoreCase));
            if (i < 0 || j < 0) throw new Exception(Rr.NoTranslate("There is no such row or column: ") + row + " " + column);
            return x[i, j];
        }

        public double GetSampleCovariance(int i, int j, int groupNumber = 1) { return Engine.GetSampleCovariance(groupNumber, i, j); }
        public double GetSampleMean(int i, int groupNumber = 1) { return Engine.GetSampleMean(groupNumber, i); }

        /// <summary>The imputer of the groups whose data are recode files (null when there are none).</summary>
        public PImputerMC.CImputerMC ImputerMC
        {
            get { return imputer; }
        }

        #endregion
    }
}
