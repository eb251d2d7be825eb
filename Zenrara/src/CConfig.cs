/*
 * Holds all user settings as public properties with defaults, saved as indented JSON in one file
 * and read back at startup. Properties without a value in the file keep their initializer
 * defaults. Colors are kept mostly as strings, with a few legacy settings as packed integers. The
 * static ConfigZenrara instance is loaded once when the type is first used, and WriteConfiguration
 * writes that instance back.
 */
using ClassLibrary1;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using Color = System.Windows.Media.Color;
using FontStyle = System.Drawing.FontStyle;

namespace Zenrara
{
	internal class CConfig
	{
		public double BorderAngle { get; set; } = Module1_wpf.DefaultBorderAngle();
		/// <summary>
		/// Colors are stored as strings made by StringFromWindowsMediaColor, so they appear in the
		/// file as text, not as structured color objects.
		/// </summary>
		public string BorderColor { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultBorderColor());
		public string BorderColor2 { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultBorderColor2());
		/// <summary>
		/// Sizes are kept in pixels, converted from half an inch when the object is built, not when
		/// it is used.
		/// </summary>
		public double BoxHeight { get; set; } = MODULE2.PixelsFromInches(0.5);
		public double BoxWidth { get; set; } = MODULE2.PixelsFromInches(0.5);

		public double EllipseHeight { get; set; } = MODULE2.PixelsFromInches(0.5);
		public double EllipseWidth { get; set; } = MODULE2.PixelsFromInches(0.5);
		public double FillAngle { get; set; } = Module1_wpf.DefaultFillAngle();
		public string FillColor { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultFillColor());
		public string FillColor2 { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultFillColor2());
		public int FillLinearOrRadial { get; set; } = 0;
		public double Fillstyle { get; set; } = 1;
		public int NStyles { get; set; } = 2;
		public string NameColor { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultNameColor());
		/// <summary>
		/// The default is the working directory at the moment the object is constructed. It is not
		/// the program folder.
		/// </summary>
		public string PDViewerPath { get; set; } = Directory.GetCurrentDirectory();
		public string ParameterColor { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Module1_wpf.DefaultParameterColor());

		public bool IsDataFocus { get; set; } = false;

		/// <summary>
		/// Each syntax category has a back color, a fore color and style flags. Colors use the
		/// #AARRGGBB form, so "#FF006400" is fully opaque with red 00, green 64 and blue 00.
		/// </summary>
		public string Syntax_Comments_backcolor { get; set; } = "#FFDCDCDC";
		public bool Syntax_Comments_bold { get; set; } = false;
		public bool Syntax_Comments_border { get; set; } = false;
		public string Syntax_Comments_forecolor { get; set; } = "Uninitialized";
		public bool Syntax_Comments_italic { get; set; } = false;
		public bool Syntax_Comments_underline { get; set; } = false;
		public bool Syntax_Comments_usebackcolor { get; set; } = false;
		public bool Syntax_Comments_useforecolor { get; set; } = true;
		public string Syntax_DefaultBackColor { get; set; } = "#FFFFFFFF";
		public string Syntax_DefaultForeColor { get; set; } = "#FF000000";
		public string Syntax_Latent_backcolor { get; set; } = "#FFDCDCDC";
		public bool Syntax_Latent_bold { get; set; } = false;
		public bool Syntax_Latent_border { get; set; } = false;
		public string Syntax_Latent_forecolor { get; set; } = "#FFFF0000";
		public bool Syntax_Latent_italic { get; set; } = false;
		public bool Syntax_Latent_underline { get; set; } = false;
		public bool Syntax_Latent_usebackcolor { get; set; } = false;
		public bool Syntax_Latent_useforecolor { get; set; } = false;
		public string Syntax_Matching_backcolor { get; set; } = "#FFDCDCDC";
		public bool Syntax_Matching_bold { get; set; } = false;
		public bool Syntax_Matching_border { get; set; } = false;
		public string Syntax_Matching_forecolor { get; set; } = "#FFDCDCDC";
		public bool Syntax_Matching_italic { get; set; } = false;
		public bool Syntax_Matching_underline { get; set; } = false;
		public bool Syntax_Matching_usebackcolor { get; set; } = true;
		public bool Syntax_Matching_useforecolor { get; set; } = false;
		public string Syntax_Observed_backcolor { get; set; } = "#FFDCDCDC";
		public bool Syntax_Observed_bold { get; set; } = false;
		public bool Syntax_Observed_border { get; set; } = false;
		public string Syntax_Observed_forecolor { get; set; } = "#FF0000FF";
		public bool Syntax_Observed_italic { get; set; } = false;
		public bool Syntax_Observed_underline { get; set; } = false;
		public bool Syntax_Observed_usebackcolor { get; set; } = false;
		public bool Syntax_Observed_useforecolor { get; set; } = false;
		public string Syntax_Parameters_backcolor { get; set; } = "#FFDCDCDC";
		public bool Syntax_Parameters_bold { get; set; } = false;
		public bool Syntax_Parameters_border { get; set; } = false;
		public string Syntax_Parameters_forecolor { get; set; } = "#FF006400";
		public bool Syntax_Parameters_italic { get; set; } = false;
		public bool Syntax_Parameters_underline { get; set; } = false;
		public bool Syntax_Parameters_usebackcolor { get; set; } = false;
		public bool Syntax_Parameters_useforecolor { get; set; } = false;
		public bool Syntax_PreferAngleBrackets { get; set; } = true;
		public bool Syntax_PreferAsterisk { get; set; } = false;
		public bool Syntax_PreferParentheses { get; set; } = false;
		public bool Syntax_PreferPlus { get; set; } = true;
		public string Syntax_Unique_backcolor { get; set; } = "#FFDCDCDC";
		public bool Syntax_Unique_bold { get; set; } = false;
		public bool Syntax_Unique_border { get; set; } = false;
		public string Syntax_Unique_forecolor { get; set; } = "#FFC0C0C0";
		public bool Syntax_Unique_italic { get; set; } = false;
		public bool Syntax_Unique_underline { get; set; } = false;
		public bool Syntax_Unique_usebackcolor { get; set; } = false;
		public bool Syntax_Unique_useforecolor { get; set; } = false;

