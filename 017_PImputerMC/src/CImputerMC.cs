using System;

namespace PImputerMC
{
    /// <summary>
    /// The imputer that the engine and the recode editor create: it makes one Gibbs group per data
    /// group from the group's recode file, shows the posterior predictive window, and drops its
    /// groups when disposed.
    /// </summary>
    public partial class CImputerMC : IDisposable
    {
        public static CImputerPersist Persist
        {
            get { return CImputerPersist.Instance; }
        }

        /// <summary>Raised when the posterior predictive window asks for the next simulation step.</summary>
        public event PosteriorPredictiveRequestedEventHandler PosteriorPredictiveRequested;
        public delegate void PosteriorPredictiveRequestedEventHandler();

        /// <summary>Makes the next group from its recode file and the raw data the data layer wrote for it.</summary>
        public void MakeNewGibbsGroup(string amyFileName)
        {
            CGibbsGroup.MakeFromRecodeFile(amyFileName);
        }

        private void OnPosteriorPredictiveRequested()
        {
            PosteriorPredictiveRequested?.Invoke();
        }

        partial void ClosePlots();

        public void Dispose()
        {
            ClosePlots();
            ModGibbs.colGroups.Clear();
        }
    }
}
