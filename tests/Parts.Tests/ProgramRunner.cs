using System;
using System.Diagnostics;
using System.IO;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Parts.Tests
{
    /// <summary>
    /// Runs a program built beside the tests the way its users run it: mono on the exe.
    /// </summary>
    internal static class ProgramRunner
    {
        internal static string OutputFolder
        {
            get { return AppDomain.CurrentDomain.BaseDirectory; }
        }

        internal static Process Start(string exe, string args)
        {
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(OutputFolder, exe) + "\" " + args);
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            return Process.Start(info);
        }

        internal static int Run(string exe, string args, out string output)
        {
            using (Process process = Start(exe, args))
            {
                output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return process.ExitCode;
            }
        }
    }
}
