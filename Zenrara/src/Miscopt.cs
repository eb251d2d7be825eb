using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Forms;

namespace Zenrara
{
    internal static class MiscOpt
    {
        /// <summary>
        /// Refreshes the displayed name or label of every variable object in ADRAW.Objects so the
        /// drawing follows a change of ADRAW.bDisplayVariableLabels; in this class it is called
        /// only after that flag has been set.
        /// </summary>
        static void UpdateUIVariableNamesOrLabels()
        {
            // When suppression is on, the method returns without touching any object, and nothing
            // here records that an update was skipped.
            if (UIUpdateSuppressor.SuppressUpdates)
            {
                //update is being suppressed
                return;
            }

            foreach (PDElement p1 in ADRAW.Objects)
            {
                //We only ever looks at variable objects
                if (p1.IsVariable()) p1.UpdateUINameOrLabel();

            }
        }

        /// <summary>
        /// Makes each covariance object in ADRAW.Objects respond after CCurvyArrow.ShowArrowHeads
        /// changes. It does this by reassigning Curvature rather than by calling a dedicated
        /// refresh.
        /// </summary>
        static void UpdateUICovarianceArrowHeads()
        {
            if (UIUpdateSuppressor.SuppressUpdates)
            {
                //update is being suppressed
                return;
            }

            foreach (PDElement p1 in ADRAW.Objects)
            {
                //We only ever look at covariance objects
                if (p1.o_type == Pd.PDElementType.o_type_covar)
                {
                    // The original curvature is kept so the object ends with exactly the value it
                    // had; for a curvature of 0.5 the sequence is 0.500001, then 0.5 again.
                    double initialCurvature = p1.Curvature;
                    try
                    {
                        // The tiny nudge hands the Curvature setter a value that differs from the
                        // current one. Any exception it throws is swallowed, so one failing object
                        // neither stops the loop nor skips the restore below.
                        p1.Curvature += 0.000001;
                    }
                    catch (Exception)
                    {
                    }
                    // Runs whether or not the nudge failed, putting the stored curvature back so
                    // the shape keeps its original bend.
                    p1.Curvature = initialCurvature;
                }

            }
        }

        /// <summary>
        /// Applies the global_show_tabs and global_show_status_bar flags to the WPF main window;
        /// the two checks are independent, so the tabs and the status bar can be shown or hidden
        /// separately.
        /// </summary>
        internal static void MainWindowControlsShowOrHide()
        {
            if (ADRAW.global_show_tabs)
            {
                ADRAW.mf_wpf.TabPathDiagram.Visibility = Visibility.Visible;
                ADRAW.mf_wpf.TabSyntax.Visibility = Visibility.Visible;
            }
            else
            {
                // Visibility.Hidden keeps the space the tabs take in the layout, unlike Collapsed.
                ADRAW.mf_wpf.TabPathDiagram.Visibility = Visibility.Hidden;
                ADRAW.mf_wpf.TabSyntax.Visibility = Visibility.Hidden;

            }

            if (ADRAW.global_show_status_bar)
            {
                ADRAW.mf_wpf.StatusBar1.Visibility = Visibility.Visible;
            }
            else
            {
                ADRAW.mf_wpf.StatusBar1.Visibility = Visibility.Hidden;

            }
        }

