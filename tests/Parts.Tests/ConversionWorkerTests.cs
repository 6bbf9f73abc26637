/*
 * Calls ConversionWorker.PerformULawConversion directly on AudioFileItem objects and checks
 * WasConverted and ResultMsg for refused inputs, a missing destination folder and an abort raised
 * from another thread.
 */
using System.IO;
using System.Threading;
using AudioConverterHelper;
using Xunit;

namespace Parts.Tests
{
    public class ConversionWorkerTests
    {
        /// <summary>
        /// Passed by ref, so the worker reads this field itself while converting and sees the value
        /// another thread sets.
        /// </summary>
        private bool m_AbortFile;

        private AudioFileItem Convert(string source, string destination)
        {
            var item = new AudioFileItem(source, destination);
            bool converted = new ConversionWorker().PerformULawConversion(ref item, ref m_AbortFile);
            // The returned flag must agree with the one stored on the item.
            Assert.Equal(item.WasConverted, converted);
            return item;
        }

        /// <summary>
        /// {0} becomes a new folder holding in.wav, so the rows test a relative source, a folder as
        /// source and a non-wave destination.
        /// </summary>
        [Theory]
        [InlineData("in.wav", "/tmp/out.wav", "Full path to Source File is required")]
        [InlineData("{0}", "{0}/out.wav", "Source File cannot be a directory")]
        [InlineData("{0}/in.wav", "{0}/out.mp3", "Destination wave file is required")]
        public void InvalidItems_AreRefusedWithTheirMessage(string source, string destination, string message)
        {
            string folder = ProgramRunner.NewFolder();
            ProgramRunner.MakeWave(folder, "in.wav");

            AudioFileItem item = Convert(string.Format(source, folder), string.Format(destination, folder));

            Assert.False(item.WasConverted);
            Assert.Equal(message, item.ResultMsg);
        }

        [Fact]
        public void MissingDestinationFolder_IsCreated()
        {
            string folder = ProgramRunner.NewFolder();
            string destination = Path.Combine(folder, "new", "out.wav");

            AudioFileItem item = Convert(ProgramRunner.MakeWave(folder, "in.wav"), destination);

            Assert.True(item.WasConverted);
            Assert.Equal("", item.ResultMsg);
            Assert.True(File.Exists(destination));
        }

        [Fact]
        public void AbortFileSetDuringALongConversion_AbortsIt()
        {
            string folder = ProgramRunner.NewFolder();
            // The pipe never ends, so the conversion can finish only by being aborted.
            string source = ProgramRunner.MakeEndlessWave(folder);
            new Thread(() => { Thread.Sleep(1000); m_AbortFile = true; }).Start();

            AudioFileItem item = Convert(source, Path.Combine(folder, "out.wav"));

            Assert.False(item.WasConverted);
            Assert.Equal("File conversion was aborted", item.ResultMsg);
        }
    }
}
