/*
 * Checks that SettingsHelper.GetProcessSettings returns the first line of the settings file in the
 * output folder, and false with an empty string for an empty or missing file.
 */
using System.IO;
using AudioConverterHelper;
using Xunit;

namespace Parts.Tests
{
    public class SettingsHelperTests
    {
        [Fact]
        public void GetProcessSettings_ReturnsTheFirstLine_MissingOrEmptyFileGivesFalse()
        {
            string ini = Path.Combine(ProgramRunner.OutputFolder, SettingsHelper.SETTINGS_FILE);
            // The shipped file is saved here and written back in finally, since the test rewrites
            // and deletes it.
            string shipped = File.Exists(ini) ? File.ReadAllText(ini) : null;
            var helper = new SettingsHelper();
            string settings = "stale";
            try
            {
                File.WriteAllText(ini, "gain -3\nsecond line\n");
                Assert.True(helper.GetProcessSettings(ref settings));
                Assert.Equal("gain -3", settings);

                File.WriteAllText(ini, "");
                Assert.False(helper.GetProcessSettings(ref settings));
                Assert.Equal("", settings);

                File.Delete(ini);
                // Reset so the last check shows that a missing file also clears the value.
                settings = "stale";
                Assert.False(helper.GetProcessSettings(ref settings));
                Assert.Equal("", settings);
            }
            finally
            {
                if (shipped != null) File.WriteAllText(ini, shipped);
            }
        }
    }
}
