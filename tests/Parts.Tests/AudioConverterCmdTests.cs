/*
 * Runs AudioConverterCmd.exe under mono through ProgramRunner and checks its exit code and output:
 * 1 with a message for bad switches or an unreadable source, 0 with an out.wav otherwise. The
 * conversion cases make a sox wave in a fresh temp folder, and the private Convert helper adds the
 * -s and -d switches.
 */
using System;
using System.IO;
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
            // Assert.Equal on the whole captured output means this message must be all the program
            // prints, with no trailing newline.
            Assert.Equal("Destination File is not specified", output);
        }

        [Fact]
        public void SameFileInOtherLetterCase_IsRefused()
        {
            string output;
            // The two names differ only in letter case, so the test expects the path comparison to
            // ignore case.
            Assert.Equal(1, ProgramRunner.Run(Cmd, "-s sound.wav -d SOUND.WAV", out output));
            Assert.Equal("Source File must be different from Destination File", output);
        }

        /// <summary>
        /// ps -o pgid= pads the group id with spaces and tr strips them; the minus before it makes
        /// kill signal every process in that group.
        /// </summary>
        [Fact]
        public void CtrlCInItsTerminal_AbortsTheConversion()
        {
            // A terminal's Ctrl+C interrupts its whole foreground process group, as this kill does.
            ProgramRunner.InterruptConversionInATerminal(pid =>
                ProgramRunner.Start("sh", "-c 'kill -INT -$(ps -o pgid= -p " + pid + " | tr -d \" \")'").WaitForExit());
        }

        /// <summary>Converts the source into out.wav in the same folder.</summary>
        private static int Convert(string source, string switches, out string output)
        {
            string destination = Path.Combine(Path.GetDirectoryName(source), "out.wav");
            // Both paths are quoted so a folder with spaces stays one argument; switches are
            // appended as given, so they must begin with a space, as " -p" does.
            return ProgramRunner.Run(Cmd, "-s \"" + source + "\" -d \"" + destination + "\"" + switches, out output);
        }

        [Fact]
        public void Convert_WritesAn8000HzMono8BitULawWave()
        {
            string source = ProgramRunner.MakeWave(ProgramRunner.NewFolder(), "in.wav");
            string output;

            Assert.Equal(0, Convert(source, "", out output));

            byte[] header = File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(source), "out.wav"));
            // The fmt chunk is found by searching the first 64 bytes rather than assuming it
            // starts at 12. From its tag, the format code is at +8, channels at +10, rate at +12
            // and bits at +22, so with a 44-byte header the rate is read at 24.
            int fmt = System.Text.Encoding.ASCII.GetString(header, 0, 64).IndexOf("fmt ", StringComparison.Ordinal);
            Assert.Equal(7, BitConverter.ToInt16(header, fmt + 8));      // u-law
            Assert.Equal(1, BitConverter.ToInt16(header, fmt + 10));     // channels
            Assert.Equal(8000, BitConverter.ToInt32(header, fmt + 12));  // sample rate
            Assert.Equal(8, BitConverter.ToInt16(header, fmt + 22));     // bits per sample
        }

        [Fact]
        public void ConvertWithProcessing_UsesTheShippedSettings()
        {
            string source = ProgramRunner.MakeWave(ProgramRunner.NewFolder(), "in.wav");
            string output;

            Assert.Equal(0, Convert(source, " -p", out output));
            Assert.Equal("", output);
            Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(source), "out.wav")));
        }

        [Fact]
        public void SourceThatIsNotAudio_PrintsSoxMessageAfterItsFirstColon()
        {
            string source = Path.Combine(ProgramRunner.NewFolder(), "text.wav");
            File.WriteAllText(source, "not audio");
            string output;

            Assert.Equal(1, Convert(source, "", out output));
            Assert.Equal("can't open input file `" + source + "': WAVE: RIFF header not found", output);
        }
    }
}
