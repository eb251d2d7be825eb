/*
 * Keeps up to 24 matrices, each with estimates, standard errors and four kinds of bounds. stow
 * copies caller-owned native arrays into buffers from Module1.malloc, frees any buffer the slot
 * held before, and records the shape, sizes and row and column variable numbers. GetMatrix hands
 * back the slot itself. Dispose frees every slot's buffers through Module1.FreeArchivedBuffer. All
 * six parts of one slot share its maps, shape and sizes, so the latest stow into a slot sets them
 * for every part.
 */
using System;
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;
public class CArchivedMatrix : System.IDisposable {
    public static int ShapeSymmetric;
    public static int ShapeRectangular;

    /// <summary>
    /// Holds ShapeSymmetric or ShapeRectangular as set by stow; the constructor's 0 equals
    /// ShapeRectangular.
    /// </summary>
    public int m_shape;
    public int m_nrows;
    public int m_ncolumns;
    /// <summary>
    /// m_nrows variable numbers, 1-based by default; shared by all six value buffers of this
    /// matrix.
    /// </summary>
    public unsafe int* m_RowMap;
    public unsafe int* m_ColumnMap;
    public int m_PositionInKuciRecord;
    /// <summary>
    /// Symmetric matrices hold m(m+1)/2 values, the lower triangle packed row by row; rectangular
    /// ones hold m x n values row-major with no padding.
    /// </summary>
    public unsafe double* m_estimates;
    public unsafe double* m_StandardErrors;
    public unsafe double* m_PCLowerBounds;
    public unsafe double* m_PCUpperBounds;
    public unsafe double* m_BCLowerBounds;
    public unsafe double* m_BCUpperBounds;

    /// <summary>
    /// ShapeSymmetric is -1, the same value stow takes in nbig to mean packed symmetric input.
    /// </summary>
    static CArchivedMatrix() {
        ShapeRectangular = 0;
        ShapeSymmetric = -1;
    }

    /// <summary>
    /// Every pointer starts null, so disposing a matrix that was never filled passes only null
    /// pointers to Module1.FreeArchivedBuffer.
    /// </summary>
    public CArchivedMatrix() {
        unsafe {
            m_shape = 0;
            m_nrows = 0;
            m_ncolumns = 0;
            m_estimates = null;
            m_StandardErrors = null;
            m_PCLowerBounds = null;
            m_PCUpperBounds = null;
            m_BCLowerBounds = null;
            m_BCUpperBounds = null;
            m_RowMap = null;
            m_ColumnMap = null;
        }
    }

    private void ReleaseNativeMemory() {
        unsafe {
            Module1.FreeArchivedBuffer((void*)m_estimates);
            Module1.FreeArchivedBuffer((void*)m_StandardErrors);
            Module1.FreeArchivedBuffer((void*)m_PCLowerBounds);
            Module1.FreeArchivedBuffer((void*)m_PCUpperBounds);
            Module1.FreeArchivedBuffer((void*)m_BCLowerBounds);
            Module1.FreeArchivedBuffer((void*)m_BCUpperBounds);
            Module1.FreeArchivedBuffer((void*)m_RowMap);
            Module1.FreeArchivedBuffer((void*)m_ColumnMap);
            // Keeps this object reachable until the last free has returned.
            System.GC.KeepAlive(this);
        }
    }

    /// <summary>
    /// Buffers are freed only on the disposing path, which Dispose() takes.
    /// </summary>
    protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
        if (disposing) {
            ReleaseNativeMemory();
        }
    }

    public void Dispose() {
        Dispose(true);
        System.GC.SuppressFinalize(this);
    }
}
public class CMatrixArchiver : System.IDisposable {
    /// <summary>
    /// One slot per MatrixNumber; an index outside 0 to 23 throws IndexOutOfRangeException in stow
    /// and GetMatrix.
    /// </summary>
    private CArchivedMatrix[] m_ArchivedMatrices;

    public CMatrixArchiver() {
        m_ArchivedMatrices = new CArchivedMatrix[24];
        {
            int jj = 0;
            for (; jj < 24; jj++) {
                m_ArchivedMatrices[jj] = new CArchivedMatrix();
            }
        }
    }

