/*
 * Runs parameter labeling for the whole model: it reads the group count and the DistinctCheck box
 * from the path diagrammer, then passes label reading, naming and writing on to the shared group
 * object ModAcrossGroup.SG.
 */
using System.Windows.Forms;

namespace Zenrara.NSMultipleGroups
{
    internal class CSemModel
    {
        public int NGroups;
        public bool Distinct;

        public void InitFromPathDiagrammer()
        {
            int k;

            // Pops every diagrammer button before the group count is read.
            Pd.PopAllButtons();
            NGroups = Pd.NGroups;
            object[] m_SemGroups = new object[NGroups + 1];
            for (k = 1; k <= 1; k++)
            {
                m_SemGroups[k] = new CSemGroup();
            }
            var DistinctCheck = Pd.GetCheckBox("InterfacePropertiesForm", "DistinctCheck");
            Distinct = DistinctCheck.CheckState == CheckState.Checked;
        }


        // ----- GROUP-SPECIFIC LABELING HIGH-LEVEL FUNCTIONS

        public void GetLabelsFromPathDiagrammer()
        {
            // Labels are read from group 1 only.
            ModAcrossGroup.SG.GetLabelsFromPathDiagrammer(1);
        }

        public void AddExistingParameterNamePrefixesToList()
        {
            int xGroupNumber;
            for (xGroupNumber = 1; xGroupNumber <= NGroups; xGroupNumber++)
            {
                // Each pass reads the same stored labels on the shared group object.
                ModAcrossGroup.SG.AddExistingParameterNamePrefixesToList();
            }
        }



        /// <summary>
        /// The group object writes each group's labels in turn and selects group 1 again at the
        /// end.
        /// </summary>
        public void PutParameterLabelsToPathDiagrammer()
        {
            int xGroupNumber;
            for (xGroupNumber = 1; xGroupNumber <= NGroups; xGroupNumber++)
            {
                ModAcrossGroup.SG.PutParameterLabelsToPathDiagrammer(xGroupNumber);
            }
        }
        public void NameParameters()
        {
            ModAcrossGroup.SG.NameParameters();
        }
    }
}
