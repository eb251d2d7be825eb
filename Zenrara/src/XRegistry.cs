/*
 * Moves user preferences between in-memory state and the settings object CConfig.ConfigZenrara,
 * and builds the two default parameter display styles. The in-memory state is spread over ADRAW,
 * CCurvyArrow, CSyntaxHighlight and the main window object. RegistrySaveGetAll records the
 * direction in the static Saving field and copies the general settings. It then calls six
 * per-style helpers that read that same field, and finally copies the Stan launch options. The
 * helpers must run only after Saving is set, and in this class they are private and called only
 * from RegistrySaveGetAll. UseXYZFormat rebuilds the first two ParameterStyles entries from the
 * current decimal place setting.
 */
#nullable disable annotations

using System;
using System.Text;

namespace Zenrara
{
	/// <summary>
	/// Copies user preferences in one direction between the ADRAW and highlighting globals and
	/// CConfig.ConfigZenrara. The flag passed in chooses the direction.
	/// </summary>
	internal static class XRegistry
	{
		/// <summary>
		/// Direction of the current transfer: true when writing into the config and false when
		/// loading from it. It persists between calls, so each helper sees whatever the last
		/// RegistrySaveGetAll set.
		/// </summary>
		private static bool Saving;

		/// <summary>
		/// S true copies the globals into CConfig.ConfigZenrara, and false copies the config back
		/// into the globals. Both directions run the same sequence of general settings, then
		/// highlight styles, then Stan options.
		/// </summary>
		public static void RegistrySaveGetAll(bool S)
		{
			Saving = S;
			if (S)
			{
				// Each value read here is written back by the matching line in the load branch. A
				// new setting therefore needs a line in both branches, with the same conversion.
				var withBlock = CConfig.ConfigZenrara;
				withBlock.FillColor = ADRAW.ObjectFillColor;
				withBlock.FillColor2 = ADRAW.ObjectFillColor2;
				withBlock.FillAngle = ADRAW.ObjectFillAngle;
				withBlock.FillLinearOrRadial = ADRAW.ObjectFillLinearOrRadial;
				withBlock.BorderColor = ADRAW.ObjectBorderColor;
				withBlock.BorderColor2 = ADRAW.ObjectBorderColor2;
				withBlock.BorderAngle = ADRAW.ObjectBorderAngle;
				withBlock.NameColor = ADRAW.ObjectNameColor;
				withBlock.ParameterColor = ADRAW.ObjectParameterColor;
				withBlock.Fillstyle = ADRAW.ObjectTransparency;
				// Only the four jcolors slots indexed by JCBACK, JCFORE, JCHIGH and JCSELE are
				// transferred. Other slots are left untouched in both directions.
				withBlock.CcBack = ADRAW.jcolors[(int)ADRAW.JCOLORS.JCBACK];
				withBlock.CcFore = ADRAW.jcolors[(int)ADRAW.JCOLORS.JCFORE];
				withBlock.CcHigh = ADRAW.jcolors[(int)ADRAW.JCOLORS.JCHIGH];
				withBlock.CcSele = ADRAW.jcolors[(int)ADRAW.JCOLORS.JCSELE];
				// The window state is stored as its integer enum value and cast back to
				// System.Windows.WindowState on load, so Maximized round-trips as 2.
				withBlock.Wdi_Status = Convert.ToInt32(ADRAW.prof_wdi_status);
				withBlock.Wdi_Left = ADRAW.prof_wdi_left;
				withBlock.Wdi_Top = ADRAW.prof_wdi_top;
				withBlock.Wdi_Width = ADRAW.prof_wdi_width;
				withBlock.Wdi_Height = ADRAW.prof_wdi_height;
				withBlock.Ted_CcBack = ADRAW.prof_ted_ccback;
				withBlock.Ted_CcFore = ADRAW.prof_ted_ccfore;
				withBlock.TedList_CcBack = ADRAW.prof_tedlist_ccback;
				withBlock.TedList_CcFore = ADRAW.prof_tedlist_ccfore;
				withBlock.Desc_CcBack = ADRAW.prof_desc_ccback;
				withBlock.Desc_CcFore = ADRAW.prof_desc_ccfore;
				withBlock.LabCov_Typeface = ADRAW.default_labcov_typeface;
				withBlock.LabHist_Typeface = ADRAW.default_labhist_typeface;
				withBlock.LabCov_FontSize = ADRAW.default_labcov_fontsize;
				withBlock.LabHist_Fontsize = ADRAW.default_labhist_fontsize;
				withBlock.LabHist_Bold = ADRAW.default_labhist_fontbold;
				withBlock.LabCov_Bold = ADRAW.default_labcov_fontbold;
				withBlock.LabHist_Italic = ADRAW.default_labhist_fontitalic;
				withBlock.LabHist_Forecolor = ADRAW.default_labhist_forecolor;
				withBlock.LabCov_ForeColor = ADRAW.default_labcov_forecolor;
				withBlock.LabCov_Italic = ADRAW.default_labcov_fontitalic;
				withBlock.Pfile = ADRAW.previous_filename;
				withBlock.ShortList = ADRAW.default_shortlist_checked;
				withBlock.NBackups = ADRAW.global_nbackups;
				withBlock.Touchupm = ADRAW.global_touchup_major;
				withBlock.Touchupec = ADRAW.global_touchup_every_change;
				withBlock.Syntax_PreferAsterisk = ADRAW.global_SyntaxPreferAsterisk;
				withBlock.Syntax_PreferPlus = ADRAW.global_SyntaxPreferPlus;
				withBlock.Syntax_PreferAngleBrackets = ADRAW.global_SyntaxPreferAngleBrackets;
				withBlock.Syntax_PreferParentheses = ADRAW.global_SyntaxPreferParentheses;
				withBlock.Warnings = ADRAW.global_give_warnings;
				withBlock.ShowTabs = ADRAW.global_show_tabs;
				withBlock.ShowStatusBar = ADRAW.global_show_status_bar;
				withBlock.Autoshowgraphicsoutput = ADRAW.global_AutoShowGraphicsOutput;
				withBlock.Autoshowtextoutput = ADRAW.global_AutoShowTextOutput;
				withBlock.Slings = CCurvyArrow.ShowArrowHeads;
				withBlock.DisplayAll = ADRAW.global_display_all;
				withBlock.ColorAlternative = ADRAW.global_ColorAlternative;
				withBlock.StatusBarShowFullPath = ADRAW.global_StatusBarShowFullPath;
				// InitialView is read from the main window object ADRAW.mf_wpf, so that object
				// must exist before either direction runs.
				withBlock.InitialView = ADRAW.mf_wpf.InitialView;
				withBlock.NStyles = ADRAW.nstyles;
				withBlock.Syntax_DefaultForeColor = CSyntaxHighlight.DefaultForecolor;
				withBlock.Syntax_DefaultBackColor = CSyntaxHighlight.DefaultBackcolor;
			}
			else
			{
				var withBlock1 = CConfig.ConfigZenrara;
				ADRAW.ObjectFillColor = withBlock1.FillColor;
				ADRAW.ObjectFillColor2 = withBlock1.FillColor2;
				ADRAW.ObjectFillAngle = withBlock1.FillAngle;
				ADRAW.ObjectFillLinearOrRadial = withBlock1.FillLinearOrRadial;
				ADRAW.ObjectBorderColor = withBlock1.BorderColor;
				ADRAW.ObjectBorderColor2 = withBlock1.BorderColor2;
				ADRAW.ObjectBorderAngle = withBlock1.BorderAngle;
				ADRAW.ObjectNameColor = withBlock1.NameColor;
				ADRAW.ObjectParameterColor = withBlock1.ParameterColor;
				ADRAW.ObjectTransparency = withBlock1.Fillstyle;
				ADRAW.jcolors[(int)ADRAW.JCOLORS.JCBACK] = withBlock1.CcBack;
				ADRAW.jcolors[(int)ADRAW.JCOLORS.JCFORE] = withBlock1.CcFore;
				ADRAW.jcolors[(int)ADRAW.JCOLORS.JCHIGH] = withBlock1.CcHigh;
				ADRAW.jcolors[(int)ADRAW.JCOLORS.JCSELE] = withBlock1.CcSele;
				ADRAW.prof_wdi_status = (System.Windows.WindowState)withBlock1.Wdi_Status;
				ADRAW.prof_wdi_left = withBlock1.Wdi_Left;
				ADRAW.prof_wdi_top = withBlock1.Wdi_Top;
				ADRAW.prof_wdi_width = withBlock1.Wdi_Width;
				ADRAW.prof_wdi_height = withBlock1.Wdi_Height;
				ADRAW.prof_ted_ccback = withBlock1.Ted_CcBack;
				ADRAW.prof_ted_ccfore = withBlock1.Ted_CcFore;
				ADRAW.prof_tedlist_ccback = withBlock1.TedList_CcBack;
				ADRAW.prof_tedlist_ccfore = withBlock1.TedList_CcFore;
				ADRAW.prof_desc_ccback = withBlock1.Desc_CcBack;
				ADRAW.prof_desc_ccfore = withBlock1.Desc_CcFore;
				ADRAW.default_labcov_typeface = withBlock1.LabCov_Typeface;
				ADRAW.default_labhist_typeface = withBlock1.LabHist_Typeface;
				// The font sizes are stored as they are and cast to float on load.
				ADRAW.default_labcov_fontsize = (float)withBlock1.LabCov_FontSize;
				ADRAW.default_labhist_fontsize = (float)withBlock1.LabHist_Fontsize;
				ADRAW.default_labhist_fontbold = withBlock1.LabHist_Bold;
				ADRAW.default_labcov_fontbold = withBlock1.LabCov_Bold;
				ADRAW.default_labhist_fontitalic = withBlock1.LabHist_Italic;
				ADRAW.default_labhist_forecolor = withBlock1.LabHist_Forecolor;
				ADRAW.default_labcov_forecolor = withBlock1.LabCov_ForeColor;
				ADRAW.default_labcov_fontitalic = withBlock1.LabCov_Italic;
				ADRAW.previous_filename = withBlock1.Pfile;
				ADRAW.default_shortlist_checked = withBlock1.ShortList;
				ADRAW.global_nbackups = withBlock1.NBackups;
				ADRAW.global_touchup_major = withBlock1.Touchupm;
				ADRAW.global_touchup_every_change = withBlock1.Touchupec;
				ADRAW.global_SyntaxPreferAsterisk = withBlock1.Syntax_PreferAsterisk;
				ADRAW.global_SyntaxPreferPlus = withBlock1.Syntax_PreferPlus;
				ADRAW.global_SyntaxPreferAngleBrackets = withBlock1.Syntax_PreferAngleBrackets;
				ADRAW.global_SyntaxPreferParentheses = withBlock1.Syntax_PreferParentheses;
				ADRAW.global_give_warnings = withBlock1.Warnings;
				ADRAW.global_show_tabs = withBlock1.ShowTabs;
				ADRAW.global_show_status_bar = withBlock1.ShowStatusBar;
				ADRAW.global_AutoShowGraphicsOutput = withBlock1.Autoshowgraphicsoutput;
				ADRAW.global_AutoShowTextOutput = withBlock1.Autoshowtextoutput;
				CCurvyArrow.ShowArrowHeads = withBlock1.Slings;
				ADRAW.global_display_all = withBlock1.DisplayAll;
				ADRAW.global_ColorAlternative = withBlock1.ColorAlternative;
				ADRAW.global_StatusBarShowFullPath = withBlock1.StatusBarShowFullPath;
				ADRAW.mf_wpf.InitialView = withBlock1.InitialView;
				ADRAW.nstyles = withBlock1.NStyles;
				CSyntaxHighlight.DefaultForecolor = withBlock1.Syntax_DefaultForeColor;
				CSyntaxHighlight.DefaultBackcolor = withBlock1.Syntax_DefaultBackColor;
			}

			// The six highlight styles are transferred after the general settings. Each helper
			// picks its direction from Saving rather than from its argument.
			RsgSyntaxHighlightLatent(CSyntaxHighlight.HType.HIGHLIGHT_LATENT);
			RsgSyntaxHighlightMatching(CSyntaxHighlight.HType.HIGHLIGHT_MATCHING);
			RsgSyntaxHighlightObserved(CSyntaxHighlight.HType.HIGHLIGHT_OBSERVED);
			RsgSyntaxHighlightParameters(CSyntaxHighlight.HType.HIGHLIGHT_PARAMETERS);
			RsgSyntaxHighlightUnique(CSyntaxHighlight.HType.HIGHLIGHT_UNIQUE);
			RsgSyntaxHighlightComments(CSyntaxHighlight.HType.HIGHLIGHT_COMMENTS);

			// Saving still equals S here, so the Stan launch options follow the same direction as
			// the block above.
			if (Saving)
			{
				var withBlock2 = CConfig.ConfigZenrara;
				withBlock2.StanOpenCmdStan = ADRAW.global_stanopencmdstan;
				withBlock2.StanOpenRStudio = ADRAW.global_stanopenrstudio;
				withBlock2.StanOpenFileExplorer = ADRAW.global_stanopenfileexplorer;
				withBlock2.StanOpenCommandPrompt = ADRAW.global_stanopencommandprompt;
				withBlock2.StanAskFolder = ADRAW.global_stanaskfolder;
			}
			else
			{
				var withBlock3 = CConfig.ConfigZenrara;
				ADRAW.global_stanopencmdstan = withBlock3.StanOpenCmdStan;
				ADRAW.global_stanopenrstudio = withBlock3.StanOpenRStudio;
				ADRAW.global_stanopenfileexplorer = withBlock3.StanOpenFileExplorer;
				ADRAW.global_stanopencommandprompt = withBlock3.StanOpenCommandPrompt;
				ADRAW.global_stanaskfolder = withBlock3.StanAskFolder;
			}
		}

