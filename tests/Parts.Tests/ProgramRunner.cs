using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Xunit;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Parts.Tests
{
    /// <summary>
    /// Runs the programs built beside the tests the way their users run them (mono on the exe),
    /// and makes the sound files the tests convert.
    /// </summary>
    internal static class ProgramRunner
    {
        internal static string OutputFolder
        {
            get { return AppDomain.CurrentDomain.BaseDirectory; }
        }

        /// <summary>Starts a program with its output redirected; preload names a library built beside the tests.</summary>
        internal static Process Start(string program, string args, string preload = null)
        {
            var info = new ProcessStartInfo(program, args);
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            // An input of their own: script, for one, ends at once when the tests have none.
            info.RedirectStandardInput = true;
            if (preload != null) info.EnvironmentVariables["LD_PRELOAD"] = Path.Combine(OutputFolder, preload);
            return Process.Start(info);
        }

        internal static string MonoArgs(string exe, string args)
        {
            return "\"" + Path.Combine(OutputFolder, exe) + "\" " + args;
        }

        internal static int Run(string exe, string args, out string output, string preload = null)
        {
            using (Process process = Start("mono", MonoArgs(exe, args), preload))
            {
                output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return process.ExitCode;
            }
        }

        /// <summary>The ids of the processes whose command line matches the pattern, as pgrep -f lists them.</summary>
        internal static string Pids(string pattern)
        {
            using (Process process = Start("pgrep", "-f \"" + pattern + "\""))
            {
                string output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return output.Trim();
            }
        }

        internal static string NewFolder()
        {
            return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ac-test-" + Guid.NewGuid().ToString("N"))).FullName;
        }

        /// <summary>One second of a 440 Hz tone, 44100 Hz stereo, made by sox.</summary>
        internal static string MakeWave(string folder, string name)
        {
            return Wait(Path.Combine(folder, name), "sox", "-n -r 44100 -c 2 \"{0}\" synth 1 sine 440");
        }

        /// <summary>A named pipe that streams a wave file until its reader stops (EndlessWave.sh).</summary>
        internal static string MakeEndlessWave(string folder)
        {
            return Wait(Path.Combine(folder, "endless.wav"), "sh", "\"" + Path.Combine(OutputFolder, "EndlessWave.sh") + "\" \"{0}\"");
        }

        /// <summary>
        /// Runs AudioConverterCmd in a terminal of its own on an endless wave, hands its pid to interrupt
        /// once its sox runs, and checks that it then prints "File conversion was aborted", exits 1 and
        /// leaves no sox running.
        /// </summary>
        internal static void InterruptConversionInATerminal(Action<string> interrupt)
        {
            string folder = NewFolder();
            string convert = "exec mono " + MonoArgs("AudioConverterCmd.exe", "-s " + MakeEndlessWave(folder) + " -d " + folder + "/out.wav");
            // script gives the converter a terminal: Mono raises CancelKeyPress on SIGINT only there.
            using (Process terminal = Start("script", "-qec '" + convert + "' /dev/null"))
            {
                for (int i = 0; i < 100 && Pids("^sox .*" + folder) == ""; i++)
                {
                    Thread.Sleep(100);
                }

                interrupt(Pids("^mono .*" + folder));

                Assert.Contains("File conversion was aborted", terminal.StandardOutput.ReadToEnd());
                terminal.WaitForExit();
                Assert.Equal(1, terminal.ExitCode);
                Assert.Equal("", Pids("^sox .*" + folder));
            }
        }

        private static string Wait(string file, string program, string args)
        {
            using (Process process = Start(program, string.Format(args, file)))
            {
                process.WaitForExit();
            }
            return file;
        }
    }
}
