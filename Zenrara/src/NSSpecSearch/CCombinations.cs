/*
 * Steps through the K-element subsets of 1..N in lexicographic order, one per call, keeping
 * 1-based indices in m_Index[1..K]. The first call after Initialize returns {1..K} without
 * advancing. After the last subset a call returns true and resets to {1..K}, so true means the
 * sequence has wrapped around. For example, N=4 and K=2 give 12, 13, 14, 23, 24, 34, and then true
 * with 12. With K=0, NextCombinationBinary returns true at once and leaves b untouched. The array
 * b is indexed from 1 to N.
 */
using ClassLibrary1;
using System;

namespace Zenrara.NSSpecSearch
{
    internal class CCombinations
    {
        private int m_N, m_K;
        private int[] m_Index;
        private bool Used;

        public void Initialize(int n, int K)
        {
            m_N = n;
            m_K = K;
            if (K > 0)
            {
                m_Index = new int[K + 1];
            }

            for (int i = 1; i <= K; i++)
            {
                m_Index[i] = i;
            }

            Used = false;
        }
        public bool NextCombinationBinary(bool[] b)
        {
            if (m_K == 0)
            {
                return true;
            }

            bool Result = NextCombination0();
            for (int i = 1; i <= m_N; i++)
            {
                b[i] = false;
            }

            for (int i = 1; i <= m_K; i++)
            {
                b[m_Index[i]] = true;
            }

            return Result;
        }
        public bool NextCombination(int[] Index)
        {
            bool Result = NextCombination0();
            for (int i = 1; i <= m_K; i++)
            {
                Index[i] = m_Index[i];
            }

            return Result;
        }
        private bool NextCombination0()
        {
            bool Result = false;
            if (!Used)
            {
                Used = true;
                return Result;
            }

            // Advances the rightmost index still below its maximum of N-K+i and resets the indices
            // after it. For example, with N=4 and K=2, {1,4} becomes {2,3}.
            for (int i = m_K; i >= 1; i--)
            {
                if (m_Index[i] < m_N - m_K + i)
                {
                    m_Index[i] = m_Index[i] + 1;
                    for (int j = i + 1; j <= m_K; j++)
                    {
                        m_Index[j] = m_Index[j - 1] + 1;
                    }

                    return Result;
                }
            }

            Result = true;
            Initialize(m_N, m_K);
            return Result;
        }
    }

}
