/*
 * Wraps a lazily created CEngine behind the calls a user program makes in order: options and
 * Initialize first, then groups with their data, then model statements and named models, and
 * finally Dispose, which runs Shutdown to close the run and save the output document. Nearly every
 * call goes through the Engine property, which starts an engine when none exists yet. Nearly every
 * call also goes through Check, which turns a non-zero engine return code into an exception
 * carrying the engine's error text. Group data are read through one shared LD.CDbfile entry per
 * group and handed to the engine either as raw cases or as packed lower-triangular moments. Recode
 * files are also given to a single imputer. Progress text goes to an optional window, and values
 * the engine reports while fitting are forwarded through the static PassValue event.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using ClassLibrary1;
using MiscZenraraTypes;

namespace SyleLia
{
    /// <summary>
    /// The engine library that user programs and the main program call: it keeps the options, the
    /// groups with their data and model, and the models, hands them to the engine (ce), fits the
    /// models, and gives access to the estimates. The output document is written when the engine
    /// is disposed.
    /// </summary>
    public partial class ZenraraEngine : IDisposable
    {
        /// <summary>The engine itself; made by Initialize or by the first call that needs it.</summary>
        public CEngine ce;

        /// <summary>Estimate matrices; the numbers are those of CEngine.MatrixNames.</summary>
        public enum TMatrixID
        {
            /// <summary>
            /// Several names share one number, so Bhat and PathsMeansIntercepts, or
            /// ImpliedCovariances, EGamma and UM1, select the same matrix. A switch over this enum
            /// therefore needs one case per number, not one per name, or the case labels collide.
            /// </summary>
            Bhat = 0, PathsMeansIntercepts = 0, CovariancesVariances = 1, StandardizedPaths = 2, StandardizedCovariances = 3,
            Smcs = 4, TotalEffect = 5, FactorScoreWeights = 6,
            AllImpliedCovariances = 7, ESigma = 7, AllImpliedCorrelations = 8, AllImpliedMeans = 9, ENu = 9,
            ImpliedCovariances = 10, EGamma = 10, UM1 = 10, ImpliedCorrelations = 11, zenrara_ic = 11,
            ImpliedMeans = 12, EAlpha = 12, UM3 = 12,
            SampleCovariances = 13, SampleCorrelations = 14, zenrara_DIC = 14, SampleMeans = 15,
            DirectEffect = 19, IndirectEffect = 20, StandardizedTotalEffect = 21, StandardizedDirectEffect = 22, StandardizedIndirectEffect = 23,
            Hessian = 24,
        }

        /// <summary>
        /// The text is marshalled as a UTF-16 wide string when this delegate crosses into or out of
        /// native code.
        /// </summary>
        public delegate void NewShowTextInDefaultViewerCallback([MarshalAs(UnmanagedType.LPWStr)] string text);
        /// <summary>
        /// Signature of the PassValue event: code says what kind of value it is, while group, row
        /// and column locate it.
        /// </summary>
        public delegate void PassValueEventHandler(int code, int groupNumber, int row, int column, double value);

        /// <summary>Raised with each moment the engine reports (code 1 covariance, 2 mean) while it fits.</summary>
        public static event PassValueEventHandler PassValue;

        /// <summary>
        /// This is the static entry the engine calls with each value it reports. With no subscriber
        /// the null-conditional call does nothing, so reporting never fails for lack of a listener.
        /// </summary>
        public static void EPassValue(int code, int groupNumber, int row, int column, double value)
        {
            PassValue?.Invoke(code, groupNumber, row, column, value);
        }

        /// <summary>Shows a remark of the engine as a text file in the default viewer.</summary>
        public static void NewShowTextInDefaultViewer(string text)
        {
            // Any failure, such as creating the temp folder, writing the file or opening a viewer,
            // is swallowed, so a remark that cannot be shown never stops the run.
            try
            {
                // The same file name is used every time, so each remark overwrites the previous
                // one.
                string file = System.IO.Path.Combine(GetPaths.ZenraraTemp(), "EngineRemark.txt");
                File.WriteAllText(file, text);
                Process.Start(file);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// One database object serves all groups, and each use calls DbNeed for the group number
        /// before reading ag at that index.
        /// </summary>
        private readonly LD.CDbfile db = new LD.CDbfile(null, "ZenraraEngine");
        private PImputerMC.CImputerMC imputer;
        private Formclass_EngineDisplay display;
        /// <summary>
        /// finished and disposed are the guards that let Shutdown and Dispose each do their work
        /// only once.
        /// </summary>
        private bool textOutput, skipScTerm, hideShutdownErrors, packSymmetric = true, wasInverted, finished, disposed;
        private bool useUserDefinedEstimand = true;

        /// <summary>
        /// Creates ce on demand. The first call that needs an engine and finds none starts one with
        /// the project ZenraraScratch in the temp folder, so options and model calls work without
        /// Initialize. In that case the output document is named after that scratch project.
        /// </summary>
        private CEngine Engine
        {
            get
            {
                if (ce == null)
                {
                    Start(System.IO.Path.Combine(GetPaths.ZenraraTemp(), "ZenraraScratch"));
                }
                return ce;
            }
        }

        private void Start(string projectName)
        {
            // The text runtime is set up before the engine is built; Dispose ends it with ScTerm
            // unless skipscterm was given.
            Tex.CTex.ScSetup(0, 0.0);
            ce = new CEngine(projectName);
            // CovPart1 is the engine's first stage; if it fails, Check throws while ce is already
            // assigned.
            Check(ce.CovPart1());
        }

        /// <summary>Throws the engine's error when a call of the engine failed.</summary>
        private int Check(int level)
        {
            // Zero means success. The method otherwise always returns 0, so it can sit inside
            // expressions.
            if (level != 0)
            {
                throw new Exception(ce.GetQErrorDescription());
            }
            return 0;
        }

        private void Show(string text)
        {
            // Without EnableDisplay, progress text is simply dropped.
            if (display == null) return;
            display.List1.Items.Add(text);
            // Scrolls the list so the newest line is the last one visible.
            display.List1.TopIndex = display.List1.Items.Count - 1;
            // DoEvents lets the window repaint while the engine works on the same thread. It also
            // lets any other queued window events run in the middle of the call.
            System.Windows.Forms.Application.DoEvents();
        }

        #region Lifecycle

        /// <summary>
        /// Names the output document (the model file; its extension becomes .ZenraraOutput). A text
        /// beginning with two backslashes holds options instead: "skipscterm" leaves the text
        /// runtime running at the end.
        /// </summary>
        public void Initialize(string s)
        {
            // An option text is recognised by its leading two backslashes. Only skipscterm is
            // looked for, anywhere in the text and in any letter case.
            if ((s ?? "").StartsWith("\\\\"))
            {
                skipScTerm = s.IndexOf("skipscterm", StringComparison.OrdinalIgnoreCase) >= 0;
            }
            else if (ce == null)
            {
                // The project name is the model file's full folder plus its name without
                // extension. For example, run.txt in some folder gives that folder plus run, and
                // the output becomes run.ZenraraOutput there. Once ce exists, from an earlier
                // Initialize or from any call through Engine, this branch does nothing, so
                // Initialize must come first to name the output.
                Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(s)) ?? "", System.IO.Path.GetFileNameWithoutExtension(s)));
            }
        }

        /// <summary>"suppressoutput" writes no output document; "hideshutdownerrors" keeps errors of the end quiet.</summary>
        public void NewMethod(string name)
        {
            // Names other than these two are ignored without error; suppressoutput starts an
            // engine if none exists.
            if (string.Equals(name, "suppressoutput", StringComparison.OrdinalIgnoreCase)) Engine.SuppressOutput();
            else if (string.Equals(name, "hideshutdownerrors", StringComparison.OrdinalIgnoreCase)) hideShutdownErrors = true;
        }

        /// <summary>Shows the engine's progress in a small window.</summary>
        public void EnableDisplay(bool Enable = true)
        {
            // Repeating the current state changes nothing: a second enable keeps the one window,
            // and a disable with no window is ignored.
            if (Enable && display == null)
            {
                display = new Formclass_EngineDisplay();
                display.Show();
            }
            else if (!Enable && display != null)
            {
                display.Close();
                display = null;
            }
        }

        /// <summary>Opens the output document in its viewer when the engine is disposed.</summary>
        public void TextOutput()
        {
            // Only sets a flag; Dispose opens the document after Shutdown has saved it.
            textOutput = true;
        }

        public string TextOutputFileName()
        {
            // Follows the project name chosen by Initialize, or the scratch default when no engine
            // was started before.
            return Engine.project_name + ".ZenraraOutput";
        }

        public void Title(string text)
        {
            Engine.ShowTitleW(text);
        }

        public PXMLPackager3.CXMLPackager3 XMLPackager()
        {
            return Engine.XmlOutput.packager;
        }

        public void Interrupt()
        {
            // Goes through Engine like the other calls, so with no engine yet it first starts one.
            Engine.Stop();
        }

        public void SetUseUserDefinedEstimandIfAvailable(bool use)
        {
            useUserDefinedEstimand = use;
        }

        public void SkipStandardizedImpliedMoments(bool skip)
        {
            // The engine takes 1 to skip and 0 to compute.
            Engine.SkipStandardizedImpliedMomentsMethod(skip ? 1 : 0);
        }

        /// <summary>Ends the run: model comparisons, fit measures and timing are written and the output document saved.</summary>
        public void Shutdown()
        {
            // Runs at most once, and not at all when no engine was ever started, so disposing an
            // unused instance writes no output.
            if (finished || ce == null) return;
            // Set before the work, so a throw inside still counts as finished and a later Dispose
            // does not try again.
            finished = true;
            try
            {
                // CovPart4 closes the run only when a specification was completed; the output is
                // saved either way.
                if (ce.SpecificationDone) Check(ce.CovPart4());
                // Date stamps are written only when the engine recorded a first one.
                if (!string.IsNullOrEmpty(ce.stringDateTime1)) ce.XmlOutput.Xml_SetDateTimes(ce.stringDateTime1, ce.stringDateTime2, ce.stringDateTime3);
                ce.XmlOutput.Save();
            }
            catch (Exception)
            {
                // A bare throw keeps the original stack. With hideshutdownerrors the error is
                // dropped and Dispose carries on.
                if (!hideShutdownErrors) throw;
            }
        }

        public void Dispose()
        {
            // Repeated Dispose calls return at once.
            if (disposed) return;
            disposed = true;
            // Shutdown runs first so the output is saved before the window, the imputer and the
            // text runtime go away. An error it rethrows leaves Dispose before those steps.
            Shutdown();
            if (display != null) display.Close();
            if (imputer != null) imputer.Dispose();
            // Skipped when Initialize got skipscterm, so a host that still needs the text runtime
            // keeps it running.
            if (!skipScTerm) Tex.CTex.ScTerm();
            if (textOutput && ce != null)
            {
                try
                {
                    // Opens the document by its file name; any failure to open it is ignored.
                    Process.Start(TextOutputFileName());
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>Reads a model (groups, data, elements, submodels) and analysis properties from XML.</summary>
        public int PutXML(string xml)
        {
            // A new CGLobalModel parses the XML and makes its calls back on this instance; its
            // result is returned as is.
            return new CGLobalModel().PutXML(xml, this);
        }

        #endregion

        #region Options

        /// <summary>
        /// Each option forwards to the engine and throws on a non-zero result; bool options pass 1
        /// or 0.
        /// </summary>
        public void Ml() { Check(Engine.MaximumLikelihood()); }
        public void Gls() { Check(Engine.GeneralizedLeastSquares()); }
        public void Uls() { Check(Engine.UnweightedLeastSquares()); }
        public void Sls() { Check(Engine.ScaledLeastSquares()); }
        public void Adf() { Check(Engine.AsymptoticDistributionFree()); }
        public void ChiCorrect(int k) { Check(Engine.zz_Chicorrect(k)); }
        public void Crit1(double x) { Check(Engine.zz_Crit1(x)); }
        public void Crit2(double x) { Check(Engine.zz_Crit2(x)); }
        public void Iterations(int k) { Check(Engine.zz_Iterations(k)); }
        public void Fisher(int k) { Check(Engine.zz_Fisher(k)); }
        public void NonPositive(bool Option1 = true) { Check(Engine.zz_Nonpositive(Option1 ? 1 : 0)); }
        public void AllowUnidentified(bool Option1 = true) { Check(Engine.zz_Unidentified(Option1 ? 1 : 0)); }
        /// <summary>
        /// The ML and unbiased variants of input and fit moments pass 0 and 1 to the same engine
        /// call.
        /// </summary>
        public void InputMLMoments() { Check(Engine.zz_InputUnbiasedMoments(0)); }
        public void InputUnbiasedMoments() { Check(Engine.zz_InputUnbiasedMoments(1)); }
        public void FitMLMoments() { Check(Engine.zz_FitUnbiasedMoments(0)); }
        public void FitUnbiasedMoments() { Check(Engine.zz_FitUnbiasedMoments(1)); }
        public void Technical(bool Option1 = true) { Check(Engine.zz_Technical(Option1 ? 1 : 0)); }
        public void Standardized(bool Option1 = true) { Check(Engine.zz_Standardized(Option1 ? 1 : 0)); }
        public void Smc(bool Option1 = true) { Check(Engine.SmcOutput(Option1 ? 1 : 0)); }
        public void SampleMoments(bool Option1 = true) { Check(Engine.zz_Samplemoments(Option1 ? 1 : 0)); }
        public void ImpliedMoments(bool Option1 = true) { Check(Engine.zz_Impliedmoments(Option1 ? 1 : 0)); }
        public void AllImpliedMoments(bool Option1 = true) { Check(Engine.zz_Allimpliedmoments(Option1 ? 1 : 0)); }
        public void ResidualMoments(bool Option1 = true) { Check(Engine.zz_Residualmoments(Option1 ? 1 : 0)); }
        public void TotalEffects(bool Option1 = true) { Check(Engine.zz_Totaleffects(Option1 ? 1 : 0)); }
        public void FactorScoreWeights(bool Option1 = true) { Check(Engine.zz_Factorscores(Option1 ? 1 : 0)); }
        public void Covest(bool Option1 = true) { Check(Engine.zz_Covest(Option1 ? 1 : 0)); }
        public void Corest(bool Option1 = true) { Check(Engine.zz_Corest(Option1 ? 1 : 0)); }
        public void Crdiff(bool Option1 = true) { Check(Engine.zz_Crdiff(Option1 ? 1 : 0)); }
        // D-separation tests come from the path diagram: the main program writes them into the output after the fit
        // (MODULE2); a program of its own has no diagram, so the option is accepted there and changes nothing.
        public void DSeparation(bool Option1 = true) { }
        public void NormalityCheck(bool Option1 = true) { Check(Engine.zz_Normalitycheck(Option1 ? 1 : 0)); }
        public void ObservedInfo(bool Option1 = true) { Check(Engine.zz_ObservedInfo(Option1 ? 1 : 0)); }
        public void Mods(double threshold) { Check(Engine.zz_Mods(threshold)); }
        public void Bootstrap(int samples) { Check(Engine.zz_Bootstrap(samples)); }
        public void BootVerify(bool Option1 = true) { Check(Engine.zz_Bootverify(Option1 ? 1 : 0)); }
        public void MonteCarlo(bool Option1 = true) { Check(Engine.zz_Montecarlo(Option1 ? 1 : 0)); }
        public void BootAdf(bool Option1 = true) { Check(Engine.zz_Bootadf(Option1 ? 1 : 0)); }
        public void BootMl(bool Option1 = true) { Check(Engine.zz_Bootml(Option1 ? 1 : 0)); }
        public void BootGls(bool Option1 = true) { Check(Engine.zz_Bootgls(Option1 ? 1 : 0)); }
        public void BootSls(bool Option1 = true) { Check(Engine.zz_Bootsls(Option1 ? 1 : 0)); }
        public void BootUls(bool Option1 = true) { Check(Engine.zz_Bootuls(Option1 ? 1 : 0)); }
        public void BootBS(bool Option1 = true) { Check(Engine.zz_Bootbs(Option1 ? 1 : 0)); }
        public void ConfidencePC(double level) { Check(Engine.zz_Confidencepc(level)); }
        public void ConfidenceBC(double level) { Check(Engine.zz_Confidencebc(level)); }
        public void BootFactor(int k) { Check(Engine.zz_Bootfactor(k)); }
        public void Permute(int k) { Check(Engine.zz_Permute(k)); }
        public void PermuteDetail(bool Option1 = true) { Check(Engine.zz_Permutedetail(Option1 ? 1 : 0)); }
        public void Seed(int seed) { Check(Engine.zz_Seed(seed)); }
        public void Specran(bool Option1 = true) { Check(Engine.zz_Specran(Option1 ? 1 : 0)); }

        // The output is a document whose viewer lays it out: the text-output layout options
        // (line and page length, decimals, pages) and the LISREL 6 form of the multiple-group
        // discrepancy have nothing to act on here.
        public void Emulisrel6(bool Option1 = true) { }
        public void LineLength(int k) { }
        public void PageLength(int k) { }
        public void MinDecimalPlaces(int k) { }
        public void MaxDecimalPlaces(int k) { }
        public void SignificantFigures(int k) { }
        public void Paginate(bool Option1 = true) { }

        #endregion

        #region Data and groups

        /// <summary>A new group whose data are the cases (or moments) of a file, optionally those with one value of a grouping variable.</summary>
        public void BeginGroup(string fileName, string tableName = "", string groupingVariable = "", object groupingValue = null)
        {
            // The Unknown format leaves the connection to be chosen from the file extension.
            BeginGroupEx2(false, false, CDatabaseFormat.Unknown, fileName, tableName, groupingVariable, groupingValue);
        }

        public void BeginGroupEx(CDatabaseFormat format, string fileName, string tableName, string groupingVariable, object groupingValue)
        {
            BeginGroupEx2(false, false, format, fileName, tableName, groupingVariable, groupingValue);
        }

        /// <summary>
        /// A new group and its data file. A recode file (.ZenraraRecode) is handed to the imputer:
        /// its raw data are written for it and the group is fitted to the pseudo-moments it makes.
        /// </summary>
        public void BeginGroupEx2(bool useDataScale, bool allowClustering, CDatabaseFormat format, string fileName, string tableName, string groupingVariable, object groupingValue)
        {
            // NextgroupCommand opens the next group. g is the engine's group count read right
            // after it, and it numbers this group's slot in db.ag.
            Engine.NextgroupCommand();
            int g = ce.glo_ngroup;
            db.DbNeed(g);
            LD.CAg ag = db.ag[g];
            ag.GroupingVariableName = groupingVariable ?? "";
            // A string value stores its length, at least 1, so an empty string still counts as
            // text; a number or no value stores 0. For example, "girls" gives 5, while the value 2
            // gives 0 with GroupingValueNumeric 2.0.
            ag.GroupingVariableType = groupingValue is string ? Math.Max(1, ((string)groupingValue).Length) : 0;
            // 1 tells the reader to keep only cases with the grouping value; 0 keeps every case.
            ag.GroupingValueIndex = string.IsNullOrEmpty(groupingVariable) ? 0 : 1;
            ag.GroupingValueChar = groupingValue as string ?? "";
            ag.GroupingValueNumeric = groupingValue != null && !(groupingValue is string) ? Convert.ToDouble(groupingValue, CultureInfo.InvariantCulture) : 0.0;
            string connect = LD.CDbfile.GetConnectionStringFromExtension(System.IO.Path.GetExtension(fileName));
            string dataFile = fileName;
            // The clustering flags are static and are set before the file is examined, so they
            // keep whatever the last group set.
            PImputerMC.CGibbsGroup.FlagClustering = allowClustering;
            LD.DbfileModuleCommon.global_AllowClustering = allowClustering;
            // The connection, format and data file may be replaced by reference. A true result
            // means a recode file stands behind the data.
            if (LD.CAmyFile.SubstituteForAmyFile(ref connect, ag.Dbci, ref format, ref dataFile, g, true, groupingVariable, groupingValue))
            {
                // The recode file name is saved before X99 and put back after it, so the group
                // keeps it whatever that call leaves in Dbci.
                string recode = ag.Dbci.AmyFileName;
                db.X99_GetTableConnectInfoNoPrompt(connect, dataFile, "", ag);
                ag.Dbci.AmyFileName = recode;
                LD.DbfileModule2.WriteZenraraZ(ag);
                // One imputer serves every recode group and is disposed together with the engine.
                if (imputer == null) imputer = new PImputerMC.CImputerMC();
                imputer.MakeNewGibbsGroup(recode);
            }
            else
            {
                db.X99_GetTableConnectInfoNoPrompt(connect, dataFile, tableName, ag);
            }
            // The message is shown only after the data were read, so a read error leaves no
            // Reading data line.
            ReadGroupData(ag);
            Show(ClassLibrary1.Rr.NoTranslate("Reading data: ") + fileName);
        }

        /// <summary>Hands the cases of a group (or, for a moments file, its moments) to the engine.</summary>
        private void ReadGroupData(LD.CAg ag)
        {
            // Every record is read first; records outside the group's grouping value are skipped.
            db.AdbOpenReopen(ag);
            int nv = db.AdbGetNumberOfVariables();
            // Variable indexes in db start at 1 and the arrays here at 0, hence j - 1 below.
            string[] names = Enumerable.Range(1, nv).Select(j => db.AdbGetVariableName(j)).ToArray();
            double missing = LD.CDbfile.GetZenraraMissingValue();
            List<double[]> cases = new List<double[]>();
            List<string[]> text = new List<string[]>();
            while (db.AdbReadCaseRecord() == 0)
            {
                if (!db.CaseRecordIsInGroup(ag)) continue;
                double[] x = new double[nv];
                string[] t = new string[nv];
                for (int j = 1; j <= nv; j++)
                {
                    // A value that fails to read or equals the missing-value code becomes NaN,
                    // which AnyMissingValues later looks for.
                    if (db.AdbGetValueNumericByIndexM(j, ref x[j - 1]) != 0 || x[j - 1] == missing) x[j - 1] = double.NaN;
                    // The text of every cell is kept as well, because moments files carry rowtype_
                    // and varname_ as text.
                    db.AdbGetValuecharByIndex(j, ref t[j - 1]);
                }
                cases.Add(x);
                text.Add(t);
            }
            int rowtype = Array.FindIndex(names, s => string.Equals(s, "rowtype_", StringComparison.OrdinalIgnoreCase));
            // Treated as raw data when the file says so or has no rowtype_ column; every column
            // then goes to the engine as case values.
            if (ag.FileHasRawData || rowtype < 0)
            {
                Check(ce.PutRawData(names, cases.ToArray()));
                return;
            }
            // A moments file: rows n, mean, stddev, corr or cov by variable (varname_).
            int varname = Array.FindIndex(names, s => string.Equals(s, "varname_", StringComparison.OrdinalIgnoreCase));
            // The value columns are all columns except rowtype_ and varname_.
            int[] cols = Enumerable.Range(0, nv).Where(j => j != rowtype && j != varname).ToArray();
            string[] vnames = cols.Select(j => names[j]).ToArray();
            // n is the case count reported for the data file and is used as the sample size of the
            // moments.
            int p = cols.Length, n = ag.DataFileNCases;
            // m holds the lower triangle row by row, with entry (i, j), j ≤ i, at i(i+1)/2 + j.
            // With p = 3 the array has 6 entries, and (2, 1) sits at 3 + 1 = 4. means and sd stay
            // null when the file has no such row.
            double[] means = null, sd = null, m = new double[p * (p + 1) / 2];
            bool correlations = false;
            for (int r = 0; r < cases.Count; r++)
            {
                // Row types are trimmed and lower-cased, so MEAN and mean match; other types such
                // as n are ignored here.
                string type = text[r][rowtype].Trim().ToLowerInvariant();
                double[] row = cols.Select(j => cases[r][j]).ToArray();
                // i is the row's variable among the value columns, matched by name ignoring case.
                // A cov or corr row whose varname_ matches none is skipped.
                int i = Array.FindIndex(vnames, s => string.Equals(s, text[r][varname].Trim(), StringComparison.OrdinalIgnoreCase));
                if (type == "mean") means = row;
                else if (type == "stddev") sd = row;
                else if ((type == "cov" || type == "corr") && i >= 0)
                {
                    // The last cov or corr row read decides whether the whole matrix is treated as
                    // correlations.
                    correlations = type == "corr";
                    // Only columns up to the diagonal are taken, so the upper part of each row is
                    // ignored; a later row for the same variable overwrites an earlier one.
                    for (int j = 0; j <= i; j++) m[i * (i + 1) / 2 + j] = row[j];
                }
            }
            // Correlations become covariances as r(i,j)·sd(i)·sd(j). For example, r = 0.5 with
            // standard deviations 2 and 3 gives 3. Without a stddev row the values are passed on
            // unchanged.
            if (correlations && sd != null)
            {
                for (int i = 0; i < p; i++)
                    for (int j = 0; j <= i; j++) m[i * (i + 1) / 2 + j] *= sd[i] * sd[j];
            }
            // means is null when the file had no mean row.
            Check(ce.PutSampleMomentsW(vnames, m, means, n));
        }

        /// <summary>Format, file, table, grouping variable and value of group g's data.</summary>
        public void GetDataFile(int groupNumber, ref CDatabaseFormat format, ref string fileName, ref string tableName, ref string groupingVariable, ref object groupingValue)
        {
            // Reads back what BeginGroupEx2 stored for the group.
            db.DbNeed(groupNumber);
            LD.CAg ag = db.ag[groupNumber];
            format = ag.Dbci.Connectstringnumber;
            // A recode group reports its recode file rather than the data file written for the
            // imputer.
            fileName = string.IsNullOrEmpty(ag.Dbci.AmyFileName) ? ag.Dbci.FileName : ag.Dbci.AmyFileName;
            tableName = ag.Dbci.TableName;
            groupingVariable = ag.GroupingVariableName;
            // A string comes back when the group was set up with one; otherwise the stored number,
            // which is 0.0 when no value was given.
            groupingValue = ag.GroupingVariableType != 0 ? (object)ag.GroupingValueChar : ag.GroupingValueNumeric;
        }

        public int DataFileNCases(int groupNumber = 1)
        {
            group_record g = GroupRecord(groupNumber);
            return g.nsize;
        }

        private group_record GroupRecord(int groupNumber)
        {
            group_record g = Engine.first_group;
            // Groups form a linked list from first_group. Number 1 or less gives the first group,
            // and 3 follows next twice; running past the end throws.
            for (int i = 1; i < groupNumber && g != null; i++) g = g.next;
            if (g == null) throw new Exception(Rr.Xr("718_There is no such group."));
            return g;
        }

        public bool AnyMissingValues()
        {
            for (group_record g = Engine.first_group; g != null; g = g.next)
            {
                // Only groups holding raw cases are examined; a group with no Cases counts as
                // having no missing values.
                if (g.Cases != null && g.Cases.Any(r => r.Any(double.IsNaN))) return true;
            }
            return false;
        }

        /// <summary>The long label of a variable of the current group, written with its name into the output.</summary>
        public void AppendToLabelDictionary(string name, string label)
        {
            // Uses ce directly rather than Engine, so an engine must already exist.
            ce.XmlOutput.Xml_VariableNameAndLabel(name, label);
        }

        public void GroupName(string name)
        {
            Check(Engine.zz_GroupnameW(name));
        }

        public void SetNewSampleSize(int sampleSize, int groupNumber)
        {
            Engine.zz_SetNewSampleSize(sampleSize, groupNumber);
        }

        /// <summary>New sample moments of a group: covariances and means of its observed variables, in the order of RowNames(ImpliedCovariances).</summary>
        public void PutSampleMoments(double[,] covariances, double[] means, int groupNumber)
        {
            // Only the lower triangle and diagonal are read, packed as in ReadGroupData; p comes
            // from the row count.
            int p = covariances.GetLength(0);
            double[] packed = new double[p * (p + 1) / 2];
            for (int i = 0; i < p; i++)
                for (int j = 0; j <= i; j++) packed[i * (i + 1) / 2 + j] = covariances[i, j];
            PutSampleMomentsPacked(packed, means, groupNumber);
        }

        public void PutSampleMomentsPacked(double[] covariances, double[] means, int groupNumber)
        {
            // The packed lower triangle goes to the engine, which replaces the group's moments.
            Check(Engine.ReplaceSampleMomentsW(groupNumber, covariances, means));
        }

        #endregion

        #region Model specification

        private static bool IsNumber(string s, out double x)
        {
            // Invariant culture and Float style: "1.5" and "1e-3" parse, but "1,5" does not and is
            // taken as a label.
            return double.TryParse((s ?? "").Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out x);
        }

        /// <summary>Kind 1 path, 2 covariance or variance, 3 mean or intercept; value: null or "" free, a number fixed, other text a label.</summary>
        private void Element(int kind, string v1, string v2, string value)
        {
            double x;
            // A number fixes the element at x; other text, after trimming, is a label; null or
            // empty leaves the element free with an empty label.
            bool isFixed = IsNumber(value, out x);
            // x is 0 when the value is not a number, and the engine then gets isFixed 0.
            Check(Engine.SpecifyElement(kind, v1, v2, isFixed ? "" : (value ?? "").Trim(), x, isFixed ? 1 : 0));
        }

        public void Path(string toVariable, string fromVariable) { Element(1, toVariable, fromVariable, null); }
        /// <summary>
        /// The double is written in round-trip form, so IsNumber parses back exactly the same
        /// value.
        /// </summary>
        public void Path(string toVariable, string fromVariable, double value) { Element(1, toVariable, fromVariable, value.ToString("R", CultureInfo.InvariantCulture)); }
        public void Path(string toVariable, string fromVariable, string label) { Element(1, toVariable, fromVariable, label); }
        public void Cov(string variable1, string variable2) { Element(2, variable1, variable2, null); }
        public void Cov(string variable1, string variable2, double value) { Element(2, variable1, variable2, value.ToString("R", CultureInfo.InvariantCulture)); }
        public void Cov(string variable1, string variable2, string label) { Element(2, variable1, variable2, label); }
        public void Var(string variable) { Element(2, variable, variable, null); }
        public void Var(string variable, double value) { Element(2, variable, variable, value.ToString("R", CultureInfo.InvariantCulture)); }
        public void Var(string variable, string label) { Element(2, variable, variable, label); }
        public void Mean(string variable) { Element(3, variable, null, null); }
        public void Mean(string variable, double value) { Element(3, variable, null, value.ToString("R", CultureInfo.InvariantCulture)); }
        public void Mean(string variable, string label) { Element(3, variable, null, label); }
        public void Intercept(string variable) { Element(3, variable, null, null); }
        public void Intercept(string variable, double value) { Element(3, variable, null, value.ToString("R", CultureInfo.InvariantCulture)); }
        public void Intercept(string variable, string label) { Element(3, variable, null, label); }

        /// <summary>
        /// Term is an optional parenthesised value, an optional *, then a name without parentheses.
        /// "(b) x" gives v = b and name x, "(2)*x" gives v = 2, and "()" gives an empty v and no
        /// name.
        /// </summary>
        private static readonly Regex Term = new Regex(@"^\s*(?:\((?<v>[^)]*)\)\s*\*?\s*)?(?<name>[^()]*?)\s*$");

        /// <summary>
        /// A model statement: "y = (b) x + (1) e + ()" (an equation with weights and an intercept),
        /// "y &lt;--- x (b)", "a &lt;--&gt; b (c)", or "v (value)" for a variance.
        /// </summary>
        public void AStructure(string statement)
        {
            string s = statement.Trim();
            // The arrow form is a, an operator made of <, dashes and >, then b and an optional
            // (value). a may not contain <, >, = or -, and b may not contain (.
            Match arrow = Regex.Match(s, @"^(?<a>[^<>=-]+?)\s*(?<op><-+>|<>|<-+|-+>)\s*(?<b>[^(]+?)\s*(\((?<v>[^)]*)\))?\s*$");
            if (arrow.Success)
            {
                string a = arrow.Groups["a"].Value.Trim(), b = arrow.Groups["b"].Value.Trim(), op = arrow.Groups["op"].Value;
                string v = arrow.Groups[4].Success ? arrow.Groups["v"].Value : null;
                // Points at both ends, as in <--> or <>, make a covariance; a left arrow makes a
                // path into a from b; a right arrow makes a path into b from a. For example, y
                // <--- x gives Element(1, y, x).
                if (op.StartsWith("<") && op.EndsWith(">") || op == "<>") Element(2, a, b, v);
                else if (op.StartsWith("<")) Element(1, a, b, v);
                else Element(1, b, a, v);
                return;
            }
            int eq = s.IndexOf('=');
            // With neither an arrow nor an equals sign, the statement names a variance.
            if (eq < 0)
            {
                Match t = Term.Match(s.Replace("(", " (").Trim());
                Match variance = Regex.Match(s, @"^(?<name>[^()]+?)\s*(\((?<v>[^)]*)\))?\s*$");
                if (!variance.Success) throw new Exception(Rr.NoTranslate("This model statement cannot be read: ") + statement);
                // Groups[1] is the unnamed parenthesised group, present only when a (value)
                // follows the name; for example, v (4) fixes the variance of v at 4.
                Element(2, variance.Groups["name"].Value.Trim(), variance.Groups["name"].Value.Trim(), variance.Groups[1].Success ? variance.Groups["v"].Value : null);
                return;
            }
            string dependent = s.Substring(0, eq).Trim();
            // Terms are split at +. A term with no name is the intercept of the dependent; the
            // others are paths from the named variable. For example, y = (b) x + (1) e + () gives
            // a path from x labelled b, a path from e fixed at 1, and a free intercept of y.
            foreach (string part in s.Substring(eq + 1).Split('+'))
            {
                Match m = Term.Match(part);
                // An empty term, as from ++ or a trailing +, is rejected.
                if (!m.Success || part.Trim().Length == 0) throw new Exception(Rr.NoTranslate("This model statement cannot be read: ") + statement);
                string name = m.Groups["name"].Value.Trim(), value = m.Groups["v"].Success ? m.Groups["v"].Value : null;
                if (name.Length == 0) Element(3, dependent, null, value);
                else Element(1, dependent, name, value);
            }
        }

        /// <summary>"v (value)": the mean of v, or its intercept when v is a dependent variable.</summary>
        public void Mstructure(string statement)
        {
            // Same pattern as the variance form; Element kind 3 is sent, and the engine decides
            // between mean and intercept.
            Match m = Regex.Match(statement.Trim(), @"^(?<name>[^()]+?)\s*(\((?<v>[^)]*)\))?\s*$");
            if (!m.Success) throw new Exception(Rr.NoTranslate("This model statement cannot be read: ") + statement);
            Element(3, m.Groups["name"].Value.Trim(), null, m.Groups[1].Success ? m.Groups["v"].Value : null);
        }

        /// <summary>A model: constraints "a = b", "a = 1" or the name of another model.</summary>
        public void Model(string name, params string[] constraints)
        {
            // Constraints go to the engine as text.
            Check(Engine.ModelW(name, constraints));
        }

        public void ReviseModel(string name, params string[] constraints)
        {
            Check(Engine.ReviseModelW(name, constraints));
        }

        public void ModelMeansAndIntercepts()
        {
            Check(Engine.MeansAndIntercepts());
        }

        public bool ModelingMeansAndIntercepts()
        {
            return Engine.GotFlags[22] != 0;
        }

        public bool IsModelingMeansAndIntercepts()
        {
            // Same answer as ModelingMeansAndIntercepts.
            return ModelingMeansAndIntercepts();
        }

        public void GenerateDefaultCovariances(bool Generate)
        {
            // The engine takes 1 to generate and 0 to leave default covariances out.
            Engine.GenerateDefaultCovariances(Generate ? 1 : 0);
        }

        #endregion
    }
}
