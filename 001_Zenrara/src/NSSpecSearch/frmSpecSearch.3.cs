#pragma warning disable CS0108
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using System.Xml.Serialization;
using ClassLibrary1;
using XmlPersistence;
using Microsoft.VisualBasic;
using Zenrara.EngineU;
using Zenrara.RandomU;
using Zenrara.BayesU.Plot;
using Zenrara;
using Zenrara.AppViewer;

namespace Zenrara.NSSpecSearch
{
	public partial class frmSpecSearch : System.Windows.Forms.Form, ClassLibrary1.Rr.IZenraraForm
	{
		public static frmSpecSearch DefInstance
		{
			get
			{
				// A disposed instance is replaced, so closing the window does not leave callers
				// holding a dead form. The flag is set only while the constructor runs.
				if (c5d2b18d057af4ff5933a5ec0ecc17bab == null || c5d2b18d057af4ff5933a5ec0ecc17bab.IsDisposed)
				{
					cb5fdf2575d4c028cd83f87c3dcd132b8 = true;
					c5d2b18d057af4ff5933a5ec0ecc17bab = new frmSpecSearch();
					cb5fdf2575d4c028cd83f87c3dcd132b8 = false;
				}
				return c5d2b18d057af4ff5933a5ec0ecc17bab;
			}
			set
			{
				c5d2b18d057af4ff5933a5ec0ecc17bab = value;
			}
		}
		
		internal C1.Win.C1FlexGrid.C1FlexGrid GetGrid()
		{
			return Grid1;
		}
		
		public string TestGetGridEntry(int row, int column)
		{
			object tmp = Grid1[row, column];
			string returnValue = Convert.ToString(tmp);
			return returnValue;
		}
		
		public double TestGetGridEntryDouble(int row, int column)
		{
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
			StateButtonTool localStateButtonTool = (StateButtonTool)localTools[key];
			localStateButtonTool.Checked = true;
		}
		
		private void SetUpToolbarForHelp()
		{
			
			try
			{
				bool tmp = Su.ShowHelpByFileName("SpecializedSearch.htm");
			}
			catch (System.Exception exc)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(exc);
			}
		}
		
		private void OptionOff()
		{
			StateButtonTool value = (StateButtonTool)UBar1.Tools["TBAR_SPECIALIZED_HELP"];
			value.Checked = false;
			StateButtonTool value2 = (StateButtonTool)UBar1.Tools["TBAR_SPECIALIZED_SEARCH"];
			value2.Checked = false;
			HighlightOrNot();
		}
		