		/// <summary>
		/// Moves eight fields between the latent entry of CSyntaxHighlight.HStyles and the
		/// Syntax_Latent_ config properties: bold, border, italic, underline, both colors and both
		/// use-color flags.
		/// </summary>
		private static void RsgSyntaxHighlightLatent(CSyntaxHighlight.HType styleType)
		{
			CSyntaxHighlight HS;

			// HStyles is indexed by the enum's integer value, so it must have an entry at
			// HIGHLIGHT_LATENT or this line throws.
			HS = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_LATENT];

			if (Saving)
			{
				var withBlock = CConfig.ConfigZenrara;
				withBlock.Syntax_Latent_bold = HS.Bold;
				withBlock.Syntax_Latent_border = HS.Border;
				withBlock.Syntax_Latent_italic = HS.Italic;
				withBlock.Syntax_Latent_underline = HS.Underline;
				withBlock.Syntax_Latent_backcolor = HS.BackColor;
				withBlock.Syntax_Latent_forecolor = HS.ForeColor;
				withBlock.Syntax_Latent_usebackcolor = HS.UseBackColor;
				withBlock.Syntax_Latent_useforecolor = HS.UseForeColor;
			}
			else
			{
				var withBlock1 = CConfig.ConfigZenrara;
				HS.Bold = withBlock1.Syntax_Latent_bold;
				HS.Border = withBlock1.Syntax_Latent_border;
				HS.Italic = withBlock1.Syntax_Latent_italic;
				HS.Underline = withBlock1.Syntax_Latent_underline;
				HS.BackColor = withBlock1.Syntax_Latent_backcolor;
				HS.ForeColor = withBlock1.Syntax_Latent_forecolor;
				HS.UseBackColor = withBlock1.Syntax_Latent_usebackcolor;
				HS.UseForeColor = withBlock1.Syntax_Latent_useforecolor;
			}
		}

