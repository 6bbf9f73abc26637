/*
 * Converts one audio file to a u-law wave file by running sox\sox.exe from the application's
 * folder as a child process. PerformULawConversion reads SrcFile, DstFile and ProcessSettings from
 * an AudioFileItem and validates them in a fixed order. It then builds the command line and polls
 * the process while watching the caller's abort flag. The outcome is written back to ResultMsg and
 * WasConverted and is also returned. TrimResultMsg cuts the process's standard error down to a
 * one-line message when the exit code is nonzero.
 */
using AudioConverterHelper;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;

namespace AudioConverterHelper
{
    // <summary>
    // This class performs all work to convert an AudioFileItem object to CCITT u-law wave file.
    // </summary>
    public class ConversionWorker
    {
        public ConversionWorker()
        {
        }

        // <summary>
        // Converts Source file to CCITT u-law wave file using SoX.exe.
        // </summary>
        // <param name="AudioItem">This method uses SrcFile, DstFile, and ProcessSettings. Status is set in ResultMsg and WasConverted.</param>
        // <param name="AbortFile">ByRef. Monitor this flag to see if processing should stop.</param>
        [MethodImpl(MethodImplOptions.NoOptimization | MethodImplOptions.NoInlining)]
        public bool PerformULawConversion(ref AudioFileItem AudioItem, ref bool AbortFile)
        {
            // Stays false unless the exit code is zero; the catch block reads it too, so an
            // exception raised after success still returns true and leaves WasConverted set.
            bool functionReturnValue = default;

            Process myProc = null;
            StreamReader myOut = null;
            string ErrMsg = "";
            try
            {
                functionReturnValue = false;
                // Clears the caller's variable through the reference, so a stop requested before
                // this call does not carry into this conversion.
                AbortFile = false;

                // With a null item nothing is validated or written, and false is returned.
                if (AudioItem is object)
                {
                    string SoxAppName;
                    string SrcFile;
                    string DstFile;
                    bool WasAborted = false;
                    SoxAppName = @"sox\sox.exe";
                    DstFile = AudioItem.DstFile;
                    SrcFile = AudioItem.SrcFile;
                    ErrMsg = "";
                    AudioItem.ResultMsg = "";
                    AudioItem.WasConverted = false;

                    // Verify Sox.exe path
                    string AppPath;
                    // sox.exe is looked up in a sox subfolder of the directory from
                    // Application.Info.DirectoryPath, not in the current directory or on PATH.
                    AppPath = Path.Combine(AudioConverterHelper.My.MyProject.Application.Info.DirectoryPath, SoxAppName);
                    // Every check is guarded by an empty ErrMsg, so only the first failing check
                    // is reported and later ones are skipped; a null name has length zero and is
                    // caught by the empty-name checks.
                    if (Strings.Len(ErrMsg) == 0 && !File.Exists(AppPath))
                    {
                        ErrMsg = "Conversion application could not be found";
                    }

                    // Verify Source FullFileName and Destination FullFileName are provided
                    if (Strings.Len(ErrMsg) == 0 && Strings.Len(SrcFile) == 0)
                    {
                        ErrMsg = "Source File is not specified";
                    }
                    if (Strings.Len(ErrMsg) == 0 && Strings.Len(DstFile) == 0)
                    {
                        ErrMsg = "Destination File is not specified";
                    }

                    // Verify FullFileNames are full paths
                    if (Strings.Len(ErrMsg) == 0 && !Path.IsPathRooted(SrcFile))
                    {
                        ErrMsg = "Full path to Source File is required";
                    }
                    if (Strings.Len(ErrMsg) == 0 && !Path.IsPathRooted(DstFile))
                    {
                        ErrMsg = "Full path to Destination File is required";
                    }

                    // Verify Source File exists
                    if (Strings.Len(ErrMsg) == 0 && !File.Exists(SrcFile))
                    {
                        // A path that names an existing folder gets its own message, separate from
                        // one that is missing.
                        if (Directory.Exists(SrcFile))
                        {
                            ErrMsg = "Source File cannot be a directory";
                        }
                        else
                        {
                            ErrMsg = "Source File could not be found";
                        }
                    }

                    // Verify Destination File has wave extension
                    if (Strings.Len(ErrMsg) == 0 && Operators.CompareString(Strings.UCase(Path.GetExtension(DstFile)), ".WAV", false) != 0)
                    {
                        ErrMsg = "Destination wave file is required";
                    }

                    // Verify the destination path exists; if not, create it
                    if (Strings.Len(ErrMsg) == 0)
                    {
                        string DstDir;
                        DstDir = Path.GetDirectoryName(DstFile);
                        // CreateDirectory builds the whole missing folder chain; the second Exists
                        // check turns a silent failure into a message, and an exception from
                        // CreateDirectory goes to the catch block and becomes ResultMsg.
                        if (!Directory.Exists(DstDir))
                        {
                            Directory.CreateDirectory(DstDir);
                            if (!Directory.Exists(DstDir))
                            {
                                ErrMsg = "Destination directory could not be created";
                            }
                        }
                    }

                    // Convert the wave file
                    if (Strings.Len(ErrMsg) == 0)
                    {
                        // Built as quoted source, fixed output options, quoted destination, then
                        // ProcessSettings if any; for C:\a.mp3 to C:\b.wav with no settings this
                        // gives "C:\a.mp3" -V1 -1 -r8000 -c1 -U "C:\b.wav", and the quotes keep
                        // paths with spaces as single arguments.
                        var soxArguments = new StringBuilder(500);
                        soxArguments.Append('"');
                        soxArguments.Append(SrcFile);
                        soxArguments.Append('"');
                        soxArguments.Append(" -V1 -1 -r8000 -c1 -U ");
                        soxArguments.Append('"');
                        soxArguments.Append(DstFile);
                        soxArguments.Append('"');
                        if (Strings.Len(AudioItem.ProcessSettings) > 0)
                        {
                            soxArguments.Append(" ");
                            soxArguments.Append(AudioItem.ProcessSettings);
                        }
                        bool myFinished = false;
                        myProc = new Process();
                        myProc.StartInfo.FileName = AppPath;
                        myProc.StartInfo.Arguments = soxArguments.ToString();
                        myProc.StartInfo.CreateNoWindow = true;
                        myProc.StartInfo.RedirectStandardError = true;
                        // UseShellExecute must be false for standard error to be redirected and
                        // for CreateNoWindow to take effect.
                        myProc.StartInfo.UseShellExecute = false;
                        myProc.Start();
                        // Standard error is drained while the process runs, so that output larger
                        // than the pipe cannot block the process before it exits.
                        var errorText = myProc.StandardError.ReadToEndAsync();
                        // Polls every 500 ms; AbortFile is read through the reference on each
                        // pass, so a change to the caller's variable while the process runs is
                        // seen within about half a second.
                        while (!myFinished)
                        {
                            if (myProc.WaitForExit(500))
                            {
                                myFinished = true;
                            }
                            // Check for a forced stop
                            else if (AbortFile)
                            {
                                // Wait two seconds to see if the process will finish
                                if (myProc.WaitForExit(2000))
                                {
                                    // After an abort the process gets two more seconds; finishing
                                    // in that window counts as a normal exit, and its exit code
                                    // decides the result.
                                    myFinished = true;
                                }
                                else
                                {
                                    // Force a termination of the process
                                    try
                                    {
                                        // Both flags are set before Kill, so the loop ends even if
                                        // Kill throws, and the run is reported as aborted even
                                        // when the process exited in the meantime.
                                        myFinished = true;
                                        WasAborted = true;
                                        myProc.Kill();
                                    }
                                    catch (Exception)
                                    {
                                        // Likely a race condition ... process finished and there's nothing to kill
                                    }
                                }
                            }
                        }
                        // An aborted run sets neither WasConverted nor the return value, and the
                        // exit code is not read because the process may have been killed.
                        if (WasAborted)
                        {
                            ErrMsg = "File conversion was aborted";
                        }
                        else
                        {
                            int ExitCode;
                            // A zero exit code is the only signal of success. Standard error is
                            // used only when the code is nonzero.
                            ExitCode = myProc.ExitCode;

                            // If the file was converted, use the success value, and notify calling object
                            if (ExitCode == 0)
                            {
                                // Save flag in AudioItem object
                                AudioItem.WasConverted = true;
                                // ResultMsg stays empty on success, because ErrMsg is still empty
                                // when it is copied below.
                                functionReturnValue = true;
                            }
                            else
                            {
                                // Standard error was drained while the process ran; Result gives
                                // all of it.
                                myOut = myProc.StandardError;
                                // Result waits for the asynchronous read to reach the end of the
                                // stream, which comes after the process has exited.
                                ErrMsg = errorText.Result;
                                ErrMsg = TrimResultMsg(ErrMsg);
                                myOut.Close();
                                myOut.Dispose();
                                myOut = null;
                            }
                        }
                        // Released here on the normal path and set to null so the finally block
                        // does not release it a second time.
                        myProc.Close();
                        myProc.Dispose();
                        myProc = null;
                    }
                    // Copies the first validation error, the abort text or the trimmed error
                    // output; it is empty after a successful conversion.
                    AudioItem.ResultMsg = ErrMsg;
                }

                return functionReturnValue;
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
                // A failure is recorded only if success was not already reached; the exception
                // text then replaces any earlier message.
                if (!functionReturnValue && AudioItem is object)
                {
                    AudioItem.WasConverted = false;
                    AudioItem.ResultMsg = ex.Message;
                }
                return functionReturnValue;
            }
            finally
            {
                // Releases whatever an early exit left open; errors here are only traced, so they
                // cannot replace the value already being returned.
                try
                {
                    if (myOut is object)
                    {
                        myOut.Close();
                        myOut.Dispose();
                        myOut = null;
                    }
                    if (myProc is object)
                    {
                        myProc.Close();
                        myProc.Dispose();
                        myProc = null;
                    }
                }
                catch (Exception ex0)
                {
                    System.Diagnostics.Trace.WriteLine(ex0.ToString());
                }
            }
        }
        /// <summary>
        /// Keeps the text after the first colon and before the first line break, so "tool: cannot
        /// open in.mp3\r\nmore" becomes "cannot open in.mp3"; InStr and Mid count from 1, so iPos +
        /// 1 starts just past the colon.
        /// </summary>
        private string TrimResultMsg(string ResultMsg)
        {
            try
            {
                string ErrMsg;
                int iPos;
                ErrMsg = ResultMsg;
                if (Strings.Len(ErrMsg) > 0)
                {
                    // With no colon the whole text is kept; only the first colon counts, so any
                    // later colons in the message remain.
                    iPos = Strings.InStr(ErrMsg, ":", CompareMethod.Binary);
                    if (iPos > 0)
                    {
                        ErrMsg = Strings.Trim(Strings.Mid(ErrMsg, iPos + 1));
                    }
                    iPos = Strings.InStr(ErrMsg, "\n", CompareMethod.Binary);
                    if (iPos > 0)
                    {
                        ErrMsg = Strings.Trim(Strings.Mid(ErrMsg, 1, iPos - 1));
                    }
                    // Removes a carriage return left in front of a line feed that was cut above,
                    // and also handles text that uses a carriage return alone.
                    iPos = Strings.InStr(ErrMsg, "\r", CompareMethod.Binary);
                    if (iPos > 0)
                    {
                        ErrMsg = Strings.Trim(Strings.Mid(ErrMsg, 1, iPos - 1));
                    }
                }
                return ErrMsg;
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
                // On any error the caller still gets the untrimmed text.
                return ResultMsg;
            }
        }

    } // ConversionWorker
}
