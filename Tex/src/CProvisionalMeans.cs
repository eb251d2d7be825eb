/*
 * Holds three unmanaged double buffers (means, covariances, work space), a weight total and a case
 * count; the unweighted Increment forwards with weight 1.0, and Means and Covariances hand out the
 * stored pointers themselves rather than copies.
 */
using System;
using System.Runtime.InteropServices;

internal partial class CProvisionalMeans : IDisposable
{
    private int m_NVariables;
    private unsafe double* m_Means;
    private unsafe double* m_Covariances;
    private unsafe double* m_DWork;
    private double m_SumWeights;
    private int m_NCases;
    private unsafe void FreeBuffers()
    {
        Module1.FreeBuffer(m_Means);
        Module1.FreeBuffer(m_Covariances);
        Module1.FreeBuffer(m_DWork);
        GC.KeepAlive(this);
    }

    public unsafe void Increment(double* x)
    {
        Increment(x, 1.0);
    }

    public unsafe double* Covariances()
    {
        return m_Covariances;
    }

    public unsafe double* Means()
    {
        return m_Means;
    }

    public double SumWeights()
    {
        return m_SumWeights;
    }

    public int NCases()
    {
        return m_NCases;
    }

    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        // Buffers are freed only when disposing is true, so a call with false leaves them
        // allocated.
        if (disposing)
            FreeBuffers();
    }

    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
        GC.KeepAlive(this);
    }
}
