Imports System.IO
Imports System.Threading

''' <summary>
''' Makes the folders and sound files the tests convert (with sox and EndlessWave.sh), and waits for
''' what the converter thread reports.
''' </summary>
Friend Module TestFiles

  Friend Function NewFolder() As String
    Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ac-test-" & Guid.NewGuid().ToString("N"))).FullName
  End Function

  ''' <summary>One second of a 440 Hz tone, 44100 Hz stereo.</summary>
  Friend Function MakeWave(folder As String, name As String) As String
    Return RunFor(Path.Combine(folder, name), "sox", "-n -r 44100 -c 2 ""{0}"" synth 1 sine 440")
  End Function

  ''' <summary>A named pipe that streams a wave file until its reader stops.</summary>
  Friend Function MakeEndlessWave(folder As String) As String
    Dim script As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EndlessWave.sh")
    Return RunFor(Path.Combine(folder, "endless.wav"), "sh", """" & script & """ ""{0}""")
  End Function

  Private Function RunFor(file As String, program As String, args As String) As String
    Using proc As Process = Process.Start(New ProcessStartInfo(program, String.Format(args, file)) With {.UseShellExecute = False})
      proc.WaitForExit()
    End Using
    Return file
  End Function

  ''' <summary>Waits up to 30 seconds, letting the window handle its messages meanwhile.</summary>
  Friend Sub WaitUntil(condition As Func(Of Boolean))
    Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
    While Not condition() AndAlso DateTime.Now < deadline
      Application.DoEvents()
      Thread.Sleep(20)
    End While
  End Sub

End Module
