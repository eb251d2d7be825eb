/*
 * Builds two XML strings from application state: one from the analysis-properties form controls
 * and one describing the multi-group model. For the model, each group from 1 to Pd.NGroups gets
 * its data table, name and one XML element per path diagram element. The submodel names and
 * constraints are added after that. Pd.GroupSelect(g) is called at the start of each group's pass,
 * and the group name and PDElements are then read from Pd without a group number. Each string
 * comes from the filled PXMLPersist object's GetXML.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Zenrara
{
    internal class CGlobalModel
    {
        ////////////// *** SAVING IN XML ***

        // GetXMLAnalysisProperties 
        // calls AnalysisProperties (below)

        // GetXMLMultiGroupModel 
        // calls ModelSpecification (below)

        public string GetXMLAnalysisProperties()
        {
            // A fresh object is filled on every call, so nothing carries over between calls.
            PXMLPersist.CAnalysisProperties xAnalysisProps = new PXMLPersist.CAnalysisProperties();

            AnalysisProperties(xAnalysisProps);
            return (xAnalysisProps.GetXML());
        }

        public string GetXMLMultiGroupModel()
        {
            PXMLPersist.CMultigroupModel xModel = new PXMLPersist.CMultigroupModel();

            ModelSpecification(xModel);
            return (xModel.GetXML());
        }

        /// <summary>
        /// Removes only one trailing '$': "data$" gives "data" and "a$$" gives "a$". A null S
        /// throws.
        /// </summary>
        public string StripTrailingDollar(string S)
        {
            string RetVal;
            if (S.EndsWith("$"))
            {
                RetVal = S.Substring(0, S.Length - 1);
            }
            else
            {
                RetVal = S;
            }
            return RetVal;
        }

        public void ModelSpecification(PXMLPersist.CMultigroupModel xModel)
        {
            xModel.AmwFileAbsolute = LD.CDbfile.TheAmwFileName;
            // Computed against the process's current directory at save time, so saving the same
            // model from different working directories records different relative paths.
            xModel.AmwFileRelative = ClassLibrary1.Su.RelativePath(LD.CDbfile.TheAmwFileName, Directory.GetCurrentDirectory());
            xModel.EstimatingMeans = ADRAW.AnalysisPropertiesForm.IsEstimatingMeans();
            xModel.UseDataScaleOptions = LD.DbfileModuleCommon.global_UseDataScalingOptions;
            xModel.AllowClustering = LD.DbfileModuleCommon.global_AllowClustering;

            MiscZenraraTypes.CDatabaseFormat Format = MiscZenraraTypes.CDatabaseFormat.Unknown;
            string TblName = "";
            string FileName = "", HistPath = "";

            // Passed by reference into GetDataFile and then straight on to SetDataTable; it is not
            // examined here.
            object PFF = null;

            for (int g = 1, loopTo = Pd.NGroups; g <= loopTo; g++)
            {
                // Groups are added in order 1..NGroups before each group's data is gathered, so
                // XML group order follows group numbers.
                PXMLPersist.CGroup xGr = xModel.AddGroup();

                Pd.GroupSelect(g);

                if (LD.DbfileModuleCommon.global_UseDataScalingOptions) {
                    CLocalDataViewEditor.SetGroupNumber(ADRAW.gCurrentGroup);
                }

                Pd.GetDataFile(g, ref Format, ref TblName, ref FileName
                    , ref HistPath, ref PFF);

                FileName = StripTrailingDollar(FileName); // drop a trailing $ from the file name
                xGr.DataTable.SetDataTable(ref Format, ref TblName, ref FileName
                    , ref HistPath, ref PFF);

                xGr.Name = Conversions.ToString(Pd.NewMethod("groupname"));

                WritePathDiagram(xGr);
                // writes all the diagram objects
            }

            // model specification (not path diagram data field values)

            WriteModels(xModel);
        }

        public void WriteModels(PXMLPersist.CMultigroupModel xModel)
        {
            var strg = default(string[]);
            var varcov = default(string[]);
            // Turns the list's 0-based selection into a 1-based submodel number; with nothing
            // selected (index −1) this stores 0.
            xModel.SelectedSubmodel = int.Parse(Conversions.ToString(ADRAW.cmf.MFmodelList.SelectedIndex + 1));
            // Both arrays are used from index 1 up to strg's upper bound, so varcov must be at
            // least as long as strg.
            Pd.GetModels(ref strg, ref varcov);

            // Example: strg of length 3 (upper bound 2) adds submodels from strg[1] and strg[2];
            // an upper bound of 0 adds none.
            for (int m = strg.GetUpperBound(0), loopTo = m, m1 = 1; m1 <= loopTo; m1++)
            {
                var xSm = xModel.AddSubmodel(); // PXMLPersist.CSubModel
                xSm.Name = strg[m1];
                xSm.Constraints = varcov[m1];
            }
        }


        /// <summary>
        /// Adds one element to group G for each path diagram element.
        /// </summary>
        /// <param name="G"></param>
        public void WritePathDiagram(PXMLPersist.CGroup G)
        {
            PXMLPersist.CElement xEl = null;
            // Elements are numbered from 1, and MyIndex records that same number for each element.
            for (int i = 1, loopTo = Pd.PDElements.Count; i <= loopTo; i++)
            {
                var k = Pd.PDElements[i];
            

                if (k.IsObservedVariable())
                {
                    xEl = G.AddObserved();
                }
                else if (k.IsUnobservedVariable())
                {
                    xEl = G.AddUnobserved();
                }
                else if (k.IsCaption())
                {
                    xEl = G.AddCaption();
                }
                else if (k.IsPath())
                {
                    xEl = G.AddPath();
                }
                else if (k.IsCovariance())
                {
                    xEl = G.AddCovariance();
                }

                xEl.MyIndex = i;
                // Captions get only MyIndex; every other kind also gets its Value1 and Value2.
                if (!k.IsCaption())
                {
                    xEl.PutValue1NonNumericString(k.Value1); // merely sets text box number that holds value1
                    xEl.PutValue2NonNumericString(k.Value2);
                    // merely sets text box number that holds value 2
                    if (k.IsObservedVariable() | k.IsUnobservedVariable())
                    {
                        xEl.NameOrCaption = k.NameOrCaption;
                        xEl.LongLabel = k.LongLabel;
                    }
                    else if (k.IsPath() | k.IsCovariance())
                    {
                        // Obj1 and Obj2 are stored as indices and also passed to G.Element to
                        // attach the matching elements of this group.
                        xEl.Index1 = k.Obj1;
                        xEl.Index2 = k.Obj2;

                        xEl.Variable1 = G.Element(k.Obj1);
                        xEl.Variable2 = G.Element(k.Obj2);
                    }
                }
            } // 'e in PDElements
        }

        public void AnalysisProperties(PXMLPersist.CAnalysisProperties a)
        {
            // The first checked discrepancy option wins; if none is checked, DiscrepOption keeps
            // whatever value a already had.
            if (ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ML.Checked)
            {
                a.DiscrepOption = "Ml";
            }
            else if (ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_GLS.Checked)
            {
                a.DiscrepOption = "Gls";
            }
            else if (ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ULS.Checked)
            {
                a.DiscrepOption = "Uls";
            }
            else if (ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_SLS.Checked)
            {
                a.DiscrepOption = "Sls";
            }
            else if (ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ADF.Checked)
            {
                a.DiscrepOption = "Adf";
            }
            a.MeansInterceptsCheck = ADRAW.AnalysisPropertiesForm.IsEstimatingMeans();
            // A check box counts as true only when fully Checked, so an Indeterminate state is
            // saved as false; the same holds for every CheckState comparison below.
            a.EmulisrelCheck = ADRAW.AnalysisPropertiesForm.EmulisrelCheck.CheckState == CheckState.Checked;
            // Text box contents are copied as typed, with no parsing or validation.
            a.ChicorrectText = ADRAW.AnalysisPropertiesForm.ChicorrectText.Text;
            // Incomplete-data choice is saved as a code: SatInd gives "0", Sat gives "1", and
            // anything else gives "2".
            if (ADRAW.AnalysisPropertiesForm.OptionIncompleteData_SatInd.Checked)
            {
                a.OptionIncompleteData = "0";
            }
            else if (ADRAW.AnalysisPropertiesForm.OptionIncompleteData_Sat.Checked)
            {
                a.OptionIncompleteData = "1";
            }
            else
            {
                a.OptionIncompleteData = "2";
            }
            a.Crit1Text = ADRAW.AnalysisPropertiesForm.Crit1Text.Text;
            a.Crit2Text = ADRAW.AnalysisPropertiesForm.Crit2Text.Text;
            a.IterationText = ADRAW.AnalysisPropertiesForm.IterationText.Text;
            a.FisherText = ADRAW.AnalysisPropertiesForm.FisherText.Text;
            a.NonpositiveCheck = ADRAW.AnalysisPropertiesForm.NonpositiveCheck.CheckState == CheckState.Checked;
            a.UnidentifiedCheck = ADRAW.AnalysisPropertiesForm.UnidentifiedCheck.CheckState == CheckState.Checked;
            // The two bias settings use different letter case ("ml"/"unbiased" versus
            // "ML"/"Unbiased"), and these exact strings go into the XML.
            if (ADRAW.AnalysisPropertiesForm.OptionInputBias_ML.Checked)
            {
                a.BiasOption = "ml";
            }
            else
            {
                a.BiasOption = "unbiased";
            }
            if (ADRAW.AnalysisPropertiesForm.OptionUseBias_ML.Checked)
            {
                a.UseBiasOption = "ML";
            }
            else
            {
                a.UseBiasOption = "Unbiased";
            }
            a.TechnicalCheck = ADRAW.AnalysisPropertiesForm.TechnicalCheck.CheckState == CheckState.Checked;
            a.StandardizedCheck = ADRAW.AnalysisPropertiesForm.StandardizedCheck.CheckState == CheckState.Checked;
            a.SmcCheck = ADRAW.AnalysisPropertiesForm.SmcCheck.CheckState == CheckState.Checked;
            a.SampleMomCheck = ADRAW.AnalysisPropertiesForm.SampleMomCheck.CheckState == CheckState.Checked;
            a.DSeparationCheck = ADRAW.AnalysisPropertiesForm.DSeparationCheck.CheckState == CheckState.Checked;
            a.ImpliedMomCheck = ADRAW.AnalysisPropertiesForm.ImpliedMomCheck.CheckState == CheckState.Checked;
            a.AllImpliedMomCheck = ADRAW.AnalysisPropertiesForm.AllImpliedMomCheck.CheckState == CheckState.Checked;
            a.ResidualMomCheck = ADRAW.AnalysisPropertiesForm.ResidualMomCheck.CheckState == CheckState.Checked;
            a.TotalEffectsCheck = ADRAW.AnalysisPropertiesForm.TotalEffectsCheck.CheckState == CheckState.Checked;
            a.FactorScoresCheck = ADRAW.AnalysisPropertiesForm.FactorScoresCheck.CheckState == CheckState.Checked;
            a.CovestCheck = ADRAW.AnalysisPropertiesForm.CovestCheck.CheckState == CheckState.Checked;
            a.CorestCheck = ADRAW.AnalysisPropertiesForm.CorestCheck.CheckState == CheckState.Checked;
            a.CrdiffCheck = ADRAW.AnalysisPropertiesForm.CrdiffCheck.CheckState == CheckState.Checked;
            a.NormalityCheckCheck = ADRAW.AnalysisPropertiesForm.NormalityCheckCheck.CheckState == CheckState.Checked;
            a.ObservedInfoCheck = ADRAW.AnalysisPropertiesForm.ObservedInfoCheck.CheckState == CheckState.Checked;
            a.ModsCheck = ADRAW.AnalysisPropertiesForm.ModsCheck.CheckState == CheckState.Checked;
            a.ModsText = ADRAW.AnalysisPropertiesForm.ModsText.Text;
            a.DoBootstrapCheck = ADRAW.AnalysisPropertiesForm.DoBootstrapCheck.CheckState == CheckState.Checked;
            a.BootstrapText = ADRAW.AnalysisPropertiesForm.BootstrapText.Text;
            a.BootVerifyCheck = ADRAW.AnalysisPropertiesForm.BootVerifyCheck.CheckState == CheckState.Checked;
            a.BootNormalCheck = ADRAW.AnalysisPropertiesForm.BootNormalCheck.CheckState == CheckState.Checked;
            a.BootADFCheck = ADRAW.AnalysisPropertiesForm.BootADFCheck.CheckState == CheckState.Checked;
            a.BootMLCheck = ADRAW.AnalysisPropertiesForm.BootMLCheck.CheckState == CheckState.Checked;
            a.BootGLSCheck = ADRAW.AnalysisPropertiesForm.BootGLSCheck.CheckState == CheckState.Checked;
            a.BootSLSCheck = ADRAW.AnalysisPropertiesForm.BootSLSCheck.CheckState == CheckState.Checked;
            a.BootULSCheck = ADRAW.AnalysisPropertiesForm.BootULSCheck.CheckState == CheckState.Checked;
            a.BootBSCheck = ADRAW.AnalysisPropertiesForm.BootBSCheck.CheckState == CheckState.Checked;
            a.ConfidencePCCheck = ADRAW.AnalysisPropertiesForm.ConfidencePCCheck.CheckState == CheckState.Checked;
            a.ConfidencePCText = ADRAW.AnalysisPropertiesForm.ConfidencePCText.Text;
            a.ConfidenceBCCheck = ADRAW.AnalysisPropertiesForm.ConfidenceBCCheck.CheckState == CheckState.Checked;
            a.ConfidenceBCText = ADRAW.AnalysisPropertiesForm.ConfidenceBCText.Text;
            a.BootFactorText = ADRAW.AnalysisPropertiesForm.BootFactorText.Text;
            a.DoPermuteCheck = ADRAW.AnalysisPropertiesForm.DoPermuteCheck.CheckState == CheckState.Checked;
            a.PermuteDetailCheck = ADRAW.AnalysisPropertiesForm.PermuteDetailCheck.CheckState == CheckState.Checked;
            // Reads the radio button's Checked value directly, unlike the CheckState comparisons
            // around it.
            a.PermuteRandom = ADRAW.AnalysisPropertiesForm.OptionPermute_Random.Checked;
            a.PermuteText = ADRAW.AnalysisPropertiesForm.PermuteText.Text;
            a.SeedText = ADRAW.AnalysisPropertiesForm.SeedText.Text;
            a.SpecranCheck = ADRAW.AnalysisPropertiesForm.SpecranCheck.CheckState == CheckState.Checked;
            a.DescribeText = ADRAW.AnalysisPropertiesForm.DescribeText.Text;
        }
    }
}
