using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Controls;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using Infragistics.Win.UltraWinToolbars;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static ClassLibrary1.GEHandlerModule;
using ClassLibrary1;
using static TalviVio;
using SyleLia;
using static Zenrara.NSMultipleGroups.CMultipleGroupControls;
using static System.Convert;
using static Zenrara.NSSpecSearch.CSpecSearch;
using static Zenrara.NSSpecSearch.SpecSearchModule;
using static ActiproSoftware.Text.Utility.StringUtility;
using static Zenrara.NSMultipleGroups.CMultipleGroupDiagramEventHandlers;

namespace Zenrara.NSSpecSearch
{
    public partial class frmSpecSearch : Form, ClassLibrary1.Rr.IZenraraForm
    {
        /// <summary>
        /// Returns 0 for an unknown mode, and also for mode 2 with more than 30 optional arrows.
        /// </summary>
        public int GetProjectedNModels(int LMaxOptional)
        {
            int resultRet = default;
            int numRecs = 0;
            int rCnt = 0;
            int actual_Max = 0;
            switch (SpecSearchMode)
            {
                case 0:
                case 1:
                    // One model for each single arrow or pair of arrows plus one base model, e.g.
                    // 3 arrows give 3*4/2+1=7 per user model.
                    resultRet = NOptionalArrows * (NOptionalArrows + 1) / 2 + 1;
                    return resultRet * ModelInfo.NModels;
                case 2:
                    // Above 30 optional arrows, 2^N no longer fits in an int, so 0 is returned
                    // instead of a count; the mode test repeats the case label.
                    if (SpecSearchMode == 2 && NOptionalArrows > 30)
                    {
                        return 0;
                    }

                    if (Pd.PDElements.Count == 0)
                    {
                        numRecs = 0;
                    }
                    else if ( LMaxOptional > 0 )
                    {
                        // With a limit on optional arrows, only subsets of size 0..limit are
                        // counted, e.g. 4 arrows with limit 2 gives 1+4+6=11 subsets.
                        GetActualMinAndMax(LMaxOptional, ref actual_Max);
                        numRecs = 0;
                        for ( rCnt = 0; rCnt <= actual_Max; rCnt++ )
                        {
                            numRecs += NCombinations(NOptionalArrows, rCnt);
                        }
                    }
                    else
                    {
                        // With no limit, every subset of the optional arrows is a candidate, e.g.
                        // 3 arrows give 8 models.
                        numRecs = Convert.ToInt32(Math.Pow(2.0, NOptionalArrows));
                    }
                    // Each candidate subset is fitted once per user-defined model, so the count
                    // scales by NModels.
                    numRecs *= ModelInfo.NModels;
                    break;
                case 3:
                    // Same pair count as modes 0 and 1 but one fewer instead of one more, e.g. 3
                    // arrows give 5.
                    resultRet = NOptionalArrows * ( NOptionalArrows + 1 ) / 2 - 1;
                    return resultRet * ModelInfo.NModels;
                case 4:
                    resultRet = 1 + NOptionalArrows * ( NOptionalArrows + 1 ) / 2;
                    return resultRet * ModelInfo.NModels;
            }
            return numRecs;
        }

        public int NCombinations( int N, int K )
        {
            double prod = 0;
            int k_Num = 0;
            prod = 1.0;
            k_Num = 0;
            while ( k_Num < K )
            {
                // Multiplying before dividing keeps each partial product equal to C(N, k+1) as a
                // whole number in exact arithmetic, e.g. N=5, K=2 gives 1*5/2=2.5, then
                // 2.5*4/1=10.
                prod = prod * ( N - k_Num ) / ( K - k_Num );
                k_Num += 1;
            }
            // The small offset stops floating-point drift such as 9.9999999 from truncating to the
            // wrong count before rounding; K=0 returns 1 and K>N returns 0, because the factor for
            // k=N is zero.
            return Convert.ToInt32(prod + 0.00001);
        }

