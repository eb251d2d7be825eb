/*
 * Handles the toolbar of the specification search form and the actions its buttons start: drawing
 * modes, running the search, showing or hiding arrows, the summary grid, printing, copying,
 * decimal places, and the plot and options windows. UBar1_ToolClick dispatches on the clicked
 * tool's key. The inToolClick flag makes a click that arrives while another is still being handled
 * return at once. Most push-style tools are unchecked after acting, so they can be clicked again.
 * DefInstance lazily creates the shared form, and the Test methods read the grid or check a tool
 * by key.
 */
#pragma warning disable CS0108
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using System.Xml.Serialization;
using ClassLibrary1;
using Microsoft.VisualBasic;
using Zenrara;

namespace Zenrara.NSSpecSearch
{
	public partial class FrmSpecSearch : System.Windows.Forms.Form, ClassLibrary1.Rr.IZenraraForm
	{
		/// <summary>
		/// A new form is built when none exists or the previous one was disposed, so callers always
		/// get a usable instance.
		/// </summary>
		public static FrmSpecSearch DefInstance
		{
			get
			{
				if (m_vb6FormDefInstance == null || m_vb6FormDefInstance.IsDisposed)
				{
					// The flag is raised only for the span in which the constructor runs.
					m_InitializingDefInstance = true;
					m_vb6FormDefInstance = new FrmSpecSearch();
					m_InitializingDefInstance = false;
				}
				return m_vb6FormDefInstance;
			}
			set
			{
				m_vb6FormDefInstance = value;
			}
		}
		
		internal C1.Win.C1FlexGrid.C1FlexGrid GetGrid()
		{
			return Grid1;
		}
		
		public string TestGetGridEntry(int row, int column)
		{
			// Convert.ToString turns an empty cell (null) into an empty string.
			object tmp = Grid1[row, column];
			string returnValue = Convert.ToString(tmp);
			return returnValue;
		}
		
		public double TestGetGridEntryDouble(int row, int column)
		{
			// An empty cell gives 0, and text that is not a number throws FormatException.
			object tmp = Grid1[row, column];
			double returnValue = Convert.ToDouble(tmp);
			return returnValue;
		}
		
		public int TestGetGridNumberOfRows()
		{
			int returnValue = Grid1.Rows.Count;
			return returnValue;
		}
		
		public int TestGetGridNumberOfColumns()
		{
			int returnValue = Grid1.Cols.Count;
			return returnValue;
		}
		
		public void TestToolBarClick(string key)
		{
			RootToolsCollection localTools = UBar1.Tools;
			// The cast throws if the key names a tool that is not a StateButtonTool, and the
			// lookup fails if the key is unknown.
			StateButtonTool localStateButtonTool = (StateButtonTool)localTools[key];
			localStateButtonTool.Checked = true;
		}
		
		private void SetUpToolbarForHelp()
		{
			
			try
			{
				// The result of the help call is discarded; any exception is passed to the general
				// handler instead of escaping.
				bool tmp = Su.ShowHelpByFileName("SpecializedSearch.htm");
			}
			catch (System.Exception exc)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(exc);
			}
		}
		
		/// <summary>
		/// Leaves neither drawing mode checked, then lets HighlightOrNot act on that state.
		/// </summary>
		private void OptionOff()
		{
			StateButtonTool value = (StateButtonTool)UBar1.Tools["toolDrawRequired"];
			value.Checked = false;
			StateButtonTool value2 = (StateButtonTool)UBar1.Tools["toolDrawOptional"];
			value2.Checked = false;
			HighlightOrNot();
		}
		
