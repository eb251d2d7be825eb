/*
 * Maps each requested result onto the engine calls it needs, so a caller invokes the method named
 * for the output it wants and the engine does the work. Correlation and standardized variants run
 * the same base computation as their plain counterpart and then call Standardized, always in that
 * order. All methods act on the one engine held in m_sem.
 */
namespace SyleLia
{
    public class CNeed
    {
        public CNeed(ZenraraEngine sem)
        {
            m_sem = sem;
        }
        /// <summary>
        /// Code in the same assembly can swap the engine but cannot read it back; every method
        /// below uses whichever engine was set last.
        /// </summary>
        internal ZenraraEngine Sem
        {
            private get
            {
                return m_sem;
            }
            set
            {
                m_sem = value;
            }
        }
        public void AllImpliedCorrelations()
        {
            // Implied moments are computed first so that Standardized has them to work on.
            Sem.AllImpliedMoments();
            Sem.Standardized();
        }
        public void AllImpliedCovariances()
        {
            Sem.AllImpliedMoments();
        }
        public void AllImpliedMeans()
        {
            Sem.AllImpliedMoments();
        }
        /// <summary>
        /// Direct, indirect and total effects all come from the single TotalEffects call.
        /// </summary>
        public void DirectEffects()
        {
            Sem.TotalEffects();
        }
        public void FactorScoreWeights()
        {
            Sem.FactorScoreWeights();
        }
        public void ImpliedCorrelations()
        {
            Sem.ImpliedMoments();
            Sem.Standardized();
        }
        public void ImpliedCovariances()
        {
            Sem.ImpliedMoments();
        }
        public void ImpliedMeans()
        {
            Sem.ImpliedMoments();
        }
        public void IndirectEffects()
        {
            Sem.TotalEffects();
        }
        public void SampleCorrelations()
        {
            Sem.SampleMoments();
            Sem.Standardized();
        }
        public void SampleCovariances()
        {
            Sem.SampleMoments();
        }
        public void SampleMeans()
        {
            Sem.SampleMoments();
        }
        public void StandardizedDirectEffects()
        {
            Sem.TotalEffects();
            Sem.Standardized();
        }
        public void StandardizedIndirectEffects()
        {
            Sem.TotalEffects();
            Sem.Standardized();
        }
        public void StandardizedTotalEffects()
        {
            Sem.TotalEffects();
            Sem.Standardized();
        }
        public void TotalEffects()
        {
            Sem.TotalEffects();
        }
        /// <summary>
        /// If the constructor is given null, this stays null and every method throws
        /// NullReferenceException.
        /// </summary>
        private ZenraraEngine m_sem = null;
    }
}
