/*
 * Runs the Windows Forms message loop with the registration form as main window.
 */
using System;
using System.Windows.Forms;

namespace RegisterProduct
{
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            Application.Run(new FormRegistration());
        }
    }
}
