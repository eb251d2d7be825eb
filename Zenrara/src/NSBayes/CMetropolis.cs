using System;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// The Metropolis-Hastings sampler. It keeps the present point and a candidate (CPoint holds
    /// the proposal kernels and the log posterior). Each call of NextXMaybeWithGibbs makes
    /// GibbsSteps rounds of: imputing the missing data given the present parameters (when the data
    /// are imputed), then FinalChoiceForMetropolisSteps Metropolis steps.
    /// </summary>
    internal class CMetropolis
    {
        public enum EnumAcceptOrReject
        {
            Accept,
            Reject,
            Undecided
        }

        private CPoint m_Present;
        private CPoint m_Candidate;

        public void Initialize(int nParam)
        {
            m_Present = new CPoint();
            m_Present.Dimen();
            m_Candidate = new CPoint();
            m_Candidate.Dimen();
        }

        /// <summary>
        /// The baseline proposal: covariance matrix (lower triangle packed by rows) and mean of the
        /// parameters. The random walk and the independence sampler draw their steps from it.
        /// </summary>
        public void SetSigma(double[] packedCovariances, double[] meanB0)
        {
            int n = Module1.gNParam;
            int nn = n * (n + 1) / 2;
            Module1.gBaselineSigmaZero = new double[nn];
            Module1.gBaselineSqrtSigmaZero = new double[nn];
            Array.Copy(packedCovariances, Module1.gBaselineSigmaZero, nn);
            Array.Copy(packedCovariances, Module1.gBaselineSqrtSigmaZero, nn);
            Module1.gBaselineMeanVecZero = new double[n];
            Array.Copy(meanB0, Module1.gBaselineMeanVecZero, n);
            int rank = 0;
            double sqrtDet = 0;
            Module1.ARand.InstantSqrt(n, Module1.gBaselineSqrtSigmaZero, ref rank, ref sqrtDet);
            Module1.gBaselineDetOfSigma = sqrtDet * sqrtDet;
            Module1.ARand.SpecifyPopulation(Module1.gBaselineSigmaZero, new double[n]);
        }

        public void SetPresentPoint(double[] xB1)
        {
            m_Present.ReInit(xB1, false);
        }

        /// <summary>Past observations are not reused: this is always false.</summary>
        public bool Disabled_GetObservationFromThePast()
        {
            return false;
        }

        public void NextXMaybeWithGibbs()
        {
            for (int gibbs = 1; gibbs <= CConfig.BayesConfiguration.GibbsSteps; gibbs++)
            {
                if (Module1.gbImpute)
                {
                    ImputeGivenPresentPoint();
                }
                for (int step = 1; step <= CMetropolisAlgorithmChooser.FinalChoiceForMetropolisSteps(); step++)
                {
                    MetropolisStep();
                }
            }
        }

        public void MoveToArchive(int sampleB1)
        {
            m_Present.CopyToArchive(sampleB1);
        }

        /// <summary>
        /// Draws the missing data (and, when clustering, the group memberships) from their
        /// distribution given the model-implied moments at the present point, gives the engine the
        /// completed data's moments, and re-evaluates the present point on them.
        /// </summary>
        private void ImputeGivenPresentPoint()
        {
            int nGroups = Module1.gSem.NumberOfGroups();
            // Evaluating with derived values puts the present point into the engine and brings
            // its implied moments up to date.
            m_Present.ReEvaluate(true);
            double[][] means = new double[nGroups][];
            double[][] covariances = new double[nGroups][];
            for (int g = 1; g <= nGroups; g++)
            {
                Module1.VariablePermuter[g].GetMeansAsVectorBase0(ref means[g - 1]);
                Module1.VariablePermuter[g].GetCovariancesAsVectorBase0(ref covariances[g - 1]);
            }
            Module1.ImputeGroupMembershipAndData(means, covariances);
            for (int g = 1; g <= nGroups; g++)
            {
                PImputerMC.CGibbsGroup gibbsGroup = PImputerMC.CGibbsGroup.GetGibbsGroupB1(g);
                int p = gibbsGroup.GetNVariables();
                double[] sampleMeans = new double[p];
                double[] sampleCovariances = new double[p * (p + 1) / 2];
                gibbsGroup.GetSampleMoments_B0(sampleMeans, sampleCovariances, 0);
                Module1.VariablePermuter[g].PutVectorsOfSampleMoments_Base0(sampleCovariances, sampleMeans);
            }
            m_Present.ReEvaluate(false);
        }

        /// <summary>
        /// One Metropolis-Hastings step: log acceptance ratio = log posterior of the candidate minus
        /// that of the present point, plus log q(present | candidate) - log q(candidate | present)
        /// for asymmetric proposals. The Hamiltonian kernels decide by themselves.
        /// </summary>
        private void MetropolisStep()
        {
            EnumAcceptOrReject decision = m_Present.GetCandidateNextX(m_Candidate, false);
            if (decision == EnumAcceptOrReject.Undecided)
            {
                if (m_Candidate.LogPosterior() == Module1.HUGE_NEGATIVE)
                {
                    decision = EnumAcceptOrReject.Reject;
                }
                else
                {
                    double logRatio = m_Candidate.LogPosterior() - m_Present.LogPosterior()
                        + m_Present.LogRelProbProposalJumpToMe(m_Candidate)
                        - m_Candidate.LogRelProbProposalJumpToMe(m_Present);
                    decision = logRatio >= 0 || Math.Log(Module1.ARand.NextUniform()) < logRatio
                        ? EnumAcceptOrReject.Accept : EnumAcceptOrReject.Reject;
                }
            }
            if (decision == EnumAcceptOrReject.Accept && m_Candidate.LogPosterior() != Module1.HUGE_NEGATIVE)
            {
                CPoint previous = m_Present;
                m_Present = m_Candidate;
                m_Candidate = previous;
                Module1.gNAccepted++;
            }
            else
            {
                Module1.gNRejected++;
            }
        }
    }
}
