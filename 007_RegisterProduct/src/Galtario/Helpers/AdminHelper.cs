using System.ComponentModel;
using System.Diagnostics;
using System.Security.Principal;
using System.Windows.Forms;

namespace RegisterProduct.Galtario.Helpers
{
    internal static class AdminHelper
    {
        /// <summary>True when the process runs with administrator rights.</summary>
        internal static bool IsRunAsAdmin()
        {
            using (WindowsIdentity identity = WindowsIdentity.GetCurrent())
                return new WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>Starts the program again with administrator rights and the given arguments, and ends this one.</summary>
        internal static void RestartAsAdmin(string arguments)
        {
            var info = new ProcessStartInfo(Application.ExecutablePath, arguments) { UseShellExecute = true, Verb = "runas" };
            try
            {
                Process.Start(info);
                Application.Exit();
            }
            catch (Win32Exception)
            {
                // The user refused the elevation.
            }
        }
    }
}
