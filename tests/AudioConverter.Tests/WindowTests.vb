Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports AudioConverterHelper
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit

''' <summary>
''' What the window does, with frmMain and clsFileHandler joined by MyApplication_Startup. The settings
''' these tests change are put back afterwards.
''' </summary>
Public Class WindowTests
  Implements IDisposable

  ''' <summary>
  ''' Every setting that starting, using or closing the window can write; each is recorded in the
  ''' constructor and put back in Dispose.
  ''' </summary>
  Private Shared ReadOnly SettingKeys() As String = {REG_KEY_PROCESS_AUDIO, REG_KEY_MAIN_LEFT, REG_KEY_MAIN_TOP,
                                                     REG_KEY_MAIN_WIDTH, REG_KEY_MAIN_HEIGHT, REG_KEY_MAIN_STATE}
  ''' <summary>
  ''' Returned by GetSetting when no value is stored, so a missing setting can be told apart from a
  ''' stored one.
  ''' </summary>
  Private Const Unset As String = "(unset)"
  Private ReadOnly m_SavedSettings As New Dictionary(Of String, String)
  Private ReadOnly m_Folder As String = NewFolder()
  Private m_Form As frmMain

  ''' <summary>Runs the application's Startup handler the way Run does, without its message loop.</summary>
  Private Class TestApplication
    Inherits Global.AudioConverter.My.MyApplication

    Friend Sub Start()
      ' Raising Startup runs MyApplication_Startup, which attaches the log listeners, reads the
      ' processing settings and puts a new clsFileHandler in AudioFileHandler.
      OnStartup(New StartupEventArgs(New ReadOnlyCollection(Of String)({})))
    End Sub
  End Class

  Public Sub New()
    For Each key As String In SettingKeys
      m_SavedSettings(key) = Interaction.GetSetting("AudioConverter", REG_KEY_SETTINGS, key, Unset)
    Next
    ' Local application data, for this process and the programs it starts.
    Environment.SetEnvironmentVariable("XDG_DATA_HOME", m_Folder)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The window is closed first, because closing it writes its bounds and check state, which the
    ' loop below then overwrites with the saved values.
    If m_Form IsNot Nothing Then m_Form.Close()
    For Each key As String In SettingKeys
      If m_SavedSettings(key) <> Unset Then
        Interaction.SaveSetting("AudioConverter", REG_KEY_SETTINGS, key, m_SavedSettings(key))
      ElseIf Interaction.GetSetting("AudioConverter", REG_KEY_SETTINGS, key, Unset) <> Unset Then
        Interaction.DeleteSetting("AudioConverter", REG_KEY_SETTINGS, key)
      End If
    Next
  End Sub

  ''' <summary>Where the log goes: local application data is this test's folder.</summary>
  Private ReadOnly Property LogFile As String
    Get
      ' Matches the folder and file name MyApplication_Startup builds under local application
      ' data.
      Return Path.Combine(m_Folder, "Nortavio/AudioConverter/AudioConverter.log")
    End Get
  End Property

  Private Function StartWindow() As frmMain
    ' Closing the earlier window saves its state, which the next window reads back when it loads.
    If m_Form IsNot Nothing Then m_Form.Close()
    Call New TestApplication().Start()
    ' Startup also queued the test host's own arguments as files.
    AudioFileHandler.ClearAllItems()
    m_Form = New frmMain()
    m_Form.Show()
    Return m_Form
  End Function

  Private Sub Queue(ParamArray files() As String)
    ' Empty settings, so destination names get no P.
    AudioFileHandler.AddCommandLineFiles(New ReadOnlyCollection(Of String)(files), "")
  End Sub

  ''' <summary>Raises the list's DragDrop event with a FileDrop of these paths.</summary>
  Private Sub Drop(ParamArray files() As String)
    Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
    ' OnDragDrop is protected, so it is called by reflection; it raises DragDrop, running the
    ' form's own handler as a real drop would.
    GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_Form.lv1, {e})
  End Sub

  Private Function Row(index As Integer) As String
    Return String.Join("|", m_Form.lv1.Items(index).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))
  End Function

  Private Shared Function StartExe(home As String, ParamArray files() As String) As Process
    Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AudioConverter.exe")
    ' Each path is quoted so one with spaces stays a single argument.
    Dim info As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", files.Select(Function(f) """" & f & """")))
    info.UseShellExecute = False
    info.EnvironmentVariables("HOME") = home
    Return Process.Start(info)
  End Function

  <Fact>
  Public Sub BuiltExe_ConvertsTheFilesOnItsCommandLine_AndOpensItsLog()
    Dim a As String = MakeWave(m_Folder, "a.wav")
    Dim b As String = MakeWave(m_Folder, "b.wav")
    Using window As Process = StartExe(m_Folder, a, b)
      ' Files convert one at a time in queue order, so b's output means a was handled first; the P
      ' shows processing settings were active.
      WaitUntil(Function() File.Exists(Path.Combine(m_Folder, "b-uLawP.wav")))
      window.Kill()
    End Using
    Assert.True(File.Exists(Path.Combine(m_Folder, "a-uLawP.wav")))
    Assert.True(File.Exists(LogFile))
  End Sub

  <Fact>
  Public Sub Startup_OpensTheLogForStampedTraceMessages()
    StartWindow()
    Trace.WriteLine("traced by the test")
    ' ReadWrite sharing is needed because the application's writer still holds the log open for
    ' append; AutoFlush has already written the line.
    Using reader As New StreamReader(New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
      Assert.Matches("\d\d/\d\d/\d{4} \d\d:\d\d:\d\d  traced by the test\r?\n$", reader.ReadToEnd())
    End Using
  End Sub

  <Fact>
  Public Sub SecondStart_HandsItsFilesToTheRunningWindow()
    Dim c As String = MakeWave(m_Folder, "c.wav")
    Using first As Process = StartExe(m_Folder)
      ' The log is created early in Startup; the pause gives the first instance time to finish
      ' starting before the second launch.
      WaitUntil(Function() File.Exists(LogFile))
      Threading.Thread.Sleep(1000)
      Using second As Process = StartExe(m_Folder, c)
        ' The second launch exits because the running instance takes its command line through
        ' StartupNextInstance.
        Assert.True(second.WaitForExit(10000))
      End Using
      ' StartupNextInstance queued c.wav with the active settings, hence the P.
      WaitUntil(Function() File.Exists(Path.Combine(m_Folder, "c-uLawP.wav")))
      Assert.False(first.HasExited)
      first.Kill()
    End Using
    Assert.True(File.Exists(Path.Combine(m_Folder, "c-uLawP.wav")))
  End Sub

  <Fact>
  Public Sub Results_AreListedGreenWhenConvertedAndRedWhenFailed()
    StartWindow()
    Queue(MakeWave(m_Folder, "a.wav"), Path.Combine(m_Folder, "missing.wav"))
    WaitUntil(Function() m_Form.lv1.Items.Count = 2)

    Assert.Equal("a.wav|a-uLaw.wav|Conversion Complete", Row(0))
    Assert.Equal(Color.ForestGreen, m_Form.lv1.Items(0).SubItems(2).ForeColor)
    ' A file that could not be found has an empty destination column and its message after FAILED.
    Assert.Equal("missing.wav||FAILED - Source File could not be found", Row(1))
    Assert.Equal(Color.Firebrick, m_Form.lv1.Items(1).SubItems(2).ForeColor)
    Assert.Equal("", m_Form.StatusLabelMain.Text)
  End Sub

  <Fact>
  Public Sub DroppedFiles_AreQueuedWithTheProcessAudioCheck()
    StartWindow()
    m_Form.chkProcess.Checked = True
    ' The check is read when files are dropped, so a and b get P and c, dropped after unchecking,
    ' does not.
    Drop(MakeWave(m_Folder, "a.wav"), MakeWave(m_Folder, "b.wav"))
    WaitUntil(Function() m_Form.lv1.Items.Count = 2)
    m_Form.chkProcess.Checked = False
    Drop(MakeWave(m_Folder, "c.wav"))
    WaitUntil(Function() m_Form.lv1.Items.Count = 3)

    Assert.Equal("a.wav|a-uLawP.wav|Conversion Complete", Row(0))
    Assert.Equal("b.wav|b-uLawP.wav|Conversion Complete", Row(1))
    Assert.Equal("c.wav|c-uLaw.wav|Conversion Complete", Row(2))
  End Sub

  <Fact>
  Public Sub ProcessAudioCheck_ShowsOnlyWithSettings_AndItsStateIsSavedForTheNextStart()
    StartWindow().chkProcess.Checked = True
    Assert.True(m_Form.chkProcess.Visible)
    m_Form.chkProcess.Checked = False
    ' StartWindow closes the previous window, which saves the unchecked state that the new window
    ' loads.
    Assert.False(StartWindow().chkProcess.Checked)

    Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, SettingsHelper.SETTINGS_FILE)
    Dim shipped As String = File.ReadAllText(ini)
    Try
      ' An empty settings file leaves no processing settings, so the check is hidden; the shipped
      ' file is put back in Finally.
      File.WriteAllText(ini, "")
      Assert.False(StartWindow().chkProcess.Visible)
    Finally
      File.WriteAllText(ini, shipped)
    End Try
  End Sub

  <Fact>
  Public Sub ClearList_EmptiesTheList()
    StartWindow()
    Queue(Path.Combine(m_Folder, "missing.wav"))
    WaitUntil(Function() m_Form.lv1.Items.Count = 1)

    m_Form.cmdClearList.PerformClick()

    ' Checked right after the click with no wait, so the list is emptied synchronously.
    Assert.Equal(0, m_Form.lv1.Items.Count)
  End Sub

  <Fact>
  Public Sub Stop_EmptiesTheQueueAndAbortsTheFileBeingConverted()
    StartWindow()
    ' The endless file is first, so a.wav stays queued behind it.
    Queue(MakeEndlessWave(m_Folder), MakeWave(m_Folder, "a.wav"))
    WaitUntil(Function() m_Form.StatusLabelMain.Text = "Conversion in progress : endless.wav")

    m_Form.cmdStop.PerformClick()
    WaitUntil(Function() m_Form.lv1.Items.Count = 1)
    ' The pause and DoEvents give a.wav time to show up if Stop had left it queued.
    Threading.Thread.Sleep(1000)
    Application.DoEvents()

    Assert.Equal(1, m_Form.lv1.Items.Count)
    Assert.Equal("endless.wav||FAILED - File conversion was aborted", Row(0))
    Assert.Equal("", m_Form.StatusLabelMain.Text)
  End Sub

  <Fact>
  Public Sub Closing_StopsTheConverterAndTheNextWindowOpensWithItsBounds()
    Dim reported As New List(Of AudioFileItem)
    ' These bounds are saved when the window closes and read by the next one.
    StartWindow().Bounds = New Rectangle(40, 30, 800, 500)
    AddHandler AudioFileHandler.AudioFileConverted, Sub(sender, e) reported.Add(e.AudioItem)
    Queue(MakeEndlessWave(m_Folder))
    WaitUntil(Function() m_Form.StatusLabelMain.Text <> "")

    m_Form.Close()

    ' Close must stop the converter and report the aborted file before it returns.
    Assert.Equal("File conversion was aborted", reported.Single().ResultMsg)
    Assert.Equal(New Rectangle(40, 30, 800, 500), StartWindow().Bounds)
  End Sub

End Class