		public bool Autoshowgraphicsoutput { get; set; } = true;
		public bool Autoshowtextoutput { get; set; } = false;

		/// <summary>
		/// The Cc colors are strings, but the Desc_, Ted_ and TedList_ colors below are VB packed
		/// integers.
		/// </summary>
		public string CcBack { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Colors.White);

		public string CcFore { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Colors.Black);

		public string CcHigh { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Colors.Red);
		public string CcSele { get; set; } = Module1_wpf.StringFromWindowsMediaColor(Colors.Blue);
		public string CmdStanLocation { get; set; } = "";
		public bool ColorAlternative { get; set; } = false;
		/// <summary>
		/// Information.RGB puts red in the low byte, so (192,192,192) gives 192 + 192*256 +
		/// 192*65536 = 12632256.
		/// </summary>
		public int Desc_CcBack { get; set; } = Microsoft.VisualBasic.Information.RGB(192, 192, 192);
		public int Desc_CcFore { get; set; } = Microsoft.VisualBasic.Information.RGB(0, 0, 0);

		public bool DisplayAll { get; set; } = false;

		public string InitialView { get; set; } = "pathdiagram";

		public bool LabCov_Bold { get; set; } = false;
		public double LabCov_FontSize { get; set; } = 8;
		public int LabCov_ForeColor { get; set; } = 0;
		public bool LabCov_Italic { get; set; } = false;
		public string LabCov_Typeface { get; set; } = CPDBox.SafeFace;

		public bool LabHist_Bold { get; set; } = false;

		public double LabHist_Fontsize { get; set; } = 8;
		public int LabHist_Forecolor { get; set; } = 0;
		public bool LabHist_Italic { get; set; } = false;

		public string LabHist_Typeface { get; set; } = CPDBox.SafeFace;
		public int NBackups { get; set; } = 2;
		public string Pfile { get; set; } = "";
		public string RStudioLocation { get; set; } = "C:\\Program Files\\RStudio\\bin";

		public int ShortList { get; set; } = 0;

		public bool ShowStatusBar { get; set; } = true;

		public bool ShowTabs { get; set; } = true;

		public bool Slings { get; set; } = true;

