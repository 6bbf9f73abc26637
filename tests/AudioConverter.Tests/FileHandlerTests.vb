Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IO
Imports AudioConverterHelper
Imports Xunit

''' <summary>
''' xUnit builds a new instance for each test, so every test starts with its own empty handler and
''' lists.
''' </summary>
Public Class FileHandlerTests

  Private ReadOnly m_Events As New List(Of String)
  Private ReadOnly m_Converted As New List(Of AudioFileItem)
  Private ReadOnly m_Handler As New clsFileHandler

  Public Sub New()
    ' Both handlers add under one lock because the test reads the lists while conversion may still
    ' be reporting; m_Converted gets only items from AudioFileConverted.
    AddHandler m_Handler.AudioFileActive, Sub(sender, e) SyncLockAdd("Active " & Path.GetFileName(e.FileName), Nothing)
    AddHandler m_Handler.AudioFileConverted, Sub(sender, e) SyncLockAdd("Converted " & Path.GetFileName(e.AudioItem.SrcFile), e.AudioItem)
  End Sub

  Private Sub SyncLockAdd(eventText As String, item As AudioFileItem)
    SyncLock m_Events
      m_Events.Add(eventText)
      If item IsNot Nothing Then m_Converted.Add(item)
    End SyncLock
  End Sub

  Private Shared Function Args(ParamArray files() As String) As ReadOnlyCollection(Of String)
    Return New ReadOnlyCollection(Of String)(files)
  End Function

  <Fact>
  Public Sub QueuedFiles_AreConvertedOneByOneBesideTheirSource_FailuresAreReported()
    Dim folder As String = NewFolder()
    Dim a As String = MakeWave(folder, "a.wav")
    Dim b As String = MakeWave(folder, "b.wav")
    ' The folder itself and a path that does not exist are queued beside a real file; the second
    ' call has non-empty settings, which adds a P to b's destination name.
    m_Handler.AddCommandLineFiles(Args(a, folder, Path.Combine(folder, "missing.wav")), "")
    m_Handler.AddCommandLineFiles(Args(b), "norm")

    m_Handler.StartConvertingFiles()
    WaitUntil(Function() m_Converted.Count = 4)
    m_Handler.Dispose()

    ' Only a.wav and b.wav raise Active; the directory and the missing file are reported as
    ' converted with an error, and queue order holds across both calls.
    Assert.Equal({"Active a.wav", "Converted a.wav", "Converted " & Path.GetFileName(folder),
                  "Converted missing.wav", "Active b.wav", "Converted b.wav"}, m_Events)
    Assert.True(m_Converted(0).WasConverted)
    Assert.Equal(Path.Combine(folder, "a-uLaw.wav"), m_Converted(0).DstFile)
    Assert.True(File.Exists(m_Converted(0).DstFile))
    Assert.Equal("Source File cannot be a directory", m_Converted(1).ResultMsg)
    Assert.Equal("Source File could not be found", m_Converted(2).ResultMsg)
    Assert.True(m_Converted(3).WasConverted)
    Assert.Equal(Path.Combine(folder, "b-uLawP.wav"), m_Converted(3).DstFile)
  End Sub

  <Fact>
  Public Sub StopConvertingFiles_DuringALongConversion_ReturnsAndReportsTheFileAborted()
    m_Handler.AddCommandLineFiles(Args(MakeEndlessWave(NewFolder())), "")
    m_Handler.StartConvertingFiles()
    WaitUntil(Function() m_Events.Count = 1)

    ' The assertions follow without waiting, so the abort must be reported before
    ' StopConvertingFiles returns.
    m_Handler.StopConvertingFiles()

    Assert.Equal({"Active endless.wav", "Converted endless.wav"}, m_Events)
    Assert.False(m_Converted(0).WasConverted)
    Assert.Equal("File conversion was aborted", m_Converted(0).ResultMsg)
  End Sub

End Class
