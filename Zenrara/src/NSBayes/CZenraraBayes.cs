/*
 * Runs a Bayesian MCMC session over a structural equation model, keeping nearly all of its state
 * in static Module1 fields. Init parses the XML analysis properties and model, configures the
 * engine and fits it by maximum likelihood, then builds the main form and wires up data
 * imputation. SetupSampler then creates the parameter objects, reads saved priors from a side
 * file, runs EM iterations when any group's data are imputed, and seeds the Metropolis sampler
 * with a start point and a proposal covariance. RunSampler0 draws thinned observations into a
 * shared archive, takes snapshots, honours pause and shutdown, and halves the archive and doubles
 * thinning when it reaches MaxRetain. UnInit writes the priors back and disposes the engine and
 * forms, so Init must come first and UnInit last.
 */
using PImputerMC;
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using static Zenrara.ADRAW;
using SyleLia;
using ZenvoNix;
using Bayes2;
using ClassLibrary1;
using Infragistics.Win.UltraWinToolbars;
using Microsoft.VisualBasic;
using MiscZenraraTypes;
using PZenraraSeedManager3;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// Exposed to COM under the given ProgId and hidden from editor member lists. Constructing an
    /// instance resets shared Module1 state and reseeds the random number generator, so a second
    /// instance disturbs the first.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.Runtime.InteropServices.ProgId("CZenraraBayes_NET.CZenraraBayes")]
    public class CZenraraBayes
    {

        #region 'Remmed def of CZenraraBayes

        /// <summary>
        /// One-based vector of the maximum likelihood estimates, with index 0 unused. RunSampler0
        /// resets the sampler to this point whenever gWasReset is set.
        /// </summary>
        private double[] StartingXBase1;

        /// <summary>
        /// Submodel number passed to every FitModel call. The constructor sets it to 1, and Init0
        /// replaces it with the submodel selected in the XML.
        /// </summary>
        private int m_SubmodelNumber;
        /// <summary>
        /// Thinning loop counter used by RunSampler0. It is a field, so its value outlives each
        /// call.
        /// </summary>
        private int iThin;
        // Internal Thinning Ratio
        private bool GibbsGroupHandlersAdded = false;

        /// <summary>
        /// Initialisation happens in Class_Initialize_Renamed, which also captures the starting
        /// options for RestoreInitialOptions.
        /// </summary>
        public CZenraraBayes()
        {
            Class_Initialize_Renamed();
        }

        /// <summary>
        /// Returns the shared engine, which is null before Init0 creates it and after UnInit
        /// disposes it.
        /// </summary>
        public ZenraraEngine ZenraraEngine
        {
            get
            {
                return Module1.gSem;
            }
        }

        ~CZenraraBayes()
        {

        }


        #endregion
        /// <summary>
        /// samplerOutput is the same array object as Module1.XArchiveTpose0, not a copy.
        /// AdjustForMaxRetain compacts it in place, and RedimXArchive can replace it, so handlers
        /// should not keep the reference.
        /// </summary>
        public delegate void NewObservationEventHandler(int nCompleted, float[,] samplerOutput);
        public event NewObservationEventHandler NewObservation;
        public delegate void QuittingEventHandler();
        public event QuittingEventHandler Quitting;
        /// <summary>
        /// imputationNumber is supplied from Module1.LSamplesWithBurnin when the event is raised.
        /// </summary>
        public delegate void ImputationCompleteEventHandler(PImputerMC.CGibbsGroup theGibbsGroup, int imputationNumber);
        public event ImputationCompleteEventHandler ImputationComplete;
        /// <summary>
        /// Decides, when imputation drives the run, whether RunSampler0 should stop, continue or
        /// quit.
        /// </summary>
        private CImputationConvergenceTester ImputationConvergenceTester;
        // Remember these values so that if the user cancels the analysis we can put them back the way they were.
        // Maybe not exactly, but on average. We won't quite get the form's picture back the way it was either.
        private int keep_Burnin;
        /// <summary>
        /// These keep_ fields are filled once by the constructor and written back only by
        /// RestoreInitialOptions.
        /// </summary>
        private int keep_MaxRetain;
        private int keep_InitialThinningRatio;
        private double keep_ProposalScale;
        private CBayesPersist.ALG keep_MetropolisAlgorithm;
        // Only good if user is doing a Bayes for imputation:
        private bool m_ConvergedForImputation;
        /// <summary>
        /// Called from the constructor before Init0, so it captures the stored options before
        /// ForceOptionsToBeConsistent clamps them.
        /// </summary>
        private void SaveInitialOptions()
        {
            keep_Burnin = Persist().BurnIn;
            keep_MaxRetain = Persist().MaxRetain;
            keep_InitialThinningRatio = Persist().InitialThinningRatio;
            keep_ProposalScale = Persist().ProposalScale;
            keep_MetropolisAlgorithm = Persist().MetropolisAlgorithm;
        }
      
        /// <summary>
        /// SetFinalChoiceForAlgorithm is called again after MetropolisAlgorithm is restored, so the
        /// algorithm choice follows the restored setting.
        /// </summary>
        public void RestoreInitialOptions()
        {
            Persist().BurnIn = keep_Burnin;
            Persist().MaxRetain = keep_MaxRetain;
            Persist().InitialThinningRatio = keep_InitialThinningRatio;
            Persist().ProposalScale = keep_ProposalScale;
            Persist().MetropolisAlgorithm = keep_MetropolisAlgorithm;
            CMetropolisAlgorithmChooser.SetFinalChoiceForAlgorithm();
        }

        /// <summary>
        /// Mirrors Module1.LSamplesWithBurnin after each draw, because RunSampler0 copies that
        /// count into gNCompleted once it has archived the observation.
        /// </summary>
        internal int GetNCompleted()
        {
            return Module1.gNCompleted;
        }

        // DETECTING OTHER ZENRARA
        internal int ErrorCondition()
        {
            int condition = 0;
            // GetUpperBound(0) is the process count minus one, so the test succeeds when at least
            // two processes share this process name. That yields 1, and a single process yields 0.
            if (System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess().ProcessName).GetUpperBound(0) > 0) {
                condition = 1;
            }
            return condition;
        }

        /// <summary>
        /// Delegates directly to the shared imputer, which must already exist, that is, after Init.
        /// </summary>
        public string TestGetPosteriorPredictiveGridEntry(int row, int column)
        {
            return Module1.GImputerMC.TestGetPosteriorPredictiveGridEntry(row, column);
        }

        /// <summary>
        /// Exists only while the EM phase of SetupSampler runs. InitialEM reports progress to it
        /// and checks it for cancellation.
        /// </summary>
        FrmProgress aFrmProgress;
        // VERSION OF CAMOS CLASS
        private const int version = 3;

        // It became necessary to introduce the "-1" code for a parameter with no name because the priors
        // dialog box apparently failed occasionally to initialize correctly so that the parameter names
        // were not set correctly. Some instances of priors data clearly exist in the wild in which all 
        // the names are blank.
        private const string noNameCode = "-1";

        /// <summary>
        /// On any failure it disposes the imputer, the form and the engine in that order, clears
        /// their Module1 fields so a later Init starts clean, and rethrows. The form gets
        /// gOkToClose before Close, as everywhere else in this class.
        /// </summary>
        public void Init(string xmlstring)
        {
            try
            {
                Init0(xmlstring);
            }
            catch (Exception exc)
            {
                if (Module1.GImputerMC != null) {
                    Module1.GImputerMC.Dispose();
                    Module1.GImputerMC = null;
                }
                if (Module1.gMainForm != null) {
                    Module1.gMainForm.gOkToClose = true;
                    Module1.gMainForm.Close();
                    Module1.gMainForm = null;
                }
                if (Module1.gSem != null) {
                    // The engine receives the hideshutdownerrors method before Dispose, only on
                    // this failure path.
                    Module1.gSem.NewMethod("hideshutdownerrors");
                    Module1.gSem.Dispose();
                    Module1.gSem = null;
                }
                throw exc;
            }
        }

        /// <summary>
        /// Clamps each option into the range Module1 allows. MaxRetain is fixed first because
        /// SnapshotEveryObservation is capped against it. With MaxRetain 500, a
        /// SnapshotEveryObservation of 0 becomes 1 and one of 900 becomes 500.
        /// </summary>
        private void ForceOptionsToBeConsistent()
        {
            if (Persist().MaxRetain < Module1.MinimumForMaxRetain()) {
                Persist().MaxRetain = Module1.MinimumForMaxRetain();
            }
            if (Persist().SnapshotEveryObservation < 1) {
                Persist().SnapshotEveryObservation = 1;
            }
            if (Persist().SnapshotEveryObservation > Persist().MaxRetain) {
                Persist().SnapshotEveryObservation = Persist().MaxRetain;
            }
            if (Persist().SnapshotEverySecond < 1) {
                Persist().SnapshotEverySecond = 1;
            }
            if (Persist().BurnIn < Module1.MinimumForBurnin()) {
                Persist().BurnIn = Module1.MinimumForBurnin();
            }
            if (Persist().BurnIn > Module1.MaximumForBurnin()) {
                Persist().BurnIn = Module1.MaximumForBurnin();
            }
            if (Persist().ProposalScale < Convert.ToDouble(Module1.MinimumProposalScale())) {
                Persist().ProposalScale = Convert.ToDouble(Module1.MinimumProposalScale());
            }
            if (Persist().ProposalScale > Convert.ToDouble(Module1.MaximumProposalScale())) {
                Persist().ProposalScale = Convert.ToDouble(Module1.MaximumProposalScale());
            }
            if (Persist().ConfidenceLevel < Convert.ToDouble(Module1.MinimumConfidenceLevel()))
                Persist().ConfidenceLevel = Convert.ToDouble(Module1.MinimumConfidenceLevel());
            if (Persist().ConfidenceLevel > Convert.ToDouble(Module1.MaximumConfidenceLevel()))
                Persist().ConfidenceLevel = Convert.ToDouble(Module1.MaximumConfidenceLevel());
        }

        /// <summary>
        /// The order matters. The engine must exist before the imputation check and the output
        /// requests, and the model must be loaded by PutXML and fitted before the form and the
        /// imputers are built. Each failure throws, and Init then tears everything down.
        /// </summary>
        private void Init0(string XMLString)
        {
            ForceOptionsToBeConsistent();

            PXMLPersist.CMultigroupModel aMultigroupModel = new PXMLPersist.CMultigroupModel();
            PXMLPersist.CAnalysisProperties aAnalysisProperties = new PXMLPersist.CAnalysisProperties();

            aAnalysisProperties.InitializeFromXML(XMLString);
            aMultigroupModel.InitializeFromXML(XMLString);

            Module1.gTitle = aMultigroupModel.AmwFileAbsolute;
            Module1.gDescription = aAnalysisProperties.DescribeText;

            // Gets an empty string when no thumbnail sits beside the model file.
            Module1.gPictureFile = ThumbnailFromAmw(aMultigroupModel.AmwFileAbsolute);
            // Replaces any earlier engine in the shared field. Every later step in Init0 uses this
            // instance.
            Module1.gSem = new SyleLia.ZenraraEngine();
            Module1.gSem.Initialize("\\\\\\\\skipscterm");
            Module1.gSem.SetUseUserDefinedEstimandIfAvailable(false); // No escape from the Calculator

            // Display and output are switched off, and these options are fixed before the model
            // XML is sent.
            Module1.gSem.EnableDisplay(false);
            Module1.gSem.NewMethod("suppressoutput");
            Module1.gSem.Emulisrel6(false);
            Module1.gSem.ChiCorrect(0);

            // Either the nonpositive check in the properties or clustering in the model enables
            // the engine's NonPositive setting.
            if ((aAnalysisProperties.NonpositiveCheck || aMultigroupModel.AllowClustering)) {
                Module1.gSem.NonPositive(true);
            }
          
            // The B-hat estimates are always requested. SeeIfImputationsNeeded adds the Hessian
            // when any group is imputed.
            Module1.gSem.NeedEstimates(ZenraraEngine.TMatrixID.Bhat);
            SeeIfImputationsNeeded(aMultigroupModel.Ngroups);
            SpecifyOutput(aAnalysisProperties);

            Module1.gSem.PutXML(aMultigroupModel.GetXML());

            int fm;
            // Throws before any fitting when the model does not estimate means and intercepts
            // explicitly.
            if (!Module1.gSem.ModelingMeansAndIntercepts()) {
                string m1 = Rr.Xr("11862_When performing Bayesian estimation or imputation, means and intercepts must be estimated as explicit model parameters.");
                string m2 = Rr.Xr("11863_To estimate means and intercepts, click View->Analysis Properties->Estimation and put a check mark next to 'Estimate means and intercepts'.");
                throw new Exception(m1 + "\r\n\r\n" + m2);
            }

            m_SubmodelNumber = aMultigroupModel.SelectedSubmodel;
            // If FitModel throws, the exception is reported and fm is set to 0, so only a nonzero
            // return code stops initialization here.
            Module1.gSem.SkipStandardizedImpliedMoments(true);
            try {
                fm = Module1.gSem.FitModel(m_SubmodelNumber);
            } catch (Exception) {
                MessageBox.Show(Rr.NoTranslate("FitModel() caused an exception."));
                fm = 0;
            }
            if (fm != 0) {
                // A return code of -6 selects the message about an unidentified model, and any
                // other nonzero code selects the general message about the maximum likelihood
                // failure.
                string msg = fm == -6 ?
                    Rr.Xr("11864_The model appears to be unidentified. Bayesian estimation will not be attempted.") :
                    Rr.Xr("11731_It was not possible to fit the model using maximum likelihood. Bayesian estimation will not be attempted.");
                throw new Exception(msg);
            }

            // The form is created only after a successful fit. UBar1 stays disabled until
            // SetupSampler has finished.
            Module1.gMainForm = new FrmMain();
            Module1.gMainForm.UBar1.Enabled = false;
            // Checking the pause button now makes RunSampler0 enter its pause loop before the
            // first draw.
            if (Persist().StartPaused) {
                Module1.SetCheckedState(Module1.StateButton("PauseSampling"), true);
            }

            Pd.ShowWithMainWindowAsOwner(Module1.gMainForm);
            mf_wpf.IsEnabled = false;
            // InitializeImputers needs both gSem and gMainForm, because it may show the imputer
            // plots owned by the form.
            InitializeImputers();

            Module1.gCustom.Init(Module1.gSem);
            Module1.StateButton("toolShowImputer").SharedProps.Enabled = Module1.gbImpute;

            MCMCAdapter.Initialize();
            SetupSampler();
            // gMainForm may already be null here, because SetupSampler's general catch closes the
            // form and clears the field without rethrowing.
            if (Module1.gMainForm != null) {
                Module1.gMainForm.UBar1.Enabled = true;
                Module1.gMainForm.TabControlInit();
            }

        }
       
        /// <summary>
        /// The parameter is ignored, and the priors are always written, while Module1.Parameters
        /// still exists. Handlers are detached before the engine is disposed.
        /// </summary>
        public void UnInit(bool unused_bWritePrior)
        {
            WritePrior();

            // Mirrors the subscription rule in InitializeImputers: under clustering only group 1's
            // Gibbs group is touched. Removing a handler that was never added has no effect on a
            // C# event.
            if (GibbsGroupHandlersAdded) {
                int i = 0;
                for (i = 1; i <= Module1.gSem.NumberOfGroups(); i++) {
                    if (i == 1 || !CGibbsGroup.FlagClustering) {
                        CGibbsGroup.GetGibbsGroupB1(i).ImputationComplete -= Handler_GibbsGroup_ImputationComplete;
                    }
                }
                GibbsGroupHandlersAdded = false;
            }
            if(Module1.GImputerMC != null) {
                Module1.GImputerMC.Dispose();
                Module1.GImputerMC = null;
            }
            if (Module1.gMainForm != null) {
                Module1.gMainForm.Close();
                Module1.gMainForm = null;
            }
            if (Module1.gSem != null) {
                Module1.gSem.Dispose();
                Module1.gSem = null;
            }
            // A positive gNewMaxRetain is stored as the new MaxRetain and written to the
            // configuration file.
            if (Module1.gNewMaxRetain > 0) {
                Persist().MaxRetain = Module1.gNewMaxRetain;
                // The next analysis reads its options from the file (CBayesPersist), and the window wrote them when it closed above.
                CConfig.WriteConfiguration();
            }
        }

        /// <summary>
        /// Builds the path from the model file's directory and bare name plus the .ZenraraTN
        /// extension. For example, C:\m\a.amw gives C:\m\a.ZenraraTN.
        /// </summary>
        private string ThumbnailFromAmw(string AmwFileName)
        {
            CPathDivide aPathDivide = new CPathDivide(AmwFileName);
            string PossibleThumbnailName = aPathDivide.Directory + "\\" + aPathDivide.NameOnly + ".ZenraraTN";
            if (Su.File_exists(PossibleThumbnailName)) {
                return PossibleThumbnailName;
            } else {
                return "";
            }
        }

        private void SeeIfImputationsNeeded(int ngroups)
        {
            MiscZenraraTypes.CDatabaseFormat aDBF = 0;
            string myFileName = "";
            string myOptionals = "";
            string myQuery = "";
            object myConnection = null;
            // Groups are numbered from 1, and GetDataFile overwrites the ref locals on each pass.
            // The extension test ignores case, so data.ZENRARARECODE also matches.
            for (int i = 1; i <= ngroups; ++i) {
                Module1.gSem.GetDataFile(i, ref aDBF, ref myFileName, ref myOptionals, ref myQuery, ref myConnection);
                // A data file with the ZenraraRecode extension marks a group whose data are
                // imputed. The Hessian is then also requested, and the first such group is enough.
                if (myFileName.ToLower().EndsWith("." + "ZenraraRecode".ToLower())) {
                    Module1.gSem.NeedEstimates(ZenraraEngine.TMatrixID.Bhat);
                    Module1.gSem.NeedEstimates(ZenraraEngine.TMatrixID.Hessian);
                    return;
                }
            }
        }

        /// <summary>
        /// Each checked box in the analysis properties turns on the matching engine output.
        /// Unchecked ones are simply not requested.
        /// </summary>
        private void SpecifyOutput(PXMLPersist.CAnalysisProperties AnalysisProperties)
        {
            // We specify standardized solution, because it is computationally inexpensive, because it could be useful
            // during Bayesian estimation, and because it supports double-imputation plus standardized solution together
            if (AnalysisProperties.StandardizedCheck) {
                Module1.gSem.Standardized();
            }
            if (AnalysisProperties.SmcCheck) {
                Module1.gSem.Smc();
            }
            if (AnalysisProperties.SampleMomCheck) {
                Module1.gSem.SampleMoments();
            }
            if (AnalysisProperties.ImpliedMomCheck) {
                Module1.gSem.ImpliedMoments();
            }
            if (AnalysisProperties.AllImpliedMomCheck) {
                Module1.gSem.AllImpliedMoments();
            }
            if (AnalysisProperties.TotalEffectsCheck) {
                Module1.gSem.TotalEffects();
            }
            if (AnalysisProperties.FactorScoresCheck) {
                Module1.gSem.FactorScoreWeights();
            }
        }

        /// <summary>
        /// Sets gbImpute when any group's data file is a ZenraraRecode file. VariablePermuter is
        /// indexed from 1 by group and gets an entry only for imputed groups, so the others stay
        /// null.
        /// </summary>
        private void InitializeImputers()
        {
            int i = 0;
            MiscZenraraTypes.CDatabaseFormat aDBF = 0;
            string myFileName = "";
            string myOptionals = "";
            string myQuery = "";
            object myConnection = null;

            Module1.GImputerMC = Module1.gSem.ImputerMC;
            Module1.VariablePermuter = new CVariablePermuter[(Module1.gSem.NumberOfGroups() + 1)];

            Module1.gbImpute = false;
            for (i = 1; i <= Module1.gSem.NumberOfGroups(); i++) {
                Module1.gSem.GetDataFile(i, ref aDBF, ref myFileName, ref myOptionals, ref myQuery, ref myConnection);
                if (myFileName.ToLower().EndsWith("." + "ZenraraRecode".ToLower())) {
                    Module1.gbImpute = true;
                    // Under clustering only group 1 gets the handler, so ImputationComplete is
                    // raised from that single Gibbs group.
                    if (i == 1 || !CGibbsGroup.FlagClustering) {
                        CGibbsGroup.GetGibbsGroupB1(i).ImputationComplete += Handler_GibbsGroup_ImputationComplete;
                    }

                    Module1.VariablePermuter[i] = new CVariablePermuter();
                    Module1.VariablePermuter[i].Init(i);
                    // Records that handlers may have been added, so UnInit knows to detach them.
                    GibbsGroupHandlersAdded = true;
                }
            }
            // Opens the imputer plots immediately when the Show Imputer button is already checked.
            if (Module1.StateButton("toolShowImputer").Checked){
                Module1.GImputerMC.ShowPlots(Module1.gMainForm);
            }
        }

        /// <summary>
        /// Passes the current archive row count as the imputation number. That count is halved
        /// whenever AdjustForMaxRetain compacts the archive.
        /// </summary>
        private void Handler_GibbsGroup_ImputationComplete(PImputerMC.CGibbsGroup theGibbsGroup)
        {
            ImputationComplete?.Invoke(theGibbsGroup, Module1.LSamplesWithBurnin);
        }

        /// <summary>
        /// Difficulty d from 1 to 10 gives 20·2^(d−1) iterations, so Difficulty 3 gives 80. Any
        /// other value gives 0, InitialEM then accumulates nothing, and SetupSampler throws
        /// ExceptionInitialEM.
        /// </summary>
        private int GetNumberOfEMIterations()
        {
            switch (Persist().Difficulty) {
                case 1:
                    return 20;
                case 2:
                    return 40;
                case 3:
                    return 80;
                case 4:
                    return 160;
                case 5:
                    return 320;
                case 6:
                    return 640;
                case 7:
                    return 1280;
                case 8:
                    return 2560;
                case 9:
                    return 5120;
                case 10:
                    return 10240;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Each iteration imputes data from the current means and moments and computes each group's
        /// sample moments. It pushes those moments into the engine, refits, and on success takes
        /// the implied means and covariances back as next iteration's inputs. A failed fit keeps
        /// the previous inputs.
        /// </summary>
        private void InitialEM()
        {
            // Arrays are zero-based by group while group1B counts from 1. The moments vectors hold
            // a packed triangle: 4 variables give 4·5/2 = 10 entries.
            double[][] aMeans = new double[Module1.gSem.NumberOfGroups()][];
            double[][] aMoments = new double[Module1.gSem.NumberOfGroups()][];
            double[][] sampleMeans = new double[Module1.gSem.NumberOfGroups()][];
            double[][] sampleMoments = new double[Module1.gSem.NumberOfGroups()][];

            for (int group1B = 1; group1B <= Module1.gSem.NumberOfGroups(); ++group1B) {
                int NVariables = CGibbsGroup.GetGibbsGroupB1(group1B).GetNVariables();
                CGibbsGroup.InitializeMoments_B0(ref aMeans[group1B - 1], ref aMoments[group1B - 1], NVariables);
                sampleMeans[group1B - 1] = new double[NVariables];
                sampleMoments[group1B - 1] = new double[NVariables * (NVariables + 1) / 2];

            }

            int NIterations = GetNumberOfEMIterations();
            aFrmProgress.Flood(0, NIterations);
            int endFor = NIterations;
            for (int iiterations = 1; iiterations <= endFor; ++iiterations) {
                // Runs once per iteration for all groups before any group's sample moments are
                // read.
                Module1.ImputeGroupMembershipAndData(aMeans, aMoments); // Do this if and only if grouping unknown
                for (int group1B = 1; group1B <= Module1.gSem.NumberOfGroups(); ++group1B) {
                    int nVariables = CGibbsGroup.GetGibbsGroupB1(group1B).GetNVariables();
                    CGibbsGroup.GetGibbsGroupB1(group1B).GetSampleMoments_B0(sampleMeans[group1B - 1], sampleMoments[group1B - 1], 0);
                    Module1.VariablePermuter[group1B].PutVectorsOfSampleMoments_Base0(sampleMoments[group1B - 1], sampleMeans[group1B - 1]);
                    int fm = Module1.gSem.FitModel(m_SubmodelNumber);
                    if (fm == 0) {

                        // We omit the first half of the iterations from the accumulation, to reduce bias
                        if (iiterations >= NIterations / 2) {
                            Module1.gEmAccumulator.Accumulate();
                        }
                        Module1.VariablePermuter[group1B].GetMeansAsVectorBase0(ref aMeans[group1B - 1]);
                        Module1.VariablePermuter[group1B].GetCovariancesAsVectorBase0(ref aMoments[group1B - 1]);
                    }
                    // Progress is reported per group. A true return from Flood means the user
                    // cancelled, which unwinds through SetupSampler as an empty-message exception.
                    if (aFrmProgress.Flood(iiterations, NIterations)) {
                        throw new ExceptionProgressCancel();
                    }
                }
            }
        }

        /// <summary>
        /// Resets the counters, sizes the parameter and archive arrays, loads priors, optionally
        /// runs EM, and sets the sampler's start point and proposal covariance. It ends by setting
        /// gWasReset so RunSampler0 starts from StartingXBase1.
        /// </summary>
        private void SetupSampler()
        {
            try {
                Module1.gNCompleted = 0;
                Module1.gNAccepted = 0;
                Module1.gNRejected = 0;
                Module1.gNSnapshot = 0;
                Module1.gNHamiltonianReachedMax = 0;
                Module1.gNHamiltonianOvershot = 0;
                MCMCAdapter.EnableDisable();

                Module1.gCustomEstimandSourceFileName = "";
                Module1.gNParam = Module1.gSem.NumberOfParameters();
                Module1.gNumberOfGroups = Module1.gSem.NumberOfGroups();
                // Clustering adds one slot per group for membership probabilities after the model
                // parameters. For example, 12 parameters and 3 groups give gNParamPlus 15.
                if (CGibbsGroup.FlagClustering) {
                    Module1.gNParamPlus = Module1.gNParam + Module1.gNumberOfGroups;
                    Module1.gProbabilitiesOfGroupMembership = new double[Module1.gNumberOfGroups];
                } else {
                    Module1.gNParamPlus = Module1.gNParam;
                    Module1.gProbabilitiesOfGroupMembership = null;
                }


                // Each archived observation carries two auxiliary values next to its parameter
                // values.
                Module1.gNAuxiliaryValues = 2;

                StartingXBase1 = new double[(Convert.ToInt32(Module1.gNParam) + 1)];
                // One-based array over gNParamPlus, with slot 0 unused. It must be filled before
                // ReadPrior, which matches file records against these objects.
                Module1.Parameters = new CParameter[(Module1.gNParamPlus + 1)];
                for (int j = 1; j <= Module1.gNParamPlus; j++) {
                    Module1.Parameters[j] = new CParameter();
                    Module1.Parameters[j].Init(j);
                }
                ReadPrior();
                // Runs after ReadPrior, so the algorithm choice sees the priors just loaded.
                CMetropolisAlgorithmChooser.SetFinalChoiceForAlgorithm();
                Module1.gPriorForm = new FrmPriors();
                Module1.gPriorForm.Owner = Module1.gMainForm;
                // EM runs only when some group is imputed. The main form is disabled during EM and
                // re-enabled afterwards, and a cancel skips the re-enable because the exception
                // leaves first.
                if (Module1.gbImpute) {
                    Module1.gEmAccumulator = new CEmAccumulator();
                    aFrmProgress = new FrmProgress();
                    aFrmProgress.Text = Rr.Xr("12001_Perform EM iterations");
                    Module1.EnableFormAndDescendants(Module1.gMainForm, false);
                    aFrmProgress.Owner = Module1.gMainForm;
                    aFrmProgress.Show();
                    InitialEM();
                    aFrmProgress.Close();
                    Module1.EnableFormAndDescendants(Module1.gMainForm, true);
                    Module1.gMainForm.BringToFront();

                }
                // Fewer than 3 accumulated EM fits is treated as failure, for example when every
                // fit in the second half of the iterations fails.
                if (Module1.gEmAccumulator != null) {
                    if (Module1.gEmAccumulator.GetNAccumulated() < 3) {
                        throw new ExceptionInitialEM();
                    }
                }

                // Copies the engine's current estimates. When imputing, these come from the last
                // EM fit, not the initial maximum likelihood fit.
                for (int i = 1; i <= Module1.gNParam; i++) {
                    StartingXBase1[i] = Module1.gSem.ParameterValue(i);
                }
                // Both archives start with MaxRetain rows. AdjustForMaxRetain keeps the row count
                // from passing MaxRetain.
                Module1.XArchiveTpose0 = new float[Persist().MaxRetain, Module1.gNParamPlus];
                Module1.AuxiliaryArchive = new float[Persist().MaxRetain, Module1.gNAuxiliaryValues];
                // Thinning starts at the configured ratio and doubles at each compaction of the
                // archive.
                Module1.gCurrentThinningRatio = Persist().InitialThinningRatio;

                Module1.gMetro = new CMetropolis();
                Module1.gMetro.Initialize(Module1.gNParam);
                // With imputation, the proposal covariance and centre are the averages collected
                // during EM. Otherwise they come from the engine's EvaluateEx2a Sigma around
                // StartingXBase1, passed through Module1.ShiftDown.
                if (Module1.gbImpute) {

                    double[] Means = null;
                    double[] Covariances = null;
                    Module1.gEmAccumulator.GetAverageParameters(ref Means);
                    Module1.gEmAccumulator.GetAverageParameterCovariances(ref Covariances);
                    Module1.gMetro.SetSigma(Covariances, Means);

                } else {
                    double[] It = null;
                    double[] Sigma = null;
                    int fm = 0;
                    double rval = 0;
                    Module1.gSem.EvaluateEx2a(ref fm, ref rval, ref It, ref Sigma);
                    Module1.gMetro.SetSigma(Sigma, Module1.ShiftDown(StartingXBase1));
                }
                Module1.gWasReset = true;
                Module1.gMainForm.EstimateRate();
            } catch (ExceptionProgressCancel exc) {
                throw new Exception("", exc);
            } catch (ExceptionInitialEM exc2) {
                throw new Exception(exc2.Message, exc2);
            } catch (Exception exc) {
                Interaction.MsgBox("Error: \r\n" + exc.Message + "\r\n\r\n" + exc.StackTrace, MsgBoxStyle.SystemModal, null);
                Module1.gSem.Dispose();
                Module1.gSem = null;
                Module1.gMainForm.gOkToClose = true;
                Module1.gMainForm.Close();
                Module1.gMainForm = null;
            }

        }

        /// <summary>
        /// Prior file path: the model file's directory and bare name plus the .ZenraraBayes
        /// extension.
        /// </summary>
        private string ZenraraBayesFileName()
        {
            CPathDivide aPathDivide = new CPathDivide(Pd.AmwFileName());
            return aPathDivide.Directory + "\\" + aPathDivide.NameOnly + ".ZenraraBayes";
        }

        /// <summary>
        /// Reads a line-based file: version, custom estimand source file, parameter count, then one
        /// record per parameter. A record holds group, type, name (noNameCode for blank), two
        /// variable names and the prior fields read by ReadPriorForOneParameter. A missing file is
        /// silently ignored.
        /// </summary>
        private void ReadPrior()
        {

            // It became necessary to introduce the "-1" code for a parameter with no name because the priors
            // dialog box apparently failed occasionally to initialize correctly so that the parameter names
            // were not set correctly. Some instances of priors data clearly exist in the wild in which all 
            // the names are blank.
            string no_Second_Text_File_For_This_Version = Rr.Xr("11732_An error occurred while attempting to read the file, %1. The analysis will continue, but the information in the file will be disregarded.");
            string PriorFileName = ZenraraBayesFileName();

            if (!Su.File_exists(PriorFileName)) {
                return;
            }

            FileStream PriorFile;
            try {
                PriorFile = new FileStream(PriorFileName, FileMode.Open);
            } catch (Exception) {
                MessageBox.Show(Su.Macro(no_Second_Text_File_For_This_Version, PriorFileName));
                return;
            }

            System.IO.StreamReader r;
            try {
                // The reader detects byte order marks, so the UTF-16 file that WritePrior produces
                // is decoded correctly despite the default encoding argument.
                r = new System.IO.StreamReader(PriorFile, System.Text.Encoding.Default, true);
            } catch (Exception) {
                MessageBox.Show(Su.Macro(no_Second_Text_File_For_This_Version, PriorFileName));
                return;
            }

            bool UserWasWarnedAboutModelChanged = false;
            try {
                // A version mismatch only warns, and reading continues with the same layout.
                if (!string.Equals(r.ReadLine(), version.ToString(), StringComparison.OrdinalIgnoreCase)) {
                    MessageBox.Show(Rr.Xr("11734_The file containing the prior distribution was created using a previous version of Zenrara."));
                }
                Module1.gCustomEstimandSourceFileName = r.ReadLine();
                // A count that differs from gNParamPlus marks the model as changed, but the
                // records are still read.
                if (!string.Equals(r.ReadLine(), Convert.ToString(Module1.gNParamPlus), StringComparison.OrdinalIgnoreCase))
                    UserWasWarnedAboutModelChanged = true;
                CParameter ParameterSoughtB1 = null;
                int GroupNumberFromFile = 0;
                int ParameterTypeFromFile = 0;
                string NameFromFile = null;
                string VarAFromFile = null;
                string VarBFromFile = null;
                bool expectPriorInformationInDiagram = false;
                while (true) {
                    // Peek returning -1 at end of stream ends the loop cleanly. A truncated record
                    // instead throws inside the try and is reported.
                    if (r.Peek() == -1) {
                        break;
                    }
                    GroupNumberFromFile = int.Parse(r.ReadLine());
                    ParameterTypeFromFile = int.Parse(r.ReadLine());
                    NameFromFile = r.ReadLine();
                    if (string.Equals(NameFromFile, noNameCode, StringComparison.OrdinalIgnoreCase))
                        NameFromFile = "";
                    VarAFromFile = r.ReadLine();
                    VarBFromFile = r.ReadLine();
                    // Unmatched records are still read, into a throwaway object, so the stream
                    // stays aligned on the next record.
                    ParameterSoughtB1 = GetParameterFromDescription(NameFromFile, GroupNumberFromFile, ParameterTypeFromFile, VarAFromFile, VarBFromFile);
                    if (ParameterSoughtB1 == null)
                        UserWasWarnedAboutModelChanged = true;
                    ReadPriorForOneParameter(ParameterSoughtB1, r);
                    if (ParameterSoughtB1 != null && !ParameterSoughtB1.IsDefaultPrior())
                        expectPriorInformationInDiagram = true;
                }
                // The warning appears only when something did not match and at least one matched
                // parameter has a non-default prior. Values already applied before an error stay
                // in place.
                if (UserWasWarnedAboutModelChanged & expectPriorInformationInDiagram) {
                    Interaction.MsgBox(Rr.Xr("11735_The model has changed since the most recent Bayesian analysis. Zenrara will attempt to apply the prior for the parameters of the previous version of the model to the parameters of the current model.") + "\r\n\r\n" + Rr.Xr("11736_Please examine the prior distributions of the parameters of the current model to make sure they are still correct."), MsgBoxStyle.SystemModal | MsgBoxStyle.MsgBoxSetForeground, "Zenrara");
                }
            } catch (Exception) {
                MessageBox.Show(Rr.XrMacro("11737_An error occurred while reading priors from the file, %1.", PriorFileName));
            } finally {
                r.Close();
            }
        }

        /// <summary>
        /// Reads nine fixed lines, then CustomNSegments Y values, then the blank separator. For
        /// example, 4 segments means 14 lines. A null target gets a fresh object so the lines are
        /// still consumed.
        /// </summary>
        private void ReadPriorForOneParameter(CParameter aParameter, System.IO.StreamReader r)
        {
            CParameter TargetParameter = aParameter;
            if (TargetParameter == null) {
                TargetParameter = new CParameter();
            }

            TargetParameter.PriorFamily = ((CParameter.EPriorFamily)Convert.ToInt32(r.ReadLine()));
            TargetParameter.DirichletParameter = double.Parse(r.ReadLine());
            TargetParameter.UniformLowerBound = double.Parse(r.ReadLine());
            TargetParameter.UniformUpperBound = double.Parse(r.ReadLine());
            TargetParameter.NormalMean = double.Parse(r.ReadLine());
            TargetParameter.NormalSD = double.Parse(r.ReadLine());
            TargetParameter.CustomLowerBound = double.Parse(r.ReadLine());
            TargetParameter.CustomUpperBound = double.Parse(r.ReadLine());
            TargetParameter.CustomNSegments = int.Parse(r.ReadLine());
            for (int Y = 0; Y < TargetParameter.CustomNSegments; Y++) {
                TargetParameter.SetY(Y, float.Parse(r.ReadLine()));
            }
            r.ReadLine(); // Skip over blank line
        }

        /// <summary>
        /// Names are compared ignoring case. A matching nonblank name is enough on its own. When
        /// both names are blank, the group, the type and both variable names must also match. The
        /// first match is returned, and null if none.
        /// </summary>
        private CParameter GetParameterFromDescription(string name, int groupNumber, int parameterType, string leftVariablename, string rightVariableName)
        {
            for (int i = 1; i <= Module1.gNParamPlus; ++i) {
                CParameter p = Module1.Parameters[i];
                if (string.Equals(p.name, name, StringComparison.OrdinalIgnoreCase)) {
                    if (!string.IsNullOrEmpty(p.name)) {
                        return p;
                    } else if (p.GetGroupNumber() == groupNumber && p.GetParameterType() == parameterType && string.Equals(p.GetLeftVariableName(), leftVariablename, StringComparison.OrdinalIgnoreCase) && string.Equals(p.GetRightVariableName(), rightVariableName, StringComparison.OrdinalIgnoreCase)) {
                        return p;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Writes the same layout ReadPrior expects. FileMode.Create replaces any existing file,
        /// and UTF-16 is used. A failure to open or wrap the stream is reported and the method
        /// returns without writing.
        /// </summary>
        private void WritePrior()
        {
            string no_Write_To_Second_Text_File = Rr.Xr("11733_An error occurred while attempting to write prior information to the file, %1.");
            string PriorFileName = ZenraraBayesFileName();
            FileStream PriorFile;
            try {
                PriorFile = new FileStream(PriorFileName, FileMode.Create);
            } catch (Exception) {
                MessageBox.Show(Su.Macro(no_Write_To_Second_Text_File, PriorFileName));
                return;
            }

            System.IO.StreamWriter w;
            try {
                w = new System.IO.StreamWriter(PriorFile, System.Text.Encoding.Unicode);
            } catch (Exception) {
                MessageBox.Show(Su.Macro(no_Write_To_Second_Text_File, PriorFileName));
                return;
            }

            try {
                w.WriteLine(version);
                w.WriteLine(Module1.gCustomEstimandSourceFileName);
                w.WriteLine(Module1.gNParamPlus);
                CParameter WriteParameterB1 = null;
                for (int aParam1B = 1; aParam1B <= Module1.gNParamPlus; aParam1B++) {
                    WriteParameterB1 = Module1.Parameters[aParam1B];
                    w.WriteLine(WriteParameterB1.GetGroupNumber());
                    w.WriteLine(WriteParameterB1.GetParameterType());
                    // A blank name is written as noNameCode, which ReadPrior turns back into an
                    // empty string.
                    if (!string.IsNullOrEmpty(WriteParameterB1.name)) {
                        w.WriteLine(WriteParameterB1.name);
                    } else {
                        w.WriteLine(noNameCode);
                    }

                    w.WriteLine(WriteParameterB1.GetLeftVariableName());
                    w.WriteLine(WriteParameterB1.GetRightVariableName());
                    w.WriteLine(Convert.ToInt32(WriteParameterB1.PriorFamily));
                    w.WriteLine(WriteParameterB1.DirichletParameter);
                    w.WriteLine(WriteParameterB1.UniformLowerBound);
                    w.WriteLine(WriteParameterB1.UniformUpperBound);
                    w.WriteLine(WriteParameterB1.NormalMean);
                    w.WriteLine(WriteParameterB1.NormalSD);
                    w.WriteLine(WriteParameterB1.CustomLowerBound);
                    w.WriteLine(WriteParameterB1.CustomUpperBound);
                    w.WriteLine(WriteParameterB1.CustomNSegments);
                    for (int i = 0; i < WriteParameterB1.CustomNSegments; i++) {
                        w.WriteLine(WriteParameterB1.Y(i));
                    }
                    // Blank separator line that ReadPriorForOneParameter skips.
                    w.WriteLine();
                }
            } catch (Exception) {
                Su.WinformsErrorMessageBox(Rr.XrMacro("11738_An error occurred while writing priors to the file, %1.", PriorFileName));
            } finally {
                w.Close();
            }
        }

        /// <summary>
        /// This is the current ratio, so it doubles after each compaction of the archive.
        /// </summary>
        internal double GetThinningRatio()
        {
            return Module1.gCurrentThinningRatio;
        }

        /// <summary>
        /// Copies the names of the gNParam model parameters into a zero-based array, leaving out
        /// the clustering slots. It always returns 0.
        /// </summary>
        internal int GetParameterNames(ref string[] ParameterNames_0B, ref int NParameters)
        {
            NParameters = Module1.gNParam;
            ParameterNames_0B = new string[NParameters];
            for (int p = 1; p <= NParameters; p++) {
                ParameterNames_0B[p - 1] = Module1.Parameters[p].name;
            }
            return 0;
        }

        #region HOOKING UP TO ZENRARA.EXE

        /// <summary>
        /// Compacts first if the archive is already full, then asks for MaxRetain minus BurnIn
        /// post-burn-in samples. For example, 10000 and 500 give 9500.
        /// </summary>
        public void RunSamplerToBufferMax()
        {
            AdjustForMaxRetain();
            RunSampler0((Convert.ToInt32(Persist().MaxRetain - Persist().BurnIn)), false, false);
        }

        public bool ConvergedForImputation {
            get { return m_ConvergedForImputation; }
            set { m_ConvergedForImputation = value; }
        }

        /// <summary>
        /// Stops at the first snapshot that reports convergence, or after NSampleLimit post-burn-in
        /// samples when that is not 0.
        /// </summary>
        internal bool RunSamplerUntilConverged(int NSampleLimit)
        {
            return RunSampler0(NSampleLimit, true, false);
        }

        /// <summary>
        /// Each pass handles a reset, checks the sample limit and the snapshot or convergence
        /// rules, and waits while paused. It then compacts if needed, draws one thinned
        /// observation, archives it, refreshes the display and raises NewObservation. NSamples 0
        /// means no sample limit.
        /// </summary>
        public bool RunSampler0(int NSamples, bool QuitWhenConverged, bool OpenPosteriorPredictiveWindow)
        {
            // Esoterica - using this function with radio button Metropolis for dist of mean and SD converged to one iteration
            // because the variation of the estimand was zero.
            // Defaults to not converged unless the test succeeds
            bool ReturnValue = false;
            m_ConvergedForImputation = false;
            int lngNow = Module1.TimeGetTime();
            int lngCurrent = 0;
            int lngToDisplay = 0;
            int lngLastEstimateRateCheck = 0;

            if (OpenPosteriorPredictiveWindow) {
                Module1.StateButton("toolShowImputer").Checked = true;
            }
            while (true) {
                if (Module1.gWasReset) {
                    Module1.gWasReset = false;
                    Module1.LSamplesWithBurnin = 0;
                    Module1.gMetro.SetPresentPoint(StartingXBase1);
                }
                if (NSamples != 0) {
                    // With BurnIn 500 and NSamples 1000, the loop ends once 1500 rows are held,
                    // and the final snapshot's result is returned.
                    if ((Module1.LSamplesWithBurnin - Persist().BurnIn) >= NSamples) {
                        ReturnValue = Module1.gMainForm.DoSnapshot();
                        break;
                    }
                }
                // OK and Cancel return at once with a shutdown flagged. Stop flags the shutdown,
                // and the loop then ends at the shutdown check after one more draw. Continue does
                // nothing.
                if (ImputationConvergenceTester.PerformingBayesForImputation) {
                    switch (ImputationConvergenceTester.TestCriterion()) {
                        case FrmWhatNext.WhatNextButton.enumOK:
                            Module1.ShutDownRequested = true;
                            ReturnValue = true;
                            Module1.gMainForm.gOkToClose = true;
                            return ReturnValue;
                        case FrmWhatNext.WhatNextButton.enumCancel:
                            Module1.ShutDownRequested = true;
                            ReturnValue = false;
                            Module1.gMainForm.gOkToClose = true;
                            return ReturnValue;
                        case FrmWhatNext.WhatNextButton.enumContinue:
                            ReturnValue = false;
                            break;
                        // Keep going
                        case FrmWhatNext.WhatNextButton.enumStop:
                            Module1.ShutDownRequested = true;
                            ReturnValue = false;
                            break;
                    }
                } else {
                    // When both the sample count and the thinning ratio match the values from
                    // Technical, the run takes a snapshot and pauses.
                    if (Module1.LSamplesWithBurnin == Technical.PauseAtSample() && Module1.gCurrentThinningRatio == Technical.PauseAtThinningRatio()) {
                        Module1.gMainForm.DoSnapshot();
                        Module1.SetCheckedState(Module1.gMainForm.ToolPauseSampling, true);
                    }
                    // Rule 1 snapshots when the count before this draw is a multiple of
                    // SnapshotEveryObservation and differs from BurnIn. With every 100 and BurnIn
                    // 500, it fires at 0 through 400 and at 600, but not at 500.
                    switch (Persist().SnapshotRule) {
                        case 1:
                            // By observation
                            if (Persist().SnapshotEveryObservation != 0) {
                                if (Module1.gNCompleted % Persist().SnapshotEveryObservation == 0) {
                                    if (Module1.gNCompleted - Persist().BurnIn != 0) {
                                        ReturnValue = Module1.gMainForm.DoSnapshot();
                                        if (ReturnValue && QuitWhenConverged != false) {
                                            Module1.gMainForm.gOkToClose = true;
                                            return ReturnValue;
                                        }
                                        // Pausing after a snapshot applies only to open-ended
                                        // runs, where NSamples is 0.
                                        if (Persist().PauseUponSnapshot && NSamples == 0) {
                                            Module1.SetCheckedState(Module1.gMainForm.ToolPauseSampling, true);
                                        }
                                    }
                                }
                            }
                            break;
                        case 2:
                            // By second
                            if (Module1.TimeGetTime() - lngNow > Persist().SnapshotEverySecond * 1000) {
                                ReturnValue = Module1.gMainForm.DoSnapshot();

                                if (ReturnValue && QuitWhenConverged != false) {
                                    Module1.gMainForm.gOkToClose = true;
                                    return ReturnValue;
                                }
                                if (Persist().PauseUponSnapshot && NSamples == 0) {
                                    Module1.SetCheckedState(Module1.gMainForm.ToolPauseSampling, true);
                                }
                                lngNow = Module1.TimeGetTime();
                            }
                            break;
                    }
                }
                // Sleeps and pumps messages so the form stays responsive while paused. A shutdown
                // request during the pause raises Quitting and returns.
                while (Module1.gMainForm.ToolPauseSampling.Checked) {
                    Module1.gMainForm.UpdateOdometer();
                    Thread.Sleep(Module1.SleepMilliseconds());
                    Application.DoEvents();
                    if (Module1.ShutDownRequested) {
                        Quitting?.Invoke();
                        Module1.gMainForm.gOkToClose = true;
                        return ReturnValue;
                    }
                }
                // Compacting before the increment means a full archive is halved before the next
                // row is written.
                AdjustForMaxRetain();

                Module1.LSamplesWithBurnin = Module1.LSamplesWithBurnin + 1;
                RedimXArchive(Module1.LSamplesWithBurnin);
                // Draws gCurrentThinningRatio transitions per batch, unless the past-observation
                // check is true. The loop repeats only until gNAccepted becomes positive, so after
                // the first acceptance each pass makes one batch.
                while (true) {
                    if (!Module1.gMetro.Disabled_GetObservationFromThePast()) {
                        for (iThin = 1; iThin <= Module1.gCurrentThinningRatio; iThin++) {
                            Module1.gMetro.NextXMaybeWithGibbs();
                        }
                    }
                    if (Module1.gNAccepted > 0)
                        break; // It is possible that with difficult likelihoods, we will get stuck here.
                    if (ImputationConvergenceTester.PerformingBayesForImputation) {
                        if (ImputationConvergenceTester.StopWasClicked) {
                            Module1.ShutDownRequested = true; // Eventually we get here!
                            ReturnValue = false;
                        }
                    }
                    Module1.gMainForm.ShowCue(Rr.Xr("11739_Waiting to accept a transition before beginning burn-in."), 0);
                    System.Windows.Forms.Application.DoEvents();
                    if (Module1.gWasReset || Module1.ShutDownRequested)
                        break;
                    // The adapter is re-run whenever the rejection count is a multiple of 500, and
                    // also when it is 0.
                    if (Module1.gNRejected % 500 == 0) {
                        MCMCAdapter.EnableDisable();
                    }
                }
                Module1.gMainForm.HideCue();

                // Stores the current point at row LSamplesWithBurnin, then copies that count into
                // gNCompleted.
                Module1.gMetro.MoveToArchive(Module1.LSamplesWithBurnin);
                Module1.gNCompleted = Module1.LSamplesWithBurnin;

                if (!Module1.ShutDownRequested) {
                    lngCurrent = Module1.TimeGetTime();
                    // Limits odometer updates to about one every 50 ms, and rate estimates to
                    // about one every 1000 ms.
                    if (lngCurrent > lngToDisplay + 50) {
                        Module1.gMainForm.UpdateOdometer();
                        System.Windows.Forms.Application.DoEvents();
                        lngToDisplay = lngCurrent;

                        if (lngCurrent > lngLastEstimateRateCheck + 1000) {
                            Module1.gMainForm.EstimateRate();
                            lngLastEstimateRateCheck = lngCurrent;
                        }
                    }
                }
                // Leaves the loop after raising Quitting. ReturnValue keeps whatever the last
                // snapshot or convergence test set.
                if (Module1.ShutDownRequested) {
                    Quitting?.Invoke();
                    break; // If we bypass this point, what will happen? The shutdown won't be initiated.
                }
                // Handlers receive the archive reference itself, which the next compaction can
                // rearrange.
                NewObservation?.Invoke(Module1.gNCompleted, Module1.XArchiveTpose0);
            }

            Module1.gMainForm.gOkToClose = true;

            return ReturnValue;
        }

        /// <summary>
        /// When the row count equals MaxRetain, rows 2, 4, 6… are moved to rows 1, 2, 3…, the count
        /// is halved and thinning doubles. For example, MaxRetain 8 keeps old rows 2, 4, 6 and 8,
        /// the count becomes 4 and ratio 1 becomes 2.
        /// </summary>
        private void AdjustForMaxRetain()
        {
            // June 3, 2016 It is not enough to put off slimming the archive until the next observation;
            // we have to put it off until the notification event has been handled.
            if (Module1.LSamplesWithBurnin == Persist().MaxRetain) {
                int HalfOfMaxRetain = Module1.LSamplesWithBurnin / 2;
                for (int aTArchive = 1; aTArchive <= HalfOfMaxRetain; aTArchive++) {
                    int aTState = aTArchive * 2;
                    for (int aParameter = 1; aParameter <= Module1.gNParamPlus; aParameter++) {
                        Module1.XArchiveTpose0[aTArchive - 1, aParameter - 1] = Module1.XArchiveTpose0[aTState - 1, aParameter - 1];
                    }
                    for (int aAuxiliary = 1; aAuxiliary <= Module1.gNAuxiliaryValues; aAuxiliary++) {
                        Module1.AuxiliaryArchive[aTArchive - 1, aAuxiliary - 1] = Module1.AuxiliaryArchive[aTState - 1, aAuxiliary - 1];
                    }
                }
                // Note we DO NOT UPDATE gNCompleted, because it is used to decide whether to call the notification routine.
                Module1.LSamplesWithBurnin = HalfOfMaxRetain;
                Module1.gCurrentThinningRatio = Module1.gCurrentThinningRatio * 2;
            }

        }

        /// <summary>
        /// Grows both archives to 1.5 times Needed, capped at MaxRetain and never below Needed,
        /// copying the existing rows. For example, Needed 11 gives floor(16.5) = 16 rows.
        /// </summary>
        private void RedimXArchive(int Needed)
        {
            if (Module1.XArchiveTpose0.GetUpperBound(0) + 1 < Needed) {
                int newSize = Convert.ToInt32(Math.Floor(Needed * 1.5));
                if (newSize > Persist().MaxRetain) {
                    newSize = (Convert.ToInt32(Persist().MaxRetain));
                }
                if (newSize < Needed) {
                    newSize = Needed;
                }
                float[,] newGridValues = new float[newSize, Module1.gNParamPlus];
                if (Module1.XArchiveTpose0 != null) {
                    for (int i = 0; i < Module1.XArchiveTpose0.GetLength(0); i++) {
                        for (int j = 0, loopTo = Math.Min(Module1.XArchiveTpose0.GetLength(1), newGridValues.GetLength(1)); j < loopTo; j++) {
                            newGridValues[i, j] = Module1.XArchiveTpose0[i, j];
                        }
                    }
                }
                Module1.XArchiveTpose0 = newGridValues;

                float[,] newAuxiliaryValues = new float[newSize, Module1.gNAuxiliaryValues];
                if (Module1.AuxiliaryArchive != null) {
                    for (int i = 0; i < Module1.AuxiliaryArchive.GetLength(0); i++) {
                        for (int j = 0, loopTo1 = Math.Min(Module1.AuxiliaryArchive.GetLength(1), newAuxiliaryValues.GetLength(1)); j < loopTo1; j++) {
                            newAuxiliaryValues[i, j] = Module1.AuxiliaryArchive[i, j];
                        }
                    }
                }
                Module1.AuxiliaryArchive = newAuxiliaryValues;
            }
        }

        #endregion

        #region CLASS INITIALIZE AND TERMINATE


        /// <summary>
        /// Creates the Gibbs groups, initialises Module1, clears the shutdown flag and the test ID,
        /// and snapshots the options. It then seeds the shared random number generator from the
        /// seed manager under the "Bayesian" name.
        /// </summary>
        private void Class_Initialize_Renamed()
        {
            CGibbsGroup.CreateGibbs();
            Module1.ModuleInitialize();

            Module1.ShutDownRequested = false;
            Module1.gTestID = "";
            Module1.Persist = new CBayesPersist();
            SaveInitialOptions();
            Module1.MouseoverColor = Information.RGB(0, 0, 255);

            Su.ClearAppDataOneTime();
            m_SubmodelNumber = 1;
            ImputationConvergenceTester = new CImputationConvergenceTester();

            Module1.gCustom = new CCustomBayes();
            Module1.ARand = new CZenraraRanGen();
            CZenraraSeedManager3 SeedManager = new CZenraraSeedManager3(false);

            Module1.gSeed = SeedManager.NextSeed("Bayesian");
            Module1.ARand.Initialize(Module1.gSeed);
        }

        /// <summary>
        /// Returns the generator shared through Module1 and seeded in the constructor.
        /// </summary>
        public CZenraraRanGen GetRandomNumberGenerator()
        {
            return Module1.ARand;
        }
        #endregion

        /// <summary>
        /// Uses the post-burn-in series of one parameter: column ParameterNo−1 from row BurnIn,
        /// with LSamplesWithBurnin−BurnIn values. RArrayZero holds lags 0 through NLags, and the
        /// library's return code is passed through.
        /// </summary>
        internal int GetAutocorr(int ParameterNo, int NLags, ref double[] RArrayZero)
        {
            // October 14, 2008. BSEM Beta acf uses no thinning, treating thinned sequence as unthinned.
            RArrayZero = new double[NLags + 1];
            int ReturnValue = Bayes2Class.Autocorrelation((Module1.LSamplesWithBurnin - Persist().BurnIn), NLags, Su.ExtractVector(Module1.XArchiveTpose0, Persist().BurnIn, ParameterNo - 1), RArrayZero);
            return ReturnValue;
        }

        #region API

        /// <summary>
        /// Divides the post-burn-in capacity into equal steps. For example, MaxRetain 10000, BurnIn
        /// 500 and 10 samples give 950. The loop lowers the step until the product fits, and 0
        /// samples return 0.
        /// </summary>
        public int GetImputationInterval()
        {
            int NUncorrelatedSamples = ImputationConvergenceTester.GetNUncorrelatedSamples();

            if (NUncorrelatedSamples == 0)
                return 0;
            int ImputationInterval = Convert.ToInt32(Math.Floor(Convert.ToDouble(Persist().MaxRetain - Persist().BurnIn) / Convert.ToDouble(NUncorrelatedSamples)));
            for (; ImputationInterval * NUncorrelatedSamples > Persist().MaxRetain - Persist().BurnIn; ImputationInterval -= 1) ;
            return ImputationInterval;
        }

        public int GetMaxRetain()
        {
            return Persist().MaxRetain;
        }

        /// <summary>
        /// Same step rule over the rows actually held. With 1500 rows, BurnIn 500 and 4 samples the
        /// step is 250, picking zero-based rows 749, 999, 1249 and 1499 into a parameter-by-sample
        /// array.
        /// </summary>
        public string GetParameterSamples(ref double[,] PArray0B)
        {
            int NUncorrelatedSamples = ImputationConvergenceTester.GetNUncorrelatedSamples();
            int aInterval = Convert.ToInt32(Math.Floor(Convert.ToDouble(Module1.LSamplesWithBurnin - Persist().BurnIn) / Convert.ToDouble(NUncorrelatedSamples)));
            for (; aInterval * NUncorrelatedSamples > Module1.LSamplesWithBurnin - Persist().BurnIn; aInterval -= 1) ;

            // A step below 1 means fewer post-burn-in rows than requested samples. The message is
            // returned and PArray0B is left unchanged.
            if (aInterval < 1)
                return Rr.Xr("11740_The number of parameter samples is not large enough.");
            PArray0B = new double[Module1.gNParamPlus, NUncorrelatedSamples];
            int Sample1B = 0;
            for (int fSample = 1; fSample <= NUncorrelatedSamples; fSample += 1) {
                Sample1B = Sample1B + aInterval;
                for (int iParam = 1; iParam <= Module1.gNParamPlus; iParam += 1) {
                    PArray0B[iParam - 1, fSample - 1] = Module1.XArchiveTpose0[Persist().BurnIn + Sample1B - 1, iParam - 1];
                }
            }
            return "";
        }

        internal void NOTUSED_StayOpenPaused()
        {
            Module1.SetCheckedState(Module1.gMainForm.ToolPauseSampling, true);
            while (Module1.gMainForm.ToolPauseSampling.Checked) {
                Module1.gMainForm.UpdateOdometer();
                Thread.Sleep(Module1.SleepMilliseconds());
                Application.DoEvents();
                if (Module1.ShutDownRequested) {
                    Quitting?.Invoke();
                    break;
                }
            }
        }

        /// <summary>
        /// Records the test ID and suppresses the face display, then hands this instance and the
        /// limits to the convergence tester.
        /// </summary>
        public int RequireUncorrelatedSamples(int NUncorrelatedSamples, int MinRunLength, int MinReversals, int MaxThin, double rMax, double tuningParameter, string testID)
        {
            // See identical name in CBayesSemCOM

            Module1.gTestID = testID;
            Module1.gMainForm.SuppressFace();
            return ImputationConvergenceTester.RequireUncorrelatedSamples(this, NUncorrelatedSamples, MinRunLength, MinReversals, MaxThin, rMax, tuningParameter);
        }

        internal void SetTestAdmissible(bool TF)
        {
            Persist().CheckAdmissibility = TF;
        }

        internal void SetTestStable(bool TF)
        {
            Persist().CheckStability = TF;
        }

        /// <summary>
        /// Every option this class reads or writes goes through the shared
        /// CConfig.BayesConfiguration returned here.
        /// </summary>
        internal CConfig Persist()
        {
            return CConfig.BayesConfiguration;
        }



        /// <summary>
        /// Null before Init0 creates the form and after UnInit or a failed setup clears it.
        /// </summary>
        public FrmMain GetFormMain()
        {
            return Module1.gMainForm;
        }


        public FrmOptions GetFormOptions()
        {
            return FrmOptions.DefInstance;
        }

        public FrmDerived GetFormDerived()
        {
            return FrmDerived.DefInstance;
        }

        /// <summary>
        /// Same shared engine as the ZenraraEngine property, so it is null outside Init and UnInit.
        /// </summary>
        public ZenraraEngine GetZenraraEngine()
        {
            return Module1.gSem;
        }
        #endregion

    }
}
