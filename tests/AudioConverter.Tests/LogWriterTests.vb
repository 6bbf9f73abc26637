Imports System.IO
Imports Xunit

Public Class LogWriterTests

  <Fact>
  Public Sub WriteException_WithStack_WritesStampMessageSiteStackThenABlankLine()
    ' Thrown and caught so the exception carries a stack trace and the method it was thrown in,
    ' both written when WriteStack is on.
    Dim caught As Exception = Nothing
    Try
      Throw New InvalidOperationException("boom")
    Catch ex As Exception
      caught = ex
    End Try
    Dim logFile As String = Path.GetTempFileName()
    Dim writer As New clsLogWriter(logFile)
    writer.WriteStack = True

    Assert.True(writer.WriteException(caught))

    Dim text As String = File.ReadAllText(logFile)
    ' Expected: date and time, the message, the class and method of the throw site, then the
    ' stack.
    Assert.Matches("^\d\d/\d\d/\d{4} \d\d:\d\d:\d\d boom LogWriterTests WriteException_WithStack_WritesStampMessageSiteStackThenABlankLine +at ", text)
    Assert.EndsWith(Environment.NewLine & Environment.NewLine, text)
    File.Delete(logFile)
  End Sub

End Class
