/*
 * Handles the main form's toolbar commands and the windows they open. A toolbar click handler
 * guards against re-entry and compares the clicked state button's key against a series of strings.
 * Matches lead to grid printing, grid commands, saving variable results, the options, results,
 * compile and help windows, and a Python-module query path. Results are saved as tab-separated
 * Unicode text, built from heading and result arrays read through g. The compile window is created
 * on first use and reused after that, being reinitialized each time it is shown.
 */
using Zenrara;
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using AD;
using CyveTia;
using ClassLibrary1;
using Infragistics.Win.UltraWinToolbars;

namespace Zenrara.NSBayes
{
	public partial class frmMain : Form
	{
		/// <summary>
		/// Assigning this property detaches the Closing, CompileClick and Closed handlers from the
		/// previous editor before storing the new one and attaching them to it. Assigning null only
		/// detaches, and reassigning the same editor never leaves it subscribed twice. The
		/// Synchronized attribute makes the setter lock on this form instance.
		/// </summary>
		private EditorForBayesEstimands theBayesEstimandEditor
		{
			[DebuggerNonUserCode]
			get
			{
				return c185362afdfd824ad77191dd22acc5dd2;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode]
			set
			{
				if (c185362afdfd824ad77191dd22acc5dd2 != null)
				{
					c185362afdfd824ad77191dd22acc5dd2.Closing -= theBayesEstimandEditor_iClosing;
					c185362afdfd824ad77191dd22acc5dd2.CompileClick -= theBayesEstimandEditor_iCompileClick;
					c185362afdfd824ad77191dd22acc5dd2.Closed -= theBayesEstimandEditor_iClosed;
				}
				c185362afdfd824ad77191dd22acc5dd2 = value;
				if (c185362afdfd824ad77191dd22acc5dd2 != null)
				{
					c185362afdfd824ad77191dd22acc5dd2.Closing += theBayesEstimandEditor_iClosing;
					c185362afdfd824ad77191dd22acc5dd2.CompileClick += theBayesEstimandEditor_iCompileClick;
					c185362afdfd824ad77191dd22acc5dd2.Closed += theBayesEstimandEditor_iClosed;
				}
			}
		}

		/// <summary>
		/// Creates the compile window only on the first call and sets this form as its Owner. Every
		/// later call reinitializes that same window with the message and rcode before showing it,
		/// and Refresh repaints it at once.
		/// </summary>
		internal void reflect_on_w_compile(string ErrorMessageForTheErrorLogFormNULLOmits, int rcode)
		{
			if (c16d58ae8916c7e16d650973594afbc70 == null)
			{
				c16d58ae8916c7e16d650973594afbc70 = new compile_ced_w();
				c16d58ae8916c7e16d650973594afbc70.Owner = this;
			}
			c16d58ae8916c7e16d650973594afbc70.Reinitialize(ErrorMessageForTheErrorLogFormNULLOmits, rcode);
			c16d58ae8916c7e16d650973594afbc70.Show();
			c16d58ae8916c7e16d650973594afbc70.Refresh();
		}

		/// <summary>
		/// Hides the window instead of disposing it, so the next reflect_on_w_compile reuses it.
		/// Does nothing if the window was never created.
		/// </summary>
		internal void Unload_compile_ced_w()
		{
			if (c16d58ae8916c7e16d650973594afbc70 != null)
			{
				c16d58ae8916c7e16d650973594afbc70.Hide();
			}
		}

		internal void set_vr_ST_to_invisible()
		{
			cb63ecc7edd0af31a76e4afced77ddd80 = true;
			cdb2be371ccd01de6ee5a5f19c09aff7b.SharedProps.Visible = false;
		}

		/// <summary>
		/// Writes nothing when the dialog is cancelled or returns an empty file name.
		/// </summary>
		private void s_Variable_Results()
		{
			string fileName = null;
			SaveFileDialog saveFileDialog = new SaveFileDialog();
			saveFileDialog.Filter = Su.Macro(mr.xmr(158962), Rr.Xr(mr.xmr(159035)));
			saveFileDialog.RestoreDirectory = true;
			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				string fileName2 = saveFileDialog.FileName;
				fileName = fileName2;
				if (!string.IsNullOrEmpty(fileName))
				{
					reflect_on_file(saveFileDialog.FileName);
				}
			}
		}

