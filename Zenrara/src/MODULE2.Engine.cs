using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ClassLibrary1;
using LD;
using SyleLia;

namespace Zenrara
{
    /// <summary>
    /// Calculate Estimates and the engine glue that the tools share: the diagram's model goes to
    /// the engine group by group, every model of the model list is fitted, the output document is
    /// written beside the model file, and the estimates go into the model's results file (.amp),
    /// which GRAPHOUT reads to show them on the diagram.
    /// </summary>
    internal static partial class MODULE2
    {
        /// <summary>First line of a results file; GRAPHOUT (AMPSupport.AmpVersionIsOK) reads no other.</summary>
        internal const string AmpVersionLine = "$ZenraraGraphicsResults=1";

        /// <summary>
        /// "" when an engine may be run on the diagram: no engine is running, and (as asked) the
        /// variables have names and the current group's data file is usable; else the reason.
        /// </summary>
        public static string OkToRunEngine(bool checkNames, bool checkData, bool checkGroups)
        {
            if (ADRAW.gAE != null)
            {
                return Rr.NoTranslate("An estimation is already running.");
            }
            int first = checkGroups ? 1 : ADRAW.gCurrentGroup;
            int last = checkGroups ? CPublicVariables.dbGraphics.ngroups : ADRAW.gCurrentGroup;
            for (int g = first; g <= last; g++)
            {
                if (checkNames && ADRAW.ag_objects.Count >= g)
                {
                    foreach (PDElement pde in ADRAW.ag_objects[g])
                    {
                        if (pde.IsVariable() && Module1d.Label_to_zenrara(pde.NameOrCaption).Length == 0)
                        {
                            return Module1b.In_group() + Rr.NoTranslate("Every variable must have a name.");
                        }
                    }
                }
                if (checkData)
                {
                    string problem = DbFileRelated.GetDataDimensionsOrInitialize(CPublicVariables.dbGraphics.ag[g], true);
                    if (!string.IsNullOrEmpty(problem))
                    {
                        return problem;
                    }
                }
            }
            return "";
        }

        public static void OpenZenraraEngine(ref ZenraraEngine ae)
        {
            CloseZenraraEngineIfOpen(ref ae);
            ae = new ZenraraEngine();
        }

        /// <summary>Disposing the engine writes its output document.</summary>
        public static void CloseZenraraEngineIfOpen(ref ZenraraEngine ae)
        {
            if (ae == null)
            {
                return;
            }
            try
            {
                ae.Dispose();
            }
            finally
            {
                ae = null;
            }
        }

        /// <summary>
        /// Starts the engine's output beside the model file (or in the temporary folder for a model
        /// with no file), with the diagram's date stamps; options ("skipscterm") go first.
        /// </summary>
        public static void RunInitializeEx(ZenraraEngine ae, string options)
        {
            if (!string.IsNullOrEmpty(options))
            {
                ae.Initialize("\\\\" + options);
            }
            ae.Initialize(string.IsNullOrWhiteSpace(CDbfile.TheAmwFileName) ? GetPaths.ZenraraTemp() + "ZenraraScratch.amw" : CDbfile.TheAmwFileName);
            ae.ce.stringDateTime1 = ADRAW.SNewDateTime1;
            ae.ce.stringDateTime2 = ADRAW.SNewDateTime2;
            ae.ce.stringDateTime3 = ADRAW.SNewDateTime3;
        }

        /// <summary>A group's data file, table and grouping variable and value, for the engine.</summary>
        public static void MakeBeginGroup(ZenraraEngine ae, CAg G)
        {
            object groupingValue = null;
            if (!string.IsNullOrEmpty(G.GroupingVariableName))
            {
                groupingValue = G.GroupingVariableType == 0 ? (object)G.GroupingValueNumeric : G.GroupingValueChar;
            }
            ae.BeginGroupEx2(DbfileModuleCommon.global_UseDataScalingOptions, DbfileModuleCommon.global_AllowClustering,
                G.Dbci.Connectstringnumber, G.Dbci.FileName, G.Dbci.TableName, G.GroupingVariableName, groupingValue);
        }

