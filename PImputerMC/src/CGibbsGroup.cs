using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using ClassLibrary1;
using MathNet.Numerics.Distributions;
using MathNet.Numerics.LinearAlgebra;
using ZenvoNix;

namespace PImputerMC
{
    /// <summary>
    /// The cells of a group's data after recoding: a value for every cell (observed, or the current
    /// imputation), what is known about it, its bounds, and the group each case belongs to.
    /// </summary>
    internal class CGibbsData
    {
        internal string[] Names;
        internal double[,] X;
        internal ConstraintType[,] Type;
        internal double[,] Lower;
        internal double[,] Upper;
        internal int[] GroupID;
        internal bool[] GroupKnown;
        internal int NCases;
        internal int NVariables;
    }

    /// <summary>
    /// One group of the Gibbs sampler for data augmentation. Given the group's means and
    /// covariances it draws the missing cells of each case from their conditional normal
    /// distribution and the bounded cells (censored, ordered categorical, rounded) from truncated
    /// normals, and returns the moments of the completed data. When clustering, every case sits in
    /// group 1's data and the groups are the cases currently assigned to them.
    /// </summary>
    public class CGibbsGroup
    {
        public static bool FlagClustering;
        public static int NGroups;
        public static double[] GroupValuesNumeric;
        public static string[] GroupValuesString;
        public static string GroupingVariableName = "";
        public static int GroupingVariableType;

        /// <summary>Receives P(group | case) indexed [group, case] from 0, and each case's group from 1.</summary>
        public delegate void IGMCDelegate(double[,] conditionalProbabilities, int[] imputedGroupIDs);
        private static IGMCDelegate s_IGMC;
        private static IGMCDelegate s_IGMC2;

        public delegate void ImputationCompleteEventHandler(CGibbsGroup theGibbsGroup);
        public event ImputationCompleteEventHandler ImputationComplete;

        internal CGibbsData m_Data;
        private readonly int m_GroupNumber;
        private readonly string m_AmyFileName;

        private CGibbsGroup(int groupNumber, string amyFileName, CGibbsData data)
        {
            m_GroupNumber = groupNumber;
            m_AmyFileName = amyFileName;
            m_Data = data;
        }

        #region Statics

        /// <summary>Starts the imputer afresh, with no groups.</summary>
        public static void CreateGibbs()
        {
            ModGibbs.colGroups = new VBCollection();
            ModGibbs.gib = new CGibbsDataServer();
        }

        public static CGibbsGroup GetGibbsGroupB1(int groupNumber)
        {
            return (CGibbsGroup)ModGibbs.colGroups[groupNumber];
        }

        public static void SetIGMCDelegate(IGMCDelegate d)
        {
            s_IGMC = d;
        }

        public static void SetIGMC2Delegate(IGMCDelegate d)
        {
            s_IGMC2 = d;
        }

        /// <summary>Starting moments for n variables: means 0 and the identity covariance matrix, packed by rows of its lower triangle.</summary>
        public static void InitializeMoments_B0(ref double[] means, ref double[] covariances, int n)
        {
            means = new double[n];
            covariances = new double[n * (n + 1) / 2];
            for (int i = 0; i < n; i++)
            {
                covariances[i * (i + 1) / 2 + i] = 1.0;
            }
        }

