/*
 * Walks the subsets of every size from K1 to K2 in increasing size. When one size wraps around,
 * the next size is initialized and its first subset is returned in the same call with false. True
 * is returned only after the last subset of size K2, and b then holds the first subset of K2.
 */
namespace Zenrara.NSSpecSearch
{
    internal class CCombinationsRange
    {
        private int m_N, m_K1, m_K2;
        private int CurrentK;

        private CCombinations Comb;
        public void Initialize(int N, int K1, int K2)
        {
            Comb = new CCombinations();
            m_N = N;
            m_K1 = K1;
            m_K2 = K2;
            CurrentK = K1;

            Comb.Initialize(m_N, CurrentK);
        }

        public bool NextCombinationBinary(bool[] b)
        {
            bool Result;
            while (true)
            {
                Result = Comb.NextCombinationBinary(b);
                if (!Result)
                {
                    break;
                }

                if (CurrentK == m_K2)
                {
                    break;
                }

                CurrentK = CurrentK + 1;
                Comb.Initialize(m_N, CurrentK);
            }
            return Result;
        }
    }
}
