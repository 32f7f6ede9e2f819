using System;
using System.Diagnostics;
using System.IO;

namespace TestSupport
{
    /// <summary>
    /// Runs a built exe of the test's output folder under Mono in its own process, as its user runs
    /// it: the programs end in Environment.Exit, so they cannot run inside the test.
    /// </summary>
    static class ExeRunner
    {
        public static int Run(string exe, string arguments, string workingDirectory, out string output)
        {
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe) + "\" " + arguments)
            {
                WorkingDirectory = workingDirectory,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            using (var p = Process.Start(psi))
            {
                output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return p.ExitCode;
            }
        }
    }
}