        /// <summary>
        /// Clustering: draws the group proportions from their Dirichlet posterior (prior parameters
        /// plus the current group sizes) into probabilities, then assigns every case of unknown
        /// group to a group with probability proportional to proportion times normal density.
        /// </summary>
        public static void ImputeGroupMembership(double[] dirichletParameters, double[] probabilities, double[][] means, double[][] covariances, CZenraraRanGen rng)
        {
            CGibbsData d = GetGibbsGroupB1(1).m_Data;
            int nGroups = means.Length;
            double[] sizes = new double[nGroups];
            for (int i = 0; i < d.NCases; i++)
            {
                sizes[d.GroupID[i] - 1] += 1;
            }
            double[] pi = new double[nGroups];
            double total = 0;
            for (int g = 0; g < nGroups; g++)
            {
                pi[g] = GammaDeviate(dirichletParameters[g] + sizes[g], rng);
                total += pi[g];
            }
            for (int g = 0; g < nGroups; g++)
            {
                pi[g] /= total;
                if (probabilities != null)
                {
                    probabilities[g] = pi[g];
                }
            }

            Matrix<double>[] precision = new Matrix<double>[nGroups];
            double[] logDet = new double[nGroups];
            for (int g = 0; g < nGroups; g++)
            {
                Matrix<double> sigma = Unpack(covariances[g], d.NVariables);
                precision[g] = sigma.Inverse();
                logDet[g] = sigma.Cholesky().DeterminantLn;
            }

            double[,] conditional = new double[nGroups, d.NCases];
            int[] ids = new int[d.NCases];
            double[] logW = new double[nGroups];
            for (int i = 0; i < d.NCases; i++)
            {
                if (d.GroupKnown[i])
                {
                    conditional[d.GroupID[i] - 1, i] = 1.0;
                    ids[i] = d.GroupID[i];
                    continue;
                }
                double max = double.NegativeInfinity;
                for (int g = 0; g < nGroups; g++)
                {
                    double q = 0;
                    for (int j = 0; j < d.NVariables; j++)
                    {
                        for (int k = 0; k < d.NVariables; k++)
                        {
                            q += (d.X[i, j] - means[g][j]) * precision[g][j, k] * (d.X[i, k] - means[g][k]);
                        }
                    }
                    logW[g] = Math.Log(pi[g]) - 0.5 * logDet[g] - 0.5 * q;
                    max = Math.Max(max, logW[g]);
                }
                double sum = 0;
                for (int g = 0; g < nGroups; g++)
                {
                    conditional[g, i] = Math.Exp(logW[g] - max);
                    sum += conditional[g, i];
                }
                double u = rng.NextUniform();
                double cumulative = 0;
                ids[i] = nGroups;
                for (int g = 0; g < nGroups; g++)
                {
                    conditional[g, i] /= sum;
                    cumulative += conditional[g, i];
                    if (u <= cumulative && ids[i] == nGroups)
                    {
                        ids[i] = g + 1;
                    }
                }
                d.GroupID[i] = ids[i];
            }
            s_IGMC?.Invoke(conditional, ids);
            s_IGMC2?.Invoke(conditional, ids);
        }

        /// <summary>Gamma(shape, 1) by Marsaglia and Tsang's method; shapes below 1 are boosted by U^(1/shape).</summary>
        private static double GammaDeviate(double shape, CZenraraRanGen rng)
        {
            if (shape <= 0)
            {
                return 0;
            }
            if (shape < 1)
            {
                return GammaDeviate(shape + 1, rng) * Math.Pow(rng.NextUniform(), 1.0 / shape);
            }
            double dd = shape - 1.0 / 3.0;
            double c = 1.0 / Math.Sqrt(9.0 * dd);
            while (true)
            {
                double z = rng.NextNormal();
                double v = 1 + c * z;
                if (v <= 0)
                {
                    continue;
                }
                v = v * v * v;
                if (Math.Log(rng.NextUniform()) < 0.5 * z * z + dd - dd * v + dd * Math.Log(v))
                {
                    return dd * v;
                }
            }
        }

        /// <summary>The symmetric matrix of a lower triangle packed by rows: (1,1), (2,1), (2,2), (3,1)...</summary>
        private static Matrix<double> Unpack(double[] packed, int n)
        {
            Matrix<double> m = Matrix<double>.Build.Dense(n, n);
            int k = 0;
            for (int i = 0; i < n; i++)
            {
                for (int j = 0; j <= i; j++)
                {
                    m[i, j] = packed[k];
                    m[j, i] = packed[k];
                    k++;
                }
            }
            return m;
        }

        #endregion

        #region The group's data

        public int GetGroupNumber()
        {
            return m_GroupNumber;
        }

        public int GetNVariables()
        {
            return m_Data.NVariables;
        }

        public string VariableName(int variableB1)
        {
            return m_Data.Names[variableB1 - 1];
        }

        /// <summary>The name of the group's recode file without folder or extension.</summary>
        public string AmyFileTitle()
        {
            return Path.GetFileNameWithoutExtension(m_AmyFileName);
        }

        /// <summary>The number of cases now in this group.</summary>
        public int GetSampleSize()
        {
            int n = 0;
            for (int i = 0; i < m_Data.NCases; i++)
            {
                if (m_Data.GroupID[i] == m_GroupNumber)
                {
                    n++;
                }
            }
            return n;
        }

