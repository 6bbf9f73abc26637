/*
 * Sends Ctrl+C to the console of the process whose ID is the first command-line argument, so that
 * process reacts as if a user had pressed Ctrl+C there. Main leaves its own console, attaches to
 * the target's console, registers a handler that cancels the event for itself, and then raises the
 * event. The exit code is 0 only when the event was sent, and 1 otherwise.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
using System.Collections.ObjectModel;

namespace CloseConsole
{
    sealed class modCloseConsole
    {
        [DllImport("kernel32.dll")]
        private static extern bool FreeConsole();

        [DllImport("kernel32.dll")]
        private static extern bool AttachConsole(uint dwProcessId);

        private const int SUCCESS_EXIT_CODE = 0;
        private const int FAILURE_EXIT_CODE = 1;

        [DllImport("kernel32.dll")]
        private static extern bool GenerateConsoleCtrlEvent(uint dwCtrlEvent, uint dwProcessGroupId);

        private enum ConsoleCtrlEvent : uint
        {
            CTRL_C = 0,
            CTRL_BREAK = 1,
            CTRL_CLOSE = 2,
            CTRL_LOGOFF = 5,
            CTRL_SHUTDOWN = 6,
        }

        [STAThread]
        public static void Main()
        {
            bool success = default(bool);
            try
            {
                ReadOnlyCollection<String> cmdArgs = My.MyProject.Application.CommandLineArgs;

                // A missing or non-numeric argument skips all steps, so success stays false and
                // the exit code is 1.
                if (cmdArgs.Count > 0 && Versioned.IsNumeric(cmdArgs[0]))
                {
                    // A negative or too-large number throws here; the catch logs it and the exit
                    // code stays 1.
                    UInt32 processId = Conversions.ToUInteger(cmdArgs[0]);

                    if (processId > 0)
                    {
                        // A process can attach to only one console, so it must leave its own
                        // before attaching to the target's; each step goes on only if the one
                        // before it succeeded.
                        bool attached = FreeConsole();
                        if (attached)
                        {
                            attached = AttachConsole(processId);
                            if (attached)
                            {
                                Console.CancelKeyPress += new ConsoleCancelEventHandler(CancelHandler);
                                // Process group 0 sends the event to every process sharing the
                                // attached console, which includes this one, so the handler must
                                // already be registered or this program would be interrupted too.
                                // The event arrives after the call returns, so the handler stays
                                // registered until this program exits.
                                success = GenerateConsoleCtrlEvent((uint)ConsoleCtrlEvent.CTRL_C, 0);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
            }
            finally
            {
                // Running in finally means the exit code is set even after an exception.
                System.Environment.ExitCode = success ? SUCCESS_EXIT_CODE : FAILURE_EXIT_CODE;
            }
        }

        private static void CancelHandler(object sender, ConsoleCancelEventArgs args)
        {
            try
            {
                // Cancelling keeps this program running when it receives the Ctrl+C it raised.
                args.Cancel = true;
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
            }
        }
    }
}
