/*
 * Fills the options dialog from the shared settings in AppData.BayesGlobals.Options and saves the
 * dialog's tab and window state when it closes. When the form loads, it makes sure an options
 * object exists, restores the window position and lays out the form. It then calls ShowOptions to
 * copy every setting into the controls and attaches a range validator to each numeric text box.
 * Last, it builds the tab list, restores the last selected tab and sets formLoaded. Radio-button
 * changes only refresh control states after formLoaded is set, so the programmatic checks made
 * during loading are ignored.
 */
namespace Zenrara.NSBayes
{
    using ClassLibrary1;
    using LibraryColorAccess;
    using Microsoft.VisualBasic;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class frmOptions : Form
    {
        /// <summary>
        /// Copies each setting into its control: numbers are written as text using the current
        /// culture, flags go to check boxes, and enumerated values select one radio button. It also
        /// writes to the shared state, because a zero Value7 is replaced by Options.Value6 before
        /// it is shown.
        /// </summary>
        private void ShowOptions()
        {
            this.txtValue1.Text = Convert.ToString(Convert.ToDouble(AppData.BayesGlobals.Options.Value1));
            this.chkAdmissibility.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.AdmissibilityTest);
            // Load later overwrites this check box from StabilityTest, once ShowOptions has
            // returned.
            this.chkStability.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.AdmissibilityTest);
            this.chkOption1.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.Option1);
            this.chkOption2.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.Option2);
            this.chkOption3.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.Option3);
            this.chkOption4.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.Option4);
            this.chkOption5.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.Option5);
            this.chkOption6.Checked = AppData.BayesGlobals.Options.Option6;
            // Runs after chkOption6 has been set and before Options 7 to 10 are set.
            this.UpdateOptionControls();
            this.chkOption7.Checked = AppData.BayesGlobals.Options.Option7;
            this.chkOption8.Checked = AppData.BayesGlobals.Options.Option8;
            this.chkOption9.Checked = Convert.ToBoolean(AppData.BayesGlobals.Options.Option9);
            this.chkOption10.Checked = AppData.BayesGlobals.Options.Option10;
            // Both text boxes show the same Value2 setting, and each gets its own validator during
            // Load.
            this.txtValue2a.Text = Convert.ToString(Convert.ToDouble(AppData.BayesGlobals.Options.Value2));
            this.txtValue2b.Text = Convert.ToString(Convert.ToDouble(AppData.BayesGlobals.Options.Value2));
            this.txtValue3.Text = Convert.ToString(Convert.ToDouble(AppData.BayesGlobals.Options.Value3));
            this.txtValue4.Text = Convert.ToString(Convert.ToDouble(AppData.BayesGlobals.Options.Value4));
            this.txtValue5.Text = Convert.ToString(AppData.BayesGlobals.Options.Value5);
            this.txtValue6.Text = Convert.ToString(AppData.BayesGlobals.Options.Value6);
            // Treats zero as "not set yet". For example, if Value7 is 0 and Options.Value6 is 500,
            // the global Value7 becomes 500 and the box shows "500".
            if (AppData.BayesGlobals.Value7 == 0)
            {
                AppData.BayesGlobals.Value7 = AppData.BayesGlobals.Options.Value6;
            }
            this.txtValue7.Text = Convert.ToString(AppData.BayesGlobals.Value7);
            this.txtValue8.Text = Convert.ToString(AppData.BayesGlobals.Options.Value8);
            this.txtValue9.Text = Convert.ToString(AppData.BayesGlobals.Options.Value9);
            this.txtValue10.Text = Convert.ToString(AppData.BayesGlobals.Options.Value10);
            this.txtValue11.Text = Convert.ToString(AppData.BayesGlobals.Options.Value11);
            this.txtValue12.Text = Convert.ToString(AppData.BayesGlobals.Options.Value12);
            this.txtValue13.Text = Convert.ToString(AppData.BayesGlobals.Options.Value13);
            // The batch count comes from the imputer's persisted state, not from the options
            // object.
            this.txtBatches.Text = PImputerMC.CImputerMC.Persist.nBatches.ToString();
            this.txtValue14.Text = Convert.ToString(AppData.BayesGlobals.Options.Value14);
            this.txtValue15.Text = Convert.ToString(AppData.BayesGlobals.Options.Value15);
            // A value other than 0, 1 or 2 matches no case, so every snapshot radio button keeps
            // its designer state.
            switch (AppData.BayesGlobals.Options.SnapshotRule)
            {
                case 0:
                    this.optionSnapshotRule_Manual.Checked = true;
                    break;

                case 1:
                    this.optionSnapshotRule_Observations.Checked = true;
                    break;

                case 2:
                    this.optionSnapshotRule_Seconds.Checked = true;
                    break;
            }
            // Checking one of these buttons raises CheckedChanged, but RadioButton_CheckedChanged
            // ignores it while formLoaded is still false.
            switch (AppData.BayesGlobals.Options.Algorithm)
            {
                case AppData.BayesOptions.MetropolisAlgorithm.RandomWalk:
                    this.optionMetropolisAlgorithm_RandomWalk.Checked = true;
                    break;

                case AppData.BayesOptions.MetropolisAlgorithm.Independence:
                    this.optionMetropolisAlgorithm_Independence.Checked = true;
                    break;

                case AppData.BayesOptions.MetropolisAlgorithm.Langevin:
                    this.optionMetropolisAlgorithm_Langevin.Checked = true;
                    break;

                case AppData.BayesOptions.MetropolisAlgorithm.SuperLangevin:
                    this.optionMetropolisAlgorithm_SuperLangevin.Checked = true;
                    break;

                case AppData.BayesOptions.MetropolisAlgorithm.Hamiltonian:
                    this.optionMetropolisAlgorithm_Hamiltonian.Checked = true;
                    break;

                case AppData.BayesOptions.MetropolisAlgorithm.HamiltonianR:
                    this.optionMetropolisAlgorithm_HamiltonianR.Checked = true;
                    break;

                case AppData.BayesOptions.MetropolisAlgorithm.RandomWalkRescaled:
                    this.optionMetropolisAlgorithm_RandomWalkRescaled.Checked = true;
                    break;
            }
            if (AppData.BayesGlobals.Options.AutomaticDiscard)
            {
                this.chkAutomaticDiscard.CheckState = CheckState.Checked;
            }
            else
            {
                this.chkAutomaticDiscard.CheckState = CheckState.Unchecked;
            }
        }

        private void frmOptions_Load(object sender, EventArgs e)
        {
            try 
            {
                // Creates default options on first use, so every later line can dereference
                // Options.
                if (AppData.BayesGlobals.Options == null)
                {
                    AppData.BayesGlobals.Options = new AppData.BayesOptions();
                }
                AppData.BayesGlobals.Options.RestoreWindowPosition(this, AppData.StringTable.GetString(121274), this.Left, this.Top, this.Width, this.Height);
                this.tabOptions.Left = 0;
                this.tabOptions.Top = 0;
                // Puts the close button 5 pixels under the tab control. The client area is sized
                // to the tab width and to the button's bottom plus 5. For example, a tab height of
                // 400 and a button height of 23 give a button top of 405 and a client height of
                // 433. Checked arithmetic throws on overflow, and the catch below handles that.
                this.cmdClose.Top = checked(this.tabOptions.Height + 5);
                this.ClientSize = new Size(this.tabOptions.Width, checked(this.cmdClose.Top + this.cmdClose.Height + 5));
                this.ShowOptions();
                // Value6 can be viewed but not edited here, and its value is the upper bound for
                // Value14 below.
                this.txtValue6.Enabled = false;
                this.txtValue6.TextAlign = HorizontalAlignment.Right;
                this.txtValue7.TextAlign = HorizontalAlignment.Right;
                this.txtValue12.TextAlign = HorizontalAlignment.Right;
                this.txtValue13.TextAlign = HorizontalAlignment.Right;
                this.txtValue2a.TextAlign = HorizontalAlignment.Right;
                this.txtValue2b.TextAlign = HorizontalAlignment.Right;
                this.txtValue3.TextAlign = HorizontalAlignment.Right;
                this.txtValue9.TextAlign = HorizontalAlignment.Right;
                this.txtValue4.TextAlign = HorizontalAlignment.Right;
                this.txtBatches.TextAlign = HorizontalAlignment.Right;
                this.txtValue1.TextAlign = HorizontalAlignment.Right;
                // Both validator classes share the form's single error provider, so input errors
                // from every box show through the same provider.
                CTextBoxInteger.SetErrorProvider(this.errorProvider);
                CTextBoxDecimal.SetErrorProvider(this.errorProvider);
                // Each validator gets its text box, a lower bound, an upper bound and the
                // setting's current value. For example, txtValue13 accepts 1 to 10, and txtBatches
                // needs at least 5.
                this.value14Validator = new CTextBoxInteger(this.txtValue14, 1, AppData.BayesGlobals.Options.Value6, AppData.BayesGlobals.Options.Value14);
                // new Decimal(-1, -1, -1, false, 0) sets all 96 mantissa bits with scale 0, which
                // equals Decimal.MaxValue, so the only real limit here is the lower bound of 1.
                this.value15Validator = new CTextBoxDecimal(this.txtValue15, Decimal.One, new Decimal(-1, -1, -1, false, 0), Convert.ToDecimal(AppData.BayesGlobals.Options.Value15));
                this.value12Validator = new CTextBoxInteger(this.txtValue12, AppData.BayesGlobals.GetMinValue12(), AppData.BayesGlobals.GetMaxValue12(), AppData.BayesGlobals.Options.Value12);
                this.value13Validator = new CTextBoxInteger(this.txtValue13, 1, 10, AppData.BayesGlobals.Options.Value13);
                // 0x7fffffff is int.MaxValue, so in practice these integer boxes have only a lower
                // bound.
                this.batchesValidator = new CTextBoxInteger(this.txtBatches, 5, 0x7fffffff, PImputerMC.CImputerMC.Persist.nBatches);
                this.value7Validator = new CTextBoxInteger(this.txtValue7, AppData.BayesGlobals.GetMinValue7(), 0x7fffffff, AppData.BayesGlobals.Options.Value6);
                this.value5Validator = new CTextBoxInteger(this.txtValue5, 0, 0x7fffffff, AppData.BayesGlobals.Options.Value5);
                this.value8Validator = new CTextBoxInteger(this.txtValue8, 0, 0x7fffffff, AppData.BayesGlobals.Options.Value8);
                this.value9Validator = new CTextBoxInteger(this.txtValue9, 1, 0x7fffffff, AppData.BayesGlobals.Options.Value9);
                this.value10Validator = new CTextBoxInteger(this.txtValue10, 0, 0x7fffffff, AppData.BayesGlobals.Options.Value10);
                this.value11Validator = new CTextBoxInteger(this.txtValue11, 0, 0x7fffffff, AppData.BayesGlobals.Options.Value11);
                this.value2aValidator = new CTextBoxDecimal(this.txtValue2a, AppData.BayesGlobals.GetMinValue2(), AppData.BayesGlobals.GetMaxValue2(), Convert.ToDecimal(AppData.BayesGlobals.Options.Value2));
                this.value2bValidator = new CTextBoxDecimal(this.txtValue2b, AppData.BayesGlobals.GetMinValue2(), AppData.BayesGlobals.GetMaxValue2(), Convert.ToDecimal(AppData.BayesGlobals.Options.Value2));
                this.value3Validator = new CTextBoxDecimal(this.txtValue3, 0.01M, new Decimal(-1, -1, -1, false, 0), Convert.ToDecimal(AppData.BayesGlobals.Options.Value3));
                this.value4Validator = new CTextBoxDecimal(this.txtValue4, Decimal.One, new Decimal(10), Convert.ToDecimal(AppData.BayesGlobals.Options.Value4));
                this.value1Validator = new CTextBoxDecimal(this.txtValue1, AppData.BayesGlobals.GetMinValue1(), AppData.BayesGlobals.GetMaxValue1(), Convert.ToDecimal(AppData.BayesGlobals.Options.Value1));
                // Runs once the controls hold the loaded settings, so enabled states match the
                // current radio and check box choices.
                this.UpdateControlStates();
                if (AppData.BayesGlobals.Options.AdmissibilityTest)
                {
                    this.chkAdmissibility.CheckState = CheckState.Checked;
                }
                else
                {
                    this.chkAdmissibility.CheckState = CheckState.Unchecked;
                }
                // This sets chkStability from StabilityTest, replacing the AdmissibilityTest value
                // that ShowOptions put there.
                if (AppData.BayesGlobals.Options.StabilityTest)
                {
                    this.chkStability.CheckState = CheckState.Checked;
                }
                else
                {
                    this.chkStability.CheckState = CheckState.Unchecked;
                }
                if (AppData.BayesGlobals.Options.Option11)
                {
                    this.chkOption11.CheckState = CheckState.Checked;
                }
                else
                {
                    this.chkOption11.CheckState = CheckState.Unchecked;
                }
                // Rebuilds the tab list in a fixed order. Pages 6 to 8 are added only when
                // Su.OnDevelopmentMachine() returns true, so the number of tabs can differ from
                // machine to machine.
                this.tabOptions.TabPages.Clear();
                this.tabOptions.TabPages.Add(this.tabPage1);
                this.tabOptions.TabPages.Add(this.tabPage2);
                this.tabOptions.TabPages.Add(this.tabPage3);
                this.tabOptions.TabPages.Add(this.tabPage4);
                this.tabOptions.TabPages.Add(this.tabPage5);
                if (Su.OnDevelopmentMachine())
                {
                    this.tabOptions.TabPages.Add(this.tabPage6);
                    this.tabOptions.TabPages.Add(this.tabPage7);
                    this.tabOptions.TabPages.Add(this.tabPage8);
                }
                // Restores the tab saved by frmOptions_Closed under the same key, and falls back
                // to the first tab when no setting exists.
                this.tabOptions.SelectedIndex = Convert.ToInt32(AppData.BayesGlobals.GetSetting(AppData.StringTable.GetString(167596), 0.ToString()));
                HelpHelper.AddHelpRequestedHandlers(this, new HelpEventHandler(this.frmOptions_HelpRequested));
                // Label14 copies Label10 after localization, so it receives the translated text,
                // not the designer text.
                Rr.LocalizeControls(this);
                this.Label14.Text = this.Label10.Text;
                // Set last, so radio changes begin to count only after loading succeeds. If an
                // earlier step throws, formLoaded stays false and the radio handler does nothing
                // for the rest of this form's life.
                this.formLoaded = true;
            }
            catch (Exception exception1) 
            {
                // Any failure during loading goes to the general handler, and the steps after the
                // failing one are skipped.
                GEHandlerModule.GEHandler(exception1);
            }
        }

        private void frmOptions_Closed(object sender, EventArgs e)
        {
            try 
            {
                // Saves the selected tab index under the key that Load reads, so the dialog
                // reopens on the same tab.
                AppData.BayesGlobals.SaveSetting(AppData.StringTable.GetString(167596), System.Convert.ToInt32(tabOptions.SelectedIndex).ToString());
                // Uses the same string-table key as RestoreWindowPosition in Load, so the saved
                // position is found again.
                AppData.BayesGlobals.Options.SaveWindowPosition(this, AppData.StringTable.GetString(121274));
            }
            catch (Exception exception1) 
            {
                GEHandlerModule.GEHandler(exception1);
            }
        }

        /// <summary>
        /// Shared handler for the option radio buttons in each group.
        /// </summary>
        private void RadioButton_CheckedChanged(object sender, EventArgs e)
        {
            if (this.formLoaded)
            {
                RadioButton button1 = (RadioButton)sender;
                // Switching buttons in a group raises CheckedChanged twice, once for the button
                // being cleared and once for the button being checked. Filtering on Checked makes
                // UpdateControlStates run once per switch.
                if (button1.Checked)
                {
                    try 
                    {
                        this.UpdateControlStates();
                    }
                    catch (Exception exception1) 
                    {
                        GEHandlerModule.GEHandler(exception1);
                    }
                }
            }
        }
    }
}