    /// <summary>
    /// Keeps one part (estimates, standard errors or a bound) of matrix MatrixNumber: m x n values
    /// of x, packed symmetric when nbig is -1, else rows of length nbig (0: n), with the 1-based
    /// variable numbers of its rows and columns (null: 1, 2, ...).
    /// </summary>
    public unsafe void stow(int MatrixNumber, xxtype contents, int nbig, int m, int n, double* x, int* rowmap, int* colmap) {
        CArchivedMatrix a = m_ArchivedMatrices[MatrixNumber];
        bool symmetric = nbig == -1;
        // For example, symmetric m = 3 gives 6 values and rectangular 3 x 4 gives 12; one extra
        // element is allocated, so m = 0 still gets a buffer.
        int size = symmetric ? m * (m + 1) / 2 : m * n;
        double* copy = (double*)Module1.malloc((ulong)(size + 1) * 8uL);
        for (int i = 0; i < m; i++) {
            // Symmetric input is read packed, j <= i only; row 2, column 1 maps to index 4.
            // Rectangular input is read with stride nbig, or n when nbig is 0: with nbig 5 and n
            // 3, element (1,2) comes from x[7] and lands in copy[5].
            for (int j = 0; j < (symmetric ? i + 1 : n); j++) {
                copy[symmetric ? i * (i + 1) / 2 + j : i * n + j] = symmetric ? x[i * (i + 1) / 2 + j] : x[i * (nbig > 0 ? nbig : n) + j];
            }
        }
        int* rows = (int*)Module1.malloc((ulong)(m + 1) * 4uL);
        int* columns = (int*)Module1.malloc((ulong)(n + 1) * 4uL);
        // A null map gives 1..m for rows and 1..n for columns; n is used for columns even in the
        // symmetric case.
        for (int i = 0; i < m; i++) rows[i] = rowmap != null ? rowmap[i] : i + 1;
        for (int j = 0; j < n; j++) columns[j] = colmap != null ? colmap[j] : j + 1;
        // The maps, shape and sizes are replaced on every stow, so every part stowed into one slot
        // must use the same m, n and shape, or earlier parts are described by the wrong layout.
        Module1.FreeArchivedBuffer(a.m_RowMap);
        Module1.FreeArchivedBuffer(a.m_ColumnMap);
        a.m_RowMap = rows;
        a.m_ColumnMap = columns;
        a.m_shape = symmetric ? CArchivedMatrix.ShapeSymmetric : CArchivedMatrix.ShapeRectangular;
        a.m_nrows = m;
        a.m_ncolumns = n;
        switch (contents) {
            case xxtype.MC_ESTIMATES: Module1.FreeArchivedBuffer(a.m_estimates); a.m_estimates = copy; break;
            case xxtype.MC_STANDARDERRORS: Module1.FreeArchivedBuffer(a.m_StandardErrors); a.m_StandardErrors = copy; break;
            case xxtype.MC_PCLOWERBOUNDS: Module1.FreeArchivedBuffer(a.m_PCLowerBounds); a.m_PCLowerBounds = copy; break;
            case xxtype.MC_PCUPPERBOUNDS: Module1.FreeArchivedBuffer(a.m_PCUpperBounds); a.m_PCUpperBounds = copy; break;
            case xxtype.MC_BCLOWERBOUNDS: Module1.FreeArchivedBuffer(a.m_BCLowerBounds); a.m_BCLowerBounds = copy; break;
            // Handles MC_BCUPPERBOUNDS and any value that is not listed above.
            default: Module1.FreeArchivedBuffer(a.m_BCUpperBounds); a.m_BCUpperBounds = copy; break;
        }
    }

    /// <summary>
    /// Returns the archiver's own object, whose buffers are freed when the archiver is disposed.
    /// </summary>
    public CArchivedMatrix GetMatrix(int MatrixNumber) {
        return m_ArchivedMatrices[MatrixNumber];
    }

    protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
        if (disposing) {
            int jj = 0;
            for (; jj < 24; jj++) {
                m_ArchivedMatrices[jj].Dispose();
            }
        }
    }

    public void Dispose() {
        Dispose(true);
        System.GC.SuppressFinalize(this);
    }

    public enum MomentType : int {
        MB_SAMPLE = 0,
        MB_IMPLIED = 1,
        MB_ALLIMPLIED = 2,
        MB_RESIDUAL = 3,
    }

    /// <summary>
    /// Chooses which of the six buffers stow fills.
    /// </summary>
    public enum xxtype : int {
        MC_ESTIMATES = 0,
        MC_STANDARDERRORS = 1,
        MC_PCLOWERBOUNDS = 2,
        MC_PCUPPERBOUNDS = 3,
        MC_BCLOWERBOUNDS = 4,
        MC_BCUPPERBOUNDS = 5,
    }
}
