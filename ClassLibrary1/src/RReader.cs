/*
 * Wraps R.NET engine start-up and the standard error messages for R data files, each naming the
 * file through its %1 placeholder.
 */
using RDotNet;

namespace ClassLibrary1
{
    /// <summary>Reads R data files (.RData, .rds) through R.NET; null from GetREngine means R was not found.</summary>
    public static class RReader
    {
        public static REngine GetREngine(bool showErrorMessage, string fileName)
        {
            REngine engine = REngine.GetInstance();
            // The message appears only when the caller asks for it, but null is returned either
            // way, so callers must check the result.
            if (engine == null && showErrorMessage) Su.WinformsErrorMessageBox(GetErrorMessageRNotFound(fileName));
            return engine;
        }

        public static string GetErrorMessageRNotFound(string fileName)
        {
            // Returns the text rather than showing it, so callers can embed it in their own
            // message.
            return Su.Macro(Rr.NoTranslate("R must be installed to read the file %1."), fileName);
        }

        public static void ErrorMessageNotDataFrame(string fileName)
        {
            Su.WinformsErrorMessageBox(Su.Macro(Rr.NoTranslate("%1 does not contain a data frame."), fileName));
        }

        public static void ErrorMessageGenericR(string fileName)
        {
            Su.WinformsErrorMessageBox(Su.Macro(Rr.NoTranslate("An error occurred while R was reading %1."), fileName));
        }
    }
}
