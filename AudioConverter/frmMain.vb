' Runs the main window, where files dropped on the list view are wrapped in AudioFileItem objects
' and queued on the shared AudioFileHandler for conversion. On load it restores the window from
' the registry, sets up controls, subscribes to the handler's active and converted events and
' starts the handler; on closing it stops, unsubscribes and disposes the handler. Handler events
' may come from other threads, so AddListItem and UpdateStatusBar re-post themselves to the UI
' thread. m_FormClosing is shared by all handlers so that input and handler events are ignored
' once shutdown begins.
Imports AudioConverter.modGlobal

Public Class frmMain
    ''' <summary>
    ''' True once shutdown has started; every UI and handler callback checks it before touching
    ''' controls or the registry.
    ''' </summary>
    Private m_FormClosing As Boolean = False

    ''' <summary>
    ''' Used by BeginInvoke so a method can call itself again on the thread that owns the control.
    ''' </summary>
    Private Delegate Sub AddListItemDelegate(ByVal AudioItem As AudioConverterHelper.AudioFileItem)
    Private Delegate Sub UpdateStatusBarDelegate(ByVal StatusMsg As String)

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.AudioFileIcon
            Me.Text = My.Application.Info.Title

            'Get saved window settings...
            SizeFromRegistry()

            'Setup the main form...
            SetupForm()

            'Setup the file handler...
            AddHandler AudioFileHandler.AudioFileActive, AddressOf DisplayActiveEvent
            ' Both events are attached before the handler is started, so events from the first
            ' conversion already have a subscriber.
            AddHandler AudioFileHandler.AudioFileConverted, AddressOf DisplayConversionEvent

            'Start watching our audio folder for files...
            AudioFileHandler.StartConvertingFiles()

        Catch ex As Exception
            ' A load failure is only traced; the form still opens, possibly without the handler
            ' running.
            Trace.WriteLine(ex.ToString())
        Finally
            ' Cleared in Finally so a load error cannot leave the form refusing all input.
            m_FormClosing = False
        End Try
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' A repeated closing request after shutdown has begun is cancelled, so the handler is
            ' stopped and disposed only once.
            If m_FormClosing Then
                e.Cancel = True
                Return
            End If
            ' Set before teardown so handler events raised during StopConvertingFiles return early
            ' instead of updating controls.
            m_FormClosing = True

            'Shutdown our audio file handler...
            AudioFileHandler.StopConvertingFiles()
            RemoveHandler AudioFileHandler.AudioFileActive, AddressOf DisplayActiveEvent
            RemoveHandler AudioFileHandler.AudioFileConverted, AddressOf DisplayConversionEvent
            AudioFileHandler.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            'Persist window state to registry...
            If Me.WindowState <> FormWindowState.Minimized Then
                'Save the window state...
                SaveStringToReg(REG_KEY_MAIN_STATE, Me.WindowState)
                ' Maximized saves only the state, keeping the last normal bounds; minimized saves
                ' nothing, so the window never reopens minimized.
                If Me.WindowState <> FormWindowState.Maximized Then
                    SaveStringToReg(REG_KEY_MAIN_LEFT, Me.Left)
                    SaveStringToReg(REG_KEY_MAIN_TOP, Me.Top)
                    SaveStringToReg(REG_KEY_MAIN_WIDTH, Me.Width)
                    SaveStringToReg(REG_KEY_MAIN_HEIGHT, Me.Height)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmMain_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Try
            ' A width of -2 sizes the column to its content and header; as the last column it also
            ' fills the remaining width.
            lv1.Columns(chStatus.Index).Width = -2
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub chkProcess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProcess.CheckedChanged
        Try
            If Not m_FormClosing Then
                ' Not saved during shutdown, when control changes do not reflect the user's
                ' choice.
                SaveBoolToReg(REG_KEY_PROCESS_AUDIO, chkProcess.Checked)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdClearList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearList.Click
        Try
            If Not m_FormClosing Then
                lv1.Items.Clear()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        Try
            If Not m_FormClosing Then
                'Remove all waiting files...
                AudioFileHandler.ClearAllItems()

                'Abort current file...
                AudioFileHandler.AbortCurrentFile()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub lv1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lv1.DragDrop
        Try
            ' Drops that arrive during shutdown are ignored.
            If m_FormClosing Then Return

            'See if we got handed a file or folder drop...
            If e.Data.GetDataPresent(DataFormats.FileDrop, False) Then

                Dim AudioItem As AudioConverterHelper.AudioFileItem
                Dim SourceFiles() As String
                Dim index As Integer
                Dim process As Boolean

                'Get our file list...
                SourceFiles = DirectCast(e.Data.GetData(DataFormats.FileDrop, False), String())

                'Add our dropped file(s) to watch list...
                If SourceFiles IsNot Nothing AndAlso SourceFiles.Length > 0 Then

                    'Send this window to the front...
                    Me.BringToFront()
                    Me.Activate()
                    ' Lets the activation repaint before the possibly long loop of queuing files.
                    Application.DoEvents()

                    'Setup process flag total for this batch of files...
                    process = chkProcess.Checked

                    'Add files dropped into this batch...
                    For index = 0 To SourceFiles.Length - 1
                        AudioItem = New AudioConverterHelper.AudioFileItem()
                        AudioItem.SrcFile = SourceFiles(index)
                        ' The checkbox is read once per batch, so every file in one drop gets the
                        ' same setting; three files dropped while checked each get
                        ' PROCESS_SETTINGS, and unchecked each get an empty string.
                        AudioItem.ProcessSettings = IIf(process, PROCESS_SETTINGS, "")
                        ' Only queues the file; its list row appears later when the converted
                        ' event reaches AddListItem.
                        AudioFileHandler.AddAudioFileItem(AudioItem)
                    Next index
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub lv1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lv1.DragEnter
        Try
            ' Only file drops get the Copy cursor, so other dragged data shows no drop cursor and
            ' never reaches DragDrop.
            If e.Data.GetDataPresent(DataFormats.FileDrop, False) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub AddListItem(ByVal AudioItem As AudioConverterHelper.AudioFileItem)
        Dim strStatus As String = ""
        Dim strSrc As String = ""
        Dim strDst As String = ""
        Dim item As ListViewItem

        Try
            'This function may receive calls from different threads...
            If lv1.InvokeRequired Then
                ' Posts the same call to the UI thread and returns at once; the re-posted call
                ' passes this check and builds the row.
                lv1.BeginInvoke(New AddListItemDelegate(AddressOf AddListItem), AudioItem)
                Return
            End If

            If AudioItem IsNot Nothing Then
                'Get our source file ready to display...
                Try
                    ' If GetFileName throws, strSrc keeps the full path from the first assignment,
                    ' so the row still shows something.
                    strSrc = AudioItem.SrcFile
                    strSrc = System.IO.Path.GetFileName(strSrc)
                Catch ex As Exception
                End Try

                'Get our destination file ready to display...
                Try
                    strDst = AudioItem.DstFile
                    strDst = System.IO.Path.GetFileName(strDst)
                Catch ex As Exception
                End Try

                'Get our status ready to display...
                item = New ListViewItem(strSrc)
                ' Without this the sub-item colours set below would be overridden by the item's
                ' own style.
                item.UseItemStyleForSubItems = False
                If AudioItem.WasConverted Then
                    item.SubItems.Add(strDst)
                    item.SubItems.Add("Conversion Complete")
                    ' Sub-items are added in the order source, destination, status, so
                    ' chStatus.Index must be 2 for this to colour the status cell.
                    item.SubItems(chStatus.Index).ForeColor = Color.ForestGreen
                Else
                    item.SubItems.Add("")
                    Dim resMsg As String = AudioItem.ResultMsg
                    ' Len treats Nothing as 0; a ResultMsg of "Timeout" yields "FAILED - Timeout",
                    ' an empty one just "FAILED".
                    If Len(resMsg) = 0 Then
                        strStatus = "FAILED"
                    Else
                        strStatus = "FAILED - " & resMsg
                    End If
                    item.SubItems.Add(strStatus)
                    item.SubItems(chStatus.Index).ForeColor = Color.Firebrick
                End If

                'Add this item to our list...
                lv1.Items.Add(item)
                ' Scrolls the newest result into view.
                item.EnsureVisible()

                'Resize our status filed to fix largest item...
                lv1.Columns(chStatus.Index).Width = -2
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Shows the file now being converted; an empty FileName leaves fileStatus empty, which clears
    ''' the label in Finally.
    ''' </summary>
    Private Sub DisplayActiveEvent(ByVal sender As Object, ByVal e As ActiveFileEventArgs)
        Dim fileName As String = ""
        Dim fileStatus As String = ""

        Try
            If m_FormClosing Then Return

            'Got a new file active event...
            If Len(e.FileName) > 0 Then
                Try
                    'Get just filename...
                    fileName = System.IO.Path.GetFileName(e.FileName)
                Catch ex As Exception
                End Try

                ' Falls back to the full path when GetFileName threw or returned nothing, as for a
                ' path ending in a separator.
                If Len(fileName) = 0 Then
                    fileName = e.FileName
                End If

                'This one should be quick as we now have an event condition...
                fileStatus = "Conversion in progress : " & fileName
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs in Finally so the status bar is updated even after an error, but never during
            ' shutdown.
            If Not m_FormClosing Then
                UpdateStatusBar(fileStatus)
            End If
        End Try
    End Sub

    Private Sub DisplayConversionEvent(ByVal sender As Object, ByVal e As AudioConversionEventArgs)
        Try
            If Not m_FormClosing Then
                ' Clears the in-progress text before the finished row is added.
                UpdateStatusBar("")
                AddListItem(e.AudioItem)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function SetupForm() As Boolean
        Try
            StatusLabelMain.Text = ""
            StatusLabelMain.ForeColor = Color.Blue

            'Setup our main form...
            lv1.AllowDrop = True

            'Fill in our control labels...
            Dim msg As String = "Drag and drop files onto the list to perform audio conversions."
            ' With no processing settings the checkbox is hidden and its saved value is never
            ' loaded.
            If Len(PROCESS_SETTINGS) = 0 Then
                chkProcess.Visible = False
            Else
                chkProcess.Visible = True
                ' Setting Checked fires CheckedChanged, which writes the same value back to the
                ' registry because m_FormClosing is False during load.
                chkProcess.Checked = GetBoolFromReg(REG_KEY_PROCESS_AUDIO, REG_DEF_PROCESS_AUDIO)
                msg &= vbCrLf & "Enable the 'Process Audio' check to optimize audio levels."
            End If
            lblMsg.Text = msg

            Return True  'Everything worked!

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    Private Function SizeFromRegistry() As Boolean
        Dim Left, Top As Integer
        Try
            ' Set before the saved size is applied so that a stored size smaller than this is
            ' raised to the minimum.
            Me.MinimumSize = New Size(Me.Width, PanelControls.Height * 4)

            'Get saved form positions...
            Me.Width = GetStringFromReg(REG_KEY_MAIN_WIDTH, Me.Width)
            ' Registry strings are converted to Integer implicitly; the default position centres
            ' the form, e.g. a 1920-pixel screen and an 800-pixel form give (1920 - 800) / 2 =
            ' 560.
            Me.Height = GetStringFromReg(REG_KEY_MAIN_HEIGHT, Me.Height)
            Left = GetStringFromReg(REG_KEY_MAIN_LEFT, (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)
            Top = GetStringFromReg(REG_KEY_MAIN_TOP, (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)

            ' Only the top-left corner is checked against the primary screen; a saved Left of 2500
            ' on a 1920-wide screen resets to 0.
            If Left < 0 Or Left > Screen.PrimaryScreen.Bounds.Width Then Left = 0
            If Top < 0 Or Top > Screen.PrimaryScreen.Bounds.Height Then Top = 0

            Me.Left = Left
            Me.Top = Top
            ' The default 0 is FormWindowState.Normal.
            Me.WindowState = GetStringFromReg(REG_KEY_MAIN_STATE, 0)

            'Just in case a column got clobbered...
            lv1.Columns(chStatus.Index).Width = -2

            Return True ' We succeded
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Private Sub UpdateStatusBar(ByVal StatusMsg As String)
        Try
            If StatusStrip1.InvokeRequired Then
                ' Same re-posting pattern as AddListItem, since DisplayActiveEvent and
                ' DisplayConversionEvent may run off the UI thread.
                StatusStrip1.BeginInvoke(New UpdateStatusBarDelegate(AddressOf UpdateStatusBar), StatusMsg)
                Return
            End If

            'Show file activity...
            Me.StatusLabelMain.Text = StatusMsg

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


End Class
