/*
 * Builds the search window's layout and toolbar, then adapts the toolbar at load.
 * InitializeComponent fills the panel with the sortable results grid and a hidden picture box. It
 * makes one state button per row of the key table, docks the toolbar manager on all four sides,
 * and wires the grid, toolbar and form events. ToolbarSettings then replaces five of the fixed
 * captions with translated ones and tags those tools with their resource number.
 */
using System;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Infragistics.Win.UltraWinToolbars;
using ClassLibrary1;

namespace Zenrara.NSSpecSearch
{
    /// <summary>
    /// The window's controls: one toolbar with the tools the callers press by key, and the results
    /// grid with its events.
    /// </summary>
    public partial class FrmSpecSearch
    {
        /// <summary>
        /// Each row holds a tool key and its fixed caption, and the row order is the order of the
        /// buttons on the toolbar.
        /// </summary>
        private static readonly string[,] ToolKeysAndCaptions =
        {
            { "toolDrawOptional", "Draw optional arrows" },
            { "toolDrawRequired", "Draw required arrows" },
            { "toolShowAll", "Show all optional arrows" },
            { "toolHideAll", "Hide all optional arrows" },
            { "toolRun", "Perform specification search" },
            { "toolOptions", "Options" },
            { "toolSummary", "Show summary" },
            { "toolShortList", "Show short list" },
            { "toolDisplay", "Show path diagram" },
            { "toolShowEstimates", "Show parameter estimates on path diagram" },
            { "toolDecrease", "Decrease decimal places" },
            { "toolIncrease", "Increase decimal places" },
            { "toolPlot", "Plot" },
            { "toolCopy", "Copy rows to clipboard" },
            { "toolPrint", "Print" },
            { "toolPreview", "Print preview" },
            { "toolHelpContents", "Help" },
            { "toolHelpAbout", "About this program" },
        };

        /// <summary>
        /// Each key gets two state buttons: the manager's tool, which carries the caption, and the
        /// toolbar's own button with the same key and no caption set.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            ToolTip1 = new ToolTip(components);
            Panel1 = new Panel();
            Grid1 = new C1FlexGrid();
            Picture1 = new PictureBox();
            UBar1 = new UltraToolbarsManager(components);
            toolbarsDockAreaLeft = new UltraToolbarsDockArea();
            toolbarsDockAreaRight = new UltraToolbarsDockArea();
            toolbarsDockAreaTop = new UltraToolbarsDockArea();
            toolbarsDockAreaBottom = new UltraToolbarsDockArea();
            ColorDialog1 = new ColorDialog();
            FontDialog1 = new FontDialog();
            Panel1.SuspendLayout();
            SuspendLayout();

            Grid1.Dock = DockStyle.Fill;
            Grid1.Name = "Grid1";
            Grid1.Rows.Count = 1;
            Grid1.AllowSorting = AllowSortingEnum.SingleColumn;
            Grid1.MouseMove += Grid1_MouseMove;
            Grid1.MouseUp += Grid1_MouseUp;
            Grid1.BeforeSort += Grid1_BeforeSort;
            Grid1.AfterRowColChange += Grid1_RowColChange;
            Grid1.DoubleClick += Grid1_CellDoubleClick;
            Grid1.KeyPress += Grid1_KeyPress;
            Picture1.Name = "Picture1";
            Picture1.Visible = false;
            Panel1.Dock = DockStyle.Fill;
            Panel1.Name = "Panel1";
            Panel1.Controls.Add(Grid1);
            Panel1.Controls.Add(Picture1);

            UltraToolbar toolbar = new UltraToolbar("Specification Search");
            toolbar.Text = "Specification Search";
            ToolBase[] tools = new ToolBase[ToolKeysAndCaptions.GetLength(0)];
            ToolBase[] toolbarTools = new ToolBase[tools.Length];
            for (int i = 0; i < tools.Length; i++)
            {
                tools[i] = new StateButtonTool(ToolKeysAndCaptions[i, 0], "");
                tools[i].SharedProps.Caption = ToolKeysAndCaptions[i, 1];
                toolbarTools[i] = new StateButtonTool(ToolKeysAndCaptions[i, 0], "");
            }
            UBar1.Tools.AddRange(tools);
            toolbar.NonInheritedTools.AddRange(toolbarTools);
            UBar1.Toolbars.AddRange(new UltraToolbar[] { toolbar });
            UBar1.DockWithinContainer = this;
            UBar1.ToolClick += UBar1_ToolClick;
            toolbarsDockAreaTop.DockedPosition = DockedPosition.Top;
            toolbarsDockAreaTop.ToolbarsManager = UBar1;
            toolbarsDockAreaBottom.DockedPosition = DockedPosition.Bottom;
            toolbarsDockAreaBottom.ToolbarsManager = UBar1;
            toolbarsDockAreaLeft.DockedPosition = DockedPosition.Left;
            toolbarsDockAreaLeft.ToolbarsManager = UBar1;
            toolbarsDockAreaRight.DockedPosition = DockedPosition.Right;
            toolbarsDockAreaRight.ToolbarsManager = UBar1;

            ClientSize = new System.Drawing.Size(640, 400);
            Controls.Add(Panel1);
            Controls.Add(toolbarsDockAreaLeft);
            Controls.Add(toolbarsDockAreaRight);
            Controls.Add(toolbarsDockAreaBottom);
            Controls.Add(toolbarsDockAreaTop);
            KeyPreview = true;
            Name = "FrmSpecSearch";
            Text = "Specification Search";
            Load += Form_Load;
            FormClosing += frmSpecSearch_FormClosing;
            KeyUp += frmSpecSearch_KeyUp;
            Activated += frmSpecSearch_Activated;
            Deactivate += frmSpecSearch_Deactivate;
            Panel1.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        /// The toolbar's settings at load: no run-time customization, and the captions in the user's
        /// language where a translation exists.
        /// </summary>
        private void ToolbarSettings(UltraToolbarsManager ubar1)
        {
            ModSpecSearch.DisallowCustomization(ubar1);
            LocalizeTool(ubar1, "toolCopy", "11293_Copy to clipboard");
            LocalizeTool(ubar1, "toolPrint", "11487_Print");
            LocalizeTool(ubar1, "toolPreview", "11211_Print preview");
            LocalizeTool(ubar1, "toolHelpContents", "11488_Help");
            LocalizeTool(ubar1, "toolHelpAbout", "11489_About this program");
        }

        private static void LocalizeTool(UltraToolbarsManager ubar1, string key, string UntranslatedCaption)
        {
            // For "11293_Copy to clipboard" the tag becomes "11293"; a key with no underscore
            // would be tagged whole.
            ubar1.Tools[key].SharedProps.Caption = Rr.Xr(UntranslatedCaption);
            // The tag keeps the numeric prefix of the resource key, the help id of the tool.
            ubar1.Tools[key].SharedProps.Tag = UntranslatedCaption.Split('_')[0];
        }

        private void frmSpecSearch_Activated(object sender, EventArgs e)
        {
            // Passing false lifts the suspension of the tool shortcuts each time the window
            // becomes active.
            SuspendToolShortcuts(false);
        }
    }
}
