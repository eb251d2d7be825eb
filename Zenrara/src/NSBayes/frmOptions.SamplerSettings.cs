/*
 * Event handlers for a partial options form that copy sampler, snapshot, thinning and diagnostic
 * settings from radio buttons, check boxes and text boxes into shared persisted settings, mostly
 * frmMain.Persist and once CImputerMC.Persist. Most text handlers parse the box's text and write
 * the value only when it differs from the stored one. A change is then followed by
 * Seeds_ChainsTimer, RefreshSamplingControls or a frmMain method. Several handlers set a boolean
 * flag on entry and clear it in finally, so a text change made during the handler does not
 * re-enter it. Exceptions, including parse failures, go to GEHandlerModule.GEHandler instead of
 * leaving the event.
 */
using System;
using System.Windows.Forms;
using ClassLibrary1;
using PImputerMC;
using A;
using System.ComponentModel;


namespace Zenrara.NSBayes
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public partial class frmOptions : Form
    {
        /// <summary>
        /// Encodes the snapshot rule as an integer: manual 0, observations 1, seconds 2, and 3 when
        /// none of those three is checked. The first checked option in this order wins.
        /// </summary>
        private void SetBinSamplerBasedOnFrmState()
        {
            if (optionSnapshotRule_Manual.Checked)
                frmMain.Persist.binSamplerBasedOnSimulationState = 0;
            else if (optionSnapshotRule_Observations.Checked)
                frmMain.Persist.binSamplerBasedOnSimulationState = 1;
            else if (optionSnapshotRule_Seconds.Checked)
                frmMain.Persist.binSamplerBasedOnSimulationState = 2;
            else
                frmMain.Persist.binSamplerBasedOnSimulationState = 3;

            // Each text box is editable only while its own rule is selected, so under the manual
            // or fallback rule both boxes are disabled.
            this.SnapshotObservationsTextBox.Enabled = optionSnapshotRule_Observations.Checked;
            this.SnapshotSecondsTextBox.Enabled = optionSnapshotRule_Seconds.Checked;
        }


        /// <summary>
        /// Shared CheckedChanged handler for the algorithm radio buttons. It maps the button that
        /// became checked to an MCMC algorithm value.
        /// </summary>
        void optionMetropolisAlgorithm_CheckedChanged(object sender, EventArgs e)
        {
            // When DoPersist is false the handler returns before touching any setting.
            if (false == this.DoPersist) return;
            RadioButton option;

            // Guard against re-entry while a selection is being applied. The flag is reset at the
            // end, and the catch block handles every exception, so that reset is reached.
            if (_bCheckedChangedEventAlreadyFiring) return;
            option = (RadioButton)sender;
            _bCheckedChangedEventAlreadyFiring = true;
            // CheckedChanged also fires on the button that lost its check, so only the newly
            // checked button writes a value.
            if (true == option.Checked)
            {
                try
                {
                    // The mapping is by control identity, not by label: Manifold stores
                    // HamiltonianR and Adaptive stores RandomWalkRescaled. If the sender matches
                    // none of these buttons, enumAlgorithm keeps its value, but Seeds_ChainsTimer
                    // still runs.
                    if (option == optionMetropolisAlgorithm_RandomWalk)
                        frmMain.Persist.enumAlgorithm = PersistNSBayes.enumMCMCAlgorithm.RandomWalk;
                    else if (option == optionMetropolisAlgorithm_Independence)
                        frmMain.Persist.enumAlgorithm = PersistNSBayes.enumMCMCAlgorithm.Independence;
                    else if (option == optionMetropolisAlgorithm_Langevin)
                        frmMain.Persist.enumAlgorithm = PersistNSBayes.enumMCMCAlgorithm.Langevin;
                    else if (option == optionMetropolisAlgorithm_SuperLangevin)
                        frmMain.Persist.enumAlgorithm = PersistNSBayes.enumMCMCAlgorithm.SuperLangevin;
                    else if (option == optionMetropolisAlgorithm_Hamiltonian)
                        frmMain.Persist.enumAlgorithm = PersistNSBayes.enumMCMCAlgorithm.Hamiltonian;
                    else if (option == optionMetropolisAlgorithm_Manifold)
                        frmMain.Persist.enumAlgorithm = PersistNSBayes.enumMCMCAlgorithm.HamiltonianR;
                    else if (option == optionMetropolisAlgorithm_Adaptive)
                        frmMain.Persist.enumAlgorithm = PersistNSBayes.enumMCMCAlgorithm.RandomWalkRescaled;

                    Seeds_ChainsTimer();

                }
                catch (System.Exception excep)
                {
                    ClassLibrary1.GEHandlerModule.GEHandler(excep);
                }
            }
            _bCheckedChangedEventAlreadyFiring = false;
        }
        private void NSOption_Scroll(object sender, ScrollEventArgs e)
        {
            // Passes the scroll event to idNS13.IncrementTextBox.
            idNS13.IncrementTextBox(e);
        }
        /// <summary>
        /// Stores the snapshot interval in events. Empty or non-integer text makes Int32.Parse
        /// throw; the handler reports it and leaves the stored value unchanged.
        /// </summary>
        private void SnapshotObservationsTextBox_TextChanged()
        {
            try
            {
                frmMain.Persist.binSnapshotEvery_NEvents = Int32.Parse(SnapshotObservationsTextBox.Text);
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
        private void SnapshotSecondsTextBox_TextChanged()
        {
            try
            {
                // double.Parse uses the current culture, so the decimal separator follows the
                // user's locale.
                frmMain.Persist.binSecondsDelta = double.Parse(SnapshotSecondsTextBox.Text);
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
        /// <summary>
        /// Changing the saved-event count rebuilds the main form's Nsk data, which is destroyed and
        /// then recreated.
        /// </summary>
        private void txtSavedEvents_TextChanged()
        {
            int savedEventsNew;
            bool bStrangeCondition;

            try
            {
                string stemp = SavedEventsTextBox.Text;
                savedEventsNew = Int32.Parse(stemp);

                // An unchanged count skips the rebuild, so retyping the same number does not
                // discard existing data.
                if (frmMain.Persist.nSavedEvents != savedEventsNew)
                {
                    frmMain.Persist.nSavedEvents = savedEventsNew;

                    // With no main form instance, only the persisted count is updated.
                    if (null != frmMain._frmMain)
                    {
                        frmMain.NskDataDestroy();
                        bStrangeCondition = frmMain._frmMain.NskDataReCreate();
                    }

                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
        }
        private void txtNS_TextChanged()
        {
            try
            {
                // Parse failures leave Persist.ns unchanged.
                int nsNew = Int32.Parse(NSTextBox.Text);
                if (frmMain.Persist.ns != nsNew)
                {
                    frmMain.Persist.ns = nsNew;
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
        /// <summary>
        /// The parsed value goes to CImputerMC.Persist.nBatches, a separate settings object from
        /// frmMain.Persist. The sampling controls are refreshed only when the value actually
        /// changes.
        /// </summary>
        private void RBurnInText_TextChanged()
        {
            try
            {
                int n = int.Parse(RBurnInText.Text);
                if (PImputerMC.CImputerMC.Persist.nBatches != n)
                {
                    PImputerMC.CImputerMC.Persist.nBatches = n;
                    RefreshSamplingControls();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }


        }
        /// <summary>
        /// Rounds the requested thinning up to an even number, e.g. 5 becomes 6 while 4 stays 4.
        /// Before comparing, it checks the result against the last request.
        /// </summary>
        private void txtThin_TextChanged()
        {
            try
            {
                string stemp = ThinTextBox.Text;
                int nThinTemp = Int32.Parse(stemp);
                int nThinNew = nThinTemp;

                if (nThinNew % 2 != 0)
                    nThinNew = checked(nThinNew + 1);

                if (nThinNew != frmMain.nThinRequested)
                {
                    frmMain.nThinRequested = nThinNew;

                    // While a main form exists, only nThinRequested changes. The user is shown a
                    // message holding the requested and current values, and Persist.nThin is left
                    // as it is. Only with no main form is the request applied to Persist.nThin at
                    // once.
                    if (null != frmMain._frmMain)
                    {
                        string stitle = ClassLibrary1.Rr.Xr(MiscStringsU.LoadResString(167611));
                        string sbreak = ClassLibrary1.Rr.Xr(MiscStringsU.LoadResString(167829));
                        string smesg = MiscStringsU.LoadResString(2291);
                        string sout = stitle + smesg + sbreak;
                        string s2 = System.Convert.ToString(frmMain.nThinRequested);
                        string s3 = System.Convert.ToString(frmMain.Persist.nThin);
                        // The text is built by passing the assembled template and the requested
                        // and current thinning numbers, as strings, to Su.Macro2.
                        string s4 = ClassLibrary1.Su.Macro2(sout, s2, s3);
                        MessageBox.Show(s4);
                    }
                    else
                    {
                        frmMain.Persist.nThin = frmMain.nThinRequested;
                    }
                }

            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
        }
        private void RBurnInText1_TextChanged()
        {
            try
            {
                // The value is stored directly, with no equality check and no follow-up refresh.
                frmMain.Persist.evidence_RBurnIn = Int32.Parse(RBurnInText1.Text);
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
        /// <summary>
        /// Reads SkipTextBox, stores the skip value and restarts the seeds/chains timer. The
        /// bNS13_TextChanged flag blocks re-entry, and finally clears it even after a parse error.
        /// </summary>
        private void NSOption2_TextChanged()
        {
            if (bNS13_TextChanged) return;
            bNS13_TextChanged = true;
            try
            {
                string stemp = SkipTextBox.Text;
                int nSkipTemp = Int32.Parse(stemp);
                if (frmMain.Persist.skip != nSkipTemp)
                {

                    frmMain.Persist.skip = nSkipTemp;
                    Seeds_ChainsTimer();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bNS13_TextChanged = false;
            }
        }
        private void NSTextBox6_TextChanged()
        {
            if (bNS27_responseTextChanged) return;
            bNS27_responseTextChanged = true;
            try
            {
                // Same pattern as the skip handler, applied to the uniform prior response value,
                // with its own guard flag.
                int nResponseTemp = Int32.Parse(NSTextBox6.Text);
                if (frmMain.Persist.uniformPrior_pfix_response != nResponseTemp)
                {
                    frmMain.Persist.uniformPrior_pfix_response = nResponseTemp;

                    Seeds_ChainsTimer();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bNS27_responseTextChanged = false;
            }
        }
        private void NSTextBox5_TextChanged()
        {
            try
            {
                // The text is parsed once for the comparison and again for the assignment. A bad
                // value throws at the first parse, so nothing is written.
                if (frmMain.Persist.Optimize_logpostBurnInLengthActual != Int32.Parse(NSTextBox5.Text))
                {
                    frmMain.Persist.Optimize_logpostBurnInLengthActual = Int32.Parse(NSTextBox5.Text);
                    Seeds_ChainsTimer();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
        private void NSTextBox4_TextChanged()
        {
            if (bNS26_responsetoTextChanged) return;
            bNS26_responsetoTextChanged = true;
            try
            {
                // Guarded by bNS26_responsetoTextChanged; otherwise the same compare-store-restart
                // pattern as the other prior setting.
                if (frmMain.Persist.uniformPrior_sc_responseto != Int32.Parse(NSTextBox4.Text))
                {
                    frmMain.Persist.uniformPrior_sc_responseto = Int32.Parse(NSTextBox4.Text);
                    Seeds_ChainsTimer();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bNS26_responsetoTextChanged = false;
            }
        }
        /// <summary>
        /// Slider16_TextChanged and NSTextBox10_TextChanged each keep NSTextBox10 and
        /// ParameterSpace showing the same hyperparameter. Each has its own guard flag, so the
        /// flags do not stop one from triggering the other.
        /// </summary>
        private void Slider16_TextChanged()
        {
            if (bNS16_TextChanged) return;
            bNS16_TextChanged = true;
            try
            {
                if (frmMain.Persist.Optimize_stheta_mh_hyper != Double.Parse(NSTextBox10.Text))
                {
                    frmMain.Persist.Optimize_stheta_mh_hyper = Double.Parse(NSTextBox10.Text);
                    // Copying the text to ParameterSpace can start the partner handler. That
                    // handler then finds the persisted value already equal and stops, which ends
                    // the back-and-forth.
                    ParameterSpace.Text = NSTextBox10.Text;
                    Seeds_ChainsTimer();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bNS16_TextChanged = false;
            }
        }
        private void NSTextBox10_TextChanged()
        {
            if (bNS17_TextChanged) return;
            bNS17_TextChanged = true;
            try
            {
                // Mirror of Slider16_TextChanged: here ParameterSpace is the source and
                // NSTextBox10 is the copy.
                if (frmMain.Persist.Optimize_stheta_mh_hyper != Double.Parse(ParameterSpace.Text))
                {
                    frmMain.Persist.Optimize_stheta_mh_hyper = Double.Parse(ParameterSpace.Text);
                    NSTextBox10.Text = ParameterSpace.Text;
                    Seeds_ChainsTimer();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bNS17_TextChanged = false;
            }
        }
        private void Slider18_TextChanged()
        {
            if (bNS18_TextChanged) return;
            bNS18_TextChanged = true;
            try
            {
                // The importance sample count is parsed and stored as a double, so fractional
                // input is accepted.
                if (frmMain.Persist.Optimize_nImportanceSample != Double.Parse(NSTextBox12.Text))
                {
                    frmMain.Persist.Optimize_nImportanceSample = Double.Parse(NSTextBox12.Text);
                    Seeds_ChainsTimer();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bNS18_TextChanged = false;
            }
        }
        private void NSTextBox11_TextChanged()
        {
            if (bNS28_TextChanged) return;
            bNS28_TextChanged = true;
            try
            {
                // After the evidence bias changes, the main form's S7UpdateLight is called if a
                // main form exists.
                if (Double.Parse(NSTextBox11.Text) != frmMain.Persist.berr_bias_evidence)
                {
                    frmMain.Persist.berr_bias_evidence = Double.Parse(NSTextBox11.Text);

                    if (null != frmMain._frmMain)
                    {
                        bool bLight = frmMain._frmMain.S7UpdateLight();
                    }
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bNS28_TextChanged = false;
            }
        }
        private void nPopulationMembersTextBox_TextChanged()
        {
            if (bPopulationMembers_TextChanged) return;
            bPopulationMembers_TextChanged = true;
            try
            {
                // The population size is parsed as a double. After a change, the main form's
                // parallel-tempering display is updated when that form exists.
                if (frmMain.Persist.mp_nPopulationMembers != double.Parse(txtPopulationMembers.Text))
                {
                    frmMain.Persist.mp_nPopulationMembers = double.Parse(txtPopulationMembers.Text);

                    if (null != frmMain._frmMain)
                        frmMain._frmMain.UpdateParaTempDisplay();
                }
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
            finally
            {
                bPopulationMembers_TextChanged = false;
            }
        }
        private void chkAdmissibility_CheckedChanged(object sender, EventArgs e)
        {
            if (false == this.DoPersist) return;

            try
            {

                // Only a fully Checked state counts as true; Indeterminate counts as false.
                // PersistChanges follows the assignment.
                frmMain.Persist.b_calc_admissability = chkAdmissibility.CheckState == CheckState.Checked;

                PersistChanges();
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }


        }
        private void chkStability_CheckedChanged(object sender, EventArgs e)
        {
            if (false == this.DoPersist) return;

            try
            {

                // Same pattern as the admissibility box, for the stability-matrix flag.
                frmMain.Persist.b_calc_stability_matrix = chkStability.CheckState == CheckState.Checked;

                PersistChanges();
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
        private void chkRhatAcceptanceRatesEffSizes_CheckedChanged(object sender, EventArgs e)
        {
            if (false == this.DoPersist) return;

            try
            {
                // This flag is not written to frmMain.Persist here. It is passed to
                // BayesFitOptions2f.populateRhatAcceptanceRateEffSizeParameters, and then
                // PersistChanges runs.
                bool bRhatAcceptanceRatesEffSizes = chkRhatAcceptanceRatesEffSizes.Checked;

                BayesFitOptions2f.populateRhatAcceptanceRateEffSizeParameters(bRhatAcceptanceRatesEffSizes);

                PersistChanges();
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }


        }
        /// <summary>
        /// On key events, passes the selected tab and a resource-loaded topic to
        /// HelpHelper.KeyUpHelpGEHandler.
        /// </summary>
        private void CtrlFocus(object sender, KeyEventArgs e)
        {
            try
            {
                object helpHelper = tabOptions.SelectedTab;
                string helpTopic = MiscStringsU.LoadResString(167967);
                HelpHelper.KeyUpHelpGEHandler((Control)helpHelper, helpTopic, e);
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
        }
        /// <summary>
        /// Handles the Help request with the same resource topic as CtrlFocus.
        /// </summary>
        private void fmeCommonBase_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            string helpTopic = MiscStringsU.LoadResString(167967);
            ClassLibrary1.HelpHelper.HandleHelpRequestedGEHandler(helpTopic, sender, hlpevent);
        }
        private void chkAggressiveDiagnostics_CheckedChanged(object sender, EventArgs e)
        {
            if (false == this.DoPersist) return;

            try
            {

                // Unlike the admissibility and stability boxes, this handler only sets the flag
                // and calls neither PersistChanges nor any refresh.
                frmMain.Persist.bAggressiveDiagnostics = chkAggressiveDiagnostics.CheckState == CheckState.Checked;
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
        private void cmpopulationMembers_CheckStateChanged(object sender, EventArgs e)
        {
            if (false == this.DoPersist) return;

            try
            {

                // Turning parallel tempering on or off stores the flag first. Then it enables the
                // population box and refreshes the sampling and algorithm controls, so those
                // refreshes see the new value.
                frmMain.Persist.bRunParaTemp = cmpopulationMembers.CheckState == CheckState.Checked;

                EnablePopulationMembers();
                RefreshSamplingControls();
                RefreshAlgorithmControls();
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }
        }
        private void EnablePopulationMembers()
        {
            // The label follows the text box's enabled state, so both grey out together.
            txtPopulationMembers.Enabled = cmpopulationMembers.CheckState == CheckState.Checked;
            lblnPopulationMembers.Enabled = txtPopulationMembers.Enabled;
        }
        private void chkOverwriteZenraraEngine_CheckedChanged(object sender, EventArgs e)
        {
            if (false == this.DoPersist) return;

            try
            {

                // After the overwrite flag is stored, the algorithm controls are refreshed.
                frmMain.Persist.bOverWriteZenraraEngine = chkOverwriteZenraraEngine.CheckState == CheckState.Checked;

                RefreshAlgorithmControls();
            }
            catch (System.Exception excep)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(excep);
            }

        }
    }
}