		/// <summary>
		/// Same eight-field transfer as the latent helper, for the HIGHLIGHT_MATCHING entry and the
		/// Syntax_Matching_ properties.
		/// </summary>
		private static void RsgSyntaxHighlightMatching(CSyntaxHighlight.HType styleType)
		{
			CSyntaxHighlight HS;

			HS = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_MATCHING];

			if (Saving)
			{
				var withBlock = CConfig.ConfigZenrara;
				withBlock.Syntax_Matching_bold = HS.Bold;
				withBlock.Syntax_Matching_border = HS.Border;
				withBlock.Syntax_Matching_italic = HS.Italic;
				withBlock.Syntax_Matching_underline = HS.Underline;
				withBlock.Syntax_Matching_backcolor = HS.BackColor;
				withBlock.Syntax_Matching_forecolor = HS.ForeColor;
				withBlock.Syntax_Matching_usebackcolor = HS.UseBackColor;
				withBlock.Syntax_Matching_useforecolor = HS.UseForeColor;
			}
			else
			{
				var withBlock1 = CConfig.ConfigZenrara;
				HS.Bold = withBlock1.Syntax_Matching_bold;
				HS.Border = withBlock1.Syntax_Matching_border;
				HS.Italic = withBlock1.Syntax_Matching_italic;
				HS.Underline = withBlock1.Syntax_Matching_underline;
				HS.BackColor = withBlock1.Syntax_Matching_backcolor;
				HS.ForeColor = withBlock1.Syntax_Matching_forecolor;
				HS.UseBackColor = withBlock1.Syntax_Matching_usebackcolor;
				HS.UseForeColor = withBlock1.Syntax_Matching_useforecolor;
			}
		}

		/// <summary>
		/// Same eight-field transfer, for the HIGHLIGHT_OBSERVED entry and the Syntax_Observed_
		/// properties.
		/// </summary>
		private static void RsgSyntaxHighlightObserved(CSyntaxHighlight.HType styleType)
		{
			CSyntaxHighlight HS;

			HS = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_OBSERVED];

			if (Saving)
			{
				var withBlock = CConfig.ConfigZenrara;
				withBlock.Syntax_Observed_bold = HS.Bold;
				withBlock.Syntax_Observed_border = HS.Border;
				withBlock.Syntax_Observed_italic = HS.Italic;
				withBlock.Syntax_Observed_underline = HS.Underline;
				withBlock.Syntax_Observed_backcolor = HS.BackColor;
				withBlock.Syntax_Observed_forecolor = HS.ForeColor;
				withBlock.Syntax_Observed_usebackcolor = HS.UseBackColor;
				withBlock.Syntax_Observed_useforecolor = HS.UseForeColor;
			}
			else
			{
				var withBlock1 = CConfig.ConfigZenrara;
				HS.Bold = withBlock1.Syntax_Observed_bold;
				HS.Border = withBlock1.Syntax_Observed_border;
				HS.Italic = withBlock1.Syntax_Observed_italic;
				HS.Underline = withBlock1.Syntax_Observed_underline;
				HS.BackColor = withBlock1.Syntax_Observed_backcolor;
				HS.ForeColor = withBlock1.Syntax_Observed_forecolor;
				HS.UseBackColor = withBlock1.Syntax_Observed_usebackcolor;
				HS.UseForeColor = withBlock1.Syntax_Observed_useforecolor;
			}
		}

		/// <summary>
		/// Same eight-field transfer, for the HIGHLIGHT_PARAMETERS entry and the Syntax_Parameters_
		/// properties.
		/// </summary>
		private static void RsgSyntaxHighlightParameters(CSyntaxHighlight.HType styleType)
		{
			CSyntaxHighlight HS;

			HS = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_PARAMETERS];

			if (Saving)
			{
				var withBlock = CConfig.ConfigZenrara;
				withBlock.Syntax_Parameters_bold = HS.Bold;
				withBlock.Syntax_Parameters_border = HS.Border;
				withBlock.Syntax_Parameters_italic = HS.Italic;
				withBlock.Syntax_Parameters_underline = HS.Underline;
				withBlock.Syntax_Parameters_backcolor = HS.BackColor;
				withBlock.Syntax_Parameters_forecolor = HS.ForeColor;
				withBlock.Syntax_Parameters_usebackcolor = HS.UseBackColor;
				withBlock.Syntax_Parameters_useforecolor = HS.UseForeColor;
			}
			else
			{
				var withBlock1 = CConfig.ConfigZenrara;
				HS.Bold = withBlock1.Syntax_Parameters_bold;
				HS.Border = withBlock1.Syntax_Parameters_border;
				HS.Italic = withBlock1.Syntax_Parameters_italic;
				HS.Underline = withBlock1.Syntax_Parameters_underline;
				HS.BackColor = withBlock1.Syntax_Parameters_backcolor;
				HS.ForeColor = withBlock1.Syntax_Parameters_forecolor;
				HS.UseBackColor = withBlock1.Syntax_Parameters_usebackcolor;
				HS.UseForeColor = withBlock1.Syntax_Parameters_useforecolor;
			}
		}

		/// <summary>
		/// Same eight-field transfer, for the HIGHLIGHT_UNIQUE entry and the Syntax_Unique_
		/// properties.
		/// </summary>
		private static void RsgSyntaxHighlightUnique(CSyntaxHighlight.HType styleType)
		{
			CSyntaxHighlight HS;

			HS = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_UNIQUE];

			if (Saving)
			{
				var withBlock = CConfig.ConfigZenrara;
				withBlock.Syntax_Unique_bold = HS.Bold;
				withBlock.Syntax_Unique_border = HS.Border;
				withBlock.Syntax_Unique_italic = HS.Italic;
				withBlock.Syntax_Unique_underline = HS.Underline;
				withBlock.Syntax_Unique_backcolor = HS.BackColor;
				withBlock.Syntax_Unique_forecolor = HS.ForeColor;
				withBlock.Syntax_Unique_usebackcolor = HS.UseBackColor;
				withBlock.Syntax_Unique_useforecolor = HS.UseForeColor;
			}
			else
			{
				var withBlock1 = CConfig.ConfigZenrara;
				HS.Bold = withBlock1.Syntax_Unique_bold;
				HS.Border = withBlock1.Syntax_Unique_border;
				HS.Italic = withBlock1.Syntax_Unique_italic;
				HS.Underline = withBlock1.Syntax_Unique_underline;
				HS.BackColor = withBlock1.Syntax_Unique_backcolor;
				HS.ForeColor = withBlock1.Syntax_Unique_forecolor;
				HS.UseBackColor = withBlock1.Syntax_Unique_usebackcolor;
				HS.UseForeColor = withBlock1.Syntax_Unique_useforecolor;
			}
		}

		/// <summary>
		/// Same eight-field transfer, for the HIGHLIGHT_COMMENTS entry and the Syntax_Comments_
		/// properties.
		/// </summary>
		private static void RsgSyntaxHighlightComments(CSyntaxHighlight.HType styleType)
		{
			CSyntaxHighlight HS;

			HS = CSyntaxHighlight.HStyles[(int)CSyntaxHighlight.HType.HIGHLIGHT_COMMENTS];

			if (Saving)
			{
				var withBlock = CConfig.ConfigZenrara;
				withBlock.Syntax_Comments_bold = HS.Bold;
				withBlock.Syntax_Comments_border = HS.Border;
				withBlock.Syntax_Comments_italic = HS.Italic;
				withBlock.Syntax_Comments_underline = HS.Underline;
				withBlock.Syntax_Comments_backcolor = HS.BackColor;
				withBlock.Syntax_Comments_forecolor = HS.ForeColor;
				withBlock.Syntax_Comments_usebackcolor = HS.UseBackColor;
				withBlock.Syntax_Comments_useforecolor = HS.UseForeColor;
			}
			else
			{
				var withBlock1 = CConfig.ConfigZenrara;
				HS.Bold = withBlock1.Syntax_Comments_bold;
				HS.Border = withBlock1.Syntax_Comments_border;
				HS.Italic = withBlock1.Syntax_Comments_italic;
				HS.Underline = withBlock1.Syntax_Comments_underline;
				HS.BackColor = withBlock1.Syntax_Comments_backcolor;
				HS.ForeColor = withBlock1.Syntax_Comments_forecolor;
				HS.UseBackColor = withBlock1.Syntax_Comments_usebackcolor;
				HS.UseForeColor = withBlock1.Syntax_Comments_useforecolor;
			}
		}

		/// <summary>
		/// Builds a pattern of the letter, a dot, then the letter repeated once per decimal place
		/// in ADRAW.prof_decimal_places_general. For example, 'x' with 3 places gives "x.xxx".
		/// </summary>
		private static string XYZFormat(char letter)
		{
			int startingDecimalPlace = ADRAW.prof_decimal_places_general;
			// A negative setting is treated as 0 and gives "x." with nothing after the dot.
			// StringBuilder.Append(char, count) would throw on a negative count.
			if (startingDecimalPlace < 0)
				startingDecimalPlace = 0;
			
			StringBuilder format = new StringBuilder($"{letter}.");
			format.Append(letter, startingDecimalPlace);

			return format.ToString();
		}

		/// <summary>
		/// Uses y patterns for endogenous_means and x patterns for exogenous_nomeans, Paths and
		/// Covariances, and leaves endogenous_nomeans empty. The display name comes from
		/// ClassLibrary1.Rr.Xr.
		/// </summary>
		internal static ADRAW.Styletype ParameterStyleUnstandardized()
		{
			ADRAW.Styletype unstandardized_style = new ADRAW.Styletype
			{
				Name = ClassLibrary1.Rr.Xr("81_Unstandardized estimates"),
				exogenous_nomeans = XYZFormat('x'),
				endogenous_nomeans = "",
				endogenous_means = XYZFormat('y'),
				Paths = XYZFormat('x'),
				Covariances = XYZFormat('x')
			};

			// exogenous_means joins a y pattern and an x pattern. With 2 places, a "," separator
			// gives "y.yy, x.xx", and any other separator gives "y.yy; x.xx".
			if (Module1c.ParameterFormatListSeparator() == ",")
			{
				unstandardized_style.exogenous_means = XYZFormat('y') + ", " + XYZFormat('x');
			}
			else
			{
				unstandardized_style.exogenous_means = XYZFormat('y') + "; " + XYZFormat('x');
			}

			return unstandardized_style;
		}

		/// <summary>
		/// Leaves both exogenous fields empty and uses z patterns for the endogenous fields, Paths
		/// and Covariances, so with 2 places each of those holds "z.zz".
		/// </summary>
		internal static ADRAW.Styletype ParameterStyleStandardized()
		{
			ADRAW.Styletype standardized_style = new ADRAW.Styletype
			{
				Name = ClassLibrary1.Rr.Xr("82_Standardized estimates"),
				exogenous_nomeans = "",
				exogenous_means = "",
				endogenous_nomeans = XYZFormat('z'),
				endogenous_means = XYZFormat('z'),
				Paths = XYZFormat('z'),
				Covariances = XYZFormat('z')
			};

			return standardized_style;
		}

		/// <summary>
		/// Refreshes the two built-in styles so they pick up the current decimal place count. Later
		/// entries in ParameterStyles keep their order after them.
		/// </summary>
		internal static void UseXYZFormat()
		{
			// A non-empty list has its first two entries removed before the rebuild, and an empty
			// list just receives the two styles. RemoveRange(0, 2) needs at least two entries
			// present.
			if (CConfig.ConfigZenrara.ParameterStyles.Count != 0)
			{
				CConfig.ConfigZenrara.ParameterStyles.RemoveRange(0, 2);
			}

			// Inserting at 0 and then at 1 puts the unstandardized style first and the
			// standardized style second.
			CConfig.ConfigZenrara.ParameterStyles.Insert(0, ParameterStyleUnstandardized());
			CConfig.ConfigZenrara.ParameterStyles.Insert(1, ParameterStyleStandardized());
		}
	} // end of XRegistry
}