        /// <summary>
        /// Hides both tabs without clearing global_show_tabs, so a later
        /// MainWindowControlsShowOrHide call shows them again if the flag is still true.
        /// </summary>
        internal static void MainWindowTabsHide()
        {
            ADRAW.mf_wpf.TabPathDiagram.Visibility = Visibility.Hidden;
            ADRAW.mf_wpf.TabSyntax.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Each ReadControls_ method copies one control of the properties form into its setting.
        /// Only CheckState.Checked counts as true, so an Indeterminate box reads as false.
        /// </summary>
        public static void ReadControls_MiscOptCheck1()
        {
            if (ADRAW.InterfacePropertiesForm.MiscOptCheck1.CheckState == CheckState.Checked)
            {
                ADRAW.global_touchup_major = true;
            }
            else
            {
                ADRAW.global_touchup_major = false;
            }


        }


        public static void ReadControls_MiscOptCheck2()
        {
            if (ADRAW.InterfacePropertiesForm.MiscOptCheck2.CheckState == CheckState.Checked)
            {
                ADRAW.global_give_warnings = true;
            }
            else
            {
                ADRAW.global_give_warnings = false;
            }
        }

        /// <summary>
        /// Unlike the plain readers, this one acts only on an actual change, so re-reading an
        /// unchanged box does not touch every covariance object. ShowArrowHeads is assigned before
        /// the refresh so the curvature reassignment runs with the new flag already in place.
        /// </summary>
        public static void ReadControls_MiscOptCheck3()
        {
            bool isCheckedNew = ADRAW.InterfacePropertiesForm.MiscOptCheck3.CheckState == CheckState.Checked;
            if (CCurvyArrow.ShowArrowHeads != isCheckedNew)
            {
                CCurvyArrow.ShowArrowHeads = isCheckedNew;
                UpdateUICovarianceArrowHeads();
            }

        }


        public static void ReadControls_MiscOptCheck4()
        {
            if (ADRAW.InterfacePropertiesForm.MiscOptCheck4.CheckState == CheckState.Checked)
            {
                ADRAW.global_touchup_every_change = true;
            }
            else
            {
                ADRAW.global_touchup_every_change = false;
            }
        }

        /// <summary>
        /// The four radio readers each copy one Checked value, so the four global flags mirror the
        /// buttons independently; how many can be true at once depends on how the buttons are
        /// grouped on the form.
        /// </summary>
        public static void ReadControls_RadioCmdStan()
        {
            ADRAW.global_stanopencmdstan = ADRAW.InterfacePropertiesForm.RadioCmdStan.Checked;
        }

        public static void ReadControls_RadioRStudio()
        {
            ADRAW.global_stanopenrstudio = ADRAW.InterfacePropertiesForm.RadioRStudio.Checked;
        }

        public static void ReadControls_RadioFileExplorer()
        {
            ADRAW.global_stanopenfileexplorer = ADRAW.InterfacePropertiesForm.RadioFileExplorer.Checked;
        }

        public static void ReadControls_RadioCommandPrompt()
        {
            ADRAW.global_stanopencommandprompt = ADRAW.InterfacePropertiesForm.RadioCommandPrompt.Checked;
        }

        public static void ReadControls_CheckBoxAskStanFolder()
        {
            if (ADRAW.InterfacePropertiesForm.CheckBoxAskStanFolder.CheckState == CheckState.Checked)
            {
                ADRAW.global_stanaskfolder = true;
            }
            else
            {
                ADRAW.global_stanaskfolder = false;
            }
        }

        /// <summary>
        /// The text is stored as typed, empty or not, with no check here that the path exists.
        /// </summary>
        public static void ReadControls_TextBoxCmdStanLocation()
        {
            CConfig.ConfigZenrara.CmdStanLocation = ADRAW.InterfacePropertiesForm.TextBoxCmdStanLocation.Text;
        }

        public static void ReadControls_TextBoxRStudioLocation()
        {
            CConfig.ConfigZenrara.RStudioLocation = ADRAW.InterfacePropertiesForm.TextBoxRStudioLocation.Text;
        }

        public static void ReadControls_CheckPreferAsterisk()
        {
            if (ADRAW.InterfacePropertiesForm.CheckPreferAsterisk.CheckState == CheckState.Checked)
            {
                ADRAW.global_SyntaxPreferAsterisk = true;
            }
            else
            {
                ADRAW.global_SyntaxPreferAsterisk = false;
            }
        }

        public static void ReadControls_CheckPreferPlus()
        {
            if (ADRAW.InterfacePropertiesForm.CheckPreferPlus.CheckState == CheckState.Checked)
            {
                ADRAW.global_SyntaxPreferPlus = true;
            }
            else
            {
                ADRAW.global_SyntaxPreferPlus = false;
            }
        }

        public static void ReadControls_CheckPreferAngleBrackets()
        {
            if (ADRAW.InterfacePropertiesForm.CheckPreferAngleBrackets.CheckState == CheckState.Checked)
            {
                ADRAW.global_SyntaxPreferAngleBrackets = true;
            }
            else
            {
                ADRAW.global_SyntaxPreferAngleBrackets = false;
            }
        }

        public static void ReadControls_CheckPreferParentheses()
        {
            if (ADRAW.InterfacePropertiesForm.CheckPreferParentheses.CheckState == CheckState.Checked)
            {
                ADRAW.global_SyntaxPreferParentheses = true;
            }
            else
            {
                ADRAW.global_SyntaxPreferParentheses = false;
            }
        }


        public static void ReadControls_CheckShowGraphicsOutputAutomatically()
        {

            if (ADRAW.InterfacePropertiesForm.CheckAutoShowGraphicsOutput.CheckState == CheckState.Checked)
            {
                ADRAW.global_AutoShowGraphicsOutput = true;
            }
            else
            {
                ADRAW.global_AutoShowGraphicsOutput = false;
            }
        }

        public static void ReadControls_CheckShowTextOutputAutomatically()
        {

            if (ADRAW.InterfacePropertiesForm.CheckAutoShowTextOutput.CheckState == CheckState.Checked)
            {
                ADRAW.global_AutoShowTextOutput = true;
            }
            else
            {
                ADRAW.global_AutoShowTextOutput = false;
            }
        }

        /// <summary>
        /// The data-focus flag goes into the config before the caption and the file list are
        /// rebuilt, so both refreshes run after the new value is stored.
        /// </summary>
        public static void ReadControls_CheckDataFocus()
        {

            CConfig.ConfigZenrara.IsDataFocus = ADRAW.InterfacePropertiesForm.CheckDataFocus.Checked;
            MODULE1.Set_caption();
            MODULE1.FillAmwFileList();
        }

        /// <summary>
        /// The selected position itself is stored as global_nbackups, and SetControls writes it
        /// straight back as SelectedIndex. The two stay in step only while the item order is fixed;
        /// with nothing selected, -1 is stored.
        /// </summary>
        public static void ReadControls_MiscOptCombo()
        {
            ADRAW.global_nbackups = ADRAW.InterfacePropertiesForm.MiscOptCombo.SelectedIndex;
        }

        /// <summary>
        /// Applies the new flag to the main window at once instead of leaving that to a later call.
        /// </summary>
        public static void ReadControls_CheckBoxShowTabs()
        {
            if (ADRAW.InterfacePropertiesForm.CheckBoxShowTabs.CheckState == CheckState.Checked)
            {
                ADRAW.global_show_tabs = true;
            }
            else
            {
                ADRAW.global_show_tabs = false;
            }
            MainWindowControlsShowOrHide();

        }

        public static void ReadControls_CheckBoxShowStatusBar()
        {
            if (ADRAW.InterfacePropertiesForm.CheckBoxShowStatusBar.CheckState == CheckState.Checked)
            {
                ADRAW.global_show_status_bar = true;
            }
            else
            {
                ADRAW.global_show_status_bar = false;
            }
            MainWindowControlsShowOrHide();
        }

        /// <summary>
        /// Acts only when the flag really changes. It then marks the document dirty and refreshes
        /// every variable's caption; the shown code changes nothing else about the objects.
        /// </summary>
        public static void ReadControls_chkDisplayVariableLabels()
        {
            bool isCheckedNew = ADRAW.InterfacePropertiesForm.chkDisplayVariableLabels.CheckState == CheckState.Checked;
            if (ADRAW.bDisplayVariableLabels != isCheckedNew)
            {
                ADRAW.bDisplayVariableLabels = isCheckedNew; //Not changing the bit map, but change the UI.    
                // Marks the document dirty so the label choice is treated like other edits to it.
                Module1d.Make_dirty(1);
                UpdateUIVariableNamesOrLabels();
            }

        }

        /// <summary>
        /// Pushes every setting into the properties form, the reverse of the ReadControls_ methods.
        /// It clears ADRAW.cancel_flag first, so the form starts without a pending cancel.
        /// </summary>
        public static void SetControls()
        {
            ADRAW.cancel_flag = false;

            // Setting SelectedIndex to a value outside -1 and the item count minus one throws
            // ArgumentOutOfRangeException, so global_nbackups must stay within the combo's range.
            ADRAW.InterfacePropertiesForm.MiscOptCombo.SelectedIndex = ADRAW.global_nbackups;

            if (ADRAW.global_touchup_major == true)
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck1.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck1.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_touchup_every_change == true)
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck4.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck4.CheckState = CheckState.Unchecked;
            }