		private void UBar1_ToolClick(System.Object sender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
		{
			// Re-entrancy guard: setting Checked on a state button inside this handler raises
			// ToolClick again, and the nested call must do nothing. The finally block clears the
			// flag even when an action throws.
			if (c3bbe1e27ef1a095aaaa230e4f30d0fff)
			{
				return;
			}
			c3bbe1e27ef1a095aaaa230e4f30d0fff = true;
			
			try
			{
				if (e.Tool is StateButtonTool)
				{
					StateButtonTool localToggle = (StateButtonTool)e.Tool;
					
					string Arrow = localToggle.Key;
					string ToolKey = Arrow;
					switch (ToolKey)
					{
						case "TBAR_SPECIALIZED_SEARCH": 
							// The path diagram is saved to its file before the view changes, so
							// edits are on disk first.
							Pd.PDElements.SaveToFile(pd.pathNameForPD);
							ShowOrHideAll(true);
							// The two specialized buttons act as a pair; turning one on turns the
							// other off before highlighting is recomputed.
							StateButtonTool specalized_search = (StateButtonTool)UBar1.Tools["TBAR_SPECIALIZED_HELP"];
							specalized_search.Checked = false;
							HighlightOrNot();
							break;
						case "TBAR_SPECIALIZED_HELP": 
							Pd.PDElements.SaveToFile(pd.pathNameForPD);
							ShowOrHideAll(true);
							StateButtonTool SpecAlizedHelp = (StateButtonTool)UBar1.Tools["TBAR_SPECIALIZED_SEARCH"];
							SpecAlizedHelp.Checked = false;
							HighlightOrNot();
							break;
						case "tbar_perform_search": 
							// Action buttons are state buttons too, so they are unchecked at once
							// to behave like push buttons.
							localToggle.Checked = false;
							OptionOff();
							CountTheOptionalArrows();
							DefInstance.DisplayInputDisableOutput();
							if (Pd.PDElements.Count == 0)
							{
								ClassLibrary1.Rr.XrMsgBox("There is no path diagram to search.", MsgBoxStyle.SystemModal);
							}
							else if ((g.NumberOfOptionalArrows != 0 || g.SearchMode == 2) && !DefInstance.AnyConstrainedOptionalArrows())
							{
								pd.InvalidateResults();
								// The toolbar is disabled for the search so no other tool can
								// start while it runs, then re-enabled afterwards.
								UBar1.Enabled = false;
								SpecSearchModule.DoSpecificationSearch();
								UBar1.Enabled = true;
								// With constraints present, or any estimation mode other than 2,
								// the AIC sum option is disabled and a checked sum choice falls
								// back to raw.
								if (g.NumberOfConstraints > 0 || g.EstimationMode != 2)
								{
									frmOptions.DefInstance._optionAIC_sum1.Enabled = false;
									if (frmOptions.DefInstance._optionAIC_sum1.Checked)
									{
										frmOptions.DefInstance._optionAIC_raw.Checked = true;
									}
								}
								else
								{
									frmOptions.DefInstance._optionAIC_sum1.Enabled = true;
								}
							}
							break;
						case "tbar_showall": 
							localToggle.Checked = false;
							ShowOrHideAll(true);
							break;
						case "tbar_hideall": 
							localToggle.Checked = false;
							OptionOff();
							ShowOrHideAll(false);
							break;
						case "tbar_summary": 
							DoToolSummaryClick(localToggle.Checked);
							break;
						case "tbar_decimals_down": 
							localToggle.Checked = false;
							IncrementDecimalPlaces(-1);
							break;
						case "tbar_decimals_up": 
							localToggle.Checked = false;
							IncrementDecimalPlaces(1);
							break;
						case "tbar_shortlist": 
							if (localToggle.Checked)
							{
								ShortOrLongList(1);
							}
							else
							{
								ShortOrLongList(2);
							}
							break;
						case "tbar_plot": 
							if (localToggle.Checked)
							{
								OptionOff();
								frmPlot.DefInstance.MakeVisible();
							}
							else
							{
								frmPlot.DefInstance.MakeInvisible();
							}
							break;
						case "tbar_run": 
							localToggle.Checked = false;
							c5212c8098eeeb2fc984d15b527760c1e();
							break;
						case "tbar_options": 
							if (localToggle.Checked)
							{
								OptionOff();
								frmOptions.DefInstance.FireTimer();
								frmOptions.DefInstance.Show(this);
								TopMost = AlwaysOnTop.CheckState == CheckState.Checked;
								SpecSearchModule.PositionForm(frmOptions.DefInstance);
							}
							else
							{
								frmOptions.DefInstance.Hide();
							}
							break;
						case "tbar_copy": 
							CopyGridToClipboard();
							localToggle.Checked = false;
							break;
						case "tbar_info": 
							// TopMost is dropped while a dialog or print preview is open so it is
							// not hidden behind this window, then restored from the AlwaysOnTop
							// box.
							TopMost = false;
							if (cc757e91b5a50362186eaecd085548fb1)
							{
								bool localPrintGrid = Grid1.PrintGrid(ClassLibrary1.Rr.Xr("/ss /F"), C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog);
							}
							else
							{
								bool localPrintGrid1 = Grid1.PrintGrid(ClassLibrary1.Rr.Xr("/ss /F"), C1.Win.C1FlexGrid.PrintGridFlags.None);
							}
							TopMost = AlwaysOnTop.CheckState == CheckState.Checked;
							localToggle.Checked = false;
							break;
						case "tbar_tabular": 
							TopMost = false;
							bool localPrintGrid100 = Grid1.PrintGrid(ClassLibrary1.Rr.Xr("/ss /F"), C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog);
							TopMost = AlwaysOnTop.CheckState == CheckState.Checked;
							localToggle.Checked = false;
							break;
						case "tbar_about": 
							TopMost = false;
							ClassLibrary1.Formclass_frmAbout FrmAbout = new ClassLibrary1.Formclass_frmAbout();
							FrmAbout.ShowDialog(this);
							TopMost = AlwaysOnTop.CheckState == CheckState.Checked;
							localToggle.Checked = false;
							break;
						case "tbar_helppath": 
						case "tbar_contents": 
							SetUpToolbarForHelp();
							localToggle.Checked = false;
							break;
						case "tbar_object_editor": 
							ContextHelper.ShowByContextID(c26076b97aa95afe24abad6b642efdcdf.ToString());
							break;
						case "tbar_highlight": 
						case "Highlight": 
							ToggleHighlightingOnAndOff();
							HighlightOrNot();
							break;
						case "Color": 
							ShowColorDialog();
							break;
						case "Save": 
							Pd.FileSave();
							break;
					}
				}
			}
			catch (System.Exception exc)
			{
				GEHandlerModule.GEHandler(exc);
			}
			finally
			{
				c3bbe1e27ef1a095aaaa230e4f30d0fff = false;
			}
		}
		
		private void ToggleHighlightingOnAndOff()
		{
			
		}
		
		/// <summary>
		/// Shows or hides the grid and enables printing only while the summary is shown.
		/// </summary>
		public void DoToolSummaryClick(bool TF)
		{
			MakeFormRespectRegistry(TF);
			StateButtonTool value = (StateButtonTool)UBar1.Tools["tbar_info"];
			value.SharedProps.Enabled = TF;
		}
		
		private void CopyGridToClipboard()
		{
			string clipString = Grid1.Clip;
			Clipboard.SetDataObject(clipString, true);
		}
		
		/// <summary>
		/// Arrows are highlighted when either specialized button is checked, otherwise all
		/// highlighting is cleared.
		/// </summary>
		public void HighlightOrNot()
		{
			bool localChecked = ((StateButtonTool)UBar1.Tools["TBAR_SPECIALIZED_SEARCH"]).Checked;
			if (localChecked || ((StateButtonTool)UBar1.Tools["TBAR_SPECIALIZED_HELP"]).Checked)
			{
				Pd.PopAllButtons();
				pd.HighlightArrows();
			}
			else
			{
				pd.HighlightNothing();
			}
		}
		
		public void IncrementDecimalPlaces(int K)
		{
			// checked arithmetic throws on overflow instead of wrapping. Only results from 0 to 12
			// are stored, so stepping from 12 up or 0 down is ignored; for example 3 + 1 = 4 is
			// saved as "4".
			int N = checked(g.ZenraraDecPlacesFromRegistry + K);
			if (N >= 0 && N <= 12)
			{
				WaitCursor waitCursor = new WaitCursor();
				g.ZenraraDecPlacesFromRegistry = N;
				ClassLibrary1.Rr.RegSettings.SaveSetting_Renamed("Unchangeable", "dp", System.Convert.ToString(g.ZenraraDecPlacesFromRegistry));
				// Dispose is not in a finally block, so an exception while saving leaves the wait
				// cursor in place.
				waitCursor.Dispose();
			}
		}
		
		/// <summary>
		/// Enforces a minimum size of 380 by 190; any exception from resizing is swallowed.
		/// </summary>
		public void NotTooSmall()
		{
			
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
			// Each stored dimension is read in its own try, so a bad width value still lets the
			// height load. The current size is the default when nothing is stored.
			if (show)
			{
				try
				{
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
					NotTooSmall();
				}
				catch
				{
				}
				
				Grid1.Visible = true;
			}
			else
			{
				// The size is clamped before saving, so a value below the minimum is never
				// written.
				NotTooSmall();
				
				ClassLibrary1.Rr.RegSettings.SaveSettingD("Unchangeable", "WW", (double)Width);
				ClassLibrary1.Rr.RegSettings.SaveSettingD("Unchangeable", "WH", (double)Height);
				Grid1.Visible = false;
			}
		}
		
		public void ShowColorDialog()
		{
			c4bb8cd8b3806c51263849ce396e9fee8.Color = ClassLibrary1.Rr.MagicColor_STR_TO_COL(ClassLibrary1.Rr.MagicColor);
			DialogResult localShowDialog = c4bb8cd8b3806c51263849ce396e9fee8.ShowDialog();
			// The colour is saved whatever button closed the dialog; on Cancel it keeps the colour
			// loaded at the start, so the stored value does not change.
			SetMagicColor(ClassLibrary1.Rr.COLOR_TO_B(c4bb8cd8b3806c51263849ce396e9fee8.Color));
		}
		
		/// <summary>
		/// Updates the highlight colour, redraws optional arrows and keeps the choice for later
		/// sessions.
		/// </summary>
		public void SetMagicColor(string color)
		{
			ClassLibrary1.Rr.MagicColor = color;
			pd.RedrawOptional();
			ClassLibrary1.Rr.RegSettings.SaveSetting_Renamed("Unchangeable", "mc", ClassLibrary1.Rr.MagicColor);
		}
	}
}
