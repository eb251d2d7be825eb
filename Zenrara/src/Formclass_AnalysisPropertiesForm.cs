/*
 * Backs the analysis-properties window, whose check boxes, radio buttons and text boxes hold the
 * estimation, numerical, bias, output, bootstrap, permutation and random-number settings. These
 * settings move three ways. DollarSubstitute pushes them into a ZenraraEngine before a run.
 * DollarWriteAmw writes them as "$key" and "$key=value" lines ending in "EndDollar". DollarReadAmw
 * parses such lines back into the controls and the model list. Numeric boxes are normalized by a
 * FillIn method when they lose focus or get Return; the document is then marked dirty and the
 * change logged. Closing only hides the form, so the instance and its settings outlive the close.
 */
using System;

using SyleLia;
using Zenrara;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using static Zenrara.M.View;
using static Zenrara.M.View.AnalysisProperties;
using ClassLibrary1;
using System.Globalization;

namespace Zenrara
{
	partial class Formclass_AnalysisPropertiesForm
	{

		/// <summary>
		/// Passed to both help helpers at the end of the class, together with the selected tab or
		/// the sender.
		/// </summary>
		const string HelpPrefix = "ag-ap-";
		/// <summary>
		/// Assigned by DollarWriteAmw and left pointing at that writer afterwards; the model block
		/// at the end of DollarWriteAmw writes through its parameter instead.
		/// </summary>
		private CZenraraStreamWriter dwZenraraWriter = null;

		/// <summary>
		/// While this is false, the TextChanged, CheckStateChanged and CheckedChanged handlers
		/// below return at once. Being readonly, it can only be set by a constructor.
		/// </summary>
		private readonly bool MeIsConstructed = false;
		/// <summary>
		/// Set true at the end of the Load handler.
		/// </summary>
		private bool MeIsLoaded = false;
		
		/// <summary>
		/// Key code left by CloseOnCancel after each KeyDown. Escape is stored as Keys.None, and
		/// the KeyPress handler uses that to swallow the matching character.
		/// </summary>
		private Keys prKeyCode;
		/// <summary>
		/// True only inside FixupDecimalPoints, so the TextChanged handlers don't reparse the text
		/// that method writes.
		/// </summary>
		private bool FixingUpDecimalPoints;
		
		/// <summary>
		/// Parsed copies of Crit1Text, Crit2Text and ModsText, kept by the TextChanged handlers and
		/// by DollarReadAmw. Blank or unparsable text gives 0 here (see DoubleValueZeroDefault),
		/// and FixupDecimalPoints redraws the boxes from these values.
		/// </summary>
		private double Crit1TextDouble;
		private double Crit2TextDouble;
		private double ModsTextDouble;
		/// <summary>
		/// Reads the check box through the shared ADRAW.AnalysisPropertiesForm reference, not
		/// through this instance; Indeterminate counts as false.
		/// </summary>
		internal bool IsEstimatingMeans()
		{
			return ADRAW.AnalysisPropertiesForm.MeansInterceptsCheck.CheckState == CheckState.Checked;
		}
		

		/// <summary>
		/// Rewrites the three boxes from the cached doubles with Strings.Format and an empty
		/// format, giving the general numeric form in the current culture; Refresh repaints each
		/// box at once. Setting Text raises TextChanged, but with the flag set those handlers
		/// return. The cached doubles therefore stay the source and are not replaced by a reparse
		/// of the redrawn text.
		/// </summary>
		public void FixupDecimalPoints()
		{
			FixingUpDecimalPoints = true;
			
            Crit1Text.Text = Strings.Format(Crit1TextDouble, "");
            Crit1Text.Refresh();
            Crit2Text.Text = Strings.Format(Crit2TextDouble, "");
            Crit2Text.Refresh();
            ModsText.Text = Strings.Format(ModsTextDouble, "");
			ModsText.Refresh();

			FixingUpDecimalPoints = false;
		}
      
        /// <summary>
        /// Copies the form into the engine with one setter call per setting. Of the discrepancy
        /// options, only the checked one triggers a call. Text values are parsed only when
        /// non-blank, so a blank box means that setter is not called at all. Parsing uses int.Parse
        /// and double.Parse in the current culture, which throw on text that the FillIn methods
        /// have not normalized.
        /// </summary>
        public bool DollarSubstitute(ZenraraEngine xAE)
		{
			bool MakeDollarSubstitute_Res = false;
			
			if (OptionDiscrepancy_ML.Checked) {
				xAE.Ml();
			}
			
			if (OptionDiscrepancy_GLS.Checked) {
				xAE.Gls();
			}
			
			if (OptionDiscrepancy_ULS.Checked) {
				xAE.Uls();
			}
			
			if (OptionDiscrepancy_SLS.Checked) {
				xAE.Sls();
			}
			
			if (OptionDiscrepancy_ADF.Checked) {
				xAE.Adf();
			}
			
			// These flag setters always run, receiving true only for Checked; Indeterminate is
			// passed as false.
			xAE.Emulisrel6((EmulisrelCheck.CheckState == CheckState.Checked));
			
			// ChicorrectText, IterationText and FisherText may be left blank by
			// LongAtLeastOrBlank, and blank skips the call. Crit1Text and Crit2Text are normally
			// kept numeric by their FillIn methods.
			if (!string.IsNullOrWhiteSpace(ChicorrectText.Text))
			{
				xAE.ChiCorrect(int.Parse(ChicorrectText.Text));
			}
			
			if (!string.IsNullOrWhiteSpace(Crit1Text.Text))
			{
				xAE.Crit1(double.Parse(Crit1Text.Text));
			}
			
			if (!string.IsNullOrWhiteSpace(Crit2Text.Text))
			{
				xAE.Crit2(double.Parse(Crit2Text.Text));
			}
						
			if (!string.IsNullOrWhiteSpace(IterationText.Text))
			{
				xAE.Iterations(int.Parse(IterationText.Text));
			}
		
			if (!string.IsNullOrWhiteSpace(FisherText.Text))
			{
				xAE.Fisher(int.Parse(FisherText.Text));
			}
			
			xAE.NonPositive((NonpositiveCheck.CheckState == CheckState.Checked));
			
			xAE.AllowUnidentified((UnidentifiedCheck.CheckState == CheckState.Checked));
			
			// Both moment choices are two-way: any state other than the ML radio button being
			// checked selects the unbiased call.
			if (OptionInputBias_ML.Checked) {
				xAE.InputMLMoments();
			} else {
				xAE.InputUnbiasedMoments();
			}
			
			if (OptionUseBias_ML.Checked) {
				xAE.FitMLMoments();
			} else {
				xAE.FitUnbiasedMoments();
			}
			
			xAE.Technical((TechnicalCheck.CheckState == CheckState.Checked));
			
			xAE.Standardized((StandardizedCheck.CheckState == CheckState.Checked));
			
			if (SmcCheck.CheckState == CheckState.Checked)
			{
				xAE.Smc((SmcCheck.CheckState == CheckState.Checked));
			}
			
			xAE.SampleMoments((SampleMomCheck.CheckState == CheckState.Checked));
			
			xAE.ImpliedMoments((ImpliedMomCheck.CheckState == CheckState.Checked));
			
			xAE.AllImpliedMoments((AllImpliedMomCheck.CheckState == CheckState.Checked));
			
			xAE.ResidualMoments((ResidualMomCheck.CheckState == CheckState.Checked));
		
			xAE.TotalEffects((TotalEffectsCheck.CheckState == CheckState.Checked));
			
			xAE.FactorScoreWeights((FactorScoresCheck.CheckState == CheckState.Checked));
			
			xAE.Covest((CovestCheck.CheckState == CheckState.Checked));

			xAE.Corest((CorestCheck.CheckState == CheckState.Checked));
			
			xAE.Crdiff((CrdiffCheck.CheckState == CheckState.Checked));	
			
			xAE.NormalityCheck((NormalityCheckCheck.CheckState == CheckState.Checked));
			
			xAE.ObservedInfo((ObservedInfoCheck.CheckState == CheckState.Checked));
			
			// ModsText is parsed without a blank check, so it must hold a number whenever
			// ModsCheck is checked. ModsText_FillIn, run on leave and when the box is toggled,
			// replaces invalid text with 4.
			if (ModsCheck.CheckState == CheckState.Checked)
			{
				double Mods = double.Parse(ModsText.Text);
				xAE.Mods(Mods);
			}
		
			// None of the bootstrap setters is called when bootstrapping is off, not even with
			// false.
			if (DoBootstrapCheck.CheckState == CheckState.Checked)
			{
				if (!string.IsNullOrWhiteSpace(BootstrapText.Text))
				{
					xAE.Bootstrap(int.Parse(BootstrapText.Text));
				}
				
                xAE.BootVerify((BootVerifyCheck.CheckState == CheckState.Checked));
				
                xAE.MonteCarlo((BootNormalCheck.CheckState == CheckState.Checked));
				
                xAE.BootAdf((BootADFCheck.CheckState == CheckState.Checked));
				
                xAE.BootMl((BootMLCheck.CheckState == CheckState.Checked));
				
                xAE.BootGls((BootGLSCheck.CheckState == CheckState.Checked));
				
                xAE.BootSls((BootSLSCheck.CheckState == CheckState.Checked));
				
                xAE.BootUls((BootULSCheck.CheckState == CheckState.Checked));

                xAE.BootBS((BootBSCheck.CheckState == CheckState.Checked));
				
                // The confidence texts are parsed without a blank check. Their FillIn methods keep
                // them between 50 and 99.9, defaulting to 90.
                if (ConfidencePCCheck.CheckState == CheckState.Checked)
				{
					xAE.ConfidencePC(double.Parse(ConfidencePCText.Text));
				}
				
                if (ConfidenceBCCheck.CheckState == CheckState.Checked)
				{
					xAE.ConfidenceBC(double.Parse(ConfidenceBCText.Text));
				}
				
                if (!string.IsNullOrWhiteSpace(BootFactorText.Text))
				{
                    xAE.BootFactor(int.Parse(BootFactorText.Text));
				}
				
				
			}
		
			// Permutation settings are sent only when the permutation test is on. The random
			// option passes PermuteText, kept at 10 or more by PermuteText_FillIn; the
			// all-permutations option passes 0.
			if (DoPermuteCheck.CheckState == CheckState.Checked)
			{
				xAE.PermuteDetail((PermuteDetailCheck.CheckState == CheckState.Checked));
				
				if (OptionPermute_Random.Checked)
				{
					xAE.Permute(int.Parse(PermuteText.Text));
				}
				else
				{
					xAE.Permute(int.Parse("0"));
				}
			}
			
			// SeedText_FillIn keeps the seed between 1 and 29999; a blank seed skips the call.
			if (!string.IsNullOrWhiteSpace(SeedText.Text))
			{
				xAE.Seed(int.Parse(SeedText.Text));
			}
			
			xAE.Specran((SpecranCheck.CheckState == CheckState.Checked));
			
			return MakeDollarSubstitute_Res;
		}
		/// <summary>
		/// Writes "$name=text" using the combo box's displayed text.
		/// </summary>
		public void DwCombo(ComboBox cb, string S)
		{
			
			// Requires DollarWriteAmw to have set dwZenraraWriter first. The same applies to the
			// other Dw helpers.
			dwZenraraWriter.DoPrintLine("$" + S + "=" + cb.Text);
		}
		
