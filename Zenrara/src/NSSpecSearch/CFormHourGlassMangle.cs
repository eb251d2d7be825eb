using System;
using System.Windows.Forms;

namespace Zenrara.NSSpecSearch
{
    /// <summary>
    /// Shows the wait cursor on a form and puts the old cursor back only when the object is
    /// finalized, so the reset happens whenever the garbage collector runs.
    /// </summary>
    internal class CFormHourGlassMangle
    {
        private Cursor OldMousePointer;
        private Form m_F;
        private void Class_Terminate_Renamed()
        {
            // m_F is null if SetForm was never called.
            Form form = m_F;
            Cursor cursor = OldMousePointer;
            if (form == null || form.IsDisposed)
                return;
            if (form.InvokeRequired)
            {
                try
                {
                    form.BeginInvoke((MethodInvoker)delegate { form.Cursor = cursor; });
                }
                catch (InvalidOperationException)
                {
                    // The form's handle is gone; there is no cursor left to restore.
                }
            }
            else
            {
                form.Cursor = cursor;
            }
        }
        /// <summary>
        /// Restore hourglass on destruction.
        /// Trivial ClassTerminate is called even if the object was
        /// never initialized.
        /// </summary>
        ~CFormHourGlassMangle()
        {
            Class_Terminate_Renamed();
        }
        public void SetForm(Form F)
        {
            m_F = F;
            OldMousePointer = F.Cursor;
            F.Cursor = Cursors.WaitCursor;
        }
    }

}
