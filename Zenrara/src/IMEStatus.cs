/*
 * Hides or shows the IME status window for ADRAW.mf: each method asks imm32 for the default IME
 * window of that window's handle and passes WM_IME_CONTROL with the close or open status-window
 * command to ADRAW.SendMessage_Long.
 */
using System.Windows;
using System.Runtime.InteropServices;


namespace Zenrara
{
    static class IMEStatus
    {
        // see API IMM32
        const int IMC_OPENSTATUSWINDOW = 0x0022;
        const int IMC_CLOSESTATUSWINDOW = 0x0021;
        const int WM_IME_CONTROL = 0x0283; // 0x0200 + 0x43

        [DllImport("imm32.dll",
           ExactSpelling = true,
           CharSet = CharSet.Ansi,
           SetLastError = true)]
        private static extern int ImmGetDefaultIMEWnd(int hWnd);

        public static void HideImeStatus()
        {
            int IMEHwnd = ImmGetDefaultIMEWnd(ADRAW.mf.Handle.ToInt32());
            ADRAW.SendMessage_Long(IMEHwnd, WM_IME_CONTROL, IMC_CLOSESTATUSWINDOW, 0);
        }

        public static void ShowImeStatus()
        {
            int IMEHwnd = ImmGetDefaultIMEWnd(ADRAW.mf.Handle.ToInt32());
            ADRAW.SendMessage_Long(IMEHwnd, WM_IME_CONTROL, IMC_OPENSTATUSWINDOW, 0);
        }
    }
}
