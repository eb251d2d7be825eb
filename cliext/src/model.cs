/*
 * constraint nodes chain through next, and a model points to its first and last constraint. Each
 * node holds an element type, another model and an EqualPair of two ints. model holds a fit value,
 * degrees of freedom, probability and other fit measures, and links to further models through
 * next. Its one native buffer, AddinFitMeasures, is null after construction and is freed by
 * Dispose with Module1.free.
 */
using System;
using System.Runtime.ExceptionServices;
using Microsoft.Win32;
using Microsoft.VisualC;
using Microsoft.VisualBasic;
using Microsoft.CSharp;
using System.Windows.Forms;

public class constraint {
    public int element_type;
    public model other_model;
    public constraint next;
    /// <summary>
    /// Created with each constraint and readonly, so it is never null.
    /// </summary>
    public readonly constraint.EqualPair equal_pair = new constraint.EqualPair();

    public constraint() {
    }

    public class EqualPair {
        public int left;
        public int right;

        public EqualPair() {
        }
    }
}

public class model : System.IDisposable {
    public string name;
    public constraint first_constraint;
    public constraint last_constraint;
    public double FitValue;
    public int nparams;
    public int ndf;
    public double probability;
    public double rmsr_n;
    public double rmsr_d;
    public double gfi_n;
    public double gfi_d;
    public int NoncentralityHasBeenAttempted;
    public double noncentrality;
    public double noncentrality_lo;
    public double noncentrality_hi;
    public unsafe double* AddinFitMeasures;
    public int is_defined;
    public int index;
    public model next;

    /// <summary>
    /// Starts null, so disposing a model before any measures are added passes null to Module1.free.
    /// </summary>
    public model() {
        unsafe {
            AddinFitMeasures = null;
        }
    }

    private void ReleaseNativeMemory() {
        unsafe {
            Module1.free((void*)AddinFitMeasures);
            System.GC.KeepAlive(this);
        }
    }

    /// <summary>
    /// The buffer is freed only on the disposing path, which Dispose() takes.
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