        public void RecalculateRawAIC()
        {
            int rCnt = 0;
            int rCntRows = 0;
            double maxLogLikelihood = 0;
            double efParameters = 0;
            // Row 0 holds the headers, so data rows run from 1 to Count-1.
            rCntRows = Grid1.Rows.Count - 1;
            for ( rCnt = 1; rCnt <= rCntRows; rCnt++ )
            {
                string strTmp = Convert.ToString(Grid1[rCnt, Convert.ToInt32(GridColumn.colCMin)]);
                // Rows with an empty discrepancy cell are skipped, so their information criteria
                // keep their old values instead of failing to convert.
                if ( !string.IsNullOrEmpty(strTmp) )
                {
                    maxLogLikelihood = Convert.ToDouble(Grid1[rCnt, Convert.ToInt32(GridColumn.colCMin)]);
                    efParameters = Convert.ToDouble(Grid1[rCnt, Convert.ToInt32(GridColumn.colParams)]);
                    Grid1[rCnt, Convert.ToInt32(GridColumn.colAIC)] = AIC(maxLogLikelihood, efParameters);
                    Grid1[rCnt, Convert.ToInt32(GridColumn.colBCC)] = BCC(maxLogLikelihood, efParameters);
                    Grid1[rCnt, Convert.ToInt32(GridColumn.colBIC)] = BIC(maxLogLikelihood, efParameters);
                }
            }
        }
        /// <summary>
        /// Clamps the limit into 0..NOptionalArrows, where 0 means no limit; a negative limit
        /// passes through unchanged.
        /// </summary>
        public void GetActualMinAndMax( int LMaxOptional, ref int ActualMax )
        {
            if ( LMaxOptional == 0 )
            {
                ActualMax = NOptionalArrows;
            }
            else
            {
                ActualMax = LMaxOptional;
                if ( ActualMax > NOptionalArrows )
                {
                    ActualMax = NOptionalArrows;
                }
            }
        }