        /// <summary>
        /// Draws the unknown cells of every case in the group given the group's means and packed
        /// covariances: the missing cells jointly from their normal distribution conditional on
        /// the case's other cells, then each bounded cell from its conditional normal truncated to
        /// its bounds.
        /// </summary>
        public void Impute_B0(int groupNumber, double[] means, double[] covariances, CZenraraRanGen rng)
        {
            int p = m_Data.NVariables;
            Matrix<double> q = Unpack(covariances, p).Inverse();
            List<int> missing = new List<int>();
            List<int> rest = new List<int>();
            for (int i = 0; i < m_Data.NCases; i++)
            {
                if (m_Data.GroupID[i] != groupNumber)
                {
                    continue;
                }
                missing.Clear();
                rest.Clear();
                for (int j = 0; j < p; j++)
                {
                    (m_Data.Type[i, j] == ConstraintType.MissingData ? missing : rest).Add(j);
                }
                if (missing.Count > 0)
                {
                    // x_M | x_R ~ N(mu_M - Q_MM^-1 Q_MR (x_R - mu_R), Q_MM^-1), with Q the precision matrix.
                    Matrix<double> qmm = Matrix<double>.Build.Dense(missing.Count, missing.Count, (r, c) => q[missing[r], missing[c]]);
                    Vector<double> b = Vector<double>.Build.Dense(missing.Count, r =>
                    {
                        double s = 0;
                        foreach (int k in rest)
                        {
                            s -= q[missing[r], k] * (m_Data.X[i, k] - means[k]);
                        }
                        return s;
                    });
                    var cholesky = qmm.Cholesky();
                    Vector<double> centre = cholesky.Solve(b);
                    Vector<double> z = Vector<double>.Build.Dense(missing.Count, r => rng.NextNormal());
                    Vector<double> e = cholesky.Factor.Transpose().Solve(z);
                    for (int r = 0; r < missing.Count; r++)
                    {
                        m_Data.X[i, missing[r]] = means[missing[r]] + centre[r] + e[r];
                    }
                }
                foreach (int j in rest)
                {
                    if (m_Data.Type[i, j] == ConstraintType.ConstantData)
                    {
                        continue;
                    }
                    double m = means[j];
                    for (int k = 0; k < p; k++)
                    {
                        if (k != j)
                        {
                            m -= q[j, k] * (m_Data.X[i, k] - means[k]) / q[j, j];
                        }
                    }
                    m_Data.X[i, j] = TruncatedNormal(m, 1.0 / Math.Sqrt(q[j, j]), m_Data.Lower[i, j], m_Data.Upper[i, j], rng);
                }
            }
            ImputationComplete?.Invoke(this);
        }

        /// <summary>N(m, s^2) restricted to (lower, upper), by inverting the normal distribution function on the side nearer the mean.</summary>
        private static double TruncatedNormal(double m, double s, double lower, double upper, CZenraraRanGen rng)
        {
            double a = (lower - m) / s;
            double b = (upper - m) / s;
            bool flip = a > 0;
            if (flip)
            {
                double t = a;
                a = -b;
                b = -t;
            }
            double pa = Normal.CDF(0, 1, a);
            double pb = Normal.CDF(0, 1, b);
            if (!(pb > pa))
            {
                return flip ? lower : upper;
            }
            double x = Normal.InvCDF(0, 1, pa + (pb - pa) * rng.NextUniform());
            return m + s * (flip ? -x : x);
        }

        /// <summary>
        /// Means and covariances (lower triangle packed by rows) of the group's completed data,
        /// dividing by N, or by N - 1 when unbiased is nonzero.
        /// </summary>
        public void GetSampleMoments_B0(double[] means, double[] covariances, int unbiased)
        {
            int p = m_Data.NVariables;
            int n = 0;
            Array.Clear(means, 0, p);
            Array.Clear(covariances, 0, p * (p + 1) / 2);
            for (int i = 0; i < m_Data.NCases; i++)
            {
                if (m_Data.GroupID[i] != m_GroupNumber)
                {
                    continue;
                }
                n++;
                for (int j = 0; j < p; j++)
                {
                    means[j] += m_Data.X[i, j];
                }
            }
            for (int j = 0; j < p; j++)
            {
                means[j] /= n;
            }
            for (int i = 0; i < m_Data.NCases; i++)
            {
                if (m_Data.GroupID[i] != m_GroupNumber)
                {
                    continue;
                }
                int k = 0;
                for (int j = 0; j < p; j++)
                {
                    for (int l = 0; l <= j; l++)
                    {
                        covariances[k++] += (m_Data.X[i, j] - means[j]) * (m_Data.X[i, l] - means[l]);
                    }
                }
            }
            for (int k = 0; k < covariances.Length; k++)
            {
                covariances[k] /= unbiased != 0 ? n - 1 : n;
            }
        }

