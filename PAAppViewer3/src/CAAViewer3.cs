/*
 * Wraps the shared main form held in Module1. Construction initialises the module, counts the
 * instance, builds a new form, records stand-alone mode and can navigate to a URL, then either
 * runs a message loop or just shows the form. The later calls NewString, SetNewURL, Show, Hide and
 * BringToTop all act on that one Module1.frmMain, so a second instance replaces the form the first
 * one built. The Module1 flags bAsAppViewer and bGlobalStandAlone are shared state that the
 * navigation calls switch before they load content.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;
using PAAppViewer3;
using ClassLibrary1;

namespace PAAppViewer3
{
    public class CAAViewer3
    {
        private bool m_Initialized;

        [DllImport("user32", EntryPoint = "LockWindowUpdate", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int LockWindowUpdate(int hwndLock);

        /// <summary>
        /// m_Initialized stays false until the form is ready. The order matters: InitializeOnce
        /// runs before the form is built, and the form must exist before SetNewURL, which
        /// dereferences Module1.frmMain.
        /// </summary>
        private void Class_Initialize_Renamed(bool boolStandAlone, string theNewURL)
        {
            m_Initialized = false;

            Module1.InitializeOnce();
            // '--- allow any events to fire
            Application.DoEvents();

            // The finalizer undoes this increment, so the count follows instances that have not
            // yet been finalized.
            Module1.ClassReferenceCount += 1;

            Module1.frmMain = new Formclass_frmMain();

            SetStandAlone(boolStandAlone);

            if (!string.IsNullOrEmpty(theNewURL))
            {
                SetNewURL(theNewURL);
            }

            if (boolStandAlone)
            {
                //We'll do our own set up!
                Su.CreateProcessEnvironmentVariables();

                // This is set before Application.Run because Run blocks this constructor until the
                // main form closes. In stand-alone mode the caller gets the object only after the
                // window is gone.
                m_Initialized = true;
                Application.Run(Module1.frmMain);
            }
            else
            {
                // Show returns at once, so in this mode the constructor returns with the form
                // still open.
                Module1.frmMain.Show();
                m_Initialized = true;
            }
        }

        public CAAViewer3(bool standAlone, string theNewURL)
        {
            Class_Initialize_Renamed(standAlone, theNewURL);
        }

        private void Class_Terminate_Renamed()
        {
            Module1.ClassReferenceCount -= 1;
        }

        /// <summary>
        /// Runs on the garbage collector's schedule, so the reference count drops at an
        /// unpredictable time after the last use.
        /// </summary>
        ~CAAViewer3()
        {
            Class_Terminate_Renamed();
        }

        public bool Initialized()
        {
            return m_Initialized;
        }

        /// <summary>
        /// Switches to app-viewer mode, which disables ComboBoxColumns, stores the HTML on the form
        /// and reloads InitialURL1 rather than a caller URL. Failures go to YHandler instead of
        /// being thrown, and the returned string is always empty.
        /// </summary>
        public string NewString(string sTargetNode, string sHtmlString)
        {
            string result = "";

            try
            {
                Module1.bGlobalStandAlone = true;
                Module1.bAsAppViewer = true;
                Module1.frmMain.ComboBoxColumns.Enabled = !Module1.bAsAppViewer;

                Module1.frmMain.gHtmlString = sHtmlString;
                Module1.frmMain.ClearTreesAndNavigate(Module1.InitialURL1);
            }
            catch (System.Exception)
            {
                YHandler.PushReport("CAAViewer", "NewString");
            }
            return result;
        }

        public void BringToTop()
        {
            // This works - i.e., forces a top-level window to come to the front
            //  apparently after the current application has given focus to this one.
            Su.Really_bring_to_top(Module1.frmMain, true);
            Su.Really_bring_to_top(Module1.frmMain, false);
        }

        /// <summary>
        /// Does the reverse of NewString: it leaves app-viewer mode, which re-enables
        /// ComboBoxColumns, and navigates to sURL once the window has been made prominent. It
        /// always returns an empty string.
        /// </summary>
        public string SetNewURL(string sURL)
        {
            string result = "";

            //This makes sure the window is visible, etc.
            MakeSureWindowIsProminent(Module1.frmMain);

            Module1.bAsAppViewer = false;
            Module1.frmMain.ComboBoxColumns.Enabled = !Module1.bAsAppViewer;

            Module1.frmMain.ClearTreesAndNavigate(sURL);
            Module1.frmMain.Visible = true;
            return result;
        }

        /// <summary>
        /// Fits the form to the primary working area, measured from the top-left corner. A width or
        /// height under one eighth resets both to half the area, a dimension that is too large is
        /// clamped, and then edges past the area are pulled back. With a 1920x1040 area, a form 200
        /// wide becomes 960x520, and a 960-wide form at Left 1500 has Right 2460, so Left becomes
        /// 960.
        /// </summary>
        private void MakeSureWindowIsProminent(Form theForm)
        {
            double iWidth = Screen.PrimaryScreen.WorkingArea.Width;
            double iHeight = Screen.PrimaryScreen.WorkingArea.Height;

            //If Form is too tiny, make it a reasonable size...
            if (theForm.Width < iWidth / 8)
                theForm.Size = new System.Drawing.Size(System.Convert.ToInt32(iWidth / 2), System.Convert.ToInt32(iHeight / 2));
            if (theForm.Height < iHeight / 8)
                theForm.Size = new System.Drawing.Size(System.Convert.ToInt32(iWidth / 2), System.Convert.ToInt32(iHeight / 2));

            //If the form is into bigger than screen, reset the size...
            if (theForm.Width > iWidth)
                theForm.Width = System.Convert.ToInt32(iWidth);
            if (theForm.Height > iHeight)
                theForm.Height = System.Convert.ToInt32(iHeight);

            //If the form is positioned partly off screen, reposition it...
            if (theForm.Left < 0)
                theForm.Left = 0;
            if (theForm.Top < 0)
                theForm.Top = 0;
            if (theForm.Right > iWidth)
                theForm.Left = System.Convert.ToInt32(iWidth - theForm.Width);
            if (theForm.Bottom > iHeight)
                theForm.Top = System.Convert.ToInt32(iHeight - theForm.Height);
        }

        public void Show()
        {
            Module1.frmMain.Visible = true;
        }

        /// <summary>
        /// The popup is hidden first, then the form, and last the bounds and persist flags are
        /// copied into Config so CHouseKeep.Init can restore them later.
        /// </summary>
        public void Hide()
        {
            Module1.gClickedElement.HidePopup();

            Module1.frmMain.Visible = false;

            CHouseKeep.SaveMultipleSettings(Module1.frmMain);
        }

        public void SetStandAlone(bool TF)
        {
            Module1.bGlobalStandAlone = TF;
        }
    }
}