            // Suppose more than one of these flags is true and the buttons share a container with
            // AutoCheck on. Then setting a later button clears an earlier one, so the last true
            // flag in this order wins on the form.
            ADRAW.InterfacePropertiesForm.RadioCmdStan.Checked = ADRAW.global_stanopencmdstan;
            ADRAW.InterfacePropertiesForm.RadioRStudio.Checked = ADRAW.global_stanopenrstudio;
            ADRAW.InterfacePropertiesForm.RadioFileExplorer.Checked = ADRAW.global_stanopenfileexplorer;
            ADRAW.InterfacePropertiesForm.RadioCommandPrompt.Checked = ADRAW.global_stanopencommandprompt;


            if (ADRAW.global_stanaskfolder == true)
            {
                ADRAW.InterfacePropertiesForm.CheckBoxAskStanFolder.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckBoxAskStanFolder.CheckState = CheckState.Unchecked;
            }

            // The CmdStan and RStudio paths come from the config object, not from ADRAW globals,
            // matching where their readers store them.
            ADRAW.InterfacePropertiesForm.TextBoxCmdStanLocation.Text = CConfig.ConfigZenrara.CmdStanLocation;


            ADRAW.InterfacePropertiesForm.TextBoxRStudioLocation.Text = CConfig.ConfigZenrara.RStudioLocation;


