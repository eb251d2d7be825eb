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
            m_F.Cursor = OldMousePointer;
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
