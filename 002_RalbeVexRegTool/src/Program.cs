/*
 * Registers or unregisters COM assemblies by running the .NET Framework's RegAsm.exe once for each
 * component name on the command line. Switches are read first, so they apply to every name, and
 * each name is passed to RegAsm with /codebase.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
namespace RalbeVex.RegTool
{
    internal static class Program
    {
        [STAThread]
        private static void Main(String[] args)
        {
            var unregister = false;
            var framework4 = false;
            var windowsFolder = Environment.GetEnvironmentVariable("windir");
            // The /u and /4 switches are collected before any component runs, so "Comp /u" still
            // unregisters Comp.
            foreach (var s in args)
            {
                if (s.Equals("/u", StringComparison.CurrentCultureIgnoreCase)) unregister = true;
                if (s.Equals("/4", StringComparison.CurrentCultureIgnoreCase)) framework4 = true;
            }
            foreach (var s in args)
            {
                if (!s.Equals("/u", StringComparison.CurrentCultureIgnoreCase) && !s.Equals("/4", StringComparison.CurrentCultureIgnoreCase))
                {
                    var regAsmPath = String.Format(@"{0}\Microsoft.NET\Framework\{1}\RegAsm.exe", windowsFolder, framework4 ? "v4.0.30319" : "v2.0.50727");
                    // The quotes are stripped, so "C:\a b\Comp" becomes C:\a b\Comp, which then
                    // yields "C:\a b\Comp.dll" and "/tlb:C:\a b\Comp.tlb".
                    var componentName = s.Replace("\"", String.Empty);
                    var regAsmArguments = String.Format("\"{0}.dll\" /codebase \"/tlb:{0}.tlb\"", componentName);
                    if (unregister) regAsmArguments = "/unregister " + regAsmArguments;
                    if (File.Exists(regAsmPath))
                    {
                        var psi = new ProcessStartInfo(regAsmPath, regAsmArguments);
                        psi.WindowStyle = ProcessWindowStyle.Hidden;
                        using (var process = Process.Start(psi))
                        {
                            // Waiting here runs the registrations one at a time, in argument
                            // order.
                            process.WaitForExit();
                        }
                    }
                    else
                    {
                        // This message appears once for each remaining name, and the loop then
                        // goes on.
                        MessageBox.Show(String.Format("Microsoft .NET Framework version {0} is not installed. Therefore the component cannot be registered. Please install the correct .NET Framework from Microsoft.", framework4 ? "4.0" : "2.0"), "Registration COM Component Failed", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    }
                }
            }
        }
    }
}