            if (ADRAW.global_SyntaxPreferAsterisk == true)
            {
                ADRAW.InterfacePropertiesForm.CheckPreferAsterisk.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckPreferAsterisk.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_SyntaxPreferPlus == true)
            {
                ADRAW.InterfacePropertiesForm.CheckPreferPlus.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckPreferPlus.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_SyntaxPreferAngleBrackets == true)
            {
                ADRAW.InterfacePropertiesForm.CheckPreferAngleBrackets.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckPreferAngleBrackets.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_SyntaxPreferParentheses == true)
            {
                ADRAW.InterfacePropertiesForm.CheckPreferParentheses.CheckState = CheckState.Checked;

            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckPreferParentheses.CheckState = CheckState.Unchecked;
            }

            // Setting MiscOptCheck3 here does not by itself change ShowArrowHeads; only
            // ReadControls_MiscOptCheck3 does, and it refreshes objects only on a real change.
            if (CCurvyArrow.ShowArrowHeads == true)
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck3.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck3.CheckState = CheckState.Unchecked;

            }

            if (ADRAW.global_give_warnings == true)
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck2.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.MiscOptCheck2.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_show_tabs == true)
            {
                ADRAW.InterfacePropertiesForm.CheckBoxShowTabs.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckBoxShowTabs.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_show_status_bar == true)
            {
                ADRAW.InterfacePropertiesForm.CheckBoxShowStatusBar.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckBoxShowStatusBar.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_AutoShowGraphicsOutput == true)
            {
                ADRAW.InterfacePropertiesForm.CheckAutoShowGraphicsOutput.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckAutoShowGraphicsOutput.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.global_AutoShowTextOutput == true)
            {
                ADRAW.InterfacePropertiesForm.CheckAutoShowTextOutput.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckAutoShowTextOutput.CheckState = CheckState.Unchecked;
            }

            if (CConfig.ConfigZenrara.IsDataFocus == true)
            {
                ADRAW.InterfacePropertiesForm.CheckDataFocus.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.CheckDataFocus.CheckState = CheckState.Unchecked;
            }

            if (ADRAW.bDisplayVariableLabels == true)
            {
                ADRAW.InterfacePropertiesForm.chkDisplayVariableLabels.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.chkDisplayVariableLabels.CheckState = CheckState.Unchecked;
            }
        }
    }

    /// <summary>
    /// Handles the alternative-colour option and the four syntax preferences as a group, mirroring
    /// them into CConfig.ConfigZenrara so they are stored beside the ADRAW globals.
    /// </summary>
    internal static class Misc2Opt
    {
        /// <summary>
        /// Only the colour checkbox is set here; the syntax checkboxes are filled by
        /// MiscOpt.SetControls.
        /// </summary>
        public static void SetControls()
        {
            if (ADRAW.global_ColorAlternative)
            {
                ADRAW.InterfacePropertiesForm.chkColorAlternative.CheckState = CheckState.Checked;
            }
            else
            {
                ADRAW.InterfacePropertiesForm.chkColorAlternative.CheckState = CheckState.Unchecked;
            }
        }

        /// <summary>
        /// Each global is assigned from its control before being copied into the config, so globals
        /// and config end with identical values. The syntax boxes are read again here; MiscOpt's
        /// own readers for them set only the globals.
        /// </summary>
        public static void ReadControls()
        {
            ADRAW.global_ColorAlternative = ADRAW.InterfacePropertiesForm.chkColorAlternative.CheckState == CheckState.Checked;
            CConfig.ConfigZenrara.ColorAlternative = ADRAW.global_ColorAlternative;
            ADRAW.global_SyntaxPreferAsterisk = ADRAW.InterfacePropertiesForm.CheckPreferAsterisk.CheckState == CheckState.Checked;
            ADRAW.global_SyntaxPreferPlus = ADRAW.InterfacePropertiesForm.CheckPreferPlus.CheckState == CheckState.Checked;
            ADRAW.global_SyntaxPreferAngleBrackets = ADRAW.InterfacePropertiesForm.CheckPreferAngleBrackets.CheckState == CheckState.Checked;
            ADRAW.global_SyntaxPreferParentheses = ADRAW.InterfacePropertiesForm.CheckPreferParentheses.CheckState == CheckState.Checked;
            CConfig.ConfigZenrara.Syntax_PreferAsterisk = ADRAW.global_SyntaxPreferAsterisk;
            CConfig.ConfigZenrara.Syntax_PreferPlus = ADRAW.global_SyntaxPreferPlus;
            CConfig.ConfigZenrara.Syntax_PreferAngleBrackets = ADRAW.global_SyntaxPreferAngleBrackets;
            CConfig.ConfigZenrara.Syntax_PreferParentheses = ADRAW.global_SyntaxPreferParentheses;
        }
    }


    /// <summary>
    /// Holds working copies of the printer pen and arrow-head widths between SetControls, which
    /// captures them, and ReadControls, which writes them back to ADRAW.
    /// </summary>
    internal static class Penwidth
    {
        /// <summary>
        /// ReadControls copies these to ADRAW.PrinterPenPixels and PrinterAheadPixels. If nothing
        /// changes them after SetControls, the printer values come back unchanged.
        /// </summary>
        public static double WorkingPrinterPenPixels;
        public static double WorkingPrinterAheadPixels;
        public static void SetControls()
        {
            // The suppressor is disposed at the end of the block even if filling a control throws,
            // so its scope ends right after the two up-down controls are filled.
            using (new ResponseSuppressor())
            {
                SetOnePenwidth(ADRAW.InterfacePropertiesForm.NUpDownArrowHeadWidth, ADRAW.InterfacePropertiesForm.NUpDownPenWidth);
            }
        }

        /// <summary>
        /// Captures the working copies first, then fills the two controls from the same ADRAW
        /// values, so the controls and the working copies start out equal.
        /// </summary>
        static void SetOnePenwidth(NumericUpDown NuUpDownAhead, NumericUpDown NuUpDownPen)
        {
            WorkingPrinterPenPixels = ADRAW.PrinterPenPixels;
            WorkingPrinterAheadPixels = ADRAW.PrinterAheadPixels;

            // Convert.ToDecimal throws OverflowException for NaN, infinity or values beyond
            // decimal's range, so the ADRAW widths must be finite.
            SetNumericUpDown(NuUpDownAhead, Convert.ToDecimal(ADRAW.PrinterAheadPixels));
            SetNumericUpDown(NuUpDownPen, Convert.ToDecimal(ADRAW.PrinterPenPixels));
        }

        /// <summary>
        /// Clamps the value into the control's range before assigning, because NumericUpDown.Value
        /// throws ArgumentOutOfRangeException outside Minimum to Maximum. With Minimum 1 and
        /// Maximum 10, a value of 12 is traced and set as 10, and 0.5 becomes 1.
        /// </summary>
        public static void SetNumericUpDown(NumericUpDown upDown, decimal newValue)
        {
            if (newValue < upDown.Minimum)
            {
                Trace.WriteLine("The new numeric updown value (" + newValue + ") was smaller than the minimum (" + upDown.Minimum + ").");
                newValue = upDown.Minimum;
            }
            if (newValue > upDown.Maximum)
            {
                Trace.WriteLine("The new numeric updown value (" + newValue + ") was larger than the maximum (" + upDown.Maximum + ").");
                newValue = upDown.Maximum;
            }
            upDown.Value = newValue;
        }

        /// <summary>
        /// The static arrow-head refresh runs once, then each object in ADRAW.Objects has its pen
        /// width refreshed. The document is marked dirty even when the working values equal the old
        /// ones.
        /// </summary>
        public static void ReadControls()
        {
            ADRAW.PrinterPenPixels = WorkingPrinterPenPixels;
            ADRAW.PrinterAheadPixels = WorkingPrinterAheadPixels;
            PDElement.UpdateUIAHeadWidth();
            Module1d.Make_dirty(1);
            foreach (PDElement objDrawable in ADRAW.Objects)
            {
                objDrawable.UpdateUIPenWidth();
            }
        }
    }

    internal static class Lib_PictureChangeColor
    {
        public static void PictureChangeColor(PictureBox P, int OldColor, int NewColor)
        {
        }
    }
}