		/// <summary>
		/// Numeric text is rewritten in invariant culture, so under a culture using '.' the text
		/// "0.0010" becomes 0.001 and is written "$crit1=0.001". Non-numeric text, blank included,
		/// is written as typed, for example "$chicorrect=".
		/// </summary>
		public void DwText(TextBox cb, string S)
		{
			
            string txt = NumericHelper.IsNumeric(cb.Text) ? Convert.ToDouble(cb.Text).ToString(CultureInfo.InvariantCulture).Trim() : cb.Text;
			dwZenraraWriter.DoPrintLine("$" + S + "=" + txt);
			
		}
		
		/// <summary>
		/// Checked writes s1 and Unchecked writes s2. Indeterminate writes nothing, so on reading
		/// that control keeps its current state.
		/// </summary>
		public void DwCheck(CheckBox cb, string s1, string s2)
		{
			
			if (cb.CheckState == CheckState.Checked)
			{
				dwZenraraWriter.DoPrintLine("$" + s1);
			}
			else if (cb.CheckState == CheckState.Unchecked)
			{
				dwZenraraWriter.DoPrintLine("$" + s2);
			}
		}
		
		public void Dwa(string S)
		{
			
			dwZenraraWriter.DoPrintLine("$" + S);
		}
		
		/// <summary>
		/// x.ToString uses the current culture. Here it only receives check states 0, 1 and 2,
		/// which contain no decimal separator.
		/// </summary>
		public void DwValue(double x, string S)
		{
			
			dwZenraraWriter.DoPrintLine("$" + S + "=" + x.ToString());
		}
		
