/*
 * Fills the estimand grid with posterior summary statistics computed from saved sampler draws past
 * the burn-in, and handles the grid's mouse, key, drag and context-menu events. Running hides this
 * form behind a run form while DoEditRun builds a fresh engine form and hands it the script object
 * taken from the editor. Grid rows are tied to estimands by the index read from column 1, which
 * PopulateGrid, the drag handler and the menu handlers all rely on. Two buttons switch toolbar
 * shortcuts off and back on, using a snapshot kept in form fields.
 */
using System;
using System.Data;
using System.Security.Permissions;
using System.Security;
using System.Windows.Forms;

using C1.Win.C1FlexGrid;
using C1.Win.C1Chart;
using Infragistics.Win.UltraWinToolbars;

using ClassLibrary1;
using Bayes2;
using Infragistics.Shared;
using CyveTia;

namespace Zenrara.NSBayes
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        /// <summary>
        /// Grid column positions, starting at 1, so column 0 is never written here and EstimandID
        /// matches the column 1 that DSGetStringIndex_Deprecated reads. Autocorrelation (14) and
        /// Dim3 (15) are not filled by PopulateGrid.
        /// </summary>
        internal enum EstimandColumn
        {
            EstimandID = 1,
            Estimand,
            PosteriorMean,
            MCError,
            PosteriorStDev,
            RelEff,
            UCL95,
            PointEstimate,
            LCL95,
            SeStDev,
            SePosteriorVariance,
            Q1,
            Median,
            Autocorrelation,
            Dim3
        }

        private void PopulateGrid()
        {

            int i = 0;
            int Loc = 0;
            int nVar;
            int firstVar;
            int lastVar;
            int m0;
            double Pt = 0, Lb = 0, Ub = 0;

            double m1 = 0, m2 = 0, Q1 = 0, Q3 = 0, Range = 0, mErr, se, ePV, Median = 0, postSD = 0, postMean = 0;

            double criterion_var = 0, min = 0;


            // Draws are kept from the first one after the burn-in through the last sample. For
            // example, a burn-in of 1000 and a sample size of 5000 give firstVar 1001, lastVar
            // 5000 and nVar 4000.
            firstVar = MenuModule.gBayes_Estimate_Options.gBurnIn + 1;
            lastVar = MenuModule.gSampleSize;
            nVar = lastVar - firstVar + 1;
            double nVarDouble = nVar;

            // With fewer than 10 kept draws, the grid is left exactly as it was and no column is
            // blanked.
            if (nVar < 10)
            {
                return;
            }


            // Starts at row 1, so row 0 is skipped. Rows whose column-1 index is not positive are
            // left untouched.
            for (i = 1; i < Grid1.Rows.Count; i++)
            {

                Loc = MenuModule.DSGetStringIndex_Deprecated(Grid1, i, 1);
                if (Loc > 0)
                {
                    // Both offsets are passed zero-based: firstVar - 1 is the first kept draw, and
                    // Loc - 1 is the estimand's position in rstSave.
                    double[] x = ClassLibrary1.Su.ExtractVector(MenuModule.rstSave, firstVar - 1, Loc - 1);
                    m0 = Bayes2.Bayes2Class.UnivariateStatistics(nVar, x, ref postMean, ref postSD, ref m1, ref m2, ref Q1, ref Median, ref Q3, ref min, ref Range);
                    double[] vector = ClassLibrary1.Su.ExtractVector(MenuModule.rstSave, firstVar - 1, Loc - 1);
                    // The Monte Carlo error comes from batch means over the same kept draws, using
                    // the batch count stored in the imputer's persisted settings.
                    mErr = Bayes2.Bayes2Class.BatchMeans(nVar, vector, PImputerMC.CImputerMC.Persist.nBatches);
                    Grid1[i, (int)EstimandColumn.PosteriorMean] = postMean;
                    Grid1[i, (int)EstimandColumn.MCError] = mErr;
                    Grid1[i, (int)EstimandColumn.PosteriorStDev] = postSD;
                    // Dividing by a zero or negative standard deviation is avoided by leaving the
                    // cell blank. The value is sqrt(1 + (mErr/postSD)^2); for example, mErr 0.1
                    // and postSD 1 give sqrt(1.01), about 1.005.
                    if (postSD > 0)
                    {
                        Grid1[i, (int)EstimandColumn.RelEff] = Math.Sqrt(1 + Math.Pow(mErr / postSD, 2));
                    }
                    else
                    {
                        Grid1[i, (int)EstimandColumn.RelEff] = "";
                    }

                    // A NaN standard error is shown as an empty cell rather than as NaN.
                    se = MenuModule.DB_ClosedFormSeSD(m1, postSD, nVarDouble);
                    criterion_var = se;
                    if (double.IsNaN(criterion_var))
                    {
                        Grid1[i, (int)EstimandColumn.SeStDev] = "";
                    }
                    else
                    {
                        Grid1[i, (int)EstimandColumn.SeStDev] = criterion_var;
                    }

                    ePV = MenuModule.DB_ClosedFormSePV(m2, postSD, nVarDouble);
                    criterion_var = ePV;
                    if (double.IsNaN(criterion_var))
                    {
                        Grid1[i, (int)EstimandColumn.SePosteriorVariance] = "";
                    }
                    else
                    {
                        Grid1[i, (int)EstimandColumn.SePosteriorVariance] = criterion_var;
                    }

                    Grid1[i, (int)EstimandColumn.Q1] = Q1;
                    Grid1[i, (int)EstimandColumn.Median] = Median;

                    // The interval level is gCIPct scaled to a fraction, so 95 becomes 0.95. It is
                    // computed over the same kept draws, passed as zero-based first and last
                    // positions.
                    if (MenuModule.gBayes_Estimate_Options.gShowCredibleInterval || MenuModule.gBayes_Estimate_Options.gShowAllStatistics)
                    {
                        ClassLibrary1.modBayesDLL.CredibleInterval(Loc, firstVar - 1, lastVar - 1, MenuModule.rstSave, MenuModule.gBayes_Estimate_Options.gCIPct * 0.01, ref Pt, ref Lb, ref Ub);
                        Grid1[i, (int)EstimandColumn.LCL95] = Lb;
                        Grid1[i, (int)EstimandColumn.PointEstimate] = Pt;
                        Grid1[i, (int)EstimandColumn.UCL95] = Ub;
                    }
                    else
                    {
                        Grid1[i, (int)EstimandColumn.UCL95] = "Not defined";
                        Grid1[i, (int)EstimandColumn.PointEstimate] = "Not defined";
                        Grid1[i, (int)EstimandColumn.LCL95] = "Not defined";
                    }
                }


            }
            // Columns are resized after every row is written, so widths fit the final values.
            Grid1.AutoSizeCols();
        }

        private void UBar1_ToolClick_Edit()
        {
            try
            {
                // The field is cleared before the plugin name is read. Any exception, including
                // one from the editor field being null after ReleaseEditor, goes to the general
                // handler.
                c6b7f2122ad06a813d09e4d5a769c54b1 = null;

                string s = c415396e78e87c040499b7097efbfacae.theForm.PluginFilename;
                MenuModule.gLastEnginePlugin = s;
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }
        /// <summary>
        /// This is the toolbar entry point: errors from the run, which have already passed through
        /// User_ToolClick_Run's finally block, are reported here.
        /// </summary>
        private void UBar1_ToolClick_Run()
        {
            try
            {
                User_ToolClick_Run();
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }
        internal void User_ToolClick_Run()
        {
            //button enable
            MenuModule.XSetButtonStatus_Deprecated(c55b37cd3b3d7917ae0c8b2ae69e6f3d0, true);

            //run form
            cdf9ed34850a53913b4c140f7775292e9 = new frmShowRun();
            // The run form is owned by this form and shown modelessly before the main form is
            // hidden, so DoEditRun can check it for a cancel.
            cdf9ed34850a53913b4c140f7775292e9.Text = ClassLibrary1.Rr.Xr("Running ...");
            MenuModule.PM_SetVisib(this, false);
            cdf9ed34850a53913b4c140f7775292e9.Owner = this;
            cdf9ed34850a53913b4c140f7775292e9.Show();
            try
            {
                DoEditRun();
            }
            finally
            {
                cdf9ed34850a53913b4c140f7775292e9.Close();

                // If DoEditRun throws, this line is still reached before the caller's handler
                // runs, so the window is shown again.
                MenuModule.PM_SetVisib(this, true);
            }
        }

        private void DoEditRun()
        {
            // The field is cleared first, so a cancelled run or a null script object leaves it
            // null.
            c6b7f2122ad06a813d09e4d5a769c54b1 = null;

            // A cancel already flagged on the run form stops the run before any engine is
            // prepared.
            if (cdf9ed34850a53913b4c140f7775292e9.UserCanceled())
            {
                return;

            }

            object o = c415396e78e87c040499b7097efbfacae.theForm.GetScriptObject();
            if (o != null)
            {
                PrepareEngineRun();

                //if an engine object hasn't been created yet, make one
                if (MenuModule.BCing == null)
                {
                    MenuModule.BCing = new frmMC3_Engine();
                }
                else
                {
                    if (MenuModule.BCing.IsClosed())
                    {
                        MenuModule.BCing = new frmMC3_Engine();
                    }
                    else
                    {
                        MenuModule.BCing.Close();
                        MenuModule.BCing = new frmMC3_Engine();
                    }
                }

                // The cast throws if the script object does not implement IEstimand. The exception
                // propagates through the finally block in User_ToolClick_Run.
                c6b7f2122ad06a813d09e4d5a769c54b1 = (SyleLia.IEstimand)o;

                //run engine
                MenuModule.BCing.DoEditRun(c415396e78e87c040499b7097efbfacae.theForm, cdf9ed34850a53913b4c140f7775292e9, c6b7f2122ad06a813d09e4d5a769c54b1);
            }
        }
        
        private void Grid1_DragInto(object sender, DragEventArgs e)
        {
            try
            {
                int StringIndex;
                CellRange c;

                //Get estimandID
                c = Grid1.Selection;
                // Drag data is set only for a single selected cell, with the row taken from the
                // selection's top row.
                if (c.IsSingleCell)
                {
                    c = Grid1.Selection;
                    int r = c.r1;
                    int Row = r;
                    StringIndex = MenuModule.DSGetStringIndex_Deprecated(Grid1, Row, 1);

                    // Index 0 means the row has no estimand, so nothing is put into the drag data.
                    // Otherwise the text is "_", then the subtitle or the index, then "_dm"; for
                    // example, index 7 with no subtitle gives "_7_dm".
                    if (StringIndex != 0)
                    {

                        if (!String.IsNullOrEmpty(MenuModule.gGridEstimands[StringIndex].EstimandSubTitle))
                        {
                            e.Data.SetData("_" + MenuModule.gGridEstimands[StringIndex].EstimandSubTitle + "_" + "dm");
                        }
                        else
                        {
                            e.Data.SetData("_" + StringIndex.ToString() + "_" + "dm");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }
        /// <summary>
        /// Passing false writes back the shortcuts saved by the other button.
        /// </summary>
        private void Btn_EditCompressAll_1_Click(object sender, EventArgs e)
        {
            try
            {
                dispCommandUI(false);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }
        /// <summary>
        /// Passing true saves the toolbar shortcuts, if not already saved, and then clears them
        /// all.
        /// </summary>
        private void Btn_EditCompressAll_2_Click(object sender, EventArgs e)
        {
            try
            {
                dispCommandUI(true);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void dispCommandUI(bool restore)
        {
            int i = 0;
            Infragistics.Win.UltraWinToolbars.RootToolsCollection tools = UBar1.Tools;
            if (restore)
            {
                // The snapshot is taken only once, when theMenuItemNumber is still 0. Later calls
                // reuse it and do not copy shortcuts again.
                if (this.theMenuItemNumber == 0)
                {
                    this.theMenuItemNumber = tools.Count;
                    this.theMenuItemShortCut = new Shortcut[this.theMenuItemNumber];
                    for (i = 0; i < this.theMenuItemNumber; i++)
                    {
                        this.theMenuItemShortCut[i] = tools[i].SharedProps.Shortcut;
                    }
                }
                // Tools are matched to saved shortcuts by position, so this depends on the tool
                // collection keeping its order and holding at least the saved count. With 12 tools
                // saved, only indexes 0 to 11 are touched.
                for (i = 0; i < this.theMenuItemNumber; i++)
                {
                    tools[i].SharedProps.Shortcut = Shortcut.None;
                }
            }
            else
            {
                // Without a snapshot there is nothing to put back, so the shortcuts stay as they
                // are.
                if (this.theMenuItemNumber > 0)
                {
                    for (i = 0; i < this.theMenuItemNumber; i++)
                    {
                        tools[i].SharedProps.Shortcut = this.theMenuItemShortCut[i];
                    }
                }
            }
        }

        private void Grid1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                // Both F1 and Shift+F1 are handled. If gHelpingKeysEnabled returns true the key is
                // only marked handled; otherwise the CommonGrid5.htm help page is opened.
                if ((Keys.F1 | Keys.Shift) == e.KeyData || Keys.F1 == e.KeyData)
                {
                    if (MenuModule.gHelpingKeysEnabled(this, UBar1, "TabEstimands"))
                    {
                        e.Handled = true;
                    }
                    else
                    {
                        HelpHelper.KeyUpHelpGEHandler(this, "CommonGrid5.htm", e);
                    }
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }
        private void Grid1_MouseDown1(object sender, C1.Win.C1FlexGrid.BeforeMouseDownEventArgs e)
        {
            try
            {
                int EstimandIndex = MenuModule.DSGetStringIndex_Deprecated(Grid1, Grid1.MouseRow, 1);
                // A mouse-down on a row with no estimand index is cancelled, so such rows cannot
                // be selected or get the context menu.
                if (EstimandIndex == 0)
                {
                    e.Cancel = true;
                    return;
                }

                if (e.Button == MouseButtons.Right)
                {
                    // Selecting column 1 of the clicked row makes Selection.r2 point at that row
                    // when the menu item handlers run.
                    Grid1.Select(Grid1.MouseRow, 1);
                    ce4bea01e61c774a9c28d5283cd156457.Text = ClassLibrary1.Rr.Xr("Edit...");
                    c4b76b966c1acf015e977f3636a8e47a1.Text = ClassLibrary1.Rr.Xr("Help...");
                    // The first item is enabled only when no form named HtmlViewer1 is open. The
                    // second is enabled only while the estimand editor is hidden.
                    this.ce4bea01e61c774a9c28d5283cd156457.Enabled = this.FindOpenForm("HtmlViewer1") == null;
                    this.c4b76b966c1acf015e977f3636a8e47a1.Enabled = !MenuModule.gEstimandEditor.Visible;
                    // The screen cursor position is converted to grid client coordinates so the
                    // menu opens at the pointer.
                    c677c2e88ae746b08861ce2b53ed93d0e.Show(Grid1, Grid1.PointToClient(Control.MousePosition));
                }
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void menuItem3_Click(object sender, EventArgs e)
        {
            try
            {
                // Grid1_MouseDown2 runs before the index is read from the selected row, and that
                // index is then passed to Grid1_MouseDown3.
                Grid1_MouseDown2();
                int Loc = MenuModule.DSGetStringIndex_Deprecated(Grid1, Grid1.Selection.r2, 1);
                Grid1_MouseDown3(Loc);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }
        private void menuItem4_Click(object sender, EventArgs e)
        {
            try
            {
                int Loc = MenuModule.DSGetStringIndex_Deprecated(Grid1, Grid1.Selection.r2, 1);
                // Grid1_MouseDblClickSpin runs before help is shown for the selected row.
                Grid1_MouseDblClickSpin();
                this.Grid1_ShowHelp(Grid1.Selection.r2);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        private void ReleaseEditor()
        {
            try
            {
                // Once this is null, UBar1_ToolClick_Edit and DoEditRun fail when they read
                // theForm, and the general handlers report the error.
                c415396e78e87c040499b7097efbfacae = null;
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

    }
}
