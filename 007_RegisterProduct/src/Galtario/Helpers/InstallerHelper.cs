using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace RegisterProduct.Galtario.Helpers
{
    /// <summary>Finds the program folder and reg.exe in each registry view, and runs a process to its end.</summary>
    internal static class InstallerHelper
    {
        internal static string GetAssemblyDirectory()
        {
            return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }

        /// <summary>reg.exe of the operating system's own view.</summary>
        internal static string GetReg()
        {
            return Path.Combine(Environment.SystemDirectory, "reg.exe");
        }

        /// <summary>The 32-bit reg.exe (SysWOW64 on a 64-bit system).</summary>
        internal static string GetReg32()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.SystemX86), "reg.exe");
        }

        /// <summary>The 64-bit reg.exe as a 32-bit process reaches it (Sysnative).</summary>
        internal static string GetReg64()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "Sysnative", "reg.exe");
        }

        /// <summary>
        /// Runs fileName with arguments in folder and waits for it. Returns true when it exits with 0; otherwise message
        /// gets its error output (or why it did not start).
        /// </summary>
        internal static bool ExecuteProcess(string fileName, string arguments, string folder, ref string message)
        {
            var info = new ProcessStartInfo(fileName, arguments)
            {
                WorkingDirectory = folder, UseShellExecute = false, CreateNoWindow = true,
                RedirectStandardOutput = true, RedirectStandardError = true
            };
            try
            {
                using (Process process = Process.Start(info))
                {
                    string output = process.StandardOutput.ReadToEnd();
                    string errors = process.StandardError.ReadToEnd();
                    process.WaitForExit();
                    if (process.ExitCode == 0)
                        return true;
                    message = (string.IsNullOrEmpty(errors) ? output : errors).Trim();
                }
            }
            catch (Win32Exception ex)
            {
                message = ex.Message;
            }
            catch (InvalidOperationException ex)
            {
                message = ex.Message;
            }
            return false;
        }
    }
}