        #endregion

        #region Making a group from a recode file

        /// <summary>
        /// Makes the next group from a recode file and the raw data that the data layer wrote to
        /// ModGibbs.ZenraraDataFileName(): every measured variable of the recode file except the
        /// frequency variable, each case repeated by its frequency, each value recoded. Writes the
        /// recoded data to CDataView.TranslatedDataFileName. When clustering, the groups after the
        /// first share the first group's cases.
        /// </summary>
        internal static CGibbsGroup MakeFromRecodeFile(string amyFileName)
        {
            int groupNumber = ModGibbs.colGroups.Count + 1;
            if (FlagClustering && groupNumber > 1)
            {
                CGibbsGroup shared = new CGibbsGroup(groupNumber, amyFileName, GetGibbsGroupB1(1).m_Data);
                ModGibbs.colGroups.Add(shared);
                return shared;
            }
            CDataView dataView = CDataView.DoDeserialize(amyFileName);
            if (dataView == null)
            {
                throw new Exception(Rr.XrMacro("414_An error occurred while attempting to read the file, %1.", amyFileName));
            }
            string[] lines = File.ReadAllLines(ModGibbs.ZenraraDataFileName(), Encoding.Unicode);
            string[] rawNames = lines[1].Split('\t');
            string frequencyName = dataView.GetFrequencyVariableName();
            int frequencyColumn = Array.FindIndex(rawNames, s => string.Equals(s, frequencyName, StringComparison.OrdinalIgnoreCase));
            int groupingColumn = Array.FindIndex(rawNames, s => string.Equals(s, GroupingVariableName, StringComparison.OrdinalIgnoreCase));

            List<string> names = new List<string>();
            List<int> columns = new List<int>();
            foreach (string name in dataView.GetMeasuredVariableNames())
            {
                if (name == null || string.Equals(name, frequencyName, StringComparison.OrdinalIgnoreCase))
                {
                    continue;
                }
                // A variable made in the recode editor has no column: it is missing in every case.
                int column = Array.FindIndex(rawNames, s => string.Equals(s, name, StringComparison.OrdinalIgnoreCase));
                names.Add(name);
                columns.Add(column);
            }

            List<string[]> cases = new List<string[]>();
            for (int line = 2; line < lines.Length; line++)
            {
                string[] fields = lines[line].Split('\t');
                int repeat = frequencyColumn < 0 ? 1 : Convert.ToInt32(double.Parse(fields[frequencyColumn], CultureInfo.InvariantCulture));
                for (int r = 0; r < repeat; r++)
                {
                    cases.Add(fields);
                }
            }

            CGibbsData d = new CGibbsData();
            d.Names = names.ToArray();
            d.NCases = cases.Count;
            d.NVariables = names.Count;
            d.X = new double[d.NCases, d.NVariables];
            d.Type = new ConstraintType[d.NCases, d.NVariables];
            d.Lower = new double[d.NCases, d.NVariables];
            d.Upper = new double[d.NCases, d.NVariables];
            d.GroupID = new int[d.NCases];
            d.GroupKnown = new bool[d.NCases];
            string[,] shown = new string[d.NCases, d.NVariables];
            for (int j = 0; j < d.NVariables; j++)
            {
                CDataView.CVariableGroup variableGroup = dataView.VariableGroupFromVariableName(names[j]);
                double sum = 0;
                int nConstant = 0;
                for (int i = 0; i < d.NCases; i++)
                {
                    string translated = Translated(variableGroup, columns[j] < 0 ? "" : cases[i][columns[j]]);
                    shown[i, j] = Classify(translated, out d.Type[i, j], out d.X[i, j], out d.Lower[i, j], out d.Upper[i, j]);
                    if (d.Type[i, j] == ConstraintType.ConstantData)
                    {
                        sum += d.X[i, j];
                        nConstant++;
                    }
                }
                for (int i = 0; i < d.NCases; i++)
                {
                    if (d.Type[i, j] == ConstraintType.MissingData)
                    {
                        d.X[i, j] = nConstant > 0 ? sum / nConstant : 0;
                    }
                }
            }
            for (int i = 0; i < d.NCases; i++)
            {
                d.GroupID[i] = groupNumber;
                if (FlagClustering && NGroups > 0)
                {
                    int known = groupingColumn < 0 ? 0 : KnownGroup(cases[i][groupingColumn]);
                    d.GroupKnown[i] = known > 0;
                    d.GroupID[i] = known > 0 ? known : i % NGroups + 1;
                }
            }
            WriteTranslatedData(d, shown);
            CGibbsGroup group = new CGibbsGroup(groupNumber, amyFileName, d);
            ModGibbs.colGroups.Add(group);
            return group;
        }