        /// <summary>
        /// Selects the given group in the diagram before counting, so the diagram's current group
        /// changes as a side effect.
        /// </summary>
        private int CountTheObservedVariables( int UserDefinedModel )
        {
            int resultRet = 0;
            int nonNuisCovs = 0;
            Pd.GroupSelect( UserDefinedModel );

            foreach ( PDElement pdel in Pd.PDElements )
            {
                if ( pdel.IsObservedVariable() )
                {
                    nonNuisCovs += 1;
                }
            }
            resultRet = nonNuisCovs;
            return resultRet;
        }
        private void MultiSampleForStandardizedStructureCoefs( ZenraraEngine eng )
        {
            // Runs only once per form lifetime; the flag is set before fitting, so an exception
            // part way leaves it set.
            if ( StandardizedCoefsDone )
                return;
            StandardizedCoefsDone = true;
            int cntr = 0;

            for ( cntr = 1; cntr <= ModelInfo.NModels; cntr++ )
            {
                // Fitting each model in turn lets NumberOfParameters report that model's count;
                // models are numbered from 1.
                int unused = eng.FitModel(cntr);
                ModelInfo.mModel[cntr].cOptionalParameters = eng.NumberOfParameters();
            }
            NcaseMinusIforFit = eng.AnyMissingValues();
            l_nCaseMinusIforESS_NCAP = Math.Log(eng.DataFileNCases());
            lnNcaseMuliOne = Math.Log(eng.DataFileNCases()) + 1.0;

            double prodPartial = 0;
            double prodDenom = 0;
            int tmpIter = 0;
            double totalNcase = 0;
            double tmpNcase = 0;
            double thetaTmp = 0;
            double yTmp = 0;
            for ( tmpIter = 1; tmpIter <= eng.NumberOfGroups(); tmpIter++ )
            {
                totalNcase = totalNcase + eng.DataFileNCases(tmpIter);
            }
            // Total cases minus the number of groups, e.g. two groups of 100 and 150 give 248.
            BesselNMinusOne = totalNcase - eng.NumberOfGroups();

            CPLCalcSampleESS = 0;
            // Loops over the diagram's groups while the total above loops over the engine's
            // groups; the two counts are expected to match.
            for ( tmpIter = 1; tmpIter <= Pd.NGroups; tmpIter++ )
            {
                tmpNcase = eng.DataFileNCases(tmpIter);
                // Each group's share of the adjusted total is in proportion to its case count,
                // e.g. 248*100/250=99.2.
                thetaTmp = BesselNMinusOne * tmpNcase / totalNcase;
                yTmp = CountTheObservedVariables(tmpIter);
                // Counts distinct variances and covariances, p(p+1)/2, e.g. 4 observed variables
                // give 10; means add p more.
                CPLCalcSampleESS += Convert.ToInt32(yTmp * (yTmp + 1.0) / 2.0);
                if ( eng.IsModelingMeansAndIntercepts() )
                {
                    CPLCalcSampleESS += Convert.ToInt32(yTmp);
                }
                // Goes negative or divides by zero when a group's cases are no more than its
                // observed variable count plus 2.
                prodPartial = prodPartial + thetaTmp * ( yTmp * (yTmp + 3.0)) / ( tmpNcase - yTmp - 2.0 );
                prodDenom = prodDenom + yTmp * (yTmp + 3.0);
            }
            // Divides by zero if no group has observed variables.
            ESSmsi2CV = 2.0 * prodPartial / prodDenom;
            RscalarMultiple = 2.0;
            RMassesMultiple = totalNcase;
        }
        private string GetModelColumnWithWith( bool[] rsltModelColumn )
        {
            int iCol = 0;
            string s1 = "";
            // Index 0 of the array is ignored; entries from 1 up are encoded.
            int iCk = rsltModelColumn.GetUpperBound(0);
            for ( iCol = 1; iCol <= iCk; iCol++ )
            {
                if ( rsltModelColumn[iCol] )
                {
                    s1 += "ResultYes";
                }
                else
                {
                    s1 += "ResultNo";
                }
            }
            return s1;
        }
        /// <summary>
        /// For set-finding reg
        /// </summary>
        /// <param name="rsltModelColumn"></param>
        /// <returns></returns>
        private bool IsModel( bool[] rsltModelColumn )
        {
            bool resultRet = c2086f69772027edddf0aca69dd073df2.IsModelForVB(rsltModelColumn);
            return resultRet;
        }
        public void ShowOrHideAll( bool Show_Renamed )
        {
            int bCnt = 0;
            DisplayInputDisableOutput();
            try
            {
                {
                    bCnt = 0;
                    foreach (PDElement pdel in Pd.PDElements)
                    {
                        // Only paths and covariances tagged BetaNuisance are affected; other
                        // elements are left as they are.
                        if (pdel.IsPath() || pdel.IsCovariance())
                        {
                            if (String.Equals(pdel.PropertyGet("ParameterType", ""), "BetaNuisance", StringComparison.OrdinalIgnoreCase))
                            {
                                bCnt += 1;
                                if (Show_Renamed)
                                {
                                    pdel.Value1 = "";
                                    pdel.InvisiblePicture = false;
                                    pdel.InvisibleParameters = false;
                                }
                                else
                                {
                                    // Hiding a nuisance path also fixes its value to 0, and
                                    // showing clears the value again, so it becomes free.
                                    pdel.Value1 = 0.ToString();
                                    pdel.InvisiblePicture = true;
                                    pdel.InvisibleParameters = true;
                                }
                            }
                        }
                    }
                }
                // Redraw after all changes so the diagram is repainted once rather than per
                // element.
                Pd.DiagramRedrawDiagram();
            }
            catch (Exception exc)
            {
                string msg = exc.Message;
                MsgBoxResult bOut = Microsoft.VisualBasic.Interaction.MsgBox(msg, MsgBoxStyle.SystemModal, null);
            }
        }
        private void Submit_Click( object eventSender, EventArgs eventArgs )
        {
            infShowZenraraAdministration( false );
            try
            {
                // Guards against re-entry; the flag is never reset here, so later clicks return at
                // once.
                if ( cbad3606285b85de3c3484b0f3e9d5f81 )
                    return;
                cbad3606285b85de3c3484b0f3e9d5f81 = true;
                var x = new usingHelper();
                this.Visible = false;
                WindowState = FormWindowState.Normal;
                Grid1.Styles.EmptyArea.BackColor = Grid1.BackColor;
                var argS_1 = "ShowMinusShow";
                StateButtonTool argTmr1 = GetStateButton(argS_1);
                argTmr1.Checked = true;
                Visible = true;
                TopMost = (TopMostState == CheckState.Checked);
                // A dirty level below 2 reloads the saved file when one exists, otherwise the
                // in-memory diagram is restored.
                if ( pd.IsDirtyAmw() < 2 )
                {
                    if ( !String.IsNullOrWhiteSpace(Pd.AmwFileName()) )
                    {
                        SSearchAPI.AmwFileRead(Pd.AmwFileName());
                    }
                }
                else
                {
                    RestoreDiagram();
                }

                bool unused = CountTheOptionalArrows();
                // Not reached if an exception is thrown above, so the helper is then left
                // undisposed.
                x.Dispose();
            }
            catch ( Exception exc )
            {
                GEHandler(exc);
            }
        }

