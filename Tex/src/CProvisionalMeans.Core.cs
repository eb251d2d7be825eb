/// <summary>
/// Running means and covariances (divisor: the sum of the weights) updated one case at a time.
/// </summary>
internal partial class CProvisionalMeans
{
    public unsafe CProvisionalMeans(int nVariables)
    {
        m_NVariables = nVariables;
        m_Means = Zeros(nVariables);
        m_Covariances = Zeros(nVariables * (nVariables + 1) / 2);
        m_DWork = Zeros(nVariables);
    }

    private static unsafe double* Zeros(int n)
    {
        double* p = (double*)Module1.malloc((ulong)n * 8uL);
        for (int i = 0; i < n; i++) p[i] = 0.0;
        return p;
    }

    /// <summary>Adds case x with weight w (a weighted Welford step).</summary>
    public unsafe void Increment(double* x, double w)
    {
        if (w <= 0.0) return;
        double sum = m_SumWeights + w;
        double a = m_SumWeights / sum, b = w * m_SumWeights / (sum * sum);
        for (int i = 0; i < m_NVariables; i++)
        {
            m_DWork[i] = x[i] - m_Means[i];
            m_Means[i] += w / sum * m_DWork[i];
        }
        int k = 0;
        for (int i = 0; i < m_NVariables; i++)
            for (int j = 0; j <= i; j++, k++)
                m_Covariances[k] = a * m_Covariances[k] + b * m_DWork[i] * m_DWork[j];
        m_SumWeights = sum;
        m_NCases++;
    }
}