		/// <summary>
		/// Writes the settings block in this order: five "do" flags as numbers, the permute mode,
		/// the discrepancy, the incomplete-data choice, the other flags and values, one group per
		/// model, then "EndDollar". DollarReadAmw matches keys rather than positions for everything
		/// except the model groups. Each of those groups must keep its two raw lines right after
		/// "$model".
		/// </summary>
		public void DollarWriteAmw( CZenraraStreamWriter zenraraWriter)
		{
			dwZenraraWriter = zenraraWriter;
			
			DwValue(Convert.ToDouble(ModsCheck.CheckState), "domods");
			DwValue(Convert.ToDouble(DoBootstrapCheck.CheckState), "dobootstrap");
			DwValue(Convert.ToDouble(ConfidenceBCCheck.CheckState), "doconfidencebc");
			DwValue(Convert.ToDouble(ConfidencePCCheck.CheckState), "doconfidencepc");
			DwValue(Convert.ToDouble(DoPermuteCheck.CheckState), "dopermute");
			
			// Any state other than All checked is written as random.
			if (OptionPermute_All.Checked)
			{
				Dwa("DoPermuteAll");
			}
			else
			{
				Dwa("DoPermuteRandom");
			}
			
			// If none of the five discrepancy buttons is checked, no line is written, and the
			// reader then keeps its current choice.
			if (OptionDiscrepancy_ML.Checked)
			{
				Dwa("ml");
			}
			else if (OptionDiscrepancy_GLS.Checked)
			{
				Dwa("gls");
			}
			else if (OptionDiscrepancy_ULS.Checked)
			{
				Dwa("uls");
			}
			else if (OptionDiscrepancy_SLS.Checked)
			{
				Dwa("sls");
			}
			else if (OptionDiscrepancy_ADF.Checked)
			{
				Dwa("adf");
			}
			
			// Three-way: any state other than the two named buttons is written as IncFitNeither.
			if (OptionIncompleteData_SatInd.Checked)
			{
				Dwa("IncFitBoth");
			}
			else if (OptionIncompleteData_Sat.Checked)
			{
				Dwa("IncFitSaturatedOnly");
			}
			else
			{
				Dwa("IncFitNeither");
			}
			
			DwCheck(EmulisrelCheck, "emulisrel6", "noemulisrel6");
			
			DwCheck(MeansInterceptsCheck, "meansintercepts", "nomeansintercepts");
			
			DwText(ChicorrectText, "chicorrect");
			
			DwText(Crit1Text, "crit1");
			
			DwText(Crit2Text, "crit2");
			
			DwText(IterationText, "iterations");
			
			
			DwText(FisherText, "fisher");
			
			DwCheck(NonpositiveCheck, "nonpositive", "nononpositive");
			
			DwCheck(UnidentifiedCheck, "unidentified", "nounidentified");
			
			if (OptionInputBias_ML.Checked)
			{
				Dwa("biased");
			}
			else
			{
				Dwa("unbiased");
			}
			
			if (OptionUseBias_ML.Checked)
			{
				Dwa("usebiased");
			}
			else
			{
				Dwa("useunbiased");
			}
			
			DwCheck(TechnicalCheck, "technical", "notechnical");
			
			DwCheck(StandardizedCheck, "standardized", "nostandardized");
			
			DwCheck(SmcCheck, "smc", "nosmc");
			
			DwCheck(SampleMomCheck, "samplemom", "nosamplemom");

			DwCheck(DSeparationCheck, "dseparation", "nodseparation");

			DwCheck(ImpliedMomCheck, "impliedmoments", "noimpliedmoments");
			
			// The unchecked keyword here does not follow the "no" + keyword pattern. DollarReadAmw
			// matches it by this exact spelling, so both sides must change together.
			DwCheck(AllImpliedMomCheck, "allimpliedmoments", "nobigfittedmom");
			
			DwCheck(ResidualMomCheck, "residualmoments", "noresidualmoments");
			
			DwCheck(TotalEffectsCheck, "totaleffects", "nototaleffects");
			
			DwCheck(FactorScoresCheck, "factorscores", "nofactorscores");
			
			DwCheck(CovestCheck, "covest", "nocovest");
			
			DwCheck(CorestCheck, "corest", "nocorest");
			
			DwCheck(CrdiffCheck, "crdiff", "nocrdiff");
			
			DwCheck(NormalityCheckCheck, "normalitycheck", "nonormalitycheck");
			
			DwCheck(ObservedInfoCheck, "observedinfo", "noobservedinfo");
			
			DwText(ModsText, "mods");
	
			DwText(BootstrapText, "bootstrap");
			
			DwCheck(BootVerifyCheck, "bootverify", "nobootverify");
			
			DwCheck(BootNormalCheck, "bootnormal", "nobootnormal");
			
			DwCheck(BootADFCheck, "bootadf", "nobootadf");
			
			DwCheck(BootMLCheck, "bootml", "nobootml");
			
			DwCheck(BootGLSCheck, "bootgls", "nobootgls");
			
			DwCheck(BootSLSCheck, "bootsls", "nobootsls");
			
			DwCheck(BootULSCheck, "bootuls", "nobootuls");

			DwCheck(BootBSCheck, "bootbs", "nobootbs");
			
			DwText(ConfidencePCText, "confidencepc");
			
			DwText(ConfidenceBCText, "confidencebc");
			
			DwText(BootFactorText, "bootfactor");
			
			DwCheck(PermuteDetailCheck, "permutedetail", "nopermutedetail");
			
			DwText(PermuteText, "permute");
			
			DwText(SeedText, "seed");
			
			DwCheck(SpecranCheck, "specran", "nospecran");
			
			// List items are read 0-based while ModelCollection is read at n, so with two models,
			// list items 0 and 1 pair with ModelCollection[1] and [2]. Each group is "$model", the
			// list text with StripOKPrefix applied, then the constraints text.
			int i = ADRAW.cmf.MFmodelList.ItemsCount();
			
			for (int n = 1; n <= i; n++)
			{
				zenraraWriter.DoPrintLine("$model");
				zenraraWriter.DoPrintLine(CodeOnly_ZenraraGraphics.StripOKPrefix(ADRAW.cmf.MFmodelList.ItemString(n - 1)));
				zenraraWriter.DoPrintLine(ADRAW.ModelCollection[n].Constraints);
			}
			
			// Ends the block; DollarReadAmw compares it case-insensitively and stops there.
			zenraraWriter.DoPrintLine("EndDollar");
		}
        /// <summary>
        /// Reads lines until "EndDollar" in any case, dropping each line's first character. A line
        /// without '=' is a flag matched as a whole; a line with '=' splits into the key before the
        /// first '=' and the value after it. Unknown keys raise a message box and the loop goes on.
        /// ModsText is cleared first, so a block with no mods line leaves it empty.
        /// </summary>
        public void DollarReadAmw( CZenraraStreamReader zenraraReader)
		{
			// Value text after conversion through NumericHelper.Val, or "" when the value part is
			// empty. It is assigned only for lines that contain '='.
			string So = "";
			ModsText.Text = "";
			// Counts "$model" groups so the first one replaces model 1 and later ones are added.
			int ModelNumber = 0;
			while (true)
			{
				string macroLine = zenraraReader.DoLineInput();
				
				if (string.Equals(macroLine, "EndDollar", StringComparison.OrdinalIgnoreCase))
				{
					break;
				}
				
				// Removes the leading '$' without checking it. An empty line makes Substring(1)
				// throw ArgumentOutOfRangeException.
				macroLine = macroLine.Substring(1);
				// k is one past the index of the first '=', or 0 when there is none. For
				// "$crit1=0.001", the stripped line "crit1=0.001" has '=' at 5, so k is 6, s1 is
				// "crit1" and s2 is "0.001". Only the first '=' splits, so "a=b=c" gives s2 "b=c".
				int k = (macroLine.IndexOf("=") + 1);
				
				string s1;
				string s2;
				if (k == 0)
				{
					s1 = macroLine;
					s2 = "";
				}
				else
				{
					s1 = macroLine.Substring(0, k - 1);
					s2 = macroLine.Substring(k);
					
					// An empty value, as in "$seed=", leaves So as "", which clears the target box
					// rather than setting a number.
					if (string.IsNullOrEmpty(s2)) {
						So = s2;
					} else {
						So = Convert.ToString(NumericHelper.Val(s2));
					}
					
				}
				
				if (k == 0)
				{
					// The whole line is lowercased, so "ML" and "ml" both match.
					switch (macroLine.ToLower())
					{
						// The next two lines are read raw, without the '$' strip, as the name and
						// constraints written by DollarWriteAmw.
						case "model":
							
							ModelNumber++;
							string S1 = zenraraReader.DoLineInput();
							string S2 = zenraraReader.DoLineInput();
							if (ModelNumber == 1)
							{
								MformCode.ReplaceModel(ModelNumber, S1, S2);
							}
							else
							{
								MformCode.AddModel(S1, S2);
							}
							break;
						case "ml":
							OptionDiscrepancy_ML.Checked = true;
							break;
						case "gls":
							OptionDiscrepancy_GLS.Checked = true;
							break;
						case "uls":
							OptionDiscrepancy_ULS.Checked = true;
							break;
						case "sls":
							OptionDiscrepancy_SLS.Checked = true;
							break;
						case "adf":
							OptionDiscrepancy_ADF.Checked = true;
							break;
						
						case "incfitboth":
							OptionIncompleteData_SatInd.Checked = true;
							break;
						case "incfitsaturatedonly":
							OptionIncompleteData_Sat.Checked = true;
							break;
						case "incfitneither":
							OptionIncompleteData_None.Checked = true;
							break;
						case "emulisrel6":
							EmulisrelCheck.CheckState = CheckState.Checked;
							break;
						case "noemulisrel6":
							EmulisrelCheck.CheckState = CheckState.Unchecked;
							break;
						case "meansintercepts":
							MeansInterceptsCheck.CheckState = CheckState.Checked;
							break;
						case "nomeansintercepts":
							MeansInterceptsCheck.CheckState = CheckState.Unchecked;
							break;
						case "nonpositive":
							NonpositiveCheck.CheckState = CheckState.Checked;
							break;
						case "nononpositive":
							NonpositiveCheck.CheckState = CheckState.Unchecked;
							break;
						case "unidentified":
							UnidentifiedCheck.CheckState = CheckState.Checked;
							break;
						case "nounidentified":
							UnidentifiedCheck.CheckState = CheckState.Unchecked;
							break;
						case "biased":
							OptionInputBias_ML.Checked = true;
							break;
						case "unbiased":
							OptionInputBias_Unbiased.Checked = true;
							break;
						case "usebiased":
							OptionUseBias_ML.Checked = true;
							break;
						case "useunbiased":
							OptionUseBias_Unbiased.Checked = true;
							break;
						// These keys are accepted and ignored, so they produce no message box.
						case "nocompress":
							break;
						case "compress":
							break;
						
						case "technical":
							TechnicalCheck.CheckState = CheckState.Checked;
							break;
						case "notechnical":
							TechnicalCheck.CheckState = CheckState.Unchecked;
							break;
						case "standardized":
							StandardizedCheck.CheckState = CheckState.Checked;
							break;
						case "nostandardized":
							StandardizedCheck.CheckState = CheckState.Unchecked;
							break;
						case "smc":
							SmcCheck.CheckState = CheckState.Checked;
							break;
						case "nosmc":
							SmcCheck.CheckState = CheckState.Unchecked;
							break;
						case "samplemom":
							SampleMomCheck.CheckState = CheckState.Checked;
							break;
						case "nosamplemom":
							SampleMomCheck.CheckState = CheckState.Unchecked;
							break;
						case "dseparation":
							DSeparationCheck.CheckState = CheckState.Checked;
							break;
						case "nodseparation":
							DSeparationCheck.CheckState = CheckState.Unchecked;
							break;
						case "impliedmoments":
							ImpliedMomCheck.CheckState = CheckState.Checked;
							break;
						case "noimpliedmoments":
							ImpliedMomCheck.CheckState = CheckState.Unchecked;
							break;
						case "allimpliedmoments":
							AllImpliedMomCheck.CheckState = CheckState.Checked;
							break;
						case "nobigfittedmom":
							AllImpliedMomCheck.CheckState = CheckState.Unchecked;
							break;
						case "residualmoments":
							ResidualMomCheck.CheckState = CheckState.Checked;
							break;
						case "noresidualmoments":
							ResidualMomCheck.CheckState = CheckState.Unchecked;
							break;
						case "totaleffects":
							TotalEffectsCheck.CheckState = CheckState.Checked;
							break;
						case "nototaleffects":
							TotalEffectsCheck.CheckState = CheckState.Unchecked;
							break;
						case "factorscores":
							FactorScoresCheck.CheckState = CheckState.Checked;
							break;
						case "nofactorscores":
							FactorScoresCheck.CheckState = CheckState.Unchecked;
							break;
						case "covest":
							CovestCheck.CheckState = CheckState.Checked;
							break;
						case "nocovest":
							CovestCheck.CheckState = CheckState.Unchecked;
							break;
						case "corest":
							CorestCheck.CheckState = CheckState.Checked;
							break;
						case "nocorest":
							CorestCheck.CheckState = CheckState.Unchecked;
							break;
						case "crdiff":
							CrdiffCheck.CheckState = CheckState.Checked;
							break;
						case "nocrdiff":
							CrdiffCheck.CheckState = CheckState.Unchecked;
							break;
						case "normalitycheck":
							NormalityCheckCheck.CheckState = CheckState.Checked;
							break;
						case "nonormalitycheck":
							NormalityCheckCheck.CheckState = CheckState.Unchecked;
							break;
						case "observedinfo":
							ObservedInfoCheck.CheckState = CheckState.Checked;
							break;
						case "noobservedinfo":
							ObservedInfoCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootverify":
							BootVerifyCheck.CheckState = CheckState.Checked;
							break;
						case "nobootverify":
							BootVerifyCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootnormal":
							BootNormalCheck.CheckState = CheckState.Checked;
							break;
						case "nobootnormal":
							BootNormalCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootadf":
							BootADFCheck.CheckState = CheckState.Checked;
							break;
						case "nobootadf":
							BootADFCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootml":
							BootMLCheck.CheckState = CheckState.Checked;
							break;
						case "nobootml":
							BootMLCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootgls":
							BootGLSCheck.CheckState = CheckState.Checked;
							break;
						case "nobootgls":
							BootGLSCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootsls":
							BootSLSCheck.CheckState = CheckState.Checked;
							break;
						case "nobootsls":
							BootSLSCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootuls":
							BootULSCheck.CheckState = CheckState.Checked;
							break;
						case "nobootuls":
							BootULSCheck.CheckState = CheckState.Unchecked;
							break;
						case "bootbs":
							BootBSCheck.CheckState = CheckState.Checked;
							break;
						case "nobootbs":
							BootBSCheck.CheckState = CheckState.Unchecked;
							break;
						case "permutedetail":
							PermuteDetailCheck.CheckState = CheckState.Checked;
							break;
						case "nopermutedetail":
							PermuteDetailCheck.CheckState = CheckState.Unchecked;
							break;
						// Setting the enabled state here keeps PermuteText in step even when the
						// radio handler returns early, because MeIsConstructed is false or
						// responses are suppressed.
						case "dopermuteall":
							OptionPermute_All.Checked = true;
							TextboxEnable(PermuteText, false);
							break;
						case "dopermuterandom":
							OptionPermute_Random.Checked = true;
							TextboxEnable(PermuteText, true);
							break;
						case "specran":
							SpecranCheck.CheckState = CheckState.Checked;
							break;
						case "nospecran":
							SpecranCheck.CheckState = CheckState.Unchecked;
							break;
						// Unrecognized flag: the message box is shown and reading continues with
						// the next line.
						default:
							Su.WinformsStandardMessageBox("Unknown dollar command: " + macroLine);
							break;
					}
					
				}
				else
				{
					switch (s1.ToLower())
					{
						case "chicorrect":
							ChicorrectText.Text = So;
							break;
						// The cached double is set here as well as in TextChanged, because that
						// handler returns early while MeIsConstructed is false.
						case "crit1":
							Crit1Text.Text = So;
							Crit1TextDouble = DoubleValueZeroDefault(Crit1Text.Text);
							break;
						case "crit2":
							Crit2Text.Text = So;
							Crit2TextDouble = DoubleValueZeroDefault(Crit2Text.Text);
							break;
						case "iterations":
							IterationText.Text = So;
							break;
						case "fisher":
							FisherText.Text = So;
							break;
						// Accepted and ignored, like the decimal-place keys below.
						case "linelength":
							break;
						case "pagelength":
							break;
						case "mods":
							ModsText.Text = So;
							ModsTextDouble = DoubleValueZeroDefault(ModsText.Text);
							break;
						case "bootstrap":
							BootstrapText.Text = So;
							break;
						case "confidencepc":
							ConfidencePCText.Text = So;
							break;
						case "confidencebc":
							ConfidenceBCText.Text = So;
							break;
						case "bootfactor":
							BootFactorText.Text = So;
							break;
						case "permute":
							PermuteText.Text = So;
							break;
						case "seed":
							SeedText.Text = So;
							break;
						case "mindecimalplaces":
							break;
						case "maxdecimalplaces":
							break;
						case "significantfigures":
							break;
						
						// The do* keys cast the raw s2, not So, through Convert.ToInt32, which
						// throws FormatException on text such as "" or "1.0". Values 0, 1 and 2
						// map to Unchecked, Checked and Indeterminate. Enabling the matching box
						// repeats what the CheckStateChanged handlers do; dopermute has no box to
						// enable.
						case "dobootstrap":
							DoBootstrapCheck.CheckState = (CheckState)Convert.ToInt32(s2);
							TextboxEnable(BootstrapText, (DoBootstrapCheck.CheckState == CheckState.Checked));
							break;
						case "domods":
							ModsCheck.CheckState = (CheckState)Convert.ToInt32(s2);
							TextboxEnable(ModsText, (ModsCheck.CheckState == CheckState.Checked));
							break;
						case "doconfidencepc":
							ConfidencePCCheck.CheckState = (CheckState)Convert.ToInt32(s2);
							TextboxEnable(ConfidencePCText, (ConfidencePCCheck.CheckState == CheckState.Checked));
							break;
						case "doconfidencebc":
							ConfidenceBCCheck.CheckState = (CheckState)Convert.ToInt32(s2);
							TextboxEnable(ConfidenceBCText, (ConfidenceBCCheck.CheckState == CheckState.Checked));
							break;
						case "dopermute":
							DoPermuteCheck.CheckState = (CheckState)Convert.ToInt32(s2);
							break;
						default:
							Su.WinformsStandardMessageBox("Unknown dollar command: " + macroLine);
							break;
					}
				}
			}
		}
		/// <summary>
		/// Null or empty gives 0. Anything else goes to double.Parse in the current culture, which
		/// throws on bad text, unlike DoubleValueZeroDefault.
		/// </summary>
		public double StringToDouble( string S)
		{
			
			if (string.IsNullOrEmpty(S)) {
				return 0;
			} else {
				return double.Parse(S);
			}
		}
		