        /// <summary>The recoded value of a raw value: numbers are looked up by their text as the recode editor lists them.</summary>
        private static string Translated(CDataView.CVariableGroup variableGroup, string raw)
        {
            double x;
            string key = double.TryParse(raw, NumberStyles.Float, CultureInfo.InvariantCulture, out x) ? x.ToString() : raw;
            if (variableGroup != null)
            {
                for (int t = 0; t < variableGroup.NumberOfTranslations; t++)
                {
                    if (string.Equals(variableGroup.translations[t].untranslated, key, StringComparison.OrdinalIgnoreCase))
                    {
                        return variableGroup.translations[t].translated ?? "";
                    }
                }
            }
            return key;
        }

        /// <summary>
        /// Reads a recoded value: a number is data; "&lt;x" lies below x, "&gt;x" above x, and "a&lt;&lt;b"
        /// between a and b; a blank, the missing value, text with '[' and any other text are missing.
        /// Returns the value as the translated data file shows it ("x&lt;" for above x, "x&gt;" for below x).
        /// </summary>
        private static string Classify(string s, out ConstraintType type, out double x, out double lower, out double upper)
        {
            s = s.Trim();
            lower = double.NegativeInfinity;
            upper = double.PositiveInfinity;
            int between = s.IndexOf("<<", StringComparison.Ordinal);
            if (between > 0 && Number(s.Substring(0, between), out lower) && Number(s.Substring(between + 2), out upper))
            {
                type = ConstraintType.LowerBound;
                x = Math.Max(lower, Math.Min(upper, (lower + upper) / 2));
                return s;
            }
            if (s.StartsWith(">") && Number(s.Substring(1), out lower))
            {
                type = ConstraintType.LowerBound;
                x = lower;
                return s.Substring(1) + "<";
            }
            lower = double.NegativeInfinity;
            if (s.StartsWith("<") && Number(s.Substring(1), out upper))
            {
                type = ConstraintType.UpperBound;
                x = upper;
                return s.Substring(1) + ">";
            }
            upper = double.PositiveInfinity;
            if (Number(s, out x) && x != ModGibbs.ZenraraMissingValue)
            {
                type = ConstraintType.ConstantData;
                return Su.StringFromDouble(x);
            }
            type = ConstraintType.MissingData;
            x = 0;
            return "*";
        }

        private static bool Number(string s, out double x)
        {
            return double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out x)
                || double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out x);
        }

        /// <summary>The group (from 1) whose value the case's grouping value equals, or 0.</summary>
        private static int KnownGroup(string value)
        {
            double x;
            for (int g = 0; g < NGroups; g++)
            {
                if (GroupingVariableType != 0 ? string.Equals(value.TrimEnd(' '), (GroupValuesString[g] ?? "").TrimEnd(' '), StringComparison.OrdinalIgnoreCase)
                    : double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out x) && x == GroupValuesNumeric[g])
                {
                    return g + 1;
                }
            }
            return 0;
        }

        /// <summary>"cases TAB variables", the variable names, then the recoded cases, tab separated.</summary>
        private static void WriteTranslatedData(CGibbsData d, string[,] shown)
        {
            using (StreamWriter w = new StreamWriter(CDataView.TranslatedDataFileName, false, Encoding.Unicode))
            {
                w.WriteLine(d.NCases.ToString() + "\t" + d.NVariables.ToString());
                w.WriteLine(string.Join("\t", d.Names));
                for (int i = 0; i < d.NCases; i++)
                {
                    StringBuilder line = new StringBuilder();
                    for (int j = 0; j < d.NVariables; j++)
                    {
                        line.Append(j > 0 ? "\t" : "").Append(shown[i, j]);
                    }
                    w.WriteLine(line.ToString());
                }
            }
        }

        #endregion
    }
}
