namespace Zenrara.NSBayes
{
    /// <summary>
    /// Keeps the Bayes window's tools in step with the sampler: the tools that summarize the
    /// posterior work only once a snapshot holds at least three draws after burn-in.
    /// </summary>
    internal static class MCMCAdapter
    {
        private static readonly string[] ResultTools = { "Posterior", "Derived", "CustomEstimands", "FitSummary", "Multivariate", "EditCopy", "print", "printpreview" };

        /// <summary>Called once a new analysis has its window: nothing is summarized yet.</summary>
        public static void Initialize()
        {
            Module1.gNSnapshot = 0;
            EnableDisable();
        }

        public static void EnableDisable()
        {
            if (Module1.gMainForm == null)
            {
                return;
            }
            bool haveDraws = Module1.gNSnapshot - CConfig.BayesConfiguration.BurnIn >= 3;
            foreach (string key in ResultTools)
            {
                Module1.gMainForm.UBar1.Tools[key].SharedProps.Enabled = haveDraws;
            }
        }
    }
}
