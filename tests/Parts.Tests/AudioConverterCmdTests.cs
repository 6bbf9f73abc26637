using Xunit;

namespace Parts.Tests
{
    public class AudioConverterCmdTests
    {
        private const string Cmd = "AudioConverterCmd.exe";

        [Theory]
        [InlineData("")]
        [InlineData("-?")]
        public void NoArgumentsOrHelp_PrintTheUsageSummaryAndExit1(string args)
        {
            string output;
            Assert.Equal(1, ProgramRunner.Run(Cmd, args, out output));
            Assert.Contains("Usage Summary: -s SrcFile -d DstFile [-p] [-?]", output);
        }

        [Fact]
        public void SourceWithoutDestination_IsRefused()
        {
            string output;
            Assert.Equal(1, ProgramRunner.Run(Cmd, "-s in.wav", out output));
            Assert.Equal("Destination File is not specified", output);
        }

        [Fact]
        public void SameFileInOtherLetterCase_IsRefused()
        {
            string output;
            Assert.Equal(1, ProgramRunner.Run(Cmd, "-s sound.wav -d SOUND.WAV", out output));
            Assert.Equal("Source File must be different from Destination File", output);
        }
    }
}
