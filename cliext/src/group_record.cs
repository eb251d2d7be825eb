/*
 * Holds everything kept for one group: integer counts and sizes, many native int and double
 * arrays, the group's variables and model elements, its input data and a CMatrixArchiver of
 * archived result matrices. Groups chain through next. Dispose first releases the native arrays
 * with Module1.free and then, in a finally block, disposes marcher, so the archived matrices are
 * freed even when a free throws. Apart from marcher and Elements, all fields start at their
 * defaults and are filled by callers.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;
public class group_record : System.IDisposable {
    public int got_vcount;
    public int got_ovcount;
    public int got_uvcount;
    public int igot_vcount;
    public int igot_ovcount;
    public int igot_uvcount;
    public int needmo;
    public int indac;
    public int longest_vname_length;
    public int nobs;
    public int nv;
    public int nsize;
    public int nobsvm;
    public int ncov;
    public int npath;
    public int ncsiz0;
    public int nxsiz0;
    public int nlevel;
    public int nsigma;
    public unsafe int* nbelow;
    public unsafe int* nxsize;
    public unsafe int* nxlow;
    public unsafe int* nplow;
    public unsafe int* npsize;
    public unsafe int* nqlow;
    public unsafe int* nqsize;
    public unsafe int* nblow;
    public unsafe int* nclow;
    public unsafe int* ncsize;
    public unsafe int* indobs;
    public unsafe int* icovx;
    public unsafe int* icovl;
    public unsafe int* icovr;
    public unsafe int* ithc;
    public unsafe int* iicovl;
    public unsafe int* iicovr;
    public unsafe int* ipathx;
    public unsafe int* ipathl;
    public unsafe int* ipathr;
    public unsafe int* ithp;
    public unsafe double* scov;
    public unsafe double* scov_b;
    public double detsuf;
    public unsafe double* sigma_previous;
    public unsafe double* weight;
    public unsafe double* weight_b;
    public unsafe double* boot_mean;
    public unsafe double* boot_scov_sqrt;
    public unsafe double* boot_mean_diff;
    public unsafe double* boot_adf_alternate;
    public unsafe permute_track* ptrack;
    public unsafe double* scov_p;
    public unsafe double* weight_p;
    public unsafe double* scov_chinv;
    public unsafe double* sig_chsqrt;
    public unsafe int* ObservedPermute;
    /// <summary>
    /// Has no initializer, so it must be assigned before stopLNK2022 is called, or a
    /// NullReferenceException follows.
    /// </summary>
    public List<ZenraraVariable> VariableVector;
    /// <summary>
    /// Links to the following group, forming a singly linked list.
    /// </summary>
    public group_record next;
    public string name;
    /// <summary>
    /// Created with the record and readonly, so it is never null; its 24 slots are disposed with
    /// the record.
    /// </summary>
    public readonly CMatrixArchiver marcher = new CMatrixArchiver();
    public int KuciFilePosition;
    public int KuciNValues;
    public int index;
    public int CouldntComputeImpliedCorrelation;
    public int CouldntComputeAllImpliedCorrelation;
    public int CouldntComputeStandardizedEffect;
    /// <summary>
    /// The group's model as specified (paths, covariances, variances, means, intercepts), and its
    /// data: cases of the variables DataNames, or packed covariances and means with nsize.
    /// </summary>
    internal List<CModelElement> Elements = new List<CModelElement>();
    internal string[] DataNames;
    internal double[][] Cases;
    internal double[] InputCovariances;
    internal double[] InputMeans;

    public uint stopLNK2022() {
        // Returns the number of variables, cast to uint.
        return (uint)VariableVector.Count;
    }

    /// <summary>
    /// Frees each native array field with Module1.free; every non-null pointer must come from an
    /// allocator compatible with it.
    /// </summary>
    private void ReleaseNativeMemory() {
        unsafe {
            Module1.free((void*)nbelow);
            Module1.free((void*)nxsize);
            Module1.free((void*)nxlow);
            Module1.free((void*)nplow);
            Module1.free((void*)npsize);
            Module1.free((void*)nqlow);
            Module1.free((void*)nqsize);
            Module1.free((void*)nblow);
            Module1.free((void*)nclow);
            Module1.free((void*)ncsize);
            Module1.free((void*)indobs);
            Module1.free((void*)icovx);
            Module1.free((void*)icovl);
            Module1.free((void*)icovr);
            Module1.free((void*)ithc);
            Module1.free((void*)iicovl);
            Module1.free((void*)iicovr);
            Module1.free((void*)ipathx);
            Module1.free((void*)ipathl);
            Module1.free((void*)ipathr);
            Module1.free((void*)ithp);
            Module1.free((void*)scov);
            Module1.free((void*)scov_b);
            Module1.free((void*)sigma_previous);
            Module1.free((void*)weight);
            Module1.free((void*)weight_b);
            Module1.free((void*)boot_mean);
            Module1.free((void*)boot_scov_sqrt);
            Module1.free((void*)boot_mean_diff);
            Module1.free((void*)boot_adf_alternate);
            Module1.free((void*)scov_p);
            Module1.free((void*)weight_p);
            Module1.free((void*)scov_chinv);
            Module1.free((void*)sig_chsqrt);
            Module1.free((void*)ObservedPermute);
            System.GC.KeepAlive(this);
        }
    }

    /// <summary>
    /// The finally block disposes marcher even if a free throws partway through.
    /// </summary>
    protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
        if (disposing) {
            try {
                ReleaseNativeMemory();
            } finally {
                ((System.IDisposable)marcher).Dispose();
            }
        }
    }

    public void Dispose() {
        Dispose(true);
        System.GC.SuppressFinalize(this);
    }
}
