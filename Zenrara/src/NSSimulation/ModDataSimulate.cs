/*
 * Entry points and helpers for the data simulation window. They open the window only once, ask for
 * a base output file name, pass the chosen options to a CDataSimulator before starting the fit,
 * and read the list and decimal separators from the current culture. The save dialog's folder and
 * filter choice are stored in the shared CConfig settings.
 */
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using ClassLibrary1;
using SyleLia;
using Zenrara.NSSimulation;

using System.Diagnostics;

namespace Zenrara.NSSimulation
{
	internal static class ModDataSimulate
	{
		
		public const int NUMBEROFFILES_MANY = 0;
		public const int NUMBEROFFILES_ONE = 1;
		
		public const int WHICHFILES_OBSERVEDONLY = 0;
		public const int WHICHFILES_ALL = 1;
		
		const short LOCALE_SDECIMAL = 0x0E;
		const short LOCALE_SLIST = 0xC;
		
		
		
		
		/// <summary>
		/// Returns its argument unchanged.
		/// </summary>
		public static string Noxr(string S)
		{
			return S;
		}
		
		
		public const bool EstimateMeans = true;

		public static void DataSimulateMain()
		{
	
            // Data simulation runs inside the main program: it is already running when its window is open
            // (another process of the same name is another main window, or under Mono any program).
            if (FrmDataSimulationMain.DefInstance.Visible)
            {
                Interaction.MsgBox(Noxr("The Data Simulation program is already running."), MsgBoxStyle.SystemModal, null);
            }
            else
                FrmDataSimulationMain.DefInstance.ShowDialog();
            
		}
		
		/// <summary>
		/// Resets progress, then asks for the file name; a cancelled dialog returns an empty name
		/// and nothing runs. The options must be set before RunModel, because writing happens in
		/// the fit callbacks.
		/// </summary>
		public static void RunModelAndWriteSamples(CDataSimulator DataSimulator, int NFiles, int[] SampleSizes)
		{
			FrmDataSimulationMain.DefInstance.Flood(0, 1);
			var saveDir = System.IO.Directory.GetCurrentDirectory();
			string szBaseFileName = GetFileName();
			// Restores the working directory in case the save dialog changed it.
			System.IO.Directory.SetCurrentDirectory(saveDir);
			if (!string.IsNullOrEmpty(szBaseFileName)) 
			{
                DataSimulator.SetObservedVariablesonly(FrmDataSimulationMain.DefInstance.OptionWhichVariables_ObservedOnly.Checked);
                DataSimulator.SetNFiles(NFiles);
                DataSimulator.SetSampleSizes(SampleSizes);
                DataSimulator.SetBaseFileName(szBaseFileName);
                DataSimulator.RunModel();
				
			}
		}
		
		
		

        /// <summary>
        /// Returns the chosen path, or an empty string on cancel. It stores the filter index and
        /// the chosen folder in the shared config in memory.
        /// </summary>
        static string GetFileName()
        {
            FrmDataSimulationMain.DefInstance.SaveFileDialog1.InitialDirectory = CConfig.DataSimulationConfig.OutputPath;
            FrmDataSimulationMain.DefInstance.SaveFileDialog1.DefaultExt = ".txt";
            FrmDataSimulationMain.DefInstance.SaveFileDialog1.Title = "Base file name for random samples";
            FrmDataSimulationMain.DefInstance.SaveFileDialog1.Filter = "IBM SPSS Statistics (*.sav)|*.sav|Text (*.txt)|*.txt";
            FrmDataSimulationMain.DefInstance.SaveFileDialog1.FilterIndex = CConfig.DataSimulationConfig.FilterIndex;
            FrmDataSimulationMain.DefInstance.SaveFileDialog1.CheckPathExists = true;
            FrmDataSimulationMain.DefInstance.SaveFileDialog1.InitialDirectory = "";
            
            if (FrmDataSimulationMain.DefInstance.SaveFileDialog1.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
            {
                return "";
            }

            string FileName;
            FileName = FrmDataSimulationMain.DefInstance.SaveFileDialog1.FileName;
            CConfig.DataSimulationConfig.FilterIndex = FrmDataSimulationMain.DefInstance.SaveFileDialog1.FilterIndex;
            var X0B = new CPathDivide(FileName);

            CConfig.DataSimulationConfig.OutputPath = X0B.Directory;
            return FileName;

        }

		
		
		
		
		
		public static string LocaleListSeparator()
		{
			
			string @string = LocaleInfo(12);
			return @string;
		}
		
		public static string LocaleDecimalSeparator()
		{
			
			string @string = LocaleInfo(14);
			// A separator that is not exactly one character is reported but still returned.
			if (@string.Length != 1)
			{
				
				Interaction.MsgBox("Failed to obtain decimal separator", MsgBoxStyle.SystemModal, null);
			}
			return @string;
		}
		
		/// <summary>
		/// The user's list separator (12) or decimal separator (14), from the current culture.
		/// </summary>
		public static string LocaleInfo(int lctype)
		{
			var culture = System.Globalization.CultureInfo.CurrentCulture;
			// Only 12 selects the list separator; any other value gives the decimal separator.
			return lctype == LOCALE_SLIST ? culture.TextInfo.ListSeparator : culture.NumberFormat.NumberDecimalSeparator;
		}
	}
}
