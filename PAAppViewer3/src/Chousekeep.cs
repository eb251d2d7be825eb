/*
 * Restores and records the main form's placement through the shared Formclass_frmMain.Config. Init
 * applies the saved position, size and window state, and SaveMultipleSettings writes them back
 * together with two Module1 persist flags. A value of -1 in Config means nothing was saved, and
 * Init then leaves that property as the form already has it.
 */
using System.Windows.Forms;

namespace PAAppViewer3
{
    internal class CHouseKeep
    {
        public static void Init(Form F)
        {
            // A saved position wins over the designer's CenterScreen, which Mono applies only when the form is shown.
            if (Formclass_frmMain.Config.Top != -1 || Formclass_frmMain.Config.Left != -1) F.StartPosition = FormStartPosition.Manual;
            try
            {
                // Each assignment sits in its own empty try block, so one failure does not stop
                // the remaining ones.
                if (!(Formclass_frmMain.Config.Top == -1)) F.Top = Formclass_frmMain.Config.Top;
            }
            catch
            {
            }
            try
            {
                if (!(Formclass_frmMain.Config.Left == -1)) F.Left = Formclass_frmMain.Config.Left;
            }
            catch
            {
            }
            // Size and window state are restored only for resizable borders, so forms with fixed
            // borders keep their designed size.
            if (F.FormBorderStyle == FormBorderStyle.Sizable || F.FormBorderStyle == FormBorderStyle.SizableToolWindow)
            {
                try
                {
                    if (!(Formclass_frmMain.Config.Height == -1)) F.Height = Formclass_frmMain.Config.Height;
                }
                catch
                {
                }
                try
                {
                    if (!(Formclass_frmMain.Config.Width == -1)) F.Width = Formclass_frmMain.Config.Width;
                }
                catch
                {
                }
                try
                {
                    F.WindowState = (FormWindowState)Formclass_frmMain.Config.WindowState;
                }
                catch
                {
                }
            }


            // The final clamp uses the primary screen's full bounds. A form that sticks out on the
            // right or bottom is moved to 0 rather than aligned to that edge: with a screen width
            // of 1920 and a form width of 800, Left 1500 is over 1120, so Left becomes 0.
            if (F.Top < 0)
            {
                try
                {
                    F.Top = 0;
                }
                catch
                {
                }
            }
            if (F.Left < 0)
            {
                try
                {
                    F.Left = 0;
                }
                catch
                {
                }
            }
            if (F.Left > checked(Screen.PrimaryScreen.Bounds.Width - F.Width))
            {
                try
                {
                    F.Left = 0;
                }
                catch
                {
                }
            }
            if (F.Top > checked(Screen.PrimaryScreen.Bounds.Height - F.Height))
            {
                try
                {
                    F.Top = 0;
                }
                catch
                {
                }
            }
        }


        internal static void SaveMultipleSettings(Form F)
        {
            Formclass_frmMain.Config.NamesLabels = Module1.gPersistNamesLabels;
            Formclass_frmMain.Config.Case = Module1.gPersistCase;
            // RestoreBounds gives the normal-state rectangle while the form is maximized or
            // minimized, so the saved geometry is never the maximized or minimized size.
            var b = F.WindowState == FormWindowState.Normal ? F.Bounds : F.RestoreBounds;
            Formclass_frmMain.Config.Top = b.Top;
            Formclass_frmMain.Config.Left = b.Left;
            Formclass_frmMain.Config.Height = b.Height;
            Formclass_frmMain.Config.Width = b.Width;
            // Minimized is stored as Normal, so Init never reopens the form minimized.
            Formclass_frmMain.Config.WindowState = (int)(F.WindowState == FormWindowState.Minimized ? FormWindowState.Normal : F.WindowState);
        }
    }
}
