/*
 * Checks the text the log writers produce: each line carries a date-time stamp and two spaces,
 * FileLogWriter appends unless AppendFile is false, and an empty path makes WriteMessage return
 * false.
 */
using System.IO;
using Nortavio.LogWriters;
using Xunit;

namespace Parts.Tests
{
    public class LogWritersTests
    {
        /// <summary>
        /// Two digits, two digits and a four-digit year, then the time and two spaces, anchored at
        /// the line start.
        /// </summary>
        private const string Stamp = @"^\d\d/\d\d/\d{4} \d\d:\d\d:\d\d  ";

        [Fact]
        public void FileLogWriter_StampsEachLineAndReplacesTheFileOnceAfterAppendFileFalse()
        {
            string file = Path.GetTempFileName();
            var writer = new FileLogWriter(file);
            Assert.True(writer.WriteMessage("first"));
            Assert.True(writer.WriteMessage("second"));
            string[] lines = File.ReadAllLines(file);
            Assert.Equal(2, lines.Length);
            Assert.Matches(Stamp + "first$", lines[0]);
            Assert.Matches(Stamp + "second$", lines[1]);

            // With AppendFile false only the next write replaces the file; fourth lands after
            // third, leaving two lines.
            writer.AppendFile = false;
            Assert.True(writer.WriteMessage("third"));
            Assert.True(writer.WriteMessage("fourth"));
            lines = File.ReadAllLines(file);
            Assert.Equal(2, lines.Length);
            Assert.Matches(Stamp + "third$", lines[0]);
            Assert.Matches(Stamp + "fourth$", lines[1]);
            File.Delete(file);
        }

        [Fact]
        public void FileLogWriter_WithEmptyLogFileReturnsFalse()
        {
            var writer = new FileLogWriter("");
            Assert.False(writer.WriteMessage("nothing"));
        }

        [Fact]
        public void DatedTextTraceListener_PutsTheStampAndTwoSpacesBeforeEachLine()
        {
            var text = new StringWriter();
            var listener = new DatedTextTraceListener();
            listener.Writer = text;
            listener.WriteLine("traced");
            // The trailing $ allows nothing after the one line, and \r?\n accepts either newline.
            Assert.Matches(Stamp + "traced\r?\n$", text.ToString());
        }
    }
}
