/*
 * Builds a map between each variable's position in a group's engine model and its position in the
 * dataset by matching names without regard to case. It then uses that map to move packed
 * lower-triangle covariances and means into or out of the engine. Init must run before any other
 * method, because the other methods index through mapBase1.
 */
using SyleLia;
using System;

namespace Zenrara.NSBayes
{
    class CVariablePermuter
    {
        private int m_GroupNumber;

        // The maps work like this:
        // mapBase1[index of varName in the Engine] = 1-based index of varName in the dataset
        private int[] mapBase1;

        public void Init(int GroupNumber)
        {
            m_GroupNumber = GroupNumber;
            PImputerMC.CGibbsGroup gibbsGroup = PImputerMC.CGibbsGroup.GetGibbsGroupB1(GroupNumber);

            string[] varNamesInTheData = null;
            Module1.gSem.RowNames(ZenraraEngine.TMatrixID.UM1, ref varNamesInTheData, m_GroupNumber);
            // The names come back as a zero-based array, so the count is the upper bound plus one.
            int NVariablesInTheData = varNamesInTheData.GetUpperBound(0) + 1;

            int nVariablesInTheEngine = gibbsGroup.GetNVariables();
            // Slot 0 is unused. An entry left at zero after the search means that no dataset name
            // matched.
            mapBase1 = new int[nVariablesInTheEngine + 1];
            for (int varIndexEng_B1 = 1; varIndexEng_B1 <= nVariablesInTheEngine; varIndexEng_B1++)
            {
                string varNameInTheEngine = gibbsGroup.VariableName(varIndexEng_B1);

                for (int varIndexData_B1 = 1; varIndexData_B1 <= NVariablesInTheData; varIndexData_B1++)
                {
                    // The search does not stop at the first match, so if a name appears twice the
                    // last dataset position wins.
                    if (string.Equals(varNamesInTheData[varIndexData_B1 - 1], varNameInTheEngine,
                        StringComparison.OrdinalIgnoreCase))
                    {
                        mapBase1[varIndexEng_B1] = varIndexData_B1;
                    }
                }
            }

            for (int varIndexEng_B1 = 1; varIndexEng_B1 <= nVariablesInTheEngine; varIndexEng_B1++)
            {
                // Fails when any engine variable has no column of the same name in the data.
                if (mapBase1[varIndexEng_B1] == 0)
                {
                    throw new Exception(ClassLibrary1.Rr.Xr("12004_Every variable in the dataset must be in the model."));
                }
            }
        }

        /// <summary>
        /// SampleCovariances contains the covariances and the means, in the
        /// order of the variables in the dataset.
        /// </summary>
        public void PutVectorsOfSampleMoments_Base0(double[] SampleCovariances_vBase0,
                    double[] SampleMeans_vBase0)
        {
            // The size comes from the means vector, so the map must have at least that many
            // entries.
            int nvv = SampleMeans_vBase0.GetUpperBound(0) + 1;
            double[,] scm = new double[nvv, nvv];
            double[] scm2 = new double[nvv];

            int pUpperRightIndex_vBase0 = 0;

            // fill in via the mappings.
            for (int indexDataset_B1 = 1; indexDataset_B1 <= nvv; indexDataset_B1++)
            {
                int indexEngine_B1 = mapBase1[indexDataset_B1];
                scm2[indexEngine_B1 - 1] = SampleMeans_vBase0[indexDataset_B1 - 1];
                // The packed input runs row by row over the lower triangle. For 3 variables the
                // order is (1,1),(2,1),(2,2),(3,1),(3,2),(3,3), which is 6 values.
                for (int j = 1; j <= indexDataset_B1; j++)
                {
                    int g_j_B1 = mapBase1[j];
                    pUpperRightIndex_vBase0 = pUpperRightIndex_vBase0 + 1;
                    // Each packed value is written to both mirrored cells, so the matrix given to
                    // the engine is symmetric.
                    scm[indexEngine_B1 - 1, g_j_B1 - 1]
                        = SampleCovariances_vBase0[pUpperRightIndex_vBase0 - 1];
                    scm[g_j_B1 - 1, indexEngine_B1 - 1]
                        = SampleCovariances_vBase0[pUpperRightIndex_vBase0 - 1];
                }
            }

            Module1.gSem.PutSampleMoments(scm, scm2, m_GroupNumber);
        }

        public void GetCovariancesAsVectorBase0(ref double[] TheMatrixBase0)
        {
            double[,] TheMatrix = null;
            Module1.gSem.GetEstimates(ZenraraEngine.TMatrixID.UM1, ref TheMatrix, m_GroupNumber);
            int n = TheMatrix.GetUpperBound(0) + 1;
            // Holds the lower triangle only: n(n+1)/2 values, so 6 for n = 3, packed in the same
            // row-by-row order as the input above.
            TheMatrixBase0 = new double[(n * (n + 1)) / 2];
            {
                int k = 0;
                for (int i = 1; i <= n; i++)
                {
                    int indDataset_v1 = mapBase1[i];
                    for (int j = 1; j <= i; j++)
                    {
                        k = k + 1;
                        TheMatrixBase0[k - 1] = TheMatrix[indDataset_v1 - 1, mapBase1[j] - 1];
                    }
                }
            }
        }

        public void GetMeansAsVectorBase0(ref double[] TheMatrixBase0)
        {
            double[,] TheMatrix = null;
            Module1.gSem.GetEstimates(ZenraraEngine.TMatrixID.UM3, ref TheMatrix, m_GroupNumber);
            // The means estimate is a single row, so the count comes from its columns (dimension
            // 1).
            int n = TheMatrix.GetUpperBound(1) + 1;
            TheMatrixBase0 = new double[n];
            for (int i = 1; i <= n; i++)
            {
                TheMatrixBase0[i - 1] = TheMatrix[0, mapBase1[i] - 1];
            }
        }
    }
}
