/*
 * Sets up the main form when it loads: it styles the UBar1 toolbars, caches toolbar tools in
 * fields, sets captions, tooltips and visibility, sizes the form, lays out TabControl1 and Grid1,
 * and defines the grid styles. The load handler runs as one try block, so any failing step skips
 * all later setup and goes to GEHandler. The completion flag is set afterwards either way.
 * QueryUnload is then routed to a handler that shows a message through the TopMost-toggling
 * MessageBox wrapper and cancels the unload.
 */
using Infragistics.Win.UltraWinToolbars;
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ZenraraEngine;
using AppForms;
using static ClassLibrary1.Su;
using ClassLibrary1;
using Zenrara;
using Microsoft.VisualBasic;
using ClassLibrary1.My.Resources;
using static ClassLibrary1.CollectionsModule;

namespace Zenrara.NSBayes
{
	public partial class frmMain : Form
	{
		/// <summary>
		/// Runs all setup in a fixed order: tools are fetched and cached first, then captions and
		/// tooltips are set, then the form is sized and shown, and only after that are the panels
		/// laid out and the grid configured.
		/// </summary>
		private void frmMain_Load(Object eventSender, EventArgs eventArgs)
		{
			try
			{
				Infragistics.Win.AppearanceBase appearance = this.UBar1.Appearance;
				Infragistics.Win.FontData fontData = appearance.FontData;
				string fontName = Cs(62101);
				fontData.Name = fontName;
				Infragistics.Win.AppearanceBase appearance1 = this.UBar1.Appearance;
				// Uses the same 7.875 pt size as the two status labels below, so the toolbar text
				// and the label text match.
				appearance1.FontData.SizeInPoints = 7.875f;
				frmMain toolbar = this;
				ToolbarsCollection bar = this.UBar1.Toolbars;
				string toolbarBase = Cs(157648);
				UltraToolbar item = bar[toolbarBase];
				toolbar.c5ec2c1bf6469e0fd2774c65ae0a90dfd = item;
				// Each toolbar lookup is by key, so a key with no matching toolbar fails here and
				// ends the whole setup early.
				this.c2f8d9b1167b5c7dc226fdac8f83f94cc = this.UBar1.Toolbars[Cs(157808)];
				frmMain doEngine = this;
				Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool = ZenraraTools.UBarToolInstance(Cs(148976));
				StateButtonTool tool = stateButtonTool;
				doEngine.c55b37cd3b3d7917ae0c8b2ae69e6f3d0 = tool;
				string instructions = Cs(153523);
				Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool1 = ZenraraTools.UBarToolInstance(instructions);
				ZenraraTools.starGiver = stateButtonTool1;
				frmMain lblInstructionsTool = this;
				RootToolsCollection ubar1 = ZenraraTools.MainForm.UBar1.Tools;
				string instructions1 = Cs(157619);
				LabelTool item1 = (LabelTool)ubar1[instructions1];
				lblInstructionsTool.cdb2be371ccd01de6ee5a5f19c09aff7b = item1;
				frmMain buttonTool1 = this;
				RootToolsCollection toolsCollection = this.UBar1.Tools;
				string runButton = Cs(157594);
				ToolBase item2 = toolsCollection[runButton];
				// The cast fails if the keyed tool is not a ButtonTool, which sends control to the
				// catch block.
				buttonTool1.c0732f202cbba9edd13254ace7f2f2e3b = (ButtonTool)item2;
				frmMain lblPicksTool = this;
				LabelTool item3 = ZenraraTools.UBarLabelInstance(Cs(157619));
				lblPicksTool.c7f6458dd7028bc23fa905bf2fc5f7d7c = item3;
				// Both labels get the font name used for the toolbar appearance and the same point
				// size.
				this.c73680b8d8f64128eaa9437ad012baae4.Font = new Font(Cs(62101), 7.875f);
				this.c8868390326c81993d1111721789391f9.Font = new Font(Cs(62101), 7.875f);
				this.c73680b8d8f64128eaa9437ad012baae4.Text = Cs(160418);
				this.c8868390326c81993d1111721789391f9.Text = Cs(160418);
				this.UBar1.RuntimeCustomizationOptions = RuntimeCustomizationOptions.None;
				ToolbarSettings toolbarSetting = this.UBar1.ToolbarSettings;
				toolbarSetting.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
				ToolbarSettings toolbarSetting1 = this.UBar1.ToolbarSettings;
				toolbarSetting1.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
				RootToolsCollection tools = this.UBar1.Tools;
				string lblInstructions1 = Cs(157619);
				SharedProps sharedProp = tools[lblInstructions1].SharedProps;
				string str = Cs(160425);
				// The tooltip text goes through Rr.Xr and is then copied to the caption, so this
				// tool shows the same text as its caption and as its tooltip.
				sharedProp.ToolTipText = Rr.Xr(str);
				RootToolsCollection sharedProp1 = this.UBar1.Tools;
				string instructions2 = Cs(157619);
				SharedProps sharedProp2 = sharedProp1[instructions2].SharedProps;
				RootToolsCollection sharedProp3 = this.UBar1.Tools;
				string instructions3 = Cs(157619);
				string toolTipText = sharedProp3[instructions3].SharedProps.ToolTipText;
				sharedProp2.Caption = toolTipText;
				RootToolsCollection tools1 = this.UBar1.Tools;
				string runButton1 = Cs(157825);
				// This tool's caption and tooltip are both set to empty, so nothing shows for it
				// at this point.
				tools1[runButton1].SharedProps.Caption = "";
				RootToolsCollection tool1 = this.UBar1.Tools;
				string runButton2 = Cs(157825);
				ToolBase tool2 = tool1[runButton2];
				tool2.SharedProps.ToolTipText = "";
				ToolTip toolTip1 = this.ToolTip1;
				Label lblStatusDescr = this.c8868390326c81993d1111721789391f9;
				string statusDescrTip = Cs(160482);
				// The tooltip is attached through the WinForms ToolTip component, because this
				// label is a plain Label and not a toolbar tool.
				toolTip1.SetToolTip(lblStatusDescr, Rr.Xr(statusDescrTip));
				RootToolsCollection tools3 = this.UBar1.Tools;
				string runButton3 = Cs(157680);
				ToolBase item4 = tools3[runButton3];
				((ToolPropsBase)item4.SharedProps).Caption = "";
				RootToolsCollection tools4 = this.UBar1.Tools;
				string runButton4 = Cs(157680);
				ToolBase tool4 = tools4[runButton4];
				tool4.SharedProps.ToolTipText = "";
				ToolTip toolTip = this.ToolTip1;
				Label lblStatus = this.c73680b8d8f64128eaa9437ad012baae4;
				string statusTip = Cs(160549);
				toolTip.SetToolTip(lblStatus, Rr.Xr(statusTip));
				RootToolsCollection runButton5 = this.UBar1.Tools;
				string toolbarBase1 = Cs(157715);
				ToolBase item5 = runButton5[toolbarBase1];
				item5.SharedProps.ToolTipText = Rr.Xr(Cs(160584));
				RootToolsCollection tools5 = this.UBar1.Tools;
				string doMapWizard = Cs(157734);
				ToolBase tool5 = tools5[doMapWizard];
				string mapWizardTip = Cs(160643);
				tool5.SharedProps.ToolTipText = Rr.Xr(mapWizardTip);
				RootToolsCollection tools6 = this.UBar1.Tools;
				string runButton6 = Cs(157773);
				ToolBase tool6 = tools6[runButton6];
				string runButtonTip = Cs(160686);
				tool6.SharedProps.ToolTipText = Rr.Xr(runButtonTip);
				RootToolsCollection tools7 = this.UBar1.Tools;
				string doFileExplorer = Cs(157472);
				ToolBase tool7 = tools7[doFileExplorer];
				// OnDevelopmentMachine is called once for each of the two tools, so both tools
				// share the same visibility rule.
				bool flag = OnDevelopmentMachine();
				tool7.SharedProps.Visible = flag;
				RootToolsCollection tools8 = this.UBar1.Tools;
				string runButton7 = Cs(157773);
				ToolBase tool8 = tools8[runButton7];
				bool flag1 = OnDevelopmentMachine();
				tool8.SharedProps.Visible = flag1;
				InitDecMaker();
				Chdir2DefaultOutputFolder();
				string str1 = Cs(160727);
				int left = this.Left;
				int top = this.Top;
				int width = this.Width;
				int height = this.Height;
				// Passes a key string and the current bounds before Show, so the form first
				// appears at whatever bounds AdjustSize sets.
				ZenraraTools.FormSizer.AdjustSize(this, str1, left, top, width, height);
				this.Show();
				AdjustLabelText(this.c73680b8d8f64128eaa9437ad012baae4, 0, 0);
				StateButtonTool doFileExplorer1 = ZenraraTools.UBarToolInstance(Cs(149003));
				// Visibility follows UsingRocx, independent of the development-machine check
				// above.
				doFileExplorer1.SharedProps.Visible = UsingRocx();
				this.c0732f202cbba9edd13254ace7f2f2e3b.SharedProps.Visible = false;
				this.PictureHappy.Visible = false;
				this.PictureSad.Visible = false;
				this.PictureUndecided.Visible = false;
				this.TabControl1.Left = 0;
				this.TabControl1.Top = 0;
				this.TabControl1.Width = this.ClientSize.Width;
				this.Grid1.Left = 0;
				C1.Win.C1FlexGrid.C1FlexGrid grid1 = this.Grid1;
				Size clientSize = this.ClientSize;
				grid1.Width = clientSize.Width;
				// With fewer than two groups (0 or 1), the tab strip is hidden and the grid fills
				// the client area. Otherwise the grid sits below the tabs. For example, with a
				// client height of 600 and tabs at top 0 with height 25, Grid1.Top becomes 25 and
				// Grid1.Height becomes 575.
				if (ZenraraTools.Engine.NumberOfGroups() < 2)
				{
					TabControl1.Hide();
					Grid1.Top = 0;
					Grid1.Height = ClientSize.Height;
				}
				else
				{
					TabControl1.Show();
					// Checked arithmetic throws on overflow, and the catch block handles the
					// exception.
					Grid1.Top = checked(TabControl1.Top + TabControl1.Height);
					Grid1.Height = checked(ClientSize.Height - Grid1.Top);
				}
				Grid1.Styles.Normal.Format = ZenraraTools.GridNormalFormat();
				Grid1.Styles.Add(Cs(160736));
				Grid1.Styles[Cs(160736)].TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter;
				Grid1.Styles.Add(Cs(160765));
				Grid1.Styles[Cs(160765)].Font = new Font(Grid1.Font, FontStyle.Bold);
				// This style is built from the Normal style after Normal's format has been set,
				// and then it gets its own background colour.
				Grid1.Styles.Add(Cs(155866), Grid1.Styles.Normal);
				Grid1.Styles[Cs(155866)].BackColor = Color.Aquamarine;
				Grid1.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always;
				Grid1.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None;
				Grid1.AllowEditing = false;
				// Keeps the first two columns and the first row in place while the rest of the
				// grid scrolls.
				Grid1.Cols.Frozen = 2;
				Grid1.Rows.Frozen = 1;
				Grid1.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox;
				Grid1.DragMode = C1.Win.C1FlexGrid.DragModeEnum.AutomaticCopy;
				Rr.LocalizeControls(this);
				Form form = pd.form();
				Owner = form;
				Pd.QueryUnload += new Pd.QueryUnloadEventHandler(ZenraraTools_QueryUnload);
			}
			catch (Exception ee)
            {
				// Any exception ends the setup here, so later steps, including the QueryUnload
				// subscription, are skipped.
				GEHandlerModule.GEHandler(ee);
            }
			// Set after the try/catch, so the flag is true even when setup failed partway.
			c5897f1a9f741c182978fdaf0cad4194e = true;
		}

