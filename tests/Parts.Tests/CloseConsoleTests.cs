/*
 * Runs CloseConsole.exe under mono with libkernel32.so as preload and checks its exit code: 1 for
 * an unusable process id, and 0 once it has interrupted a live shell or a converter in a terminal.
 */
using System.Diagnostics;
using Xunit;

namespace Parts.Tests
{
    public class CloseConsoleTests
    {
        private const string Close = "CloseConsole.exe";
        private const string Kernel32 = "libkernel32.so";

        /// <summary>
        /// "abc" fails the numeric check and "0" is refused as naming no process, so both leave
        /// success false.
        /// </summary>
        [Theory]
        [InlineData("abc")]
        [InlineData("0")]
        public void NonNumericOrZeroProcess_Exits1(string args)
        {
            string output;
            Assert.Equal(1, ProgramRunner.Run(Close, args, out output, Kernel32));
        }

        [Fact]
        public void LiveProcess_ReceivesTheInterrupt()
        {
            // The trap is set before ready is printed, so reading ready first ensures the INT is
            // caught and answered.
            using (Process target = ProgramRunner.Start("sh", "-c 'trap \"echo interrupted; exit 0\" INT; echo ready; while :; do sleep 0.1; done'"))
            {
                Assert.Equal("ready", target.StandardOutput.ReadLine());
                string output;

                Assert.Equal(0, ProgramRunner.Run(Close, target.Id.ToString(), out output, Kernel32));

                Assert.Equal("interrupted", target.StandardOutput.ReadLine());
                Assert.True(target.WaitForExit(5000));
            }
        }

        [Fact]
        public void AudioConverterCmdInATerminal_StopsItsConversion()
        {
            ProgramRunner.InterruptConversionInATerminal(pid =>
            {
                string output;
                Assert.Equal(0, ProgramRunner.Run(Close, pid, out output, Kernel32));
            });
        }
    }
}
