using System;
using System.Windows.Forms;

namespace PImputerMC
{
    /// <summary>
    /// The imputer that the engine and the recode editor create: it makes one Gibbs group per data
    /// group from the group's recode file, shows the posterior predictive window, and drops the
    /// groups it made when disposed.
    /// </summary>
    public class CImputerMC : IDisposable
    {
        private FrmPickVariables m_PickVariables;
        private readonly System.Collections.Generic.List<CGibbsGroup> m_Groups = new System.Collections.Generic.List<CGibbsGroup>();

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
            m_Groups.Add(CGibbsGroup.MakeFromRecodeFile(amyFileName));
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
            // Only this imputer's groups go; another imputer in the program keeps its own.
            for (int i = ModGibbs.colGroups.Count; i >= 1; i--)
            {
                if (m_Groups.Contains((CGibbsGroup)ModGibbs.colGroups[i]))
                {
                    ModGibbs.colGroups.Remove(i);
                }
            }
            m_Groups.Clear();
        }
    }
}