		/// <summary>
		/// FileMode.Create truncates any existing file. If the file cannot be opened, the error is
		/// reported with the prefix text and the method returns before anything is written.
		/// </summary>
		private void reflect_on_file(string s_bF_id)
		{
			string xr = Rr.Xr(mr.xmr(159086));
			string text = Su.Macro(xr, s_bF_id);
			FileStream fileStream = null;
			StreamWriter streamWriter = null;
			try
			{
				fileStream = new FileStream(s_bF_id, FileMode.Create);
				streamWriter = new StreamWriter(fileStream, Encoding.Unicode);
			}
			catch (Exception ex)
			{
				reflect_on_error(text, ex);
				return;
			}
			try
			{
				// Headings are read from index 1 upward. With g.vr_first_row = 3, headings 1, 2
				// and 3 are written tab-separated and followed by one line break. When
				// g.vr_first_row is 0, no header line is written.
				for (int num2 = 0; num2 < g.vr_first_row; num2++)
				{
					streamWriter.Write(g.vr_heading[num2 + 1].GetText());
					if (num2 == g.vr_first_row - 1)
					{
						streamWriter.WriteLine();
					}
					else
					{
						streamWriter.Write('\t');
					}
				}
				// Each data value is followed by a tab, and a line break is written only when the
				// column index equals g.vr_nvar - 1, so each block ends its own row whatever
				// the heading count.
				for (int num3 = 0; num3 < g.vr_nblk; num3++)
				{
					for (int num2 = 0; num2 < g.vr_nvar; num2++)
					{
						streamWriter.Write(g.vr_result[num3, num2]);
						if (num2 == g.vr_nvar - 1)
						{
							streamWriter.WriteLine();
						}
						else
						{
							streamWriter.Write('\t');
						}
					}
				}
			}
			catch (Exception ex3)
			{
				reflect_on_error(text, ex3);
			}
			finally
			{
				// Closing the StreamWriter also closes fileStream. This runs whether the writes
				// succeed or fail.
				streamWriter.Close();
			}
		}

		/// <summary>
		/// The message box shows the prefix, then a separator string, then the exception's message.
		/// </summary>
		private void reflect_on_error(string msg_prefix, Exception ex)
		{
			string text = msg_prefix;
			string xr = mr.xmr(2291);
			string message = ex.Message;
			string text2 = text + xr + message;
			MessageBox.Show(text2);
		}

		/// <summary>
		/// In query mode the method goes straight to parse_python_parameter. Otherwise it prepares
		/// the module and makes the submenu tool visible, which hide_t_compile_submenu later hides
		/// again.
		/// </summary>
		internal void Query_for_Python_module()
		{
			if (g.psp_state.query_mode)
			{
				parse_python_parameter();
			}
			else
			{
				Py.prepare_to_call_python_module();
				c0732f202cbba9edd13254ace7f2f2e3b.SharedProps.Visible = true;
			}
		}

		internal void hide_t_compile_submenu()
		{
			c0732f202cbba9edd13254ace7f2f2e3b.SharedProps.Visible = false;
		}

		/// <summary>
		/// Marks the run as query-driven and zeroes several g counters and the message buffers
		/// before preparing the module. It then copies psp_state.ced_nselowks into
		/// g.xsm_compile_result, hides the submenu and shows the compile window with rcode 3.
		/// </summary>
		internal void parse_python_parameter()
		{
			g.runPython_called_by_query = true;
			g.c_dnr_command_name = 0;
			g.z_pow10_of_estimate = 0;
			g.st_execution_time = 0L;
			g.Set_input_and_output_layers_before_lw_update = 0;
			g.fr_output_wFile_id = 0;
			solve_general_problems_m_mod.set_bFDD_er_message_buffers_to_nullstring();
			Py.prepare_to_call_python_module();
			int ced_nselowks = g.psp_state.ced_nselowks;
			g.xsm_compile_result = ced_nselowks;
			bool passed_displaycheck = checkfor_passed_querystring_display();
			g.jcP(c55b37cd3b3d7917ae0c8b2ae69e6f3d0, false);
			g.aw_.set_files_to_undefined();
			hide_t_compile_submenu();
			reflect_on_w_compile(Rr.Xr(mr.xmr(159252)), 3);
		}