		public bool StanAskFolder { get; set; } = false;
		public bool StanOpenCmdStan { get; set; } = false;
		public bool StanOpenCommandPrompt { get; set; } = false;
		public bool StanOpenFileExplorer { get; set; } = true;
		public bool StanOpenRStudio { get; set; } = false;
		public bool StatusBarShowFullPath { get; set; } = false;

		public int Ted_CcBack { get; set; } = Microsoft.VisualBasic.Information.RGB(192, 192, 192);
		public int Ted_CcFore { get; set; } = Microsoft.VisualBasic.Information.RGB(0, 0, 0);

		public int TedList_CcBack { get; set; } = Microsoft.VisualBasic.Information.RGB(192, 192, 192);
		public int TedList_CcFore { get; set; } = Microsoft.VisualBasic.Information.RGB(0, 0, 0);

		public bool Touchupec { get; set; } = false;

		public bool Touchupm { get; set; } = true;
		public bool Warnings { get; set; } = true;

		/// <summary>
		/// The default is capped at the primary screen, so on a screen 600 pixels high the window
		/// starts 600 high rather than 705.
		/// </summary>
		public double Wdi_Height { get; set; } = Math.Min(705.0, System.Windows.SystemParameters.PrimaryScreenHeight);

		// Window geometry related properties
		public double Wdi_Left { get; set; } = 0;

		/// <summary>
		/// The WindowState is stored as its integer value, and Normal is 0.
		/// </summary>
		public int Wdi_Status { get; set; } = Convert.ToInt32(System.Windows.WindowState.Normal);

		public double Wdi_Top { get; set; } = 0;

		public double Wdi_Width { get; set; } = Math.Min(827.0, System.Windows.SystemParameters.PrimaryScreenWidth);
		public ZenraraFont Afont { get; set; } = new ZenraraFont();
		/// <summary>
		/// The color is kept as a signed ARGB integer, so black is stored as -16777216
		/// (0xFF000000).
		/// </summary>
		public int FontColor { get; set; } = System.Drawing.Color.Black.ToArgb();
		public int LabHeight { get; set; } = -1;

		public int LabWidth { get; set; } = -1;

		public string VersionsRecordOptions { get; set; } = "0";

		// Data form rectangle
		public Rectangle RectangleDataVariables { get; set; } = new Rectangle(100, 100, 300, 400);
		// Model variables form
		public Rectangle RectangleModelVariables { get; set; } = new Rectangle(100, 100, 300, 400);
		// Parameters form
		public Rectangle RectangleParameters { get; set; } = new Rectangle(100, 100, 300, 400);

		/// <summary>
		/// These lists start empty and are filled with built-in entries by the constructor.
		/// </summary>
		public List<string> AmwFileHistory { get; set; } = [];
		public List<CSyntaxTheme> SyntaxThemes { get; set; } = [];
		public List<ADRAW.Styletype> ParameterStyles { get; set; } = [];

		/// <summary>
		/// The folder string and the file name are joined with no separator, so the folder returned
		/// must already end in one.
		/// </summary>
		private static readonly string ConfigFilePath = ClassLibrary1.Su.GetConfigFilesFolder() + "Zenrara.ZenraraConfig2";
		/// <summary>
		/// This runs during static initialization, in field order. It needs ConfigFilePath, which
		/// is declared above it, to be set first; if the two were swapped, the path would still be
		/// null when the file is read.
		/// </summary>
		public static CConfig ConfigZenrara = GetConfiguration();

		/// <summary>
		/// The serializer also uses this constructor when loading. The default styles and themes
		/// therefore exist before the JSON values are applied.
		/// </summary>
		public CConfig()
		{
			ParameterStyles.Add(XRegistry.ParameterStyleUnstandardized());
			ParameterStyles.Add(XRegistry.ParameterStyleStandardized());
			SyntaxThemes.Add(CreateBuiltInLightTheme());
			SyntaxThemes.Add(CreateBuiltInDarkTheme());
		}

