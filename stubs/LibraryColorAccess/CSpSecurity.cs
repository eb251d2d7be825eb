// Stand-in for LibraryColorAccess.CSpSecurity, the product's licence check. No licence can be had
// here, so the check ALWAYS refuses: there is no key, setting or date that lets it pass.
using System.Windows.Forms;

namespace LibraryColorAccess
{
    public static class CSpSecurity
    {
        public const string NoLicenceMessage = "No valid licence was found. The program cannot continue.";

        /// <summary>Always false: no licence exists here.</summary>
        public static bool LicenseIsGood(Form messageWindow)
        {
            return false;
        }

        public static void ShowMessage()
        {
            MessageBox.Show(NoLicenceMessage);
        }

        /// <summary>Nothing was acquired, so there is nothing to release.</summary>
        public static void Shutdown()
        {
        }
    }
}