        private bool SaveTheDiagram()
        {
            bool resultRet = Pd.FileSaveAs();
            return resultRet;
        }
        private void Form_Load( object eventSender, EventArgs eventArgs )
        {
            try
            {
                cfde64d54a8365346779b375c2f0a8db0 = SearchState.GetModelsOnFile;
                cc757e91b5a50362186eaecd085548fb1 = true;

                Zenrara.NSMultipleGroups.CMultipleGroupUserInteractionEnabler.Disable();
                SSearchAPI = new CSpecSearch();
                c1065a57fca2c6afea7191dfd91be95c6 = pd.IsDirtyAmw();
                savedIsDirtyCache = false;
                SpecGrid = Grid1;
                Microsoft.VisualBasic.VBMath.Randomize();
                CLHelper = new ClassLibrary1.CContextHelper();
                CLHelper.SetParentWindow(Handle.ToInt32(), this);
                CLHelper.GetContextIDs("Machine_Help_File");
                commonForeColor = ColorToRGB(Color.Black);
                mRegKeyGUID = gReg.GetSetting_Renamed("MyCurrentForm", "RegistryGUID", DefaultRegKeyGUID);
                CreateTheGUIDKeyForTheRegistry();
                FormSizeToRegSettingsAndSetStatusStrip();
                FitMeasuresInit();
                this.Left = 0;
                ListInit();
                SetMembersOfDisplayOrSupportClassBySearchMode();

                this.Hide();
                CreateStatusStrip();
                ToolbarSettings(UBar1);
                RunStop(false);
                Rr.LocalizeControls(this);
                SetupOverallGridFonts();
                // Starts at a small height, showing only the toolbar area, after being hidden
                // while controls are built.
                this.Height = 44;
                this.Visible = true;
            }
            catch ( Exception exc )
            {
                GEHandler(exc);
            }
        }
        private void SetupOverallGridFonts()
        {
            // The saved font string must be in the format TypeConverter for Font accepts; a bad
            // string throws into the Form_Load handler.
            string fontFromSettings = gReg.GetSetting_Renamed("MyCurrentForm", "SpecSearch_Font", "Microsoft Sans Serif, 8.25pt");
            string fontStr = fontFromSettings;
            Grid1.Font = StringToFont(fontStr);
            this.Font = Grid1.Font;
            // Bad saved colour values are ignored, leaving the grid's default colours.
            try
            {
                Grid1.ForeColor = Color.FromArgb(gReg.GetSettingI("MyCurrentForm", "SpecSearch_ForeColor", Color.FromKnownColor(KnownColor.WindowText).ToArgb()));
                Grid1.BackColor = Color.FromArgb(gReg.GetSettingI("MyCurrentForm", "SpecSearch_BackColor", Color.FromKnownColor(KnownColor.Window).ToArgb()));
            }
            catch ( Exception )
            {
                // Error accepted
            }

            Grid1.AllowEditing = false;
            Grid1.ShowSortPosition = ShowSortPositionEnum.None;
            Grid1.AutoClipboard = true;

            Grid1.Styles.Add("bothaddrowsandcols");
            Grid1.Styles["bothaddrowsandcols"].TextAlign = TextAlignEnum.RightCenter;

            var argmyCellStyle1 = Grid1.Styles.Add("estimates");
            Grid1.Styles["estimates"].TextAlign = TextAlignEnum.CenterCenter;

            var argmyCellStyle = Grid1.Styles.Add("raw_headers");
            var argmyCellStyle3 = Grid1.Styles.Add("Here");
            // The styles added just above must exist before this runs, since it looks them up by
            // name.
            SetupAgainForStylesAndClasses();
        }
        private void SetupAgainForStylesAndClasses()
        {
            try
            {
                // Font creation failures leave the style's default font rather than stopping
                // setup.
                Grid1.Styles["raw_headers"].Font = new Font(Grid1.Font, FontStyle.Bold);
            }
            catch ( Exception )
            {
                // Error accepted
            }

            Grid1.Styles["raw_headers"].TextAlign = TextAlignEnum.CenterCenter;
            try
            {
                Grid1.Styles["Here"].Font = new Font(Grid1.Font, FontStyle.Bold | FontStyle.Italic | FontStyle.Underline);
            }
            catch ( Exception )
            {
                // Error accepted
            }
        }

        private Font StringToFont( string aString )
        {
            var converter = TypeDescriptor.GetConverter(typeof(Font)) as TypeConverter;
            return (Font)converter.ConvertFrom(aString);
        }

        private string FontToString( Font aFont )
        {
            object converted = TypeDescriptor.GetConverter(aFont).ConvertTo(aFont, typeof(string));
            // Returns null when the converter gives no value.
            return converted == null ? null : Convert.ToString(converted);
        }

    }
}