		/// <summary>
		/// Every unload request that reaches this handler is refused: a message is shown and cancel
		/// is always set to true.
		/// </summary>
		private void ZenraraTools_QueryUnload(ref bool cancel)
		{
			MsgBoxResult result = this.MessageBox(Rr.Xr(Cs(160774)), MsgBoxStyle.Information | MsgBoxStyle.SystemModal);
			cancel = true;
		}

		/// <summary>
		/// Saves MainForm.TopMost, forces it to true while the modal box is open, then restores the
		/// saved value. The caller's TopMost state is therefore unchanged once the box closes.
		/// </summary>
		private MsgBoxResult MessageBox(string Prompt, MsgBoxStyle Buttons = MsgBoxStyle.OkOnly)
		{
			MsgBoxResult functionReturnValue = default(MsgBoxResult);
			bool lSystemModal = ZenraraTools.MainForm.TopMost;
			ZenraraTools.MainForm.TopMost = true;
			// Passing null as the title leaves the title to MsgBox's default.
			MsgBoxResult msgBoxResult = Interaction.MsgBox(Prompt, Buttons, null);
			functionReturnValue = msgBoxResult;
			ZenraraTools.MainForm.TopMost = lSystemModal;
			return functionReturnValue;
		}

		/// <summary>
		/// A null or empty description leaves the existing caption untouched. Otherwise the tool
		/// keyed by "who" gets a caption built from "what".
		/// </summary>
		private void SetOrReplaceDescr(string who, string what)
		{
			if (!string.IsNullOrEmpty(what))
			{
				RootToolsCollection tools = this.UBar1.Tools;
				ToolBase item = tools[who];
				((ToolPropsBase)item.SharedProps).Caption = Rr.Xr(what);
			}
		}
	}
}
