using System;
using ClassLibrary1;
using Zenrara.NSBayes;

namespace Zenrara.NSImputation
{
    /// <summary>
    /// The data imputation program (the main window's Data Imputation command). Bayesian
    /// imputation samples the model's parameters and the missing values of every group whose data
    /// file is a recode (.ZenraraRecode) file, until the draws are uncorrelated enough, and writes
    /// the requested number of completed data sets, spread evenly over the draws after burn-in.
    /// </summary>
    public static class DataImputationModule1
    {
        public static FrmDataImputation gMainForm;

        public static void DataImputationMain()
        {
            if (gMainForm == null || gMainForm.IsClosed())
            {
                gMainForm = new FrmDataImputation();
            }
            Pd.ShowWithMainWindowAsOwner(gMainForm);
            gMainForm.BringToFront();
        }

        /// <summary>
        /// Imputes nDataSets completed data sets into fileName (with several groups, one file per
        /// group, named after its recode file). Returns "" or the reason nothing was written.
        /// </summary>
        internal static string Impute(string modelXml, int nDataSets, string fileName, string testID)
        {
            AF.CImputationOptions options = AF.Options.ImputationOptions;
            CZenraraBayes bayes = new CZenraraBayes();
            try
            {
                try
                {
                    bayes.Init(modelXml);
                }
                catch (Exception ex)
                {
                    return ex.Message;
                }
                // Without a window the sampler could not be set up; that was reported already.
                if (Module1.gMainForm == null)
                {
                    return "";
                }
                string failure = Rr.NoTranslate("No group's data file is a recode (.ZenraraRecode) file, so there are no missing values to impute.");
                if (Module1.gbImpute)
                {
                    bayes.RequireUncorrelatedSamples(nDataSets, options.NObservations, 0, 0, options.RMax, options.TuningParameter, testID);
                    using (CCompletedDataWriter writer = new CCompletedDataWriter(bayes, nDataSets, fileName))
                    {
                        bayes.ImputationComplete += writer.Handler_ImputationComplete;
                        bayes.RunSampler0(0, false, false);
                        bayes.ImputationComplete -= writer.Handler_ImputationComplete;
                        failure = writer.Failure;
                    }
                }
                bayes.RestoreInitialOptions();
                // The window closes also when nothing was sampled.
                Module1.gMainForm.gOkToClose = true;
                bayes.UnInit(true);
                return failure;
            }
            finally
            {
                ADRAW.mf_wpf.IsEnabled = true;
            }
        }
    }
}