		/// <summary>
		/// Shows the form over the main window and logs the Show.
		/// </summary>
		public void MakeVisible()
		{
			MODULE1.Show_wf_over_mainform(this);
			
			MControls.NewLog(typeof(M.View.AnalysisProperties), "Show", this);
		}
		
		/// <summary>
		/// Hides the form, unchecks the PropAnalysis command button and logs the Hide. Escape and
		/// the Closing handler both end up here.
		/// </summary>
		public void MakeInvisible()
		{
			this.Hide();
			Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.PropAnalysis);
			MControls.NewLog(typeof(M.View.AnalysisProperties), "Hide", this);
		}
		/// <summary>
		/// Normalizes the box to an integer of at least LoBound. With default 200 and bound 2,
		/// "abc" becomes "200" and "1" becomes "2". Text that int.Parse rejects, such as a value
		/// beyond the Int32 range, reaches the catch and becomes the default.
		/// </summary>
		private void LongAtLeast(TextBox Tb, int xDefault, int LoBound )
		{
			try {
				if (NotNumeric(Tb.Text)) {
					Tb.Text = xDefault.ToString();
				}
				
				// The int.Parse round trip rewrites the text in canonical form, for example "007"
				// becomes "7".
				Tb.Text = (int.Parse(Tb.Text)).ToString();
				if(double.Parse(Tb.Text) <LoBound) {
					Tb.Text = LoBound.ToString();
				}
			} catch (Exception) {
				Tb.Text = xDefault.ToString();
			}
		}
		/// <summary>
		/// After LongAtLeast the text is always an integer string, so this double.Parse cannot
		/// fail. For the seed, "40000" becomes "29999" and "0" becomes "1".
		/// </summary>
		private void LongBetween(TextBox Tb, int xDefault, int LoBound, int HiBound) {
			LongAtLeast(Tb, xDefault, LoBound);
			if (double.Parse(Tb.Text) > HiBound){
				Tb.Text = HiBound.ToString();
			}
		}
		