		private void UBar1_ToolClick(System.Object sender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
		{
			// Re-entry guard, cleared in the finally block below so one failed click does not
			// block later ones.
			if (inToolClick)
			{
				return;
			}
			inToolClick = true;
			
			try
			{
				// Tools that are not state buttons are ignored.
				if (e.Tool is StateButtonTool)
				{
					StateButtonTool localToggle = (StateButtonTool)e.Tool;
					
					string Arrow = localToggle.Key;
					string ToolKey = Arrow;
					switch (ToolKey)
					{
						case "toolDrawOptional": 
							ShowOrHideAll(true);
							// The two drawing buttons act as a pair; turning one on turns the
							// other off before highlighting is recomputed.
							StateButtonTool specalized_search = (StateButtonTool)UBar1.Tools["toolDrawRequired"];
							specalized_search.Checked = false;
							HighlightOrNot();
							break;
						case "toolDrawRequired": 
							ShowOrHideAll(true);
							StateButtonTool SpecAlizedHelp = (StateButtonTool)UBar1.Tools["toolDrawOptional"];
							SpecAlizedHelp.Checked = false;
							HighlightOrNot();
							break;
						case "toolRun": 
							localToggle.Checked = false;
							OptionOff();
							// Optional arrows are counted here, before NOptional is read in the
							// condition below.
							CountTheOptionalArrows();
							DefInstance.DisplayInputDisableOutput();
							// With an empty diagram the user is told so and no search runs.
							if (Pd.PDElements.Count == 0)
							{
								ClassLibrary1.Rr.XrMsgBox("There is no path diagram to search.", MsgBoxStyle.SystemModal);
							}
							else if ((ModSpecSearch.NOptional != 0 || ModSpecSearch.Default_Algorithm == ModSpecSearch.ALG_ALLSUBSETS) && !DefInstance.AnyConstrainedOptionalArrows())
							{
								// Old results are invalidated first, so nothing stale is shown if
								// the search fails.
								ModSpecSearch.SpecSearch.InvalidateResults();
								// The toolbar is disabled for the length of the search and
								// re-enabled in the finally block even if the search throws; that
								// exception then reaches the outer catch.
								UBar1.Enabled = false;
								try
								{
									BranchBound.DoBranchBound();
								}
								finally
								{
									UBar1.Enabled = true;
								}
								// With a best-N limit, or any algorithm other than all subsets,
								// the AIC sum option is disabled and a checked sum choice falls
								// back to raw.
								if (ModSpecSearch.Current_NBest > 0 || ModSpecSearch.Current_Algorithm != ModSpecSearch.ALG_ALLSUBSETS)
								{
									FrmOptions.DefInstance._optionAIC_sum1.Enabled = false;
									if (FrmOptions.DefInstance._optionAIC_sum1.Checked)
									{
										FrmOptions.DefInstance._optionAIC_raw.Checked = true;
									}
								}
								else
								{
									FrmOptions.DefInstance._optionAIC_sum1.Enabled = true;
								}
							}
							break;
						case "toolShowAll": 
							localToggle.Checked = false;
							ShowOrHideAll(true);
							break;
						case "toolHideAll": 
							localToggle.Checked = false;
							OptionOff();
							ShowOrHideAll(false);
							break;
						case "toolSummary": 
							// The tool's new checked state chooses between restoring the window
							// with the grid and saving its size and hiding the grid.
							DoToolSummaryClick(localToggle.Checked);
							break;
						case "toolDecrease": 
							localToggle.Checked = false;
							IncrementDecimalPlaces(-1);
							break;
						case "toolIncrease": 
							localToggle.Checked = false;
							IncrementDecimalPlaces(1);
							break;
						case "toolShortList": 
							if (localToggle.Checked)
							{
								// A checked tool asks for list 1, an unchecked one for list 2.
								ShortOrLongList(1);
							}
							else
							{
								ShortOrLongList(2);
							}
							break;
						case "toolPlot": 
							if (localToggle.Checked)
							{
								// Drawing modes are switched off before the plot is shown.
								OptionOff();
								FrmPlot.DefInstance.MakeVisible();
							}
							else
							{
								FrmPlot.DefInstance.MakeInvisible();
							}
							break;
						case "toolOptions": 
							if (localToggle.Checked)
							{
								OptionOff();
								FrmOptions.DefInstance.FireTimer();
								// The options form is shown modeless with this form as owner, then
								// TopMost is reapplied from the keep-on-top setting.
								FrmOptions.DefInstance.Show(this);
								TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
							}
							else
							{
								FrmOptions.DefInstance.Hide();
							}
							break;
						case "toolDisplay": 
							localToggle.Checked = false;
							HandleGridCellDoubleClick();
							break;
						case "toolCopy": 
							CopyGridToClipboard();
							localToggle.Checked = false;
							break;
						case "toolPreview": 
							// TopMost is dropped while a dialog or print preview is open so it is
							// not hidden behind this window, then restored from the keep-on-top
							// setting.
							TopMost = false;
							// The preview dialog is used only once the form has loaded; before
							// that the grid is printed without any dialog.
							if (formLoaded)
							{
								bool localPrintGrid = Grid1.PrintGrid(ClassLibrary1.Rr.Xr("/ss /F"), C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog);
							}
							else
							{
								bool localPrintGrid1 = Grid1.PrintGrid(ClassLibrary1.Rr.Xr("/ss /F"), C1.Win.C1FlexGrid.PrintGridFlags.None);
							}
							TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
							localToggle.Checked = false;
							break;
						case "toolPrint": 
							TopMost = false;
							// PrintShowDialog decides whether the user sees a print dialog first.
							bool localPrintGrid100 = Grid1.PrintGrid(ClassLibrary1.Rr.Xr("/ss /F"), PrintShowDialog ? C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog : C1.Win.C1FlexGrid.PrintGridFlags.None);
							TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
							localToggle.Checked = false;
							break;
						case "toolHelpAbout": 
							TopMost = false;
							// A new About form is created for each click and shown modally.
							ClassLibrary1.Formclass_frmAbout FrmAbout = new ClassLibrary1.Formclass_frmAbout();
							FrmAbout.ShowDialog(this);
							TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
							localToggle.Checked = false;
							break;
						case "toolHelpContents": 
							SetUpToolbarForHelp();
							localToggle.Checked = false;
							break;
					}
				}
			}
			catch (System.Exception exc)
			{
				// Errors from any case are routed to the general handler.
				GEHandlerModule.GEHandler(exc);
			}
			finally
			{
				inToolClick = false;
			}
		}
		
		public void DoToolSummaryClick(bool TF)
		{
			MakeFormRespectRegistry(TF);
			StateButtonTool value = (StateButtonTool)UBar1.Tools["toolPreview"];
			// Preview is enabled only while the summary tool is checked.
			value.SharedProps.Enabled = TF;
		}
		
		private void CopyGridToClipboard()
		{
			string clipString = Grid1.Clip;
			// Passing true keeps the copied text on the clipboard after the application exits.
			Clipboard.SetDataObject(clipString, true);
		}
		
		public void HighlightOrNot()
		{
			bool localChecked = ((StateButtonTool)UBar1.Tools["toolDrawOptional"]).Checked;
			if (localChecked || ((StateButtonTool)UBar1.Tools["toolDrawRequired"]).Checked)
			{
				Pd.PopAllButtons();
			}
		}
		
		public void IncrementDecimalPlaces(int K)
		{
			// The checked addition throws on int overflow. An out-of-range result is ignored: 12 +
			// 1 = 13 or 0 - 1 = -1 leaves the setting unchanged.
			int N = checked(CConfigSpecSearch.ConfigSpecSearch.DecimalPlaces + K);
			if (N >= 0 && N <= 12)
			{
				CHourGlass waitCursor = new CHourGlass();
				CConfigSpecSearch.ConfigSpecSearch.DecimalPlaces = N;
				// The reformatter is created and disposed at once, so its work is done in its
				// constructor and Dispose.
				using (new CReformatter())
				{
				}
				// Restore is not in a finally block, so an exception while reformatting leaves the
				// wait cursor in place.
				waitCursor.Restore();
			}
		}
		
		public void NotTooSmall()
		{
			
			// Enforces a minimum size of 380 by 190; any exception is swallowed.
			try
			{
				if (Width < 380)
				{
					Width = 380;
				}
				if (Height < 190)
				{
					Height = 190;
				}
			}
			catch (System.Exception)
			{
			}
		}
		
		private void MakeFormRespectRegistry(bool show)
		{
			if (show)
			{
				try
				{
					// The current size is the default, and each read sits in its own try, so a
					// failed read keeps that dimension.
					Width = Convert.ToInt32(ClassLibrary1.Rr.RegSettings.GetSettingD("Unchangeable", "WW", Width));
				}
				catch
				{
				}
				try
				{
					Height = Convert.ToInt32(ClassLibrary1.Rr.RegSettings.GetSettingD("Unchangeable", "WH", Height));
				}
				catch
				{
				}
				try
				{
					// Restored values are clamped to the minimum size.
					NotTooSmall();
				}
				catch
				{
				}
				
				Grid1.Visible = true;
			}
			else
			{
				// Clamping before saving means the stored size is never below the minimum.
				NotTooSmall();
				
				ClassLibrary1.Rr.RegSettings.SaveSettingD("Unchangeable", "WW", (double)Width);
				ClassLibrary1.Rr.RegSettings.SaveSettingD("Unchangeable", "WH", (double)Height);
				Grid1.Visible = false;
			}
		}
		
		public void ShowColorDialog()
		{
			optionalColorDialog.Color = ModSpecSearch.DrawingColorFromHex(ModSpecSearch.MagicDrawingColorHexString);
			// The dialog result is not checked. On Cancel the dialog keeps the color it was given,
			// so the current color is applied again.
			DialogResult localShowDialog = optionalColorDialog.ShowDialog();
			SetMagicColor(ModSpecSearch.HexFromDrawingColor(optionalColorDialog.Color));
		}
		
		public void SetMagicColor(string color)
		{
			// The module color is set before both redraws so they use it, and only then is it
			// saved to the configuration.
			ModSpecSearch.MagicDrawingColorHexString = color;
			ModSpecSearch.SpecSearch.RedrawOptional();
			Pd.DiagramRedrawDiagram();
			CConfigSpecSearch.ConfigSpecSearch.OptionalColor = color;
		}
	}
}
