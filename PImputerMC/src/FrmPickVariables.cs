using ClassLibrary1;
using System;
using System.Windows.Forms;

namespace PImputerMC
{

	internal class FrmPickVariables : System.Windows.Forms.Form
        {
		internal System.Windows.Forms.TabControl TabControl1;
		public System.Windows.Forms.ToolTip ToolTip1;
		internal C1.Win.C1FlexGrid.C1FlexGrid Grid1;
		#region Constructor
		public FrmPickVariables() {
			InitializeComponent();
		}
		#endregion
		#region Dispose
		protected override void Dispose(bool Disposing)
		{
			if (Disposing) {
				if ((components != null)) {
					components.Dispose();
				}
			}
			base.Dispose(Disposing);
		}
		#endregion
		#region Windows.Forms Designer

		private System.ComponentModel.IContainer components;

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmPickVariables));
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.TabControl1 = new System.Windows.Forms.TabControl();
			this.Grid1 = new C1.Win.C1FlexGrid.C1FlexGrid();
			((System.ComponentModel.ISupportInitialize)this.Grid1).BeginInit();
			this.SuspendLayout();
			//
			//TabControl1
			//
			this.TabControl1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right));
			this.TabControl1.Location = new System.Drawing.Point(0, 0);
			this.TabControl1.Name = "TabControl1";
			this.TabControl1.SelectedIndex = 0;
			this.TabControl1.Size = new System.Drawing.Size(350, 24);
			this.TabControl1.TabIndex = 9;
			this.TabControl1.SelectedIndexChanged += new System.EventHandler(TabControl1_SelectedIndexChanged);
			//
			//Grid1
			//
			this.Grid1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
						| (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.Grid1.ColumnInfo = "10,1,0,0,0,100,Columns:";
			this.Grid1.Font = new System.Drawing.Font("Arial", 8f);
			this.Grid1.Location = new System.Drawing.Point(128, 96);
			this.Grid1.Name = "Grid1";
			this.Grid1.Rows.DefaultSize = 20;
			this.Grid1.Size = new System.Drawing.Size(294, 262);
			this.Grid1.StyleInfo = resources.GetString("Grid1.StyleInfo");
			this.Grid1.TabIndex = 10;
			this.Grid1.Tag = "see-frmPickVariables";
			this.Grid1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(Grid1_KeyPress);
			this.Grid1.AfterRowColChange += new C1.Win.C1FlexGrid.RangeEventHandler(Grid1_AfterRowColChange);
			//
			//frmPickVariables
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(566, 459);
			this.Controls.Add(this.Grid1);
			this.Controls.Add(this.TabControl1);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Font = new System.Drawing.Font("Arial", 8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
			this.KeyPreview = true;
			this.Location = new System.Drawing.Point(4, 19);
			this.Name = "frmPickVariables";
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.Text = "Posterior Predictive Distributions";
			((System.ComponentModel.ISupportInitialize)this.Grid1).EndInit();
			this.ResumeLayout(false);
			this.Activated += new System.EventHandler(FrmPickVariables_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(FrmPickVariables_Closing);
			this.Load += new System.EventHandler(FrmPickVariables_Load);
			this.Closed += new System.EventHandler(FrmPickVariables_Closed);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(FrmPickVariables_KeyUp);
			this.Disposed += new System.EventHandler(FrmPickVariables_Disposed);

		}
		#endregion
		/// <summary>
		/// Raised when this form would like the application to please wake up the MCMC thread
		/// and perform the next simulation step.
		/// </summary>
		public event PosteriorPredictiveRequestedEventHandler PosteriorPredictiveRequested;
		/// <summary>
		/// A delegate that returns no value and takes no arguments.
		/// </summary>
		public delegate void PosteriorPredictiveRequestedEventHandler();
		bool OkToRespond = false;

		/// <summary>
		/// Initialize GibbsGroup.IGMC stuff
		/// </summary>
        private void InitializeGroupMembershipProbabilities()
        {
            // A zero count makes the first AnIGMC callback reallocate and zero the accumulators.
            CumulativeSamples = 0;
            // From here on the sampler calls AnIGMC to write into Grid1. It is unbound again in
            // FrmPickVariables_Closed.
            CGibbsGroup.SetIGMCDelegate(AnIGMC);
        }
		private void TabControl1_SelectedIndexChanged(System.Object sender, System.EventArgs e)
		{
			// Tab changes made before Load has run, such as designer setup, must not fill the
			// grid.
			if (! OkToRespond) {
				return;
			}
			try {
				FillGrid();
			}
			catch (Exception exc) {
				GEHandlerModule.GEHandler(exc);
			}
		}
		private void InitTabControl()
		{
			if (CGibbsGroup.FlagClustering) {
				// We don't show all grids for clustering
				InitTabControlClustering();
			}
			else {
				InitTabControlNotClustering();
			}
		}

		/// <summary>
		/// This removes all tab pages, and re-adds them all
		/// with the right names and with no data.
		/// </summary>
		private void InitTabControlNotClustering()
		{
			int i;

			// Remove all tab pages.
			TabControl1.TabPages.Clear();
			// Add them back
			for (i = 1; i <= ModGibbs.colGroups.Count; i++)
            {
                string AmyFileTitle = ((CGibbsGroup)ModGibbs.colGroups[i]).AmyFileTitle();
                // 2013-02-23 here we strip off the instance ID ver 3.4.1112
                AmyFileTitle = ClassLibrary1.GetPaths.StripInstanceID(AmyFileTitle);
                TabControl1.TabPages.Add(new TabPage(AmyFileTitle));
            }
			// With no groups there are no tabs and nothing to select or fill.
			if (ModGibbs.colGroups.Count > 0) {
				TabControl1.SelectedIndex = 0;
				// Initially, we fill the first page.
				FillGrid();
			}

		}

		/// <summary>
		/// This removes all tab pages, and re-adds them all
		/// with the right names, and with no data in them
		/// for clustering.  In this case,
		/// there's just one tab page.
		/// </summary>
		private void InitTabControlClustering()
		{
			// Remove all tab pages.
			TabControl1.TabPages.Clear();
			// Always only a single tab
			string AmyFileTitle = CGibbsGroup.GetGibbsGroupB1(1).AmyFileTitle();
			// 2013-02-23 here we strip off the instance ID ver 3.4.1112
			AmyFileTitle = ClassLibrary1.GetPaths.StripInstanceID(AmyFileTitle);
			TabControl1.TabPages.Add(new TabPage(AmyFileTitle));
			TabControl1.SelectedIndex = 0;
			FillGrid();
		}

		private void FrmPickVariables_Activated(System.Object eventSender, System.EventArgs eventArgs)
		{
			try {
				// The tabs are rebuilt only when empty, so activating the window again does not
				// reset the grid or the highlights.
				if (TabControl1.TabPages.Count == 0) {
					InitTabControl();
				}
			}
			catch (Exception exc) {
				GEHandlerModule.GEHandler(exc);
			}
		}



		private void FrmPickVariables_Closing(System.Object eventSender, System.ComponentModel.CancelEventArgs eventArgs)
		{

			// The window's bounds are saved so that Load can restore them next time.
			CImputerPersist.Config.PickVariablesRectangle = new System.Drawing.Rectangle(this.Left, this.Top, this.Width, this.Height);
			CImputerPersist.Config.WriteConfiguration();
		}
		private void FrmPickVariables_Load(System.Object sender, System.EventArgs e)
		{
			// This is set first so that tab changes made by InitTabControl below refill the grid.
			OkToRespond = true;
			try {
				Su.RestoreFormLocationSize(this, CImputerPersist.Config.PickVariablesRectangle);
				//
				// Set autoClipboard on grids up to allow pasting of the grids 
				// into spreadsheets and vice versa.
				//
				Grid1.AutoClipboard = true;
				// Tab and newline separators match what spreadsheets give and take on the
				// clipboard.
				Grid1.ClipSeparators = "\t\n";

				// This stops sorting under the hood!!!
				Grid1.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
				Grid1.Styles.Normal.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter;
				// Make a new style that takes all its other data from Normal, but which
				// has a distinct font colour.
				Grid1.Styles.Add("constant", Grid1.Styles.Normal);
				Grid1.Styles["constant"].ForeColor = System.Drawing.Color.Red;
				Grid1.Styles.Add("plotted", Grid1.Styles.Normal);
				Grid1.Styles["plotted"].BackColor = System.Drawing.Color.Aquamarine;
                Grid1.Styles.Add("biggestproportion", Grid1.Styles.Normal);
                Grid1.Styles["biggestproportion"].Font = new System.Drawing.Font(
                    Grid1.Styles["biggestproportion"].Font,
                    System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline
                    );
				// Editing just slows down us. Far better leave it off.
				Grid1.AllowEditing = false;

				// Position tab control
				TabControl1.Left = 0;
				TabControl1.Top = 0;
				TabControl1.Width = ClientSize.Width;

				// Position grid
				Grid1.Left = 0;
				Grid1.Width = ClientSize.Width;
				// A single tab would give no choice, and clustering always has just one view, so
				// the tab strip is hidden and the grid takes the whole client area.
				if (ModGibbs.colGroups.Count < 2 || CGibbsGroup.FlagClustering) {
					TabControl1.Hide();
					Grid1.Top = 0;
					Grid1.Height = ClientSize.Height;
				}
				else {
					TabControl1.Show();
					Grid1.Top = TabControl1.Height;
					Grid1.Height = ClientSize.Height - Grid1.Top;
				}

				InitTabControl();

				// NB!! this must be last!!
				Rr.LocalizeControls(this);
				// Assign help!!
				HelpHelper.AddHelpRequestedHandlers(this, HandleHelpRequested);

				// Bind to delegates of CGibbsGroup for IGMC
				InitializeGroupMembershipProbabilities();
			}
			catch (Exception exc) {
				GEHandlerModule.GEHandler(exc);
			}
		}


		private void FillGrid()
		{
			if (CGibbsGroup.FlagClustering) {
				FillGridClustering();
			}
			else {
				FillGridNotClustering();
			}
		}

		/// <summary>
		/// Fill grid with data for the selected tab ("June", say) Not Clustering version.
		/// </summary>
		private void FillGridNotClustering()
		{
			// ModGibbs.colGroups is one-based, while tab indices start at 0.
			currentGibbsGroup = (CGibbsGroup)ModGibbs.colGroups[TabControl1.SelectedIndex + 1];
            // every time we create a new grid, we start unselected.
            // this is essential to the re-work
            UnhighlightAll();
			FillGridNotClustering0();
			Grid1.Select(-1, -1);
		}

		private void FillGridNotClustering0()
		{
			// Fill grid with data for the selected tab ("June", say).
			// This is the Not Clustering version.

			double x = 0;
			int GroupNumber = 0;

			GroupNumber = currentGibbsGroup.GetGroupNumber();
			// The + 1 reserves row 0 for variable names and column 0 for record numbers.
			Grid1.Rows.Count = currentGibbsGroup.GetSampleSize() + 1;
			Grid1.Cols.Count = currentGibbsGroup.GetNVariables() + 1;

			// Fill headings with variable names
			int i, j;
			int ivarconstrainttype = 0;
			for (i = 1; i <= currentGibbsGroup.GetNVariables(); i++) {
				Grid1[0, i] = currentGibbsGroup.VariableName(i);
			}

			C1.Win.C1FlexGrid.CellRange rgHeaders = Grid1.GetCellRange(0, 1, 0, currentGibbsGroup.GetNVariables());
			rgHeaders.StyleDisplay.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter;

			// Populate first colum with row numbers
			for (i = 1; i <= currentGibbsGroup.GetSampleSize(); i++) {
				Grid1[i, 0] = i;
			}

			// Fill the rest of the grid with column data, be it
			// from arrays DataScalar() or DataScalarConstraints()
			for (i = 1; i <= currentGibbsGroup.GetSampleSize(); i++) {
				for (j = 1; j <= currentGibbsGroup.GetNVariables(); j++) {
					// ECheck is applied to each call's status before the constraint type is used.
					ModGibbs.ECheck(ModGibbs.gib.DS_ConstraintTypeScalar(GroupNumber, i, j, ref ivarconstrainttype));
					switch (ivarconstrainttype) {
						case (int)ConstraintType.ConstantData:
							    ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(GroupNumber, i, j, ref x));
							    Grid1[i, j] = x;
							    Grid1.SetCellStyle(i, j, Grid1.Styles["constant"]);
							    break;
						case (int)ConstraintType.MissingData:
							    Grid1[i, j] = "*";
							    break;
						case (int)ConstraintType.LowerBound:
							    Grid1[i, j] = "<<";
							    break;
						case (int)ConstraintType.UpperBound:
							    Grid1[i, j] = "<<";
							    break;
					}
				}
			}

			Grid1.AutoSizeCols();
		}


		/// <summary>
		/// Fill grid with data for the selected tab ("June", say).
		/// This is the Clustering version.
		/// </summary>
		private void FillGridClustering()
		{
			currentGibbsGroup = CGibbsGroup.GetGibbsGroupB1(1);
			// every time we create a new grid, we start unselected.
			// this is essential to the re-work
            UnhighlightAll();
			FillGridClustering0();
			Grid1.Select(-1, -1);
		}

		private void FillGridClustering0()
		{
			// Fill grid with data for the selected tab ("June", say).
			// This is the Clustering version.

			const int GroupNumber = 1;

			double D = 0;
			int NGroups = CGibbsGroup.NGroups;
			// In clustering mode all records live in group 1, so the grid holds the total sample
			// size of group 1.
			int NTotalRows = GetTotalSampleSize();

			Grid1.Rows.Count = NTotalRows + 1;
			// One extra column per group holds P(group), filled in later by AnIGMC.
			Grid1.Cols.Count = currentGibbsGroup.GetNVariables() + NGroups + 1;
			// Fill headings with variable names
			int i;
			int j;
			for (i = 1; i <= currentGibbsGroup.GetNVariables(); i++) {
				Grid1[0, i] = currentGibbsGroup.VariableName(i);
				// This leaves one column for the P(GroupValue)
			}
			// Fill last columns with the P(GroupValue)
			for (i = 1; i <= NGroups; i++) {
				// GroupValuesString is zero-based, while the column loop is one-based.
				Grid1[0, currentGibbsGroup.GetNVariables() + i] = "P(" + CGibbsGroup.GroupValuesString[i - 1] + ")";
			}
			C1.Win.C1FlexGrid.CellRange rgHeaders = Grid1.GetCellRange(0, 1, 0, currentGibbsGroup.GetNVariables());
			rgHeaders.StyleDisplay.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter;
			// Populate first colum with row numbers
			for (i = 1; i <= NTotalRows; i++) {
				Grid1[i, 0] = i;
			}
			// Fill the rest of the grid with column data, be it
			// from arrays DataScalar() or DataScalarConstraints()
			int ivarconstrainttype = 0;
			for (i = 1; i <= NTotalRows; i++) {
				for (j = 1; j <= currentGibbsGroup.GetNVariables(); j++) {
					// The group number is always 1, and the row index runs over all records.
					ModGibbs.ECheck(ModGibbs.gib.DS_ConstraintTypeScalar(GroupNumber, i, j, ref ivarconstrainttype));
					switch (ivarconstrainttype) {
						case (int)ConstraintType.ConstantData:
							    ModGibbs.ECheck(ModGibbs.gib.DS_DataScalar(GroupNumber, i, j, ref D));
							    Grid1[i, j] = D;
							    Grid1.SetCellStyle(i, j, Grid1.Styles["constant"]);
							    break;
						case (int)ConstraintType.MissingData:
							    Grid1[i, j] = "*";
							    break;
						case (int)ConstraintType.LowerBound:
							    Grid1[i, j] = "<<";
							    break;
						case (int)ConstraintType.UpperBound:
							    Grid1[i, j] = "<<";
							    break;
					}
				}
			}
			Grid1.AutoSizeCols();
		}


		private int GetTotalSampleSize()
		{
			int ii = 0;
			ModGibbs.ECheck(ModGibbs.gib.DS_GetGroupOneTotalSampleSize(ref ii));
			return ii;
		}

		private void HighlightCell(int r, int c)
		{
			Grid1.SetCellStyle(r, c, Grid1.Styles["plotted"]);
		}

		private void UnhighlightCell(int r, int c)
		{
			Grid1.SetCellStyle(r, c, Grid1.Styles.Normal);
		}

		private void UnhighlightAll()
		{

			// Row and column 0 hold headers, so a zero coordinate means no cell is highlighted.
			if (selection1_Row != 0 && selection1_Col != 0) {
				UnhighlightCell(selection1_Row, selection1_Col);
				selection1_Row = 0;
				selection1_Col = 0;
			}
			if (selection2_Row != 0 && selection2_Col != 0) {
				UnhighlightCell(selection2_Row, selection2_Col);
				selection2_Row = 0;
				selection2_Col = 0;
			}
		}

		/// <summary>
		/// Handles a pick of one cell. A plain pick starts a univariate plot of that cell. A Ctrl
		/// pick adds a second cell and starts a bivariate plot of the two. Cells in red constant
		/// data are never picked.
		/// </summary>
		private void SelectCell()
		{
			int r, c;
			if (! Grid1.Selection.IsSingleCell) {
				return;
			}
			r = Grid1.Selection.r1;
			c = Grid1.Selection.c1;
			// -1,-1 is for undoing the selection when
			// we come here from FlexGrid's Select(-1,-1)
			// Here we look at the value of the grid in row r,
			// col c.  If it s constant data, return
			if (r == -1 || c == -1)
				return;
			// Observed data has the "constant" style and has no predictive distribution, so it is
			// ignored.
			if (! (Grid1.GetCellStyle(r, c) == null)) {
				if (string.Equals(Grid1.GetCellStyle(r, c).Name, "constant", StringComparison.OrdinalIgnoreCase)) {
					return;
				}
			}

			// The test needs an exact match, so Ctrl combined with Shift or Alt counts as a plain
			// pick.
			if (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Control) {
				// We remove the highlighting
				// on the second highlighted cell only when a second
				// one is highlighted
				if (selection2_Row != 0) {
					UnhighlightAll();
				}
				HighlightCell(r, c);
				if (selection1_Row == 0) {
					selection1_Row = r;
					selection1_Col = c;
				}
				else if (r != selection1_Row || c != selection1_Col) {
					selection2_Row = r;
					selection2_Col = c;
					// In order to allow two scatterplots on the screen at once,
					// we now automatically obtain a DataPlotterAllocator object
					// that we do nothing except ask it to do the two variable plot.
					ObtainAPlotter();
					theDataPlotter.SetCase1Number(selection1_Row);
					theDataPlotter.SetCase2Number(selection2_Row);
					theDataPlotter.SetVariable1NumberAndName(selection1_Col, Grid1[0, selection1_Col].ToString());
					theDataPlotter.SetVariable2NumberAndName(selection2_Col, Grid1[0, selection2_Col].ToString());
					theDataPlotter.SetGibbsGroup(currentGibbsGroup);
                    theDataPlotter.GetPlotForm().SetVariable1Name(Grid1[0, selection1_Col].ToString());
                    theDataPlotter.GetPlotForm().SetVariable2Name(Grid1[0, selection2_Col].ToString());
                    theDataPlotter.GetPlotForm().Show();
                    theDataPlotter.GetPlotForm().Owner = this;
                    theDataPlotter.InitBivariate();
				}
			} else {
				UnhighlightAll();
				HighlightCell(r, c);
				selection1_Row = r;
				selection1_Col = c;
				// In order to allow two scatterplots on the screen at once,
				// we now automatically obtain a DataPlotterAllocator object
				// that we do nothing except ask it to do the two variable plot.
				ObtainAPlotter();
				theDataPlotter.SetCase1Number(selection1_Row);
				theDataPlotter.SetVariable1NumberAndName(selection1_Col, Grid1[0, selection1_Col].ToString());
				theDataPlotter.SetGibbsGroup(currentGibbsGroup);
                theDataPlotter.GetPlotForm().SetVariable1Name(Grid1[0, selection1_Col].ToString());
                theDataPlotter.GetPlotForm().Show();
                theDataPlotter.GetPlotForm().Owner = this;
                theDataPlotter.InitUnivariate();
			}
            // Every path that reaches here has just set up a plot. The event asks the application
            // to run the next simulation step.
            if (PosteriorPredictiveRequested != null)
                PosteriorPredictiveRequested();
		}

        private void ObtainAPlotter()
        {
            // An existing plotter is reused until its window is disposed. After that a new one is
            // made for the current group's variable count.
            if (theDataPlotter == null || theDataPlotter.IsDisposed())
            {
                theDataPlotter = new CDataPosterior(currentGibbsGroup.GetNVariables());
            }
        }
        private void DisposeThePlotter()
        {
            if (theDataPlotter != null && ! theDataPlotter.IsDisposed())
            {
                theDataPlotter.Dispose();
            }
        }

		private void Grid1_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Space and Enter pick the current cell the same way moving to a cell does.
			if (e.KeyChar == ' ' || e.KeyChar == '\r') {
				SelectCell();
				e.Handled = true;
			}
		}

		private void Grid1_AfterRowColChange(System.Object sender, C1.Win.C1FlexGrid.RangeEventArgs e)
		{
			try {
				SelectCell();
			}
			catch (Exception exc) {
				GEHandlerModule.GEHandler(exc);
			}
		}

        /// <summary>
        /// Called by CGibbsGroup once per sampling step in clustering mode. It keeps a running mean
        /// of each record's group-membership probabilities and writes it into the P(...) columns.
        /// conditionalProbabilities is indexed [group, record], both zero-based. imputedGroupIDs
        /// holds one-based group IDs per record. For example, if a record got 0.2, 0.5 and 0.8 for
        /// a group over three steps, the sum is 1.5, and 1.5 / 3 is shown as "0.50".
        /// </summary>
        private void AnIGMC(double[,] conditionalProbabilities, int[] imputedGroupIDs)
        {
            int ngroups = CGibbsGroup.NGroups;
            int nrows = GetTotalSampleSize();
            // A zero count means accumulation starts over. The arrays are allocated here, sized
            // from the current group and record counts, so those counts must not change between
            // resets.
            if (CumulativeSamples == 0)
            {
                CumulativePosteriorProbs1 = new double[ngroups,nrows];
                CumulativePosteriorProbs2 = new double[ngroups,nrows];
                for (int i = 0; i < ngroups; i++)
                {
                    for (int j = 0; j < nrows; j++)
                    {
                        CumulativePosteriorProbs1[i,j] = 0.0;
                        CumulativePosteriorProbs2[i,j] = 0.0;
                    }
                }
            }
            CumulativeSamples++;
            for (int i = 0; i < ngroups; i++)
            {
                for (int j = 0; j < nrows; j++)
                {
                    CumulativePosteriorProbs1[i,j] += conditionalProbabilities[i,j];
                    // imputedGroupIDs is one-based, so group index i matches ID i + 1. This
                    // tallies how often each record was assigned to each group.
                    if (imputedGroupIDs[j] == (i + 1))
                    {
                        CumulativePosteriorProbs2[i,j] += 1.0;
                    }
                }
            }
            for (int j = 0; j < nrows; j++)
            {
                // The start value of -1 lies below any probability, so the first group always wins
                // at first. Because the test is a strict >, a tie keeps the lower-numbered group.
                double biggestproportion = -1.0;
                int biggestindex = -1;
                for (int i = 0; i < ngroups; i++)
                {
                    double x = CumulativePosteriorProbs1[i,j] / CumulativeSamples;
                    if (x > biggestproportion)
                    {
                        biggestproportion = x;
                        biggestindex = i;
                    }
                    // Row j + 1 skips the header row. The probability columns sit after the
                    // variable columns, as laid out in FillGridClustering0.
                    Grid1[(j + 1),
                    currentGibbsGroup.GetNVariables() + i + 1] = x.ToString("0.00");
                }
                // Every P cell in the row is restyled each time, so only the current largest stays
                // bold and underlined.
                for (int i = 0; i < ngroups; i++)
                {
                    if (i == biggestindex)
                    {
                        Grid1.SetCellStyle((j + 1), currentGibbsGroup.GetNVariables() + i + 1, Grid1.Styles["biggestproportion"]);
                    }
                    else
                    {
                        Grid1.SetCellStyle((j + 1), currentGibbsGroup.GetNVariables() + i + 1, Grid1.Styles.Normal);
                    }
                }
            }

        }

        /// <summary>
        /// Grab the single instance of myself.
        /// </summary>
        public static FrmPickVariables GetInstance
        {
            // This creates the form on first use and returns the same instance until it is
            // disposed.
            get
            {
                if (myPickVariablesInstance == null)
                {
                    myPickVariablesInstance = new FrmPickVariables();
                }
                return myPickVariablesInstance;
            }
        }

        private void FrmPickVariables_Closed(System.Object sender, System.EventArgs e)
        {
            DisposeThePlotter();
            // The delegate is unbound so the sampler stops writing into this form's grid once it
            // is closed.
            CGibbsGroup.SetIGMCDelegate(null);
        }

        private void FrmPickVariables_Disposed(System.Object sender, System.EventArgs e)
        {
            try
            {
                // With the instance cleared, GetInstance builds a new form after this one is
                // disposed.
                myPickVariablesInstance = null;
            }
            catch (Exception exc)
            {
                GEHandlerModule.GEHandler(exc);
            }
        }

        #region   Automatic help

        private const string HelpPrefix = "imp-pickvariables-";
        #endregion
        private void FrmPickVariables_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(this, HelpPrefix, e);
        }

        private void HandleHelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            ClassLibrary1.HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent);
        }

        private CDataPosterior theDataPlotter = null;

		#region Reusable Instance Private Data
		// remember the last highlighted cell
		// this is important in two ways..
		// 1) to avoid over-highlighting 
		// 2) to avoid un-intentional assignment of new values
		// to highlighted cells.
		private int selection1_Row;
		private int selection1_Col;
		private int selection2_Row;
		private int selection2_Col;
		private CGibbsGroup currentGibbsGroup;
        private int CumulativeSamples;
        private double[,] CumulativePosteriorProbs1;
        private double[,] CumulativePosteriorProbs2;
        #endregion Reusable Instance Private Data

        #region Singleton Private Implementation Data
        private static FrmPickVariables myPickVariablesInstance;
        #endregion
    }
}