		/// <summary>
		/// The inToolClick flag makes any ToolClick raised while an action is running return at
		/// once. The finally block resets the flag even after an exception, which GEHandler
		/// receives.
		/// </summary>
		private void create_clik_ToolClick(object eventSender, ToolClickEventArgs eventArgs)
		{
			if (inToolClick)
			{
				return;
			}
			inToolClick = true;
			try
			{
				ToolBase sub = eventArgs.Tool;
				// Only StateButtonTool clicks are acted on, and the first key that matches wins.
				// Almost every branch ends with g.jcP(stateButtonTool, false).
				if (sub is StateButtonTool)
				{
					sub = eventArgs.Tool;
					StateButtonTool stateButtonTool = (StateButtonTool)sub;
					string key = ((Infragistics.Shared.KeyedSubObjectBase)stateButtonTool).Key;
					string text = key;
					if (text == mr.xmr(153466))
					{
						scss(Grid1, C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog);
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153477))
					{
						scss(Grid1, C1.Win.C1FlexGrid.PrintGridFlags.ShowPageSetupDialog);
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153502))
					{
						g.apply_grid_command1(Grid1);
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157901))
					{
						s_Variable_Results();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(121274))
					{
						frmOptions.DefInstance.Show(this);
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153523))
					{
						g.apply_grid_command2(Grid1);
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157438))
					{
						show_results_form();
						clear_grid_selection();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153555))
					{
						set_w_compile_ced_w_to_Owner();
						clear_grid_selection();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157472))
					{
						g.run_tool_command1();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157503))
					{
						perform_tool_action1();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157449))
					{
						perform_tool_action2();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(149003))
					{
						perform_tool_action3();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153574))
					{
						shift_display(1);
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153601))
					{
						shift_display(-1);
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153647) || text == mr.xmr(122918))
					{
						HelpHelper.ShowByControl(this, mr.xmr(159370));
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(153628))
					{
						g.run_tool_command2();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157808))
					{
						checkfor_passed_querystring_display();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157669))
					{
						parse_python_parameter();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(122264))
					{
						g.tool_request_flag = true;
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(157542))
					{
						// When code editing is not allowed, nothing runs and g.jcP is not called.
						if (CustomCode.IsCodeEditingAllowed(true))
						{
							edit_custom_code();
							g.jcP(stateButtonTool, false);
						}
					}
					else if (text == mr.xmr(151980))
					{
						solve_general_problems_m_mod.run_tool_command();
						g.jcP(stateButtonTool, false);
					}
					else if (text == mr.xmr(159345))
					{
						// The only branch that does not call g.jcP afterward.
						perform_tool_action4();
					}
				}
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
			finally
			{
				inToolClick = false;
			}
		}

		/// <summary>
		/// Row and Col set to -1 leave the grid with no current cell.
		/// </summary>
		private void clear_grid_selection()
		{
			Grid1.Row = -1;
			Grid1.Col = -1;
		}

		/// <summary>
		/// Reads from g.aw_.Grid1, not directly from this form's Grid1. Convert.ToString turns a
		/// null cell into an empty string.
		/// </summary>
		public string TestGetGridEntry(int row, int column)
		{
			string entry = Convert.ToString(g.aw_.Grid1[row, column]);
			return entry;
		}

		public void TestToolBarClick(string key)
		{
			// Throws InvalidCastException when the tool under that key is not a StateButtonTool.
			StateButtonTool stateButtonTool = (StateButtonTool)UBar1.Tools[key];
			stateButtonTool.Checked = true;
		}

		private void scss(C1.Win.C1FlexGrid.C1FlexGrid myGrid_ps, C1.Win.C1FlexGrid.PrintGridFlags flags_gridrow_gridcol)
		{
			// The print header is a resource text, a separator and a macro expanded with the
			// selected tab's caption, so the printout names the visible tab.
			string text = Rr.Xr(mr.xmr(159377));
			string text2 = text;
			string text3 = text2;
			string xr = mr.xmr(2347);
			string xmr = mr.xmr(159424);
			TabPage selectedTab = TabControl1.SelectedTab;
			string obj = selectedTab.Text;
			string text4 = Rr.XrMacro(xmr, obj);
			text2 = text3 + xr + text4;
			bool num = myGrid_ps.PrintGrid(mr.xmr(155943), flags_gridrow_gridcol, text2, "");
		}

		private void show_results_form()
		{
			// Reinitializing before Show refreshes the results window's content on every open.
			g.results_form.reinitialize();
			g.results_form.Show();
		}

		internal void set_w_compile_ced_w_to_Owner()
		{
			// Clears and then reassigns Owner after showing the surface, so it ends up owned by
			// this form whatever its previous owner was.
			set_vr_ST_to_visible();
			((Control)c186fbeaa9b3766fe546c120e974c0196.form_surface()).Show();
			((Form)c186fbeaa9b3766fe546c120e974c0196.form_surface()).Owner = null;
			((Form)c186fbeaa9b3766fe546c120e974c0196.form_surface()).Owner = this;
		}
	}
}
