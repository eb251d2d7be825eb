using System;
using System.Windows.Forms;

namespace ClassLibrary1
{
    /// <summary>
    /// The program's central error handler: logs the exception and shows it once.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class GEHandlerModule
    {
        /// <summary>Set while the program shuts down: HideShutdownErrorsException is then not shown.</summary>
        public static bool ShuttingDown;

        public static void GEHandler(Exception ex)
        {
            ShowError(ex);
        }

        public static void ShowError(Exception ex)
        {
            string text = TechnicalText(ex);
            if (text != null) Su.WinformsErrorMessageBox(text);
        }

        public static void ShowErrorNonTechnical(Exception ex)
        {
            string text = NonTechnicalText(ex);
            if (text != null) Su.WinformsErrorMessageBox(text);
        }

        public static void ShowErrorWithPreamble(string preamble, Exception ex)
        {
            string text = NonTechnicalText(ex);
            if (text != null) Su.WinformsErrorMessageBox(preamble + "\r\n\r\n" + text);
        }

        /// <summary>
        /// The message with the exception's type, its old error number and source, and the stack; null when
        /// nothing is to be shown (a shutdown error, or a message already shown).
        /// </summary>
        public static string TechnicalText(Exception ex)
        {
            if (!ShouldShow(ex)) return null;
            string text = ex.Message + "\r\n\r\n" + ex.GetType().FullName;
            if (ex is Su.ExceptionOldVB old)
            {
                text += "\r\n" + Rr.NoTranslate("Error number") + ": " + old.Id;
                if (!string.IsNullOrEmpty(old.Src)) text += "\r\n" + Rr.NoTranslate("Source") + ": " + old.Src;
            }
            if (ex.InnerException != null) text += "\r\n\r\n" + ex.InnerException.Message;
            return text + "\r\n\r\n" + ex.StackTrace;
        }

        /// <summary>Only the message; null when nothing is to be shown.</summary>
        public static string NonTechnicalText(Exception ex)
        {
            if (!ShouldShow(ex)) return null;
            return ex.Message;
        }

        private static bool ShouldShow(Exception ex)
        {
            try
            {
                LogWriter.WriteLogStamped(ex.ToString());
            }
            catch (Exception)
            {
            }
            if (ex is HideShutdownErrorsException && ShuttingDown) return false;
            return !Su.WasAlreadyDisplayed(ex.Message ?? "");
        }
    }
}