		private static CSyntaxTheme CreateBuiltInLightTheme()
		{
			// The theme name comes from Rr.Xr. All token categories share one grey back color,
			// while the default back color is white.
			CSyntaxTheme Temp = new CSyntaxTheme(Rr.Xr("12193_Light"));
			string BackColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Color.FromArgb(255, 220, 220, 220));
			Temp.DefaultForeColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.Black);
			Temp.DefaultBackColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.White);
			Temp.LatentForeColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.Red);
			Temp.LatentBackColor = BackColor;
			Temp.UniqueForeColor = Module1_wpf.StringFromWindowsMediaColor(Color.FromArgb(255, 192, 192, 192));
			Temp.UniqueBackColor = BackColor;
			Temp.ObservedForeColor = Module1_wpf.StringFromWindowsMediaColor(Color.FromArgb(255, 0, 0, 255));
			Temp.ObservedBackColor = BackColor;
			Temp.ParametersForeColor = Module1_wpf.StringFromWindowsMediaColor(Color.FromArgb(255, 0, 100, 00));
			Temp.ParametersBackColor = BackColor;
			Temp.MatchingForeColor = Module1_wpf.StringFromWindowsMediaColor(Color.FromArgb(255, 220, 220, 220));
			Temp.MatchingBackColor = BackColor;
			Temp.CommentsForeColor = Module1_wpf.StringFromWindowsMediaColor(Color.FromArgb(255, 0, 200, 0));
			Temp.CommentsBackColor = BackColor;
			return Temp;
		}

		private static CSyntaxTheme CreateBuiltInDarkTheme()
		{
			CSyntaxTheme Temp = new CSyntaxTheme(Rr.Xr("12194_Dark"));
			// Token categories share a teal back color, while the default background is a darker
			// blue (0,0,66).
			string BackColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Color.FromArgb(255, 0, 102, 102));
			Temp.DefaultForeColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.LightGoldenrodYellow);
			Temp.DefaultBackColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Color.FromArgb(255, 0, 0, 66));
			Temp.LatentForeColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.Red);
			Temp.LatentBackColor = BackColor;
			Temp.UniqueForeColor = Module1_wpf.StringFromWindowsMediaColor(Color.FromArgb(255, 145, 145, 0));
			Temp.UniqueBackColor = BackColor;
			Temp.ObservedForeColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.Orange);
			Temp.ObservedBackColor = BackColor;
			Temp.ParametersForeColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.LightCyan);
			Temp.ParametersBackColor = BackColor;
			Temp.MatchingForeColor = Module1_wpf.StringFromWindowsMediaColor(System.Windows.Media.Colors.Gray);
			Temp.MatchingBackColor = BackColor;
			Temp.CommentsForeColor = Module1_wpf.StringFromWindowsMediaColor(Color.FromArgb(255, 0, 255, 0));
			Temp.CommentsBackColor = BackColor;
			return Temp;
		}

		/// <summary>
		/// The result is never null from a missing file or a failed read: both fall back to a new
		/// object with the built-in defaults. No file is written here.
		/// </summary>
		internal static CConfig GetConfiguration()
		{
			if (File.Exists(ConfigFilePath))
			{
				try
				{
					var json = File.ReadAllText(ConfigFilePath);
					// With default System.Text.Json options, names match case-sensitively, so a
					// renamed property loses its saved value. List properties found in the file
					// replace the lists the constructor filled, rather than being added to them.
					CConfig Temp1 = System.Text.Json.JsonSerializer.Deserialize<CConfig>(json);
					return Temp1;
				}
				catch (Exception exc)
				{
					// A read or parse failure is only logged. The next WriteConfiguration then
					// overwrites the bad file with defaults plus any changes made since.
					ClassLibrary1.LogWriter.WriteLog("Exception in GetConfiguration" + Environment.NewLine + exc.Message);
					CConfig Temp2 = new CConfig();
					return Temp2;
				}
			}
			else
			{
				CConfig Temp3 = new CConfig();
				return Temp3;
			}
		}

		/// <summary>
		/// Saves only the static ConfigZenrara instance, and overwrites the file without a backup. I/O
		/// exceptions reach the caller.
		/// </summary>
		internal static void WriteConfiguration()
		{
			// Indented output keeps the file readable and editable by hand; GetConfiguration reads
			// it either way.
			var options = new System.Text.Json.JsonSerializerOptions { WriteIndented = true };
			string jsonString = System.Text.Json.JsonSerializer.Serialize(ConfigZenrara, options);
			File.WriteAllText(ConfigFilePath, jsonString);
		}
	}
}