        /// <summary>
        /// Calculate Estimates. The model is saved first (the results go beside it); every group
        /// is checked; the engine gets the analysis properties, each group's data and diagram, and
        /// the models; the results file is written from each model's fit, and the estimates are
        /// shown (on the output diagram and, as set, in the output viewer).
        /// </summary>
        private static void CalculateEstimates()
        {
            if (MODULE1.Savefile_doit() != Module1b.ResultOkCancelError.BOC_OK)
            {
                return;
            }
            MODULE1.Stow_current_group();
            int current = ADRAW.gCurrentGroup;
            if (!DiagramCanBeFitted())
            {
                Module1d.MakeCurrentGroup(current);
                return;
            }
            Module1d.MakeCurrentGroup(current);
            string problem = OkToRunEngine(true, true, true);
            if (problem.Length > 0)
            {
                Su.WinformsErrorMessageBox(problem);
                return;
            }
            File.Delete(GRAPHOUT.GetAmpFilename());
            var results = new StringBuilder();
            results.AppendLine(AmpVersionLine);
            results.AppendLine("$DateTime1=" + ADRAW.SNewDateTime1);
            results.AppendLine("$DateTime2=" + ADRAW.SNewDateTime2);
            results.AppendLine("$DateTime3=" + ADRAW.SNewDateTime3);
            try
            {
                OpenZenraraEngine(ref ADRAW.gAE);
                ZenraraEngine ae = ADRAW.gAE;
                RunInitializeEx(ae, "");
                ApplyAnalysisProperties(ae);
                Pd.RaisePreFitOptions(ae);
                SpecifyModel(ae);
                int ngroups = CPublicVariables.dbGraphics.ngroups;
                int nmodels = ADRAW.ModelCollection.Count;
                for (int m = 1; m <= nmodels; m++)
                {
                    results.AppendLine("$model=" + ModelName(m));
                    int status = ae.FitModel(m);
                    Pd.RaisePostFitResults(ae, ModelName(m), status);
                    if (status != 0)
                    {
                        results.AppendLine("$convergence=" + ae.ce.GetQErrorDescription());
                        continue;
                    }
                    results.AppendLine("$convergence=Minimum was achieved");
                    results.AppendLine("$cmin=" + ae.Cmin().ToString(CultureInfo.CurrentCulture));
                    results.AppendLine("$df=" + ae.ce.DegreesOfFreedom().ToString(CultureInfo.CurrentCulture));
                    results.AppendLine("$p=" + ae.P().ToString(CultureInfo.CurrentCulture));
                    results.AppendLine("$npar=" + ae.NumberOfParameters().ToString(CultureInfo.CurrentCulture));
                    for (int g = 1; g <= ngroups; g++)
                    {
                        results.AppendLine("$group=" + CPublicVariables.dbGraphics.ag[g].Name);
                        AppendEstimates(results, ae, g);
                    }
                }
                if (ADRAW.AnalysisPropertiesForm.DSeparationCheck.Checked)
                {
                    for (int g = 1; g <= ngroups; g++)
                    {
                        Module1d.MakeCurrentGroup(g);
                        try
                        {
                            DSeparation.CalculatePartialsForTextOutput(ae, g, DSeparation.MakeDSeparationLists(false));
                        }
                        catch (Exception ex)
                        {
                            DSeparation.ShowDSeparationDiagnostic(ex.Message, g, ae);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                results.AppendLine("$Error=" + ex.Message);
                GEHandlerModule.ShowErrorNonTechnical(ex);
            }
            finally
            {
                CloseZenraraEngineIfOpen(ref ADRAW.gAE);
                Module1d.MakeCurrentGroup(current);
            }
            results.AppendLine("$EndFile");
            File.WriteAllText(GRAPHOUT.GetAmpFilename(), results.ToString(), Encoding.Unicode);
            GRAPHOUT.Scan_graphics_output();
            if (ADRAW.global_AutoShowGraphicsOutput)
            {
                DisplayOutput();
            }
            if (ADRAW.global_AutoShowTextOutput && ADRAW.zbutton[(int)ADRAW.Cmd.ViewOutput].Enabled)
            {
                ViewOutput();
            }
        }

        /// <summary>The analysis properties (title and options) go into the engine.</summary>
        public static void ApplyAnalysisProperties(ZenraraEngine ae)
        {
            string title = ADRAW.AnalysisPropertiesForm.DescribeText.Text;
            if (!string.IsNullOrWhiteSpace(title))
            {
                ae.Title(title);
            }
            ADRAW.AnalysisPropertiesForm.DollarSubstitute(ae);
        }

        /// <summary>
        /// The model: means and intercepts if estimated, no covariances but those drawn, each
        /// group's data and diagram, and the models of the model list with their constraints.
        /// </summary>
        public static void SpecifyModel(ZenraraEngine ae)
        {
            if (ADRAW.AnalysisPropertiesForm.IsEstimatingMeans())
            {
                ae.ModelMeansAndIntercepts();
            }
            ae.GenerateDefaultCovariances(false);
            for (int g = 1; g <= CPublicVariables.dbGraphics.ngroups; g++)
            {
                Module1d.MakeCurrentGroup(g);
                MakeBeginGroup(ae, CPublicVariables.dbGraphics.ag[g]);
                ae.GroupName(Module1d.Label_to_zenrara(CPublicVariables.dbGraphics.ag[g].Name));
                DbFileRelated.DbCallEngineWithPathDiagram(ae);
            }
            for (int m = 1; m <= ADRAW.ModelCollection.Count; m++)
            {
                string constraints = ADRAW.ModelCollection[m].Constraints ?? "";
                ae.Model(ModelName(m), constraints.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
            }
        }

        private static string ModelName(int m)
        {
            return CodeOnly_ZenraraGraphics.StripOKPrefix(ADRAW.cmf.MFmodelList.ItemString(m - 1));
        }

        /// <summary>Every group is checked (Module1e.Problems1); warnings are shown and may stop the run.</summary>
        private static bool DiagramCanBeFitted()
        {
            MODULE1.ClearWarningsText();
            ADRAW.previous_group_warning = 0;
            ADRAW.use_warnings_text = true;
            int worst = 0;
            try
            {
                for (int g = 1; g <= CPublicVariables.dbGraphics.ngroups; g++)
                {
                    Module1d.MakeCurrentGroup(g);
                    MODULE1.StartWarningsTextForOneGroup();
                    Tuple<int, string> problems = Module1e.Problems1(false, false);
                    if (problems.Item1 >= 3)
                    {
                        return false;
                    }
                    worst = Math.Max(worst, problems.Item1);
                }
            }
            finally
            {
                ADRAW.use_warnings_text = false;
            }
            return worst < 2 || ADRAW.Warnings.ShowDialog(ADRAW.mf) == DialogResult.OK;
        }

        /// <summary>
        /// One group's estimates in the form GRAPHOUT reads: for each kind a list of "$p",
        /// dependent (or first) name, predictor (or second) name, estimate, standard error,
        /// critical ratio, parameter name, ended by "$x". Only estimates that the group's diagram
        /// draws are written.
        /// </summary>
        private static void AppendEstimates(StringBuilder results, ZenraraEngine ae, int g)
        {
            IntegerDictionary paths = null, covariances = null, variables = null;
            GRAPHOUT.MakePathAndCovCollectionsForGroup(g, ref paths, ref covariances, ref variables);
            var weights = new StringBuilder();
            var means = new StringBuilder();
            var intercepts = new StringBuilder();
            var constants = new System.Collections.Generic.Dictionary<string, double>();
            var dependent = new System.Collections.Generic.HashSet<string>();
            ForEachEstimate(ae, ZenraraEngine.TMatrixID.PathsMeansIntercepts, g, (row, column, value) =>
            {
                if (column == "%")
                {
                    constants[row] = value;
                }
                else
                {
                    dependent.Add(row);
                    if (paths.Contains(column + "(" + row))
                    {
                        Record(weights, row, column, value);
                    }
                }
            });
            // A constant term is the intercept of a variable that has predictors, else its mean.
            foreach (var constant in constants)
            {
                if (variables.Contains(constant.Key))
                {
                    Record(dependent.Contains(constant.Key) ? intercepts : means, constant.Key, constant.Key, constant.Value);
                }
            }
            var covs = new StringBuilder();
            var vars = new StringBuilder();
            ForEachEstimate(ae, ZenraraEngine.TMatrixID.CovariancesVariances, g, (row, column, value) =>
            {
                if (row == column)
                {
                    if (variables.Contains(row))
                    {
                        Record(vars, row, row, value);
                    }
                }
                else if (CovarianceKeyExists(covariances, row, column))
                {
                    Record(covs, row, column, value);
                }
            });
            Section(results, "$Regression Weights:", weights);
            Section(results, "$Covariances:", covs);
            Section(results, "$Variances:", vars);
            Section(results, "$Means:", means);
            Section(results, "$Intercepts:", intercepts);
            if (ADRAW.AnalysisPropertiesForm.StandardizedCheck.Checked)
            {
                var zweights = new StringBuilder();
                ForEachEstimate(ae, ZenraraEngine.TMatrixID.StandardizedPaths, g, (row, column, value) =>
                {
                    if (paths.Contains(column + "(" + row))
                    {
                        Record(zweights, row, column, value);
                    }
                });
                var correlations = new StringBuilder();
                ForEachEstimate(ae, ZenraraEngine.TMatrixID.StandardizedCovariances, g, (row, column, value) =>
                {
                    if (row != column && CovarianceKeyExists(covariances, row, column))
                    {
                        Record(correlations, row, column, value);
                    }
                });
                Section(results, "$Standardized Regression Weights:", zweights);
                Section(results, "$Correlations:", correlations);
            }
            if (ADRAW.AnalysisPropertiesForm.SmcCheck.Checked)
            {
                var smcs = new StringBuilder();
                ForEachEstimate(ae, ZenraraEngine.TMatrixID.Smcs, g, (row, column, value) =>
                {
                    if (variables.Contains(row))
                    {
                        Record(smcs, row, row, value);
                    }
                });
                Section(results, "$Squared Multiple Correlations:", smcs);
            }
        }

        private static bool CovarianceKeyExists(IntegerDictionary covariances, string a, string b)
        {
            return string.Compare(a, b, StringComparison.OrdinalIgnoreCase) > 0 ? covariances.Contains(a + "(" + b) : covariances.Contains(b + "(" + a);
        }

        private static void ForEachEstimate(ZenraraEngine ae, ZenraraEngine.TMatrixID id, int g, Action<string, string, double> take)
        {
            double[,] x = null;
            string[] rows = null, columns = null;
            try
            {
                ae.GetEstimates(id, ref x, g);
                ae.RowNames(id, ref rows, g);
                ae.ColumnNames(id, ref columns, g);
            }
            catch (Exception)
            {
                // The engine made no such matrix for this fit (for example, no standardized
                // estimates were asked for).
                return;
            }
            for (int i = 0; i < rows.Length && i < x.GetLength(0); i++)
            {
                for (int j = 0; j < columns.Length && j < x.GetLength(1); j++)
                {
                    if (x[i, j] != 0.0)
                    {
                        take(rows[i], columns[j], x[i, j]);
                    }
                }
            }
        }

        private static void Record(StringBuilder list, string name1, string name2, double value)
        {
            list.AppendLine("$p");
            list.AppendLine(name1);
            list.AppendLine(name2);
            list.AppendLine(value.ToString(CultureInfo.CurrentCulture));
            list.AppendLine("");
            list.AppendLine("");
            list.AppendLine("");
        }

        private static void Section(StringBuilder results, string heading, StringBuilder list)
        {
            results.AppendLine(heading);
            results.Append(list);
            results.AppendLine("$x");
        }
    }
}