		/// <summary>
		/// Accepts decimals and compares as float. Text at or above the bound is kept as typed, not
		/// reformatted. Below the bound, LoBound's float text replaces it; for Crit1, "-1" becomes
		/// "0".
		/// </summary>
		private void NumericAtLeast(TextBox Tb, float xDefault, float LoBound)
		{
			try {
				if (NotNumeric(Tb.Text)) {
					Tb.Text = xDefault.ToString();
				}
				
				if ((float)double.Parse(Tb.Text) < LoBound)
				{
					Tb.Text = LoBound.ToString();
				}
			} catch (Exception) {
				Tb.Text = xDefault.ToString();
			}
		}
		
		/// <summary>
		/// Adds an upper clamp after NumericAtLeast has left numeric text. For the confidence
		/// boxes, "120" becomes "99.9", "30" becomes "50" and "x" becomes "90".
		/// </summary>
		private void NumericBetween( TextBox Tb, 
		float xDefault, 
		float LoBound, 
		float HiBound)
		{
			NumericAtLeast(Tb, xDefault, LoBound);
			if ((float)double.Parse(Tb.Text) > HiBound)
			{
				Tb.Text = HiBound.ToString();
			}
		}
        /// <summary>
        /// Null or empty counts as non-numeric; anything else is decided by
        /// NumericHelper.IsNumeric.
        /// </summary>
        private bool NotNumeric(string S)
		{
			if (string.IsNullOrEmpty(S) || string.IsNullOrEmpty(S)) {
				return true;
			} else
                return !NumericHelper.IsNumeric(S);
		}
		/// <summary>
		/// Return in a box runs the same routine as leaving it. Each numeric box below has this
		/// KeyUp, Leave and Leave00 trio.
		/// </summary>
		private void BootFactorText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				BootFactorText_Leave00();
			}
		}
		private void BootFactorText_Leave(Object eventSender, EventArgs eventArgs)
		{
			BootFactorText_Leave00();
		}
		/// <summary>
		/// Each Leave00 normalizes its box, marks the document dirty with code 3 and logs the new
		/// value. Exceptions go to GEHandler so they do not escape the event.
		/// </summary>
		private void BootFactorText_Leave00()
		{
			try
			{
				BootFactorText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Bootstrap), "Bootfactor", BootFactorText);


			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
			
		}
		private void BootFactorText_FillIn()
		{
			// At least 1; invalid text becomes 1.
			LongAtLeast(BootFactorText, 1, 1);
		}

		private void BootstrapText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				BootstrapText_Leave00();
			}
		}
		private void BootstrapText_Leave(Object eventSender, EventArgs eventArgs)
		{
			BootstrapText_Leave00();
		}
		private void BootstrapText_Leave00()
		{
			try
			{
				BootstrapText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Bootstrap), "NumberOfBootstrapSamples", BootstrapText);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
			
		}
		private void BootstrapText_FillIn()
		{
			// At least 2 samples; invalid text becomes 200.
			LongAtLeast(BootstrapText, 200, 2);
		}
		private void ChicorrectText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				ChicorrectText_Leave00();
			}
		}
		private void ChicorrectText_Leave(Object eventSender, EventArgs eventArgs)
		{
			ChicorrectText_Leave00();
		}
		private void ChicorrectText_Leave00()
		{
			try
			{
				ChicorrectText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Estimation), "Chicorrect", ChicorrectText);

			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void ChicorrectText_FillIn()
		{
			// Blank is allowed and makes DollarSubstitute skip ChiCorrect. Otherwise the value is
			// an integer of 0 or more, and a negative value is blanked rather than raised.
			LongAtLeastOrBlank(ChicorrectText, 0);
		}

		/// <summary>
		/// Toggling enables or greys the box, then runs its leave routine so the box holds a valid
		/// level (90 by default) and the document is marked dirty.
		/// </summary>
		private void ConfidencebcCheck_CheckStateChanged(Object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed) return;

				TextboxEnable(ConfidenceBCText, (ConfidenceBCCheck.CheckState == CheckState.Checked));
				ConfidenceBCText_Leave(ConfidenceBCText, new EventArgs());

				MControls.NewLog(typeof(Bootstrap), "BiasCorrectedConfidenceIntervals", ConfidenceBCCheck);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
			
		}

		private void ConfidenceBCText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				ConfidenceBCText_Leave00();
			}
		}
		private void ConfidenceBCText_Leave(Object eventSender, EventArgs eventArgs)
		{
			ConfidenceBCText_Leave00();
		}
		private void ConfidenceBCText_Leave00()
		{
			try
			{
				ConfidenceBCText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Bootstrap), "BCConfidenceLevel", ConfidenceBCText);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void ConfidenceBCText_FillIn()
		{
			// Level between 50 and 99.9, default 90; the percentile box below uses the same range.
			NumericBetween(ConfidenceBCText, 90, 50, 99.9f);
		}
		
		private void ConfidencePCCheck_CheckStateChanged(Object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed) return;

				TextboxEnable(ConfidencePCText, (ConfidencePCCheck.CheckState == CheckState.Checked));
				ConfidencePCText_Leave(ConfidencePCText, new EventArgs());

				MControls.NewLog(typeof(Bootstrap), "PercentileConfidenceIntervals", ConfidencePCCheck);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
			
		}
		private void ConfidencePCText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				ConfidencePCText_Leave00();
			}
		}
		private void ConfidencePCText_Leave(Object eventSender, EventArgs eventArgs)
		{
			ConfidencePCText_Leave00();
		}
		private void ConfidencePCText_Leave00()
		{
			try
			{
				ConfidencePCText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Bootstrap), "PCConfidenceLevel", ConfidencePCText);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void ConfidencePCText_FillIn()
		{
			NumericBetween(ConfidencePCText, 90, 50, 99.9f);
		}

        /// <summary>
        /// Never throws: blank or unparsable text gives 0, so "abc" is 0 and "1e-3" is 0.001.
        /// </summary>
        private double DoubleValueZeroDefault(string S)
		{
			if (string.IsNullOrWhiteSpace(S))
			{
				return 0;
			}
			double r;
			try
			{
				r = double.Parse(S);				
			}
			catch (Exception)
			{
				r = 0;
			}
			return r;
		}
		/// <summary>
		/// Keeps the cached double in step with typing. It returns while FixupDecimalPoints is
		/// redrawing, so the redraw does not feed back into the cache.
		/// </summary>
		private void Crit1Text_TextChanged(Object eventSender, EventArgs eventArgs)
		{
			if (!this.MeIsConstructed) return;
			
			if (FixingUpDecimalPoints) {
				return;
			}
			
			Crit1TextDouble = DoubleValueZeroDefault(Crit1Text.Text);
		}
		private void Crit1Text_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				Crit1Text_Leave00();
			}
		}
		private void Crit1Text_Leave(Object eventSender, EventArgs eventArgs)
		{
			Crit1Text_Leave00();
		}
		private void Crit1Text_Leave00()
		{
			try
			{
				Crit1Text_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Numerical), "Crit1", Crit1Text);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void Crit1Text_FillIn()
		{
			// Zero or more, default 0.001; Crit2 uses default 0.01.
			NumericAtLeast(Crit1Text, (float)0.001, (float)0);
		}
		private void Crit2Text_TextChanged(Object eventSender, EventArgs eventArgs)
		{
			if (!this.MeIsConstructed) return;
			
			if (FixingUpDecimalPoints == true) {
				return;
			}
			
			Crit2TextDouble = DoubleValueZeroDefault(Crit2Text.Text);
		}
		private void Crit2Text_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				Crit2Text_Leave00();
			}
		}
		private void Crit2Text_Leave(Object eventSender, EventArgs eventArgs)
		{
			Crit2Text_Leave00();
		}
		private void Crit2Text_Leave00()
		{
			try
			{
				Crit2Text_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Numerical), "Crit2", Crit2Text);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void Crit2Text_FillIn()
		{
			NumericAtLeast(Crit2Text, (float)0.01, (float)0);
		}
		private void DoBootstrapCheck_CheckStateChanged(Object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed) return;
				// Also skipped while ResponseSuppressor.SuppressResponse is set; in that case
				// DollarReadAmw's own TextboxEnable call keeps the box in step.
				if (ResponseSuppressor.SuppressResponse) return;
				
				TextboxEnable(BootstrapText, (DoBootstrapCheck.CheckState == CheckState.Checked));
				BootstrapText_Leave(BootstrapText, new EventArgs());

				MControls.NewLog(typeof(Bootstrap), "PerformBootstrap", DoBootstrapCheck);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		/// <summary>
		/// Besides enabling, this switches the background between Window and Control so that a
		/// disabled box looks grey.
		/// </summary>
		private void TextboxEnable(TextBox Tb, bool enable)
		{			
			Tb.Enabled = enable;
			if (enable == true) {
				Tb.BackColor = System.Drawing.SystemColors.Window;
			} else {
				Tb.BackColor = System.Drawing.SystemColors.Control;
			}
		}
		
		/// <summary>
		/// Leaves a valid integer of at least LoBound, or blank. With bound 1, "", "0" and "abc"
		/// all become "" and "5" stays "5". Numeric text that int.Parse rejects becomes LoBound
		/// through LongAtLeast's catch, since LoBound is passed as its default.
		/// </summary>
		private void LongAtLeastOrBlank(TextBox Tb, int LoBound)
		{
			if (NotNumeric(Tb.Text)) {
				Tb.Text = "";
                
            } else if (double.Parse(Tb.Text) < LoBound) {
				Tb.Text = "";
            } else LongAtLeast(Tb, LoBound, LoBound);
		}
		
		/// <summary>
		/// Form-switching keys are handled first, then Escape. TabControl1_KeyDown forwards here
		/// too.
		/// </summary>
		private void Formclass_AnalysisPropertiesForm_KeyDown(Object eventSender, KeyEventArgs eventArgs)
		{
            try
			{
				Module1e.SwitchForms(eventArgs.KeyCode, eventArgs.Modifiers);
				CloseOnCancel(eventArgs.KeyCode, eventArgs.Modifiers, ref prKeyCode);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		
		/// <summary>
		/// Escape with no modifiers hides the form and is recorded as Keys.None; any other key is
		/// recorded as pressed. The ref parameter is the prKeyCode field, so the assignment updates
		/// it.
		/// </summary>
		private void CloseOnCancel(Keys KeyCode, Keys modifiers, ref Keys prKeyCode)
		{
			if (KeyCode == Keys.Escape && modifiers == Keys.None)
			{
				MakeInvisible();
                Refresh();
				KeyCode = System.Windows.Forms.Keys.None;
			}
			prKeyCode = KeyCode;
		}
		
		/// <summary>
		/// Marks the character handled when the last KeyDown was Escape, which is recorded as None,
		/// or when the character code is 0.
		/// </summary>
		private void Formclass_AnalysisPropertiesForm_KeyPress(Object eventSender, KeyPressEventArgs eventArgs)
		{
			int KeyAscii = Strings.Asc((eventArgs.KeyChar));
			if (prKeyCode == Keys.None ) {
				KeyAscii = 0;
			}
			
			if (KeyAscii == 0) {
				eventArgs.Handled = true;
            }
        }
		/// <summary>
		/// Works like the bootstrap toggle; the log entry for this box comes from Check_Click
		/// instead.
		/// </summary>
		private void ModsCheck_CheckStateChanged(Object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed) return;
				if (ResponseSuppressor.SuppressResponse) return;
				
				TextboxEnable(ModsText, (ModsCheck.CheckState == CheckState.Checked));
				ModsText_Leave(ModsText, new EventArgs());
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void FisherText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				FisherText_Leave00();
			}
		}
		private void FisherText_Leave(Object eventSender, EventArgs eventArgs)
		{
			FisherText_Leave00();
		}
		private void FisherText_Leave00()
		{
			try
			{
				FisherText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Numerical), "NumberOfGaussNewtonIterations", FisherText);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void FisherText_FillIn()
		{
			// Blank, or an integer of 1 or more.
			LongAtLeastOrBlank(FisherText, 1);
		}
        /// <summary>
        /// Clears the redraw flag and localizes the control texts through Rr.
        /// </summary>
        void MoreInitialization()
		{
			FixingUpDecimalPoints = false;

			Rr.LocalizeControls(this);
		}
		/// <summary>
		/// Places the tab control at the origin and sizes the form so its client area fits the tab
		/// control less 2 pixels. With Width 500, ClientSize.Width 484 and a tab width of 700, the
		/// border is 16 and the new Width is 700 + 16 - 2 = 714.
		/// </summary>
		private void Formclass_AnalysisPropertiesForm_Load(Object eventSender, EventArgs eventArgs)
		{
			try
			{
                TestComplete.TestCompleteCenterForm(this);

                TabControl1.Left = 0;				
				TabControl1.Top = 0;
				
				this.Width = TabControl1.Width + (this.Width - this.ClientSize.Width) - 2;
				this.Height = TabControl1.Height + (this.Height - this.ClientSize.Height) - 2;
				
				// Focus starts in the description box, and F1-style help requests are routed to
				// HandleHelpRequested.
				MODULE1.Set_focus(DescribeText);
				
				HelpHelper.AddHelpRequestedHandlers(this, HandleHelpRequested);
				
				MeIsLoaded = true;
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void Formclass_AnalysisPropertiesForm_Closing(Object eventSender, CancelEventArgs eventArgs)
		{
			try
			{
				// Cancelling the close and hiding instead keeps this instance and its control
				// values alive.
				eventArgs.Cancel = true;
				MakeInvisible();
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void IterationText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				IterationText_Leave00();
			}
		}
		private void IterationText_Leave(Object eventSender, EventArgs eventArgs)
		{
			IterationText_Leave00();
		}
		private void IterationText_Leave00()
		{
			try
			{
				IterationText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Numerical), "IterationLimit", IterationText);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void IterationText_FillIn()
		{
			// Blank, or an integer of 0 or more.
			LongAtLeastOrBlank(IterationText, 0);
		}
		
		/// <summary>
		/// Stores the choice in ADRAW.default_allow_means and switches the parser to match, then
		/// marks the document dirty. The object properties form is refreshed only when its toolbar
		/// button is checked. Every object in ADRAW.Objects then updates its UI parameters.
		/// </summary>
		private void MeansInterceptsCheck_CheckStateChanged(Object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed) return;
				if (ResponseSuppressor.SuppressResponse) return;
				
				ADRAW.default_allow_means = MeansInterceptsCheck.CheckState == CheckState.Checked;
                ADRAW.mf_wpf.ChooseParserForMeansOrNomeans();

                MakeDirtyAndRefocus(3);
				
				if (ADRAW.mf_wpf.Cmd085_PropObject_Button.IsChecked.GetValueOrDefault()) {
					ADRAW.ObjectPropertiesForm.ShowSelectedControls();
				}
				
				foreach (PDElement anObject in ADRAW.Objects)
				{
					anObject.UpdateUIParameters();
				}
				
				
				MControls.NewLog(typeof(Estimation), "EstimateMeansAndIntercepts", MeansInterceptsCheck);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		
		/// <summary>
		/// Returns at once while an old file is being read, so loading settings neither marks the
		/// document dirty nor redisplays the model. Every call in this class passes 3.
		/// </summary>
		private void MakeDirtyAndRefocus(int k)
		{
			if (ADRAW.reading_an_old_file) return;
			
			Module1d.Make_dirty(k);
            MformCode.DisplaySelectedModel();
        }

        private void ModsText_TextChanged(Object eventSender, EventArgs eventArgs)
		{
			if (!this.MeIsConstructed) return;
			
			if (this.FixingUpDecimalPoints == true) {
				return;
			}
			
			ModsTextDouble = DoubleValueZeroDefault(ModsText.Text);
		}
		private void ModsText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				ModsText_Leave00();
			}
		}
		private void ModsText_Leave(Object eventSender, EventArgs eventArgs)
		{
			ModsText_Leave00();
		}
		private void ModsText_Leave00()
		{
			try
			{
				ModsText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Output), "ThresholdForModificationIndices", ModsText);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void ModsText_FillIn()
		{
			// Zero or more, default 4.
			NumericAtLeast(ModsText, (float)4, (float)0);
		}
		private void PermuteText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				PermuteText_Leave00();
			}
		}
		private void PermuteText_Leave(Object eventSender, EventArgs eventArgs)
		{
			PermuteText_Leave00();
		}
		private void PermuteText_Leave00()
		{
			try
			{
				PermuteText_FillIn();
				MakeDirtyAndRefocus(3);

				MControls.NewLog(typeof(Permutations), "NumberOfRandomPermutations", PermuteText);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void PermuteText_FillIn()
		{
		    // At least 10 permutations, default 500.
		    LongAtLeast(PermuteText, 500, 10);
		}
		private void SeedText_KeyUp(object sender, KeyEventArgs e) 
		{
			if (e.KeyCode == Keys.Return) 
			{
				SeedText_Leave00();
			}
		}
		private void SeedText_Leave(Object eventSender, EventArgs eventArgs)
		{
			SeedText_Leave00();
		}
		private void SeedText_Leave00()
		{
			try
			{
				SeedText_FillIn();
				MakeDirtyAndRefocus(3);
                
				MControls.NewLog(typeof(RandomNumbers), "SeedForRandomNumbers", SeedText);


			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void SeedText_FillIn()
		{
			// Between 1 and 29999, default 1.
			LongBetween(SeedText, 1, 1, 29999);
		}

		private void TabControl1_KeyDown(Object eventSender, KeyEventArgs eventArgs)
		{
			try
			{
				Formclass_AnalysisPropertiesForm_KeyDown(this, eventArgs);
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		
		/// <summary>
		/// Clears every check box and text box that GetControlsOnControl returns, then runs each
		/// FillIn on the blank text to restore defaults. That gives BootFactor 1, Bootstrap 200,
		/// ConfidenceBC and ConfidencePC 90, Crit1 0.001, Crit2 0.01, Mods 4, Permute 500 and Seed
		/// 1; Chicorrect, Fisher and Iteration stay blank. The clearing must come first, because
		/// FillIn only replaces invalid text.
		/// </summary>
		public void SetDefaults()
		{
			MyControlCollection theControls = ClassLibrary1.Su.GetControlsOnControl(this);
			foreach(Control aControl in theControls)
			{
				if (aControl is CheckBox) {
					((CheckBox) aControl).Checked = false;
				} else {
                    var aTb = aControl as TextBox;
                    if (aTb != null)
						aTb.Text = "";
				}
			}
			
			BootFactorText_FillIn();
			BootstrapText_FillIn();
			ChicorrectText_FillIn();
			ConfidenceBCText_FillIn();
			ConfidencePCText_FillIn();
			Crit1Text_FillIn();
			Crit2Text_FillIn();
			FisherText_FillIn();
			IterationText_FillIn();
			ModsText_FillIn();
			PermuteText_FillIn();
			SeedText_FillIn();
			// Radio buttons and the three output checks are set after the clearing pass, which did
			// not touch radio buttons.
			OptionDiscrepancy_ML.Checked = true;
			OptionInputBias_Unbiased.Checked = true;
			OptionUseBias_ML.Checked = true;
			TechnicalCheck.CheckState = CheckState.Checked;
			StandardizedCheck.CheckState = CheckState.Checked;
			SmcCheck.CheckState = CheckState.Checked;
			OptionPermute_Random.Checked = true;
			OptionIncompleteData_SatInd.Checked = true;

		}
		
		/// <summary>
		/// Shared by both permute buttons. CheckedChanged fires for the button losing its check and
		/// for the one gaining it, and the enable step acts only on the gaining one. Marking dirty
		/// runs for both events, while RadioButtonWasSelected limits the log to the newly checked
		/// button.
		/// </summary>
		private void PermuteOption_0_CheckedChanged(Object eventSender, EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed) return;
				if (ResponseSuppressor.SuppressResponse) return;

				RadioButton aRB = (RadioButton) eventSender;
				
				if (aRB.Checked) {
					TextboxEnable(PermuteText, eventSender == OptionPermute_Random);
				}
				
				MakeDirtyAndRefocus(3);

				if (this.RadioButtonWasSelected(eventSender, this.OptionPermute_All))
				{
					MControls.NewLog(typeof(Permutations), "AllPermutations", OptionPermute_All);
				}
				else if (this.RadioButtonWasSelected(eventSender, this.OptionPermute_Random))
				{
					MControls.NewLog(typeof(Permutations), "RandomPermutations", OptionPermute_Random);
				}
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}

        public ToolTip GetTooltipProvider()
		{
			return ToolTip1;
		}
		
		/// <summary>
		/// Passes the selected tab and HelpPrefix to the help helper on each KeyUp.
		/// </summary>
		private void Form_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(TabControl1.SelectedTab, Formclass_AnalysisPropertiesForm.HelpPrefix, e);
		}
		private void HandleHelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			ClassLibrary1.HelpHelper.HandleHelpRequestedGEHandler(Formclass_AnalysisPropertiesForm.HelpPrefix, sender, hlpevent);
		}
		/// <summary>
		/// Each of these Click handlers marks the document dirty and logs the new state.
		/// </summary>
		private void BootNormalCheck_Click(object sender, EventArgs e)
		{
			MakeDirtyAndRefocus(3);

			MControls.NewLog(typeof(Bootstrap), "MonteCarlo", BootNormalCheck);

		}
        private void EmulisrelCheck_Click(object sender, EventArgs e)
        {
			MakeDirtyAndRefocus(3);

			MControls.NewLog(typeof(Estimation), "Emulisrel6", EmulisrelCheck);
        }
        private void NonpositiveCheck_Click(object sender, EventArgs e)
        {
			MakeDirtyAndRefocus(3);

			MControls.NewLog(typeof(Numerical), "AllowNonPositiveDefiniteSampleCovarianceMatrices", NonpositiveCheck);
		}
		private void ObservedInfoCheck_Click(object sender, EventArgs e)
        {
			MakeDirtyAndRefocus(3);

			MControls.NewLog(typeof(Output), "ObservedInformationMatrix", ObservedInfoCheck);
        }
        /// <summary>
        /// Shared by the five discrepancy buttons. It runs for both the unchecked and the checked
        /// button, marking the document dirty each time, and logs only the one now checked.
        /// </summary>
        private void OptionDiscrepancy_CheckedChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed)
				{
					return;
				}
				
				MakeDirtyAndRefocus(3);

				if (this.RadioButtonWasSelected(eventSender, this.OptionDiscrepancy_ADF))
				{
					MControls.NewLog(typeof(Estimation), "AsymptoticallyDistributionFree", OptionDiscrepancy_ADF);
				}
				else if (this.RadioButtonWasSelected(eventSender, this.OptionDiscrepancy_GLS))
				{
					MControls.NewLog(typeof(Estimation), "GeneralizedLeastSquares", OptionDiscrepancy_GLS);
				}
				else if (this.RadioButtonWasSelected(eventSender, this.OptionDiscrepancy_ML))
				{
					MControls.NewLog(typeof(Estimation), "MaximumLikelihood", OptionDiscrepancy_ML);
				}
                else if (this.RadioButtonWasSelected(eventSender, this.OptionDiscrepancy_SLS))
                {
                    MControls.NewLog(typeof(Estimation), "ScaleFreeLeastSquares", OptionDiscrepancy_SLS);
                }
				else if (this.RadioButtonWasSelected(eventSender, this.OptionDiscrepancy_ULS))
				{
					MControls.NewLog(typeof(Estimation), "UnweightedLeastSquares", OptionDiscrepancy_ULS);
				}


			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		/// <summary>
		/// Same pattern as the discrepancy handler for the two input-moment buttons; the use-moment
		/// handler below follows it too.
		/// </summary>
		private void OptionInputBias_CheckedChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed)
				{
					return;
				}
				
				MakeDirtyAndRefocus(3);
				if (this.RadioButtonWasSelected(eventSender, this.OptionInputBias_ML))
				{
					MControls.NewLog(typeof(Bias), "InputMaximumLikelihood", OptionInputBias_ML);
				}
				else if (this.RadioButtonWasSelected(eventSender, this.OptionInputBias_Unbiased))
				{
					MControls.NewLog(typeof(Bias), "InputUnbiased", OptionInputBias_Unbiased);
				}
				else
				{
				}
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void OptionUseBias_CheckedChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed)
				{
					return;
				}
				
				MakeDirtyAndRefocus(3);
				if (this.RadioButtonWasSelected(eventSender, this.OptionUseBias_ML))
				{
					MControls.NewLog(typeof(Bias), "AnalyzeMaximumLikelihood", OptionUseBias_ML);
				}
				else if (this.RadioButtonWasSelected(eventSender, this.OptionUseBias_Unbiased))
				{
					MControls.NewLog(typeof(Bias), "AnalyzeUnbiased", OptionUseBias_Unbiased);
				}
				else
				{
				}
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		private void SpecranCheck_Click(object sender, EventArgs e)
		{
			MakeDirtyAndRefocus(3);
			MControls.NewLog(typeof(RandomNumbers), "UseOriginalRandomNumberGenerator", SpecranCheck);
		}
		private void UnidentifiedCheck_Click(object sender, EventArgs e) 
		{
			MakeDirtyAndRefocus(3);

			MControls.NewLog(typeof(Numerical), "TryTofitUnidentifiedModels", UnidentifiedCheck);
		}
		/// <summary>
		/// Matches the selected tab by Name, ignoring case, and logs its section; a tab that
		/// matches none of these is not logged.
		/// </summary>
		private void TabControl1_SelectedIndexChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			if (string.Equals(TabControl1.SelectedTab.Name, TabEstimation.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "Estimation", TabControl1);
			}
			else if (string.Equals(TabControl1.SelectedTab.Name, TabNumerical.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "Numerical", TabControl1);
			}
			else if (string.Equals(TabControl1.SelectedTab.Name, TabBias.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "Bias", TabControl1);
			}
			else if (string.Equals(TabControl1.SelectedTab.Name, TabOutput.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "Output", TabControl1);
			}
			else if (string.Equals(TabControl1.SelectedTab.Name, TabBootstrap.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "Bootstrap", TabControl1);
			}
			else if (string.Equals(TabControl1.SelectedTab.Name, TabPermutations.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "Permutations", TabControl1);
			}
			else if (string.Equals(TabControl1.SelectedTab.Name, TabRandomNumbers.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "RandomNumbers", TabControl1);
			}
			else if (string.Equals(TabControl1.SelectedTab.Name, TabTitle.Name, StringComparison.OrdinalIgnoreCase))
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties), "Title", TabControl1);
			}
		}
		/// <summary>
		/// Shared by the three incomplete-data buttons. Unlike the other option handlers, it only
		/// logs and does not mark the document dirty.
		/// </summary>
		private void OptionIncompleteData_SatInd_CheckedChanged(System.Object eventSender, System.EventArgs eventArgs)
		{
			try
			{
				if (!this.MeIsConstructed)
				{
					return;
				}
				if (this.RadioButtonWasSelected(eventSender, this.OptionIncompleteData_None))
				{
					MControls.NewLog(typeof(Estimation), "FitNeitherModel", OptionIncompleteData_None);
				}
				else if (this.RadioButtonWasSelected(eventSender, this.OptionIncompleteData_Sat))
				{
					MControls.NewLog(typeof(Estimation), "FitTheSaturatedModelOnly", OptionIncompleteData_Sat);
				}
				else if (this.RadioButtonWasSelected(eventSender, this.OptionIncompleteData_SatInd))
				{
					MControls.NewLog(typeof(Estimation), "FitTheSaturatedAndIndependenceModels", OptionIncompleteData_SatInd);
				}
				else
				{
				}
			}
			catch (Exception e)
			{
				ClassLibrary1.GEHandlerModule.GEHandler(e);
			}
		}
		/// <summary>
		/// True only for the event raised by the button that is now checked, which filters out the
		/// event from the button losing its check.
		/// </summary>
		private bool RadioButtonWasSelected(System.Object sender, System.Windows.Forms.RadioButton aRadioButton)
		{
			return ((sender == aRadioButton) && (aRadioButton.Checked));
		}
		/// <summary>
		/// Only logs; it does not mark the document dirty. A sender matching none of these checks
		/// does nothing.
		/// </summary>
		private void Check_Click(System.Object sender, System.EventArgs e)
		{
			if (sender == this.TechnicalCheck)
			{
				MControls.NewLog(typeof(Output), "MinimizationHistory", TechnicalCheck);
			}
			else if (sender == this.StandardizedCheck)
			{
				MControls.NewLog(typeof(Output), "StandardizedEstimates", StandardizedCheck);
			}
			else if (sender == this.SmcCheck)
			{
				MControls.NewLog(typeof(Output), "SquaredMultipleCorrelations", SmcCheck);
			}
			else if (sender == this.SampleMomCheck )
			{
				MControls.NewLog(typeof(M.View.AnalysisProperties.Output), "SampleMoments", SampleMomCheck);
			}
			else if (sender == this.DSeparationCheck)
			{
				MControls.NewLog(typeof(Output), "DSeparation", DSeparationCheck);
			}
			else if (sender == this.ImpliedMomCheck)
			{
				MControls.NewLog(typeof(Output), "ImpliedMoments", ImpliedMomCheck);
			}
			else if (sender == this.AllImpliedMomCheck)
			{
				MControls.NewLog(typeof(Output), "AllImpliedMoments", AllImpliedMomCheck);
			}
			else if (sender == this.ResidualMomCheck)
			{
				MControls.NewLog(typeof(Output), "ResidualMoments", ResidualMomCheck);
			}
			else if (sender == this.ModsCheck)
			{
				MControls.NewLog(typeof(Output), "ModificationIndices", ModsCheck);
			}
			else if (sender == this.TotalEffectsCheck)
			{
				MControls.NewLog(typeof(Output), "IndirectDirectAndTotalEffects", TotalEffectsCheck);
			}
			else if (sender == this.FactorScoresCheck)
			{
                MControls.NewLog(typeof(Output), "FactorScoreWeights", FactorScoresCheck);
			}
			else if (sender == this.CovestCheck)
			{
				MControls.NewLog(typeof(Output), "CovariancesOfEstimates", CovestCheck);
			}
			else if (sender == this.CorestCheck)
			{
				MControls.NewLog(typeof(Output), "CorrelationsOfEstimates", CorestCheck);
			}
			else if (sender == this.CrdiffCheck)
			{
				MControls.NewLog(typeof(Output), "CriticalRatiosForDifferences", CrdiffCheck);
			}
			else if (sender == this.NormalityCheckCheck)
			{
				MControls.NewLog(typeof(Output), "TestsForNormalityAndOutliers", NormalityCheckCheck);
			}
			else if (sender == this.BootADFCheck)
			{
				MControls.NewLog(typeof(Bootstrap), "BootstrapADF", BootADFCheck);
            }
			else if (sender == this.BootMLCheck)
			{
				MControls.NewLog(typeof(Bootstrap), "BootstrapML", BootMLCheck);
            }
			else if (sender == this.BootGLSCheck)
			{
				MControls.NewLog(typeof(Bootstrap), "BootstrapGLS", BootGLSCheck);
            }
			else if (sender == this.BootSLSCheck)
			{
				MControls.NewLog(typeof(Bootstrap), "BootstrapSLS", BootSLSCheck);
            }
			else if (sender == this.BootULSCheck)
			{
				MControls.NewLog(typeof(Bootstrap), "BootstrapULS", BootULSCheck);
            }
			else if (sender == this.BootVerifyCheck)
			{
				MControls.NewLog(typeof(Bootstrap), "ReportDetailsOfEachBootstrapSample", BootVerifyCheck);
            }
			else if (sender == this.BootBSCheck)
			{
				MControls.NewLog(typeof(Bootstrap), "BollenStineBootstrap", BootBSCheck);
            }
			else if (sender == this.DoPermuteCheck)
			{
				MControls.NewLog(typeof(Permutations), "PerformPermutationsTest", DoPermuteCheck);
            }
			else if (sender == this.PermuteDetailCheck)
			{
				MControls.NewLog(typeof(Permutations), "ReportDetails", PermuteDetailCheck);
			}
		}
		/// <summary>
		/// Logs the description box on leave without marking the document dirty.
		/// </summary>
		private void DescribeText_Leave(object sender, EventArgs e) 
		{
			try
			{
				MControls.NewLog(typeof(Title), "TitleAndDescriptionOfAnalysis", DescribeText);
			}
			catch (Exception err)
			{
				GEHandlerModule.GEHandler(err);
			}
		}
        /// <summary>
        /// These two handlers keep d-separation dependent on sample moments. Unchecking sample
        /// moments clears d-separation, and checking d-separation sets sample moments. Each
        /// assignment raises the other handler, whose condition is then false, so the chain stops
        /// after one step.
        /// </summary>
        private void SampleMomCheck_CheckedChanged(object sender, EventArgs e)
        {
            if (!SampleMomCheck.Checked)
            {
                DSeparationCheck.Checked = false;
            }
        }
        private void DSeparationCheck_CheckedChanged(object sender, EventArgs e)
        {
            if (DSeparationCheck.Checked)
            {
                SampleMomCheck.Checked = true;
            }
        }
    }
}
