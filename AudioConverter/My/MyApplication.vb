Option Strict On
Option Explicit On
Imports System.IO
Imports Nortavio.LogWriters
Imports AudioConverterHelper

Namespace My
  Partial Friend Class MyApplication

    ''' <summary>
    ''' This handler is called when the application starts, but before the main form is displayed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
      Try

        '----------------------------------------------------------------
        '1. We need to find a location to store Log files.  We write a log file that contains
        '   Any Trace messages that are sent.  This is great for identifying problems with the 
        '   software.  Trace information can indicate events occuring that do not meet the 
        '   expectations of the programmer.  Trace information makes it easier to debug any
        '   problems that occur during testing
        '   Nearly every application should write Log files
        '----------------------------------------------------------------

        Dim osInfo As System.OperatingSystem = Environment.OSVersion
        Dim PlatForm As System.PlatformID = osInfo.Platform
        Dim sLogFolder As String

        ' On these platforms the log is written beside the executable, not in a per-user folder.
        If (PlatForm = System.PlatformID.Win32Windows) Or (PlatForm = System.PlatformID.Win32S) Then
          '1. Windows 95, 98 or ME

          sLogFolder = My.Application.Info.DirectoryPath


        Else
          '2. Windows NT based systems
          sLogFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
          ' CreateDirectory creates every missing level of the path, not just the last folder.
          sLogFolder = System.IO.Path.Combine(sLogFolder, "Nortavio\AudioConverter\")
          If Not Directory.Exists(sLogFolder) Then
            Directory.CreateDirectory(sLogFolder)
          End If

        End If

        '2. Setup the Name of the Log file
        Try

          '3. Find location to save Log File in User's Local Settings
          '   It will end up in a folder like this
          '   C:\Documents And Settings\User\Local Settings\Application Data\Nortavio\AudioConverter

          '4. Now create the Log file name
          Dim sLogFile As String = System.IO.Path.Combine(sLogFolder, "AudioConverter.log")

          '5. Create the Trace Listeners
          ' We can have many different Trace Listeners.  They can write information to different
          ' locations, such as a file, a console screen, the windows event log.
          Dim consListener As New ConsoleTraceListener
          Dim fileListener As New DatedTextTraceListener

          '6. Now create the File object
          Dim writer As New StreamWriter(File.Open(sLogFile, FileMode.Append, FileAccess.Write, FileShare.Read))

          '7. Set the File location of the Trace Listener
          fileListener.Writer = writer

          '8. Now turn on AutoFlush so we don't lose any trace mesages
          Trace.AutoFlush = True

          '9. Clear out All other Trace Listeners
          Trace.Listeners.Clear()

          '10. Add the Trace Listeners to the Trace System
          Trace.Listeners.Add(consListener)
          Trace.Listeners.Add(fileListener)

        Catch ex As Exception
          ' If log setup fails, this message goes to whatever listeners are still attached, and
          ' startup continues without a log file.
          Trace.WriteLine(ex.ToString)
        End Try

        Dim helper As New SettingsHelper()
        ' This must run before GetActiveSettings, which reads PROCESS_SETTINGS.
        helper.GetProcessSettings(PROCESS_SETTINGS)

        ' The handler must exist before any files are queued. StartupNextInstance skips queuing
        ' while it is still Nothing.
        AudioFileHandler = New clsFileHandler

        Dim actualSettings As String = GetActiveSettings()
        ' Files are only queued here. Nothing is converted until StartConvertingFiles is called.
        AudioFileHandler.AddCommandLineFiles(My.Application.CommandLineArgs, actualSettings)

      Catch ex As Exception

        ' Cancelling ends the application before the main form is shown.
        e.Cancel = True
        Trace.WriteLine(ex.ToString)
        Dim sErr As String = "The program could not be initialized." + vbCrLf + vbCrLf + ex.Message
        MsgBox(sErr, MsgBoxStyle.Critical, My.Application.Info.Title)

      End Try


    End Sub

    ''' <summary>
    ''' IsSingleInstance is True, so a second launch exits and its command line arrives here, in the
    ''' instance already running.
    ''' </summary>
    Private Sub MyApplication_StartupNextInstance(sender As Object, e As ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
      Try

        If AudioFileHandler IsNot Nothing Then
          Dim actualSettings As String = GetActiveSettings()
          ' Settings are read again on every launch, so a registry change affects only files added
          ' after it.
          AudioFileHandler.AddCommandLineFiles(e.CommandLine, actualSettings)
        End If

        e.BringToForeground = True
        MainForm.BringToFront()
        MainForm.Activate()
        My.Application.DoEvents()

      Catch ex As Exception
        Trace.WriteLine(ex.ToString)
      End Try

    End Sub


    ''' <summary>
    ''' Returns PROCESS_SETTINGS only when it is non-empty and ProcessAudio is on (default True);
    ''' otherwise returns "". Files queued with "" get no "P" in their destination name.
    ''' </summary>
    Private Function GetActiveSettings() As String

      Dim result As String = ""

      Try

        If Len(PROCESS_SETTINGS) > 0 Then

          Dim processAudio As Boolean = modRegSettings.GetBoolFromReg(modRegSettings.REG_KEY_PROCESS_AUDIO, modRegSettings.REG_DEF_PROCESS_AUDIO)

          If processAudio = True Then
            result = PROCESS_SETTINGS
          End If

        End If

        Return result

      Catch ex As Exception
        Trace.WriteLine(ex.ToString)
        Return result
      End Try

    End Function
  End Class
End Namespace
