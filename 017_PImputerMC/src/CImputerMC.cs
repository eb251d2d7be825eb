using System;
using System.Windows.Forms;

namespace PImputerMC
{
    /// <summary>
    /// The imputer that the engine and the recode editor create: it makes one Gibbs group per data
    /// group from the group's recode file, shows the posterior predictive window, and drops its
    /// groups when disposed.
    /// </summary>
    public class CImputerMC : IDisposable
    {
        private FrmPickVariables m_PickVariables;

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

        /// <summary>Opens the posterior predictive window over the groups' data.</summary>
        public void ShowPlots(Form owner)
        {
            m_PickVariables = FrmPickVariables.GetInstance;
            m_PickVariables.PosteriorPredictiveRequested -= OnPosteriorPredictiveRequested;
            m_PickVariables.PosteriorPredictiveRequested += OnPosteriorPredictiveRequested;
            m_PickVariables.Owner = owner;
            m_PickVariables.Show();
        }

        private void OnPosteriorPredictiveRequested()
        {
            PosteriorPredictiveRequested?.Invoke();
        }

        /// <summary>The text of one cell of the posterior predictive window's grid.</summary>
        public string TestGetPosteriorPredictiveGridEntry(int row, int column)
        {
            return Convert.ToString(FrmPickVariables.GetInstance.Grid1[row, column]);
        }

        public void Dispose()
        {
            if (m_PickVariables != null && !m_PickVariables.IsDisposed)
            {
                m_PickVariables.Close();
            }
            m_PickVariables = null;
            ModGibbs.colGroups.Clear();
        }
    }
}
