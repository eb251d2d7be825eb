using System.Windows.Forms;

namespace PImputerMC
{
    public partial class CImputerMC
    {
        private FrmPickVariables m_PickVariables;

        /// <summary>Opens the posterior predictive window over the groups' data.</summary>
        public void ShowPlots(Form owner)
        {
            m_PickVariables = FrmPickVariables.GetInstance;
            m_PickVariables.PosteriorPredictiveRequested -= OnPosteriorPredictiveRequested;
            m_PickVariables.PosteriorPredictiveRequested += OnPosteriorPredictiveRequested;
            m_PickVariables.Owner = owner;
            m_PickVariables.Show();
        }

        /// <summary>The text of one cell of the posterior predictive window's grid.</summary>
        public string TestGetPosteriorPredictiveGridEntry(int row, int column)
        {
            return System.Convert.ToString(FrmPickVariables.GetInstance.Grid1[row, column]);
        }

        partial void ClosePlots()
        {
            if (m_PickVariables != null && !m_PickVariables.IsDisposed)
            {
                m_PickVariables.Close();
            }
            m_PickVariables = null;
        }
    }
}
