using System;
using System.Windows;

namespace Zenrara
{
    /// <summary>
    /// The program's start. The order is forced by the code: the command line is stored before
    /// DoLoad parses it; the data-file object and the list wrappers (MformClass) exist before the
    /// main window, whose lists they wrap; the hidden WinForms host needs both, and its handle
    /// before DoLoad; DoActivated closes the splash screen when the main window first shows.
    /// </summary>
    public static class App
    {
        [STAThread]
        public static int Main(string[] args)
        {
            var application = new Application { ShutdownMode = ShutdownMode.OnMainWindowClose };
            CommandLineParser.Init(args);
            CPublicVariables.dbGraphics = new LD.CDbfile(null, "dbGraphics");
            ADRAW.splash = new Formclass_splash();
            ADRAW.splash.Show();
            ADRAW.cmf = new MformClass();
            ADRAW.mf_wpf = new Wpf_Mform();
            ADRAW.mf = new Formclass_mf();
            IntPtr hostHandle = ADRAW.mf.Handle;
            ADRAW.mf.DoLoad();
            ADRAW.mf_wpf.Activated += (sender, e) => ADRAW.mf.DoActivated();
            return application.Run(ADRAW.mf_wpf);
        }
    }
}
