/*
 * Estimates how many models a specification search will fit, recomputes the information-criterion
 * columns of the results grid, works out the per-problem constants those criteria use, shows or
 * hides the optional arrows, and sets up the form and its grid when it loads. GetProjectedNModels
 * relies on GetActualMinAndMax and NCombinations for its exhaustive case.
 * MultiSampleForStandardizedStructureCoefs fills the shared factors BicFactor, CaicFactor,
 * BccFactor and AicFactor, plus the sample-moment count. The ProblemConstantsEvaluated flag makes
 * it do this at most once. It calls CountTheObservedVariables, which changes the diagram's
 * selected group. Form_Load builds the search object, grid, styles and fonts in order, reloads
 * saved results, and calls RunStop last.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using Infragistics.Win.UltraWinToolbars;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static ClassLibrary1.GEHandlerModule;
using ClassLibrary1;
using SyleLia;
using static Zenrara.NSSpecSearch.ModSpecSearch;

namespace Zenrara.NSSpecSearch
{
    public partial class FrmSpecSearch : Form, ClassLibrary1.Rr.IZenraraForm
    {
        /// <summary>
        /// Returns the projected model count for the current algorithm, multiplied by the number of
        /// graphics models. Algorithm values other than 0 to 4 leave numRecs at 0 and return 0.
        /// </summary>
        public int GetProjectedNModels(int LMaxOptional)
        {
            int resultRet = default;
            int numRecs = 0;
            int rCnt = 0;
            int actual_Max = 0;
            switch (Default_Algorithm)
            {
                case 0:
                case 1:
                    // With NOptional = 4, this gives 4*5/2+1 = 11 models for each graphics model.
                    resultRet = NOptional * (NOptional + 1) / 2 + 1;
                    return resultRet * BranchBound.gNGraphicsModels;
                case 2:
                    // 2^31 does not fit in an int, so above 30 optional arrows no projection is
                    // made and 0 is returned.
                    if (Default_Algorithm == 2 && NOptional > 30)
                    {
                        return 0;
                    }

                    if (Pd.PDElements.Count == 0)
                    {
                        numRecs = 0;
                    }
                    else if ( LMaxOptional > 0 )
                    {
                        // With a limit, the count is the number of subsets of at most actual_Max
                        // optional arrows. For example, N = 4 and max = 2 give 1+4+6 = 11.
                        GetActualMinAndMax(LMaxOptional, ref actual_Max);
                        numRecs = 0;
                        for ( rCnt = 0; rCnt <= actual_Max; rCnt++ )
                        {
                            numRecs += NCombinations(NOptional, rCnt);
                        }
                    }
                    else
                    {
                        // A zero or negative limit counts every subset, 2^NOptional.
                        numRecs = Convert.ToInt32(Math.Pow(2.0, NOptional));
                    }
                    numRecs *= BranchBound.gNGraphicsModels;
                    break;
                case 3:
                    // Unlike cases 0, 1 and 4, this subtracts one. N = 4 gives 10-1 = 9.
                    resultRet = NOptional * ( NOptional + 1 ) / 2 - 1;
                    return resultRet * BranchBound.gNGraphicsModels;
                case 4:
                    resultRet = 1 + NOptional * ( NOptional + 1 ) / 2;
                    return resultRet * BranchBound.gNGraphicsModels;
            }
            return numRecs;
        }

        /// <summary>
        /// Computes N choose K as a running product in doubles. K = 0 skips the loop and returns 1.
        /// </summary>
        public int NCombinations( int N, int K )
        {
            double prod = 0;
            int k_Num = 0;
            prod = 1.0;
            k_Num = 0;
            while ( k_Num < K )
            {
                // The denominators run from K down to 1, so together they divide by K!. For N = 4
                // and K = 2, prod goes 1*4/2 = 2, then 2*3/1 = 6.
                prod = prod * ( N - k_Num ) / ( K - k_Num );
                k_Num += 1;
            }
            // Convert.ToInt32 rounds to the nearest integer, so a product a hair off a whole
            // number still returns that number.
            return Convert.ToInt32(prod + 0.00001);
        }

        /// <summary>
        /// Row 0 is skipped, and rows 1 to Count-1 are recomputed from each row's colCMin and
        /// colParams cells. Rows whose colCMin cell is empty are left unchanged.
        /// </summary>
        public void RecalculateRawAIC()
        {
            int rCnt = 0;
            int rCntRows = 0;
            double maxLogLikelihood = 0;
            double efParameters = 0;
            rCntRows = Grid1.Rows.Count - 1;
            for ( rCnt = 1; rCnt <= rCntRows; rCnt++ )
            {
                string strTmp = Convert.ToString(Grid1[rCnt, Convert.ToInt32(EnumFitMeasure.colCMin)]);
                if ( !string.IsNullOrEmpty(strTmp) )
                {
                    maxLogLikelihood = Convert.ToDouble(Grid1[rCnt, Convert.ToInt32(EnumFitMeasure.colCMin)]);
                    efParameters = Convert.ToDouble(Grid1[rCnt, Convert.ToInt32(EnumFitMeasure.colParams)]);
                    Grid1[rCnt, Convert.ToInt32(EnumFitMeasure.colAIC)] = F_AIC(maxLogLikelihood, efParameters);
                    Grid1[rCnt, Convert.ToInt32(EnumFitMeasure.colBCC)] = F_BCC(maxLogLikelihood, efParameters);
                    Grid1[rCnt, Convert.ToInt32(EnumFitMeasure.colBIC)] = F_BIC(maxLogLikelihood, efParameters);
                }
            }
        }
        /// <summary>
        /// Clamps the limit into 0..NOptional, where 0 means no limit; a negative limit
        /// passes through unchanged.
        /// </summary>
        public void GetActualMinAndMax( int LMaxOptional, ref int ActualMax )
        {
            // For example, with NOptional = 5, a limit of 8 becomes 5, a limit of 3 stays 3, and 0
            // becomes 5.
            if ( LMaxOptional == 0 )
            {
                ActualMax = NOptional;
            }
            else
            {
                ActualMax = LMaxOptional;
                if ( ActualMax > NOptional )
                {
                    ActualMax = NOptional;
                }
            }
        }

        /// <summary>
        /// Counts observed-variable elements in one group. The group stays selected in the diagram
        /// after the method returns.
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
        /// <summary>
        /// Fits each graphics model once to record its parameter count, then derives the criterion
        /// factors from case counts and observed-variable counts per group.
        /// </summary>
        private void MultiSampleForStandardizedStructureCoefs( ZenraraEngine eng )
        {
            if ( ProblemConstantsEvaluated )
                return;
            // The flag is set before the work starts, so a later call returns early even if this
            // run throws partway.
            ProblemConstantsEvaluated = true;
            int cntr = 0;

            for ( cntr = 1; cntr <= BranchBound.gNGraphicsModels; cntr++ )
            {
                int unused = eng.FitModel(cntr);
                BranchBound.gGraphicsModels[cntr].NonOptionalParameters = eng.NumberOfParameters();
            }
            gAnyMissingValues = eng.AnyMissingValues();
            // BIC uses the natural log of the case count, and CAIC uses that log plus one.
            BicFactor = Math.Log(eng.DataFileNCases());
            CaicFactor = Math.Log(eng.DataFileNCases()) + 1.0;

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
            // Total cases minus number of groups. For example, two groups of 100 and 50 give 150-2
            // = 148.
            GrandNMinusR = totalNcase - eng.NumberOfGroups();

            gNSampleMoments = 0;
            for ( tmpIter = 1; tmpIter <= Pd.NGroups; tmpIter++ )
            {
                tmpNcase = eng.DataFileNCases(tmpIter);
                // Each group's share of GrandNMinusR is in proportion to its case count. For a
                // single group of 100, theta = 99*100/100 = 99.
                thetaTmp = GrandNMinusR * tmpNcase / totalNcase;
                yTmp = CountTheObservedVariables(tmpIter);
                // p observed variables give p(p+1)/2 variances and covariances, plus p means when
                // means and intercepts are modelled. With p = 3, that is 6, or 9 with means.
                gNSampleMoments += Convert.ToInt32(yTmp * (yTmp + 1.0) / 2.0);
                if ( eng.IsModelingMeansAndIntercepts() )
                {
                    gNSampleMoments += Convert.ToInt32(yTmp);
                }
                // With n = 100 and p = 3, this term is 99*18/95 ≈ 18.76, and prodDenom grows by
                // 18.
                prodPartial = prodPartial + thetaTmp * ( yTmp * (yTmp + 3.0)) / ( tmpNcase - yTmp - 2.0 );
                prodDenom = prodDenom + yTmp * (yTmp + 3.0);
            }
            // For that single group, BccFactor = 2*18.76/18 ≈ 2.08, a little above the plain AIC
            // factor of 2.
            BccFactor = 2.0 * prodPartial / prodDenom;
            AicFactor = 2.0;
            GrandN = totalNcase;
        }
        /// <summary>
        /// Sets every optional path and covariance visible and free, or hidden and fixed, then
        /// redraws once. Any error is reported in a system-modal message box and skips the redraw.
        /// </summary>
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
                        // Only optional paths and covariances are affected; other elements are
                        // left as they are.
                        if (pdel.IsPath() || pdel.IsCovariance())
                        {
                            if (SpecSearch.IsOptionalTrueOrFalse(pdel))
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
                                    // Hiding an optional arrow also fixes its value to 0, and
                                    // showing clears the value again, so it becomes free.
                                    pdel.Value1 = 0.ToString();
                                    pdel.InvisiblePicture = true;
                                    pdel.InvisibleParameters = true;
                                }
                            }
                        }
                    }
                }
                // One redraw after all elements change, rather than one per element.
                Pd.DiagramRedrawDiagram();
            }
            catch (Exception exc)
            {
                string msg = exc.Message;
                MsgBoxResult bOut = Microsoft.VisualBasic.Interaction.MsgBox(msg, MsgBoxStyle.SystemModal, null);
            }
        }
        private bool SaveTheDiagram()
        {
            // Returns whatever the diagram's save-as reports.
            bool resultRet = Pd.FileSaveAs();
            return resultRet;
        }
        /// <summary>
        /// Any exception goes to GEHandler, and the steps after the failing one are skipped.
        /// </summary>
        private void Form_Load( object eventSender, EventArgs eventArgs )
        {
            try
            {
                formLoaded = true;

                SpecSearch = new CSpecSearch();
                // gVS refers to the same grid object, so code using it sees the grid set up below.
                gVS = Grid1;
                // Seeds the VB random number generator from the system timer.
                Microsoft.VisualBasic.VBMath.Randomize();
                ContextHelper = new ClassLibrary1.CContextHelper();
                ContextHelper.SetParentWindow(Handle.ToInt32(), this);
                ContextHelper.GetContextIDs("Machine_Help_File");
                DefaultDrawingColorHexString = HexFromDrawingColor(Color.Black);
                MagicDrawingColorHexString = CConfigSpecSearch.ConfigSpecSearch.OptionalColor;
                InitStrings();
                FitMeasuresInit();
                this.Left = 0;
                ResizeArrays();
                SetupTheGrid();
                ListInit();

                // The form is hidden while toolbars, localisation and fonts are applied, and shown
                // again below.
                this.Hide();
                ToolbarSettings(UBar1);
                Rr.LocalizeControls(this);
                SetupOverallGridFonts();
                this.Height = 44;
                // Results saved with the diagram file are shown again.
                if (!String.IsNullOrWhiteSpace(Pd.AmwFileName()))
                {
                    // Reads only when the diagram reports a non-blank results file name.
                    SpecSearch.AmwFileRead(Pd.AmwFileName());
                }
                this.Visible = true;
                // Last, so that the tools' set-up, whose names come from a table that may be absent, stops nothing above.
                RunStop(false);
            }
            catch ( Exception exc )
            {
                GEHandler(exc);
            }
        }
        /// <summary>
        /// Applies the configured font and colours to the grid and form, then creates the named
        /// cell styles.
        /// </summary>
        private void SetupOverallGridFonts()
        {
            string fontFromSettings = CConfigSpecSearch.ConfigSpecSearch.Font;
            string fontStr = fontFromSettings;
            // This is outside the try, so a font string the converter cannot read throws to the
            // caller.
            Grid1.Font = StringToFont(fontStr);
            this.Font = Grid1.Font;
            // A colour that fails to convert is ignored and the grid keeps its previous colours.
            try
            {
                Grid1.ForeColor = Color.FromArgb(CConfigSpecSearch.ConfigSpecSearch.ForeColor);
                Grid1.BackColor = Color.FromArgb(CConfigSpecSearch.ConfigSpecSearch.BackColor);
            }
            catch ( Exception )
            {
                // Error accepted
            }

            Grid1.AllowEditing = false;
            Grid1.ShowSortPosition = ShowSortPositionEnum.None;
            Grid1.AutoClipboard = true;

            Grid1.Styles.Add("rightalign");
            Grid1.Styles["rightalign"].TextAlign = TextAlignEnum.RightCenter;

            var argmyCellStyle1 = Grid1.Styles.Add("estimates");
            Grid1.Styles["estimates"].TextAlign = TextAlignEnum.CenterCenter;

            var argmyCellStyle = Grid1.Styles.Add("Header");
            var argmyCellStyle3 = Grid1.Styles.Add("bestincolumn");
            // Must run after Grid1.Font is set, since the header and best-in-column fonts are
            // derived from it.
            SetupAgainForStylesAndClasses();
        }
        /// <summary>
        /// Derives the bold Header font and the bold, italic, underlined bestincolumn font from the
        /// current grid font. A failure to build a font leaves that style's font unchanged.
        /// </summary>
        private void SetupAgainForStylesAndClasses()
        {
            try
            {
                Grid1.Styles["Header"].Font = new Font(Grid1.Font, FontStyle.Bold);
            }
            catch ( Exception )
            {
                // Error accepted
            }

            // This sits outside the try because setting alignment needs no new font.
            Grid1.Styles["Header"].TextAlign = TextAlignEnum.CenterCenter;
            try
            {
                Grid1.Styles["bestincolumn"].Font = new Font(Grid1.Font, FontStyle.Bold | FontStyle.Italic | FontStyle.Underline);
            }
            catch ( Exception )
            {
                // Error accepted
            }
        }

        private Font StringToFont( string aString )
        {
            // The Font type converter parses the same string form that FontToString produces.
            var converter = TypeDescriptor.GetConverter(typeof(Font)) as TypeConverter;
            return (Font)converter.ConvertFrom(aString);
        }

        private string FontToString( Font aFont )
        {
            object converted = TypeDescriptor.GetConverter(aFont).ConvertTo(aFont, typeof(string));
            // A null conversion result is passed on as null rather than as an empty string.
            return converted == null ? null : Convert.ToString(converted);
        }

    }
}
