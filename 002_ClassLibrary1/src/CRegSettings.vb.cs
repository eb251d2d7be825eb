using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ClassLibrary1
{

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class CRegSettings
    {
        /// <summary>
        /// Every entry point binds to the native UnmanagedProject library, which loads on first
        /// call. If it cannot be found, that call throws DllNotFoundException. Strings are
        /// marshalled as UTF-16.
        /// </summary>
        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern int concat(string a, string b);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void TryIt();

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogOpen(string fileName);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogWrite(string message);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogWriteFlush(string message);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogWriteStamp(string message);

        [DllImport("UnmanagedProject", CharSet = CharSet.Unicode)]
        public static extern void LogWriteFlushStamp(string message);
    }
}
