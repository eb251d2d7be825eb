/*
 * Builds the path of a ZenraraTemp folder inside the Windows temp directory. It asks kernel32's
 * GetTempPathA for the needed length, fills a buffer of that size, passes the result through
 * shorten_cstring and append_separator, and appends the folder name.
 */
using System.Text;
using System.Runtime.InteropServices;

namespace PZenraraOutputComparer
{
    [ProgIdAttribute("CZenraraTestUtility_NET.CZenraraTestUtility")]
    public class CZenraraTestUtility
    {
        [DllImport("kernel32", EntryPoint = "GetTempPathA", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
        private static extern int GetTempPath(int nBufferLength, StringBuilder lpBuffer);

        public object ZenraraTempPath()
        {
            // A zero length with a null buffer makes GetTempPathA return the buffer size it needs
            // instead of writing anything.
            int lResult = GetTempPath(0, null);
            var TempPath = new StringBuilder(lResult + 2);
            GetTempPath(lResult + 1, TempPath);
            string sRet = Lib_shorten_cstring.shorten_cstring(TempPath.ToString());
            sRet = Lib_append_separator.append_separator(ref sRet);
            sRet += "ZenraraTemp";
            return sRet;
        }
    }

    internal static class Lib_append_separator
    {
        /// <summary>
        /// Null or empty input yields a lone backslash. Input already ending in a backslash is
        /// returned unchanged, and anything else gets one appended.
        /// </summary>
        public static string append_separator(ref string X)
        {
            string tmp_append_separator = null;
            if (string.IsNullOrEmpty(X))
            {
                tmp_append_separator = @"\";
            }
            else if (string.Equals(X.Substring((X.Length - 1)), @"\", System.StringComparison.OrdinalIgnoreCase))
            {
                tmp_append_separator = X;
            }
            else
            {
                tmp_append_separator = X + @"\";
            }

            return tmp_append_separator;
        }
    }
}
