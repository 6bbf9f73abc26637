/*
 * Reads user conversion options from the first line of ProcessSettings.ini in the folder given by
 * Application.Info.DirectoryPath. GetProcessSettings passes the text back through its ref
 * parameter and returns whether a line was found. A missing file, an empty file or a read error
 * leaves an empty string and returns false.
 */
using AudioConverterHelper;
using AudioConverterHelper.My;
using Microsoft.Win32;
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;

namespace AudioConverterHelper
{
    // <summary>
    // This class saves and restores user interface settings for calling programs.
    // </summary>

    public class SettingsHelper
    {

        /// <summary>
        /// This is a file name only; it is combined with the application folder, so the current
        /// directory plays no part.
        /// </summary>
        public const string SETTINGS_FILE = "ProcessSettings.ini";

        public SettingsHelper()
        {
        }

        // <summary>
        // Returns conversion options provided by user.
        // </summary>
        // <param name="ProcessSettings">Option settings</param>
        // <returns>Options found</returns>
        [MethodImpl(MethodImplOptions.NoOptimization | MethodImplOptions.NoInlining)]
        public bool GetProcessSettings(ref string ProcessSettings)
        {
            bool functionReturnValue = default;

            StreamReader mySrc = null;
            try
            {
                string SettingsFile;
                functionReturnValue = false;
                // Cleared first so the caller does not keep an old value when the file is missing
                // or reading fails.
                ProcessSettings = "";
                SettingsFile = Path.Combine(AudioConverterHelper.My.MyProject.Application.Info.DirectoryPath, SETTINGS_FILE);
                if (File.Exists(SettingsFile))
                {
                    mySrc = File.OpenText(SettingsFile);
                    // Peek returns -1 for an empty file, which gives false; otherwise only the
                    // first line is read, and a file whose first line is blank gives "" with true.
                    if (mySrc.Peek() != -1)
                    {
                        ProcessSettings = mySrc.ReadLine();
                        functionReturnValue = true;
                    }
                    mySrc.Close();
                    mySrc.Dispose();
                    mySrc = null;
                }
                return functionReturnValue;
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
                return functionReturnValue;
            }
            finally
            {
                // Closes the reader if an exception skipped the close above.
                if (mySrc is object)
                {
                    mySrc.Close();
                    mySrc.Dispose();
                    mySrc = null;
                }
            }
        }

    } // SettingsHelper

}
