/*
 * Part of an options form: a lazily created shared instance, control properties that move their
 * Change handlers whenever the control is replaced, and handlers for a checkbox and three buttons.
 * The checkbox handler copies its checked state into a shared setting, but only while a guard flag
 * is set. One button writes the two-dimensional sample array to a text file row by row. Another
 * computes a mean vector and a packed triangular moment array from the trailing rows of that array
 * and passes them on. Exceptions inside the handlers' try blocks are passed to
 * GEHandlerModule.GEHandler and not rethrown.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Diagnostics;
using System.Windows.Forms;
using ClassLibrary1;
using Microsoft.VisualBasic;
using Zenrara;
using System.Runtime.CompilerServices;

namespace Zenrara.NSBayes
{
    public partial class frmOptions : Form
    {
        /// <summary>
        /// Returns one shared form, creating a new one on the first read or after the previous one
        /// is disposed. A caller that closes and disposes the form therefore gets a fresh instance
        /// on the next read, not an exception.
        /// </summary>
        public static frmOptions DefInstance
        {
            get
            {
                bool left;
                // A null field and a disposed form are treated the same way: both lead to a new
                // form being built.
                if (m_vb6FormDefInstance is object)
                {
                    left = m_vb6FormDefInstance.IsDisposed;
                }
                else
                {
                    left = true;
                }
                if (left)
                {
                    // The flag stays true only while the constructor runs, so code reached from
                    // the constructor can tell it is building the shared instance.
                    m_InitializingDefInstance = true;
                    m_vb6FormDefInstance = new frmOptions();
                    m_InitializingDefInstance = false;
                }
                return m_vb6FormDefInstance;
            }

            // Setting null discards the shared form. The next get then builds a new one, because
            // the null check sets left to true.
            set
            {
                m_vb6FormDefInstance = value;
            }
        }

        /// <summary>
        /// Wraps the backing control field so its Change event stays wired to one handler. The same
        /// pattern repeats for every integer and decimal box below; only the control type, its
        /// delegate type and the handler differ.
        /// </summary>
        private CTextBoxInteger tbiSnapshotEveryObservation
        {
            [DebuggerNonUserCode()]
            get
            {
                return c3dd5a5a00d76491ede0c1587504e701a;
            }

            // Synchronized locks on the form instance for the whole setter, so two threads cannot
            // interleave the detach and attach steps and leave a handler on the wrong control.
            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                // The handler is detached from the old control before the field is replaced.
                // Otherwise the old control would keep calling into this form, and setting the
                // same control twice would subscribe it twice.
                if (c3dd5a5a00d76491ede0c1587504e701a is object)
                {
                    c3dd5a5a00d76491ede0c1587504e701a.Change -= new CTextBoxInteger.ChangeEventHandler(ccf934a2e9cd11c75bee13a89c1cbf417);
                }
                c3dd5a5a00d76491ede0c1587504e701a = value;
                // Assigning null leaves the property with no control and no handler attached.
                if (c3dd5a5a00d76491ede0c1587504e701a is object)
                {
                    c3dd5a5a00d76491ede0c1587504e701a.Change += new CTextBoxInteger.ChangeEventHandler(ccf934a2e9cd11c75bee13a89c1cbf417);
                }
            }
        }

        /// <summary>
        /// A decimal box follows the integer pattern but uses CTextBoxDecimal.ChangeEventHandler,
        /// so its handler must match that delegate's signature.
        /// </summary>
        private CTextBoxDecimal tbdSnapshotEverySecond
        {
            [DebuggerNonUserCode()]
            get
            {
                return c68d034e1a3e5662b47c08a7ff61f5f10;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c68d034e1a3e5662b47c08a7ff61f5f10 is object)
                {
                    c68d034e1a3e5662b47c08a7ff61f5f10.Change -= new CTextBoxDecimal.ChangeEventHandler(cb6462d05871bbac203e5890b831b9d17);
                }
                c68d034e1a3e5662b47c08a7ff61f5f10 = value;
                if (c68d034e1a3e5662b47c08a7ff61f5f10 is object)
                {
                    c68d034e1a3e5662b47c08a7ff61f5f10.Change += new CTextBoxDecimal.ChangeEventHandler(cb6462d05871bbac203e5890b831b9d17);
                }
            }
        }

        /// <summary>
        /// Another integer box. Its Change event is routed to its own handler, which is separate
        /// from the handlers of the other boxes.
        /// </summary>
        private CTextBoxInteger tbiBurnIn
        {
            [DebuggerNonUserCode()]
            get
            {
                return c5c6c0df9b3127427e705ffc508e32a88;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c5c6c0df9b3127427e705ffc508e32a88 is object)
                {
                    c5c6c0df9b3127427e705ffc508e32a88.Change -= new CTextBoxInteger.ChangeEventHandler(cd38ea34318e852e55e7f8da4354b5742);
                }
                c5c6c0df9b3127427e705ffc508e32a88 = value;
                if (c5c6c0df9b3127427e705ffc508e32a88 is object)
                {
                    c5c6c0df9b3127427e705ffc508e32a88.Change += new CTextBoxInteger.ChangeEventHandler(cd38ea34318e852e55e7f8da4354b5742);
                }
            }
        }

        private CTextBoxInteger tbiDifficulty
        {
            [DebuggerNonUserCode()]
            get
            {
                return ced2d4a68905fb044ddd1a51a12002f83;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (ced2d4a68905fb044ddd1a51a12002f83 is object)
                {
                    ced2d4a68905fb044ddd1a51a12002f83.Change -= new CTextBoxInteger.ChangeEventHandler(caa2f2cca8899acd19e9aeb0ff72518a5);
                }
                ced2d4a68905fb044ddd1a51a12002f83 = value;
                if (ced2d4a68905fb044ddd1a51a12002f83 is object)
                {
                    ced2d4a68905fb044ddd1a51a12002f83.Change += new CTextBoxInteger.ChangeEventHandler(caa2f2cca8899acd19e9aeb0ff72518a5);
                }
            }
        }

        private CTextBoxInteger tbiNBatches
        {
            [DebuggerNonUserCode()]
            get
            {
                return cdf7762eb7b37663cf763bf458ff127ed;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (cdf7762eb7b37663cf763bf458ff127ed is object)
                {
                    cdf7762eb7b37663cf763bf458ff127ed.Change -= new CTextBoxInteger.ChangeEventHandler(ca1a1d065d5e964c987f9fcf1d35ceb56);
                }
                cdf7762eb7b37663cf763bf458ff127ed = value;
                if (cdf7762eb7b37663cf763bf458ff127ed is object)
                {
                    cdf7762eb7b37663cf763bf458ff127ed.Change += new CTextBoxInteger.ChangeEventHandler(ca1a1d065d5e964c987f9fcf1d35ceb56);
                }
            }
        }

        private CTextBoxInteger tbiNewMaxRetain
        {
            [DebuggerNonUserCode()]
            get
            {
                return c780529c565ad400a249b55412d477c36;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c780529c565ad400a249b55412d477c36 is object)
                {
                    c780529c565ad400a249b55412d477c36.Change -= new CTextBoxInteger.ChangeEventHandler(cd7db17e0803eb470fce791630cd58d72);
                }
                c780529c565ad400a249b55412d477c36 = value;
                if (c780529c565ad400a249b55412d477c36 is object)
                {
                    c780529c565ad400a249b55412d477c36.Change += new CTextBoxInteger.ChangeEventHandler(cd7db17e0803eb470fce791630cd58d72);
                }
            }
        }

        private CTextBoxInteger tbiThinningRatio
        {
            [DebuggerNonUserCode()]
            get
            {
                return c78eadd131f52bffd24a0dcea12746245;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c78eadd131f52bffd24a0dcea12746245 is object)
                {
                    c78eadd131f52bffd24a0dcea12746245.Change -= new CTextBoxInteger.ChangeEventHandler(c4d3e56c139882d8fba4d32e316351cae);
                }
                c78eadd131f52bffd24a0dcea12746245 = value;
                if (c78eadd131f52bffd24a0dcea12746245 is object)
                {
                    c78eadd131f52bffd24a0dcea12746245.Change += new CTextBoxInteger.ChangeEventHandler(c4d3e56c139882d8fba4d32e316351cae);
                }
            }
        }

        private CTextBoxInteger tbiMetropolisSteps
        {
            [DebuggerNonUserCode()]
            get
            {
                return c39b12223ed98e04ca3130261b36ebf04;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c39b12223ed98e04ca3130261b36ebf04 is object)
                {
                    c39b12223ed98e04ca3130261b36ebf04.Change -= new CTextBoxInteger.ChangeEventHandler(c980dfda196bae8e823236cdffbd02ba6);
                }
                c39b12223ed98e04ca3130261b36ebf04 = value;
                if (c39b12223ed98e04ca3130261b36ebf04 is object)
                {
                    c39b12223ed98e04ca3130261b36ebf04.Change += new CTextBoxInteger.ChangeEventHandler(c980dfda196bae8e823236cdffbd02ba6);
                }
            }
        }

        private CTextBoxInteger tbiHamiltonianSteps
        {
            [DebuggerNonUserCode()]
            get
            {
                return c9660c9623302358e33508c8d2e9c6073;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c9660c9623302358e33508c8d2e9c6073 is object)
                {
                    c9660c9623302358e33508c8d2e9c6073.Change -= new CTextBoxInteger.ChangeEventHandler(c43a912668a7947d8792ffe3478720b20);
                }
                c9660c9623302358e33508c8d2e9c6073 = value;
                if (c9660c9623302358e33508c8d2e9c6073 is object)
                {
                    c9660c9623302358e33508c8d2e9c6073.Change += new CTextBoxInteger.ChangeEventHandler(c43a912668a7947d8792ffe3478720b20);
                }
            }
        }

        private CTextBoxInteger tbiGibbsSteps
        {
            [DebuggerNonUserCode()]
            get
            {
                return cf6373023ddd6e6b33bf0ff66b496f7cc;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (cf6373023ddd6e6b33bf0ff66b496f7cc is object)
                {
                    cf6373023ddd6e6b33bf0ff66b496f7cc.Change -= new CTextBoxInteger.ChangeEventHandler(caaba08e1c5ef3a3c46480e13aea03807);
                }
                cf6373023ddd6e6b33bf0ff66b496f7cc = value;
                if (cf6373023ddd6e6b33bf0ff66b496f7cc is object)
                {
                    cf6373023ddd6e6b33bf0ff66b496f7cc.Change += new CTextBoxInteger.ChangeEventHandler(caaba08e1c5ef3a3c46480e13aea03807);
                }
            }
        }

        private CTextBoxInteger tbiSampleSplit
        {
            [DebuggerNonUserCode()]
            get
            {
                return c6a601e5611d1212ce1c48ffe0833ef38;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c6a601e5611d1212ce1c48ffe0833ef38 is object)
                {
                    c6a601e5611d1212ce1c48ffe0833ef38.Change -= new CTextBoxInteger.ChangeEventHandler(c266dda26bc5e0b76a4667209a9b201d1);
                }
                c6a601e5611d1212ce1c48ffe0833ef38 = value;
                if (c6a601e5611d1212ce1c48ffe0833ef38 is object)
                {
                    c6a601e5611d1212ce1c48ffe0833ef38.Change += new CTextBoxInteger.ChangeEventHandler(c266dda26bc5e0b76a4667209a9b201d1);
                }
            }
        }

        /// <summary>
        /// This decimal box and the next one each route Change to their own handler. Swapping their
        /// controls does not share or cross handlers.
        /// </summary>
        private CTextBoxDecimal tbdProposalScale
        {
            [DebuggerNonUserCode()]
            get
            {
                return c397f97ba08e037a5db29b9a03b0fcf93;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c397f97ba08e037a5db29b9a03b0fcf93 is object)
                {
                    c397f97ba08e037a5db29b9a03b0fcf93.Change -= new CTextBoxDecimal.ChangeEventHandler(cbe00722ad7efbfda5b52d05f4ac76420);
                }
                c397f97ba08e037a5db29b9a03b0fcf93 = value;
                if (c397f97ba08e037a5db29b9a03b0fcf93 is object)
                {
                    c397f97ba08e037a5db29b9a03b0fcf93.Change += new CTextBoxDecimal.ChangeEventHandler(cbe00722ad7efbfda5b52d05f4ac76420);
                }
            }
        }

        private CTextBoxDecimal tbdProposalScale2
        {
            [DebuggerNonUserCode()]
            get
            {
                return c8c1120cbc1b6285fb6872f9450b839f0;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c8c1120cbc1b6285fb6872f9450b839f0 is object)
                {
                    c8c1120cbc1b6285fb6872f9450b839f0.Change -= new CTextBoxDecimal.ChangeEventHandler(c848e43099a7eba5ed96cd061b8a15284);
                }
                c8c1120cbc1b6285fb6872f9450b839f0 = value;
                if (c8c1120cbc1b6285fb6872f9450b839f0 is object)
                {
                    c8c1120cbc1b6285fb6872f9450b839f0.Change += new CTextBoxDecimal.ChangeEventHandler(c848e43099a7eba5ed96cd061b8a15284);
                }
            }
        }

        private CTextBoxDecimal tbdHamiltonianEpsilon
        {
            [DebuggerNonUserCode()]
            get
            {
                return c5cd1eaf3348d8c4afbbf02666c7eaae6;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (c5cd1eaf3348d8c4afbbf02666c7eaae6 is object)
                {
                    c5cd1eaf3348d8c4afbbf02666c7eaae6.Change -= new CTextBoxDecimal.ChangeEventHandler(caa299e0bc29e9dc0cb11a8f4e859802a);
                }
                c5cd1eaf3348d8c4afbbf02666c7eaae6 = value;
                if (c5cd1eaf3348d8c4afbbf02666c7eaae6 is object)
                {
                    c5cd1eaf3348d8c4afbbf02666c7eaae6.Change += new CTextBoxDecimal.ChangeEventHandler(caa299e0bc29e9dc0cb11a8f4e859802a);
                }
            }
        }

        /// <summary>
        /// Same rewiring pattern for another decimal box. Replacing the control at runtime moves
        /// the handler with it.
        /// </summary>
        private CTextBoxDecimal tbdConverge1
        {
            [DebuggerNonUserCode()]
            get
            {
                return cc8dddd97148d19e39ddda6d525360a08;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (cc8dddd97148d19e39ddda6d525360a08 is object)
                {
                    cc8dddd97148d19e39ddda6d525360a08.Change -= new CTextBoxDecimal.ChangeEventHandler(c99d7a8f3751ecf58bb232c16d138fa8c);
                }
                cc8dddd97148d19e39ddda6d525360a08 = value;
                if (cc8dddd97148d19e39ddda6d525360a08 is object)
                {
                    cc8dddd97148d19e39ddda6d525360a08.Change += new CTextBoxDecimal.ChangeEventHandler(c99d7a8f3751ecf58bb232c16d138fa8c);
                }
            }
        }

        private CTextBoxDecimal tbdConfidenceLevel
        {
            [DebuggerNonUserCode()]
            get
            {
                return cb8001f6a477e0d4041ee02d4dc6a5958;
            }

            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
            set
            {
                if (cb8001f6a477e0d4041ee02d4dc6a5958 is object)
                {
                    cb8001f6a477e0d4041ee02d4dc6a5958.Change -= new CTextBoxDecimal.ChangeEventHandler(c1a800915f32957ad4155400c610ea942);
                }
                cb8001f6a477e0d4041ee02d4dc6a5958 = value;
                if (cb8001f6a477e0d4041ee02d4dc6a5958 is object)
                {
                    cb8001f6a477e0d4041ee02d4dc6a5958.Change += new CTextBoxDecimal.ChangeEventHandler(c1a800915f32957ad4155400c610ea942);
                }
            }
        }

        /// <summary>
        /// Copies the checkbox state into a shared boolean setting. Only CheckState.Checked maps to
        /// true, so both Unchecked and Indeterminate store false.
        /// </summary>
        private void chkAutomaticDiscard_CheckStateChanged(object sender, EventArgs e)
        {
            // While this flag is false, check changes are ignored and the stored setting keeps its
            // previous value.
            if (!c5897f1a9f741c182978fdaf0cad4194e)
            {
                return;
            }
            try
            {
                A.c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.ce8df0d89681715844b2889ad5c4452ff = chkAutomaticDiscard.CheckState == CheckState.Checked;
            }
            catch (Exception ex)
            {
                // A failure while writing the setting is reported through the common handler. The
                // checkbox keeps its new visual state anyway.
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Closing the form may dispose it. If so, the next DefInstance read builds a new form.
        /// </summary>
        private void cmdClose_Click(object sender, EventArgs e)
        {
            try
            {
                Close();
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Writes one text line per sample row: the 1-based row number, then each column value
        /// narrowed to single precision.
        /// </summary>
        private void cmdWriteSamples_Click(object sender, EventArgs e)
        {
            try
            {
                // FreeFile returns a file number not currently in use. That number is the handle
                // for every later Print and FileClose call.
                int fixL = FileSystem.FreeFile();
                int num = fixL;
                // OpenMode.Output creates the file or truncates an existing one, so each click
                // overwrites the previous output.
                FileSystem.FileOpen(num, A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(167240), OpenMode.Output, OpenAccess.Default, OpenShare.Default);
                // The row count and the column count bound the two loops. If either count is zero,
                // the corresponding loop body never runs, so zero rows gives an empty file.
                // checked makes any overflow of the counter throw, and that exception goes to the
                // handler.
                for (int num2 = 1; num2 <= A.c9a3d036d229932f4bf721c5347770970.c03e99db4d9d49429c48b18c9641ced94; num2 = checked(num2 + 1))
                {
                    FileSystem.Print(num, num2);
                    for (int num3 = 1; num3 <= A.c9a3d036d229932f4bf721c5347770970.c9a3d3a6e469ee02a72f636dd5b4e32a3; num3 = checked(num3 + 1))
                    {
                        // The loops count from 1 but the array is zero-based, hence num2 - 1 and
                        // num3 - 1. For example, row 2 and column 1 read element [1, 0].
                        FileSystem.Print(num, (float)A.c9a3d036d229932f4bf721c5347770970.c61898f2444b9bc61d91e2d412db27558[num2 - 1, num3 - 1]);
                    }
                    // PrintLine with no values only ends the current line, so each row's values
                    // share one line.
                    FileSystem.PrintLine(num);
                }
                // The file number is released here only when every row has been written.
                FileSystem.FileClose(new int[1] { num });
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }

        /// <summary>
        /// Computes sample moments from the stored sample array and hands the results on. The
        /// actual work runs only when two dimension counts agree.
        /// </summary>
        private void cmdSampleMoments_Click(object sender, EventArgs e)
        {
            // When this check returns true, the click does nothing further and no message is
            // shown.
            if (ca57b177a8209250b009b7bb7d2862e2c())
            {
                return;
            }
            // The work needs the column count of the sample array to equal the expected dimension.
            // If they differ, the else branch shows a message instead.
            if (A.c9a3d036d229932f4bf721c5347770970.c9a3d3a6e469ee02a72f636dd5b4e32a3 == A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4)
            {
                try
                {
                    int num = 0;
                    double[] array = null;
                    double[] array2 = null;
                    // One slot per dimension. The expression n - 1 + 1 is just n, so n = 3 gives
                    // three elements.
                    array = new double[checked(A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4 - 1 + 1)];
                    // Packed triangular storage: n * (n + 1) / 2 slots. For n = 3 that is 3 * 4 /
                    // 2 = 6, which covers the diagonal and one triangle of a 3 by 3 matrix. Only
                    // the multiplication is checked, so only a product that overflows int throws.
                    array2 = new double[checked(A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4 * (A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4 + 1)) / 2];
                    // The same setting serves as the first row handed to the routine (fixL) and as
                    // the amount subtracted from the total row count (cL).
                    int fixL = A.c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c80bb5126597316185c30b217441f5f31;
                    int cF = A.c9a3d036d229932f4bf721c5347770970.c03e99db4d9d49429c48b18c9641ced94;
                    int cL = A.c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c80bb5126597316185c30b217441f5f31;
                    // The row count passed is the total minus that setting. With 1000 rows and a
                    // setting of 200, the routine gets start 200 and count 800. A negative result
                    // is not caught here. The routine fills array2 and array and returns zero on
                    // success.
                    num = Bayes2.Bayes2Class.SampleMomentsFromArray(fixL, checked(cF - cL), A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4, A.c9a3d036d229932f4bf721c5347770970.c61898f2444b9bc61d91e2d412db27558, array2, array);
                    if (num != 0)
                    {
                        // Any nonzero status becomes an exception with code 1. The catch below
                        // reports it, so nothing is handed on after a failure.
                        throw new ClassLibrary1.Su.ExceptionOldVB(1, A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(167499));
                    }
                    // The packed array and the per-dimension array go on only after a zero status,
                    // in that order: packed array first.
                    A.c9a3d036d229932f4bf721c5347770970.c8e01e03e18938fc8dc88bd3782dc7691.ca232e9bed886b6ff2120985c4b7b574c(array2, array);
                    // Runs only after the results were handed on without an exception.
                    cac97990b868b508909a8d59342c445bd();
                }
                catch (Exception ex)
                {
                    ClassLibrary1.GEHandlerModule.GEHandler(ex);
                }
            }
            else
            {
                // The dimension mismatch is reported in a standard message box. Rr.NoTranslate
                // wraps the prompt text before it is shown, and the box's result is not used
                // afterward.
                string prompt = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(167283);
                MsgBoxResult val = Su.StdMsgBox(Rr.NoTranslate(prompt));
            }
        }
    }
}
