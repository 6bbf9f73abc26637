/*
 * Parses the command-line switches, checks the source and destination paths, optionally loads
 * audio processing settings, runs one synchronous conversion and reports the outcome through the
 * process exit code. Main builds up one error message: each later check runs only while no message
 * is set, so the first failure is the one written to the console. The static abort flag is shared
 * between Main and the Ctrl+C handler, which is attached only around the conversion call. The exit
 * code is 0 only when the conversion returns true or the item reports it was converted.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using AudioConverterHelper;

namespace AudioConverterCmd {
	[StandardModule()]
	internal sealed class modCommand {
		// command line exit codes
		private const int SUCCESS_EXIT_CODE = 0;
		private const int FAILURE_EXIT_CODE = 1;

		/// <summary>
		/// Set by CancelHandler and passed by reference into the conversion call, so the worker
		/// receives this very field rather than a copy.
		/// </summary>
		private static bool m_AbortFile;

		[global::System.STAThreadAttribute()]
		public static void Main() {
			bool bSuccess = false;
			AudioFileItem theAudioFileItem;
			string strSourceFile = "";
			string strDestFile = "";
			string strProcessSettingsWAV = "";
			string strErrMsg = "";
			ReadOnlyCollection<string> colCommands;
			int lngPos;
			SettingsHelper objSettingsHelper;

			try {
				bSuccess = false;
				m_AbortFile = false;

				// Switches are matched as whole, case-sensitive arguments, so "-S" is not
				// recognised as "-s".
				colCommands = My.MyProject.Application.CommandLineArgs;
				if (colCommands.Count == 0) {
					DisplayUsageSummary();
				} else if (colCommands.Contains("-?")) {
					DisplayUsageSummary();
				} else {
					//  Check submitted command
					if (Strings.Len(strErrMsg) == 0) {
						if (colCommands.Contains("-s")) {
							lngPos = colCommands.IndexOf("-s");
							// The file name is the argument right after the switch; if "-s" is the
							// last argument the source stays empty. For "-s -d out.wav" the source
							// becomes "-d", which the leading-dash check rejects.
							if (lngPos != colCommands.Count - 1) {
								strSourceFile = Strings.Trim(colCommands[lngPos + 1]);
							}
						}
						if (Strings.Len(strSourceFile) == 0) {
							strErrMsg = "Source File is not specified";
						} else if (Strings.Mid(strSourceFile, 1, 1) == "-") {
							strErrMsg = "Source File is not specified";
						} else {
							// Relative paths are resolved against the current directory so the
							// equality check below compares full paths.
							if (! Path.IsPathRooted(strSourceFile)) {
								strSourceFile = Path.GetFullPath(strSourceFile);
							}
						}
					}
					if (Strings.Len(strErrMsg) == 0) {
						if (colCommands.Contains("-d")) {
							lngPos = colCommands.IndexOf("-d");
							if (lngPos != colCommands.Count - 1) {
								strDestFile = Strings.Trim(colCommands[lngPos + 1]);
							}
						}
						if (Strings.Len(strDestFile) == 0) {
							strErrMsg = "Destination File is not specified";
						} else if (Strings.Mid(strDestFile, 1, 1) == "-") {
							strErrMsg = "Destination File is not specified";
						} else {
							if (! Path.IsPathRooted(strDestFile)) {
								strDestFile = Path.GetFullPath(strDestFile);
							}
						}
					}
					if (Strings.Len(strErrMsg) == 0) {
						// Both paths are upper-cased before a binary compare, so "C:\a.wav" and
						// "C:\A.WAV" count as the same file.
						if ((Strings.StrComp(Strings.UCase(strSourceFile), Strings.UCase(strDestFile), CompareMethod.Binary) == 0)) {
							strErrMsg = "Source File must be different from Destination File";
						}
					}
					if (Strings.Len(strErrMsg) == 0) {
						if (colCommands.Contains("-p")) {
							objSettingsHelper = new SettingsHelper();
							if (! objSettingsHelper.GetProcessSettings(ref strProcessSettingsWAV)) {
								strErrMsg = "Unable to retrieve audio processing settings";
							}
						}
					}
					//  Synchronous conversion
					if (Strings.Len(strErrMsg) == 0) {
						m_AbortFile = false;
						theAudioFileItem = new AudioFileItem(strSourceFile, strDestFile, strProcessSettingsWAV);
						ConversionWorker converter = new ConversionWorker();

						//  capture ctl-c so that we stop conversion here
						Console.CancelKeyPress += CancelHandler;
						//  Synchronous conversion
						if (converter.PerformULawConversion(ref theAudioFileItem, ref m_AbortFile)) {
							bSuccess = true;
						} else if (theAudioFileItem.WasConverted) {
							bSuccess = true;
						} else {
							strErrMsg = theAudioFileItem.ResultMsg;
						}
						Console.CancelKeyPress -= CancelHandler;
					}
				}
				if (Strings.Len(strErrMsg) > 0) {
					Console.Write(strErrMsg);
				}
			} catch (Exception ex) {
				Console.Write(ex.Message);
				Trace.WriteLine(ex.ToString());
			} finally {
				// Runs after exceptions too, so any thrown error yields exit code 1.
				Environment.ExitCode = bSuccess ? SUCCESS_EXIT_CODE : FAILURE_EXIT_CODE;
			}
		}

		/// <summary>
		/// Setting Cancel stops Ctrl+C from ending the process, letting Main finish and set the
		/// exit code.
		/// </summary>
		private static void CancelHandler(object sender, ConsoleCancelEventArgs args) {
			try {
				//  Tell everyone to halt conversion
				m_AbortFile = true;
				//  Tell Windows not to kill this process by letting the command line work finish
				args.Cancel = true;
			} catch (Exception ex) {
				Trace.WriteLine(ex.ToString());
			} finally {
			}
		}

		private static void DisplayUsageSummary() {
			try {
				Console.WriteLine("");
				Console.WriteLine("Usage Summary: -s SrcFile -d DstFile [-p] [-?]");
				Console.WriteLine("");
				Console.WriteLine("-s SrcFile : Source file to be converted");
				Console.WriteLine("-d DstFile : Destination file for the conversion");
				Console.WriteLine("-p         : Process file to optimize audio levels");
				Console.WriteLine("-?         : Display Usage Summary");
			} catch (Exception ex) {
				Trace.WriteLine(ex.ToString());
			} finally {
			}
		}
	}
}
