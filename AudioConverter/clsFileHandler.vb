Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports AudioConverterHelper


''' <summary>
''' Files can be queued from any thread, and one background thread converts them one at a time.
''' Both events are raised on that background thread, so handlers must marshal any work on
''' controls to the UI thread.
''' </summary>
Public Class clsFileHandler
  Implements IDisposable

#Region "Private Member Variables"

Private m_Done As Boolean = False
Private m_Disposed As Boolean = False
''' <summary>
''' Cleared at the start of each file, so an abort affects only the file in progress.
''' </summary>
Private m_AbortFile As Boolean = False
Private m_FileLock As New Object
Private m_FileThread As Thread = Nothing
''' <summary>
''' Each Set releases a single WaitOne and then resets, so several Sets made before a wait
''' collapse into one wake.
''' </summary>
Private m_FileSignal As AutoResetEvent = Nothing
Private m_FileQueue As Queue(Of AudioFileItem) = Nothing

#End Region

#Region "Public Events"

Public Event AudioFileActive(sender As Object, e As ActiveFileEventArgs)
Public Event AudioFileConverted(sender As Object, e As AudioConversionEventArgs)

#End Region

#Region "Public Methods"

''' <summary>
''' The Constructor for the File Handler object
''' </summary>
''' <remarks></remarks>
Public Sub New()

  Try
    m_Done = False
    m_Disposed = False
    m_AbortFile = False
    m_FileSignal = New AutoResetEvent(False)
    m_FileQueue = New Queue(Of AudioFileItem)
  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
  End Try
End Sub


''' <summary>
''' The Dispose function will allow resources to be cleaned up.
''' </summary>
''' <remarks></remarks>
Public Sub Dispose() Implements IDisposable.Dispose
  Try

    If m_Disposed = False Then

      '1. We only want to cleanup once.
      m_Disposed = True

      '2. Cleanup Sender and Receiver
      StopConvertingFiles()

      '3. Dereference File Queue
      m_FileQueue = Nothing
      m_FileSignal = Nothing
      m_FileLock = Nothing

    End If

  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
  End Try
End Sub


''' <summary>
''' The AbortCurrentFile will abort the current file operation.  The file operation
''' will be aborted to allow the program to quickly shutdown.
''' </summary>
''' <remarks></remarks>
Public Sub AbortCurrentFile()
  Try

    m_AbortFile = True

  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
  End Try
End Sub

''' <summary>
''' The AddAudioFileItem may be called to externally add an item to the Audio files to convert.
''' </summary>
''' <param name="AudioItem"></param>
''' <returns></returns>
''' <remarks></remarks>
Public Function AddAudioFileItem(AudioItem As AudioFileItem) As Boolean
  Try

    AddAudioFileItem = False

    ' After Dispose the lock and queue are Nothing, so adding an item fails inside the Try and
    ' returns False.
    If AudioItem IsNot Nothing Then

      '1. Now add the item to the queue
      SyncLock m_FileLock

        ' The signal is set after every enqueue. If the worker is busy converting, its next
        ' WaitOne returns at once, so an item added during a conversion is never left waiting.
        m_FileQueue.Enqueue(AudioItem)
        m_FileSignal.Set()
        AddAudioFileItem = True
      End SyncLock

    End If

    Return AddAudioFileItem

  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
    Return AddAudioFileItem

  End Try

End Function

''' <summary>
''' The AddCommandLineFiles method should be called when the 
''' Application starts.  It adds all the files from the Command Line
''' into the file Queue.  Notice that a folder name on the command line
''' is passed into the application from Explorer.
''' 
''' It is ok to start this program using explorer, and passing it
''' a list of files and/or folders.
''' </summary>
''' <param name="CommandArgs">The Command Line Arguments passed into the program</param>
''' <param name="ProcessSettings">The Processing settings to use during audio processing</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function AddCommandLineFiles(ByVal CommandArgs As ReadOnlyCollection(Of String), ByVal ProcessSettings As String) As Boolean
  Try

    Dim iCount As Integer
    Dim Item As AudioFileItem = Nothing
    ' Starts as True and becomes False if any item could not be queued; the remaining items are
    ' still tried. A Nothing or empty argument list returns True.
    AddCommandLineFiles = True

    If CommandArgs IsNot Nothing Then

      If CommandArgs.Count > 0 Then

        For iCount = 0 To CommandArgs.Count - 1

          Item = New AudioFileItem
          ' Arguments are not checked here. Folders, missing files and relative paths are
          ' handled per item when the item is converted.
          Item.SrcFile = CommandArgs.Item(iCount)
          Item.ProcessSettings = ProcessSettings

          '1. Now add the item to the queue
          If Me.AddAudioFileItem(Item) = False Then
            AddCommandLineFiles = False
          End If
        Next

      End If

    End If

  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
    Return False

  End Try

End Function


''' <summary>
''' The ClearAllItems will clear all current audio items.  This function
''' should not be called externally when the file handler thread is running.
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
Public Function ClearAllItems() As Boolean
  Try

    SyncLock m_FileLock
      If m_FileQueue IsNot Nothing Then
        m_FileQueue.Clear()
      End If
    End SyncLock

    Return True

  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
    Return False
  End Try
End Function


''' <summary>
''' The StartConvertingFiles will cause the file handler to start
''' converting audio files.
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
Public Function StartConvertingFiles() As Boolean
  Try
    ' Cleared so a handler that was stopped earlier can be started again.
    m_Done = False

    Dim bThreadActive As Boolean = False

    If m_FileThread IsNot Nothing Then
      If m_FileThread.IsAlive Then
        bThreadActive = True
      End If
    End If

    ' A live thread is either waiting or converting, and a Set is enough to make it drain the
    ' queue again.
    If bThreadActive = True Then
      '2. Set Signal so the Thread starts
      m_FileSignal.Set()
    Else
      '3. Reset Signal
      m_FileSignal.Reset()
      ' The signal is reset and then set once, so the new thread has exactly one pending wake
      ' whether or not it has reached WaitOne yet.
      m_FileThread = New Thread(New ThreadStart(AddressOf ConvertAudioFiles))
      m_FileThread.Start()

      '3. Set Signal so the Thread starts
      m_FileSignal.Set()

    End If

    Return True

  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
    StartConvertingFiles = False
  Finally

  End Try

End Function


''' <summary>
''' The StopConvertingFiles will cause the file handler MainThread to stop
''' its activities
''' </summary>
''' <remarks></remarks>
Public Sub StopConvertingFiles()
  Try

    '1. Indicate that the thread will stop running
    m_Done = True

    '2. Clear All Items in the queue
    ClearAllItems()

    '3. Stop the Current File from Converting
    AbortCurrentFile()

    '4. If the thread is sleeping, then wakeup the thread to process the signal
    m_FileSignal.Set()

    '5. Now, wait for the thread to die
    If m_FileThread IsNot Nothing Then


      ' Messages are pumped while waiting so that worker events calling back onto the UI thread
      ' can finish. A plain Join here could block forever on such a call.
      While (m_FileThread.IsAlive = True)

        '1. Interrupt The Thread if it is processing stuff
        AbortCurrentFile()

        '2. Allow the rest of the program to continue running while we want for the thread
        ' to stop processing
        Thread.Sleep(50)
        Application.DoEvents()

      End While

    End If

    '3. Dereference the thread object
    m_FileThread = Nothing

  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
  End Try

End Sub

#End Region

#Region "Private Methods"

''' <summary>
''' This method is launched as a private thread.  It is resonsible for
''' launching new file conversions, and reporting on the status of file
''' conversions.
''' </summary>
''' <remarks></remarks>
Private Sub ConvertAudioFiles()

  Try

    Dim AudioItem As AudioFileItem = Nothing
    Dim bQueueEmpty As Boolean = False
    ' One worker is reused for every file this thread converts.
    Dim Worker As New ConversionWorker

    While (m_Done = False)

      '1. Wait for a file to get added to the Queue
      m_FileSignal.WaitOne()

      ' A wake from StopConvertingFiles exits here without touching the queue.
      If m_Done Then
        Exit Sub
      End If

      '2. Now start processing the next files in the queue.
      '   We keep processing files until the queue is empty, and then
      '   only launch 1 thread at a time.  This is done to minimize the
      '   number of threads that this program will start.
      '
      bQueueEmpty = False
      ' Everything queued is drained before waiting again, because several Sets may have
      ' collapsed into a single wake.
      While (bQueueEmpty = False) And (m_Done = False)

        '3. Check for next file to play
        AudioItem = Nothing
        SyncLock m_FileLock

          If m_FileQueue IsNot Nothing Then
            If m_FileQueue.Count > 0 Then
              AudioItem = m_FileQueue.Dequeue
            End If
          End If

        End SyncLock

        '4. Convert the file
        If (m_Done = False) And (AudioItem IsNot Nothing) Then
          ' The conversion runs outside the lock, so new files can be queued during a long
          ' conversion.
          ConvertSingleFile(Worker, AudioItem)
        End If

        SyncLock m_FileLock

          If m_FileQueue IsNot Nothing Then
            If m_FileQueue.Count = 0 Then
              bQueueEmpty = True
            End If
          Else
            ' A queue that is Nothing is treated as empty.
            bQueueEmpty = True
          End If

        End SyncLock

      End While

    End While

  Catch ex As ThreadAbortException
    '1. The thread has been told to stop by the MainForm
  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
  End Try

End Sub

''' <summary>
''' The ConvertSingleFile method is used to invoke the file convert
''' on a single file.  It also handles any errors that may occur during
''' a single file conversion.
''' </summary>
''' <param name="WorkerItem"></param>
''' <param name="AudioItem">The Audio File to convert</param>
''' <remarks></remarks>
Private Sub ConvertSingleFile(ByRef WorkerItem As ConversionWorker,
                              ByRef AudioItem As AudioFileItem)

  Try

    '1. Start each conversion by clearing the Abort File flag.
    m_AbortFile = False

    '2. Clear Processing Info
    AudioItem.WasConverted = False

    '3. Validate the Source File is specified
    Dim sSrcFile As String = AudioItem.SrcFile
    ' Each early exit still raises AudioFileConverted from the Finally block, with WasConverted
    ' False and ResultMsg explaining why.
    If Len(sSrcFile) = 0 Then
      AudioItem.ResultMsg = "Source File is not specified"
      Exit Sub
    End If

    '4. Validate that the path is Good
    If Path.IsPathRooted(sSrcFile) = False Then
      ' A relative path resolves against the current directory at conversion time. The full path
      ' is stored back so the events report it.
      sSrcFile = Path.GetFullPath(sSrcFile)
      AudioItem.SrcFile = sSrcFile
    End If

    '5. Validate that the file exists
    If File.Exists(sSrcFile) = False Then
      ' A folder passed on the command line is reported as an error, not expanded into its
      ' files.
      If Directory.Exists(sSrcFile) Then
        '1. The file is really a directory
        AudioItem.ResultMsg = "Source File cannot be a directory"
      Else
        AudioItem.ResultMsg = "Source File could not be found"
      End If
      Exit Sub
    End If

    '6. Get the appropriate Dst File name for this conversion
    Dim sDstFile As String = GetDstFileName(sSrcFile, AudioItem.ProcessSettings)
    If Len(sDstFile) = 0 Then
      AudioItem.ResultMsg = "Unable to determine Destination File"
      Exit Sub
    End If
    AudioItem.DstFile = sDstFile

    '7. Send an Event that a File is now active
    RaiseEvent AudioFileActive(Me, New ActiveFileEventArgs(sSrcFile))

    '8. Now invoke the method to convert the Audio file
    WorkerItem.PerformULawConversion(AudioItem,
                                     m_AbortFile)

  Catch ex As ThreadAbortException
    'Do nothing we expect this
  Catch ex As Exception
    AudioItem.ResultMsg = ex.Message
    Trace.WriteLine(ex.ToString)
  Finally
    '9. Indicate that the File Conversion is finished
    RaiseEvent AudioFileConverted(Me, New AudioConversionEventArgs(AudioItem))
  End Try

End Sub

''' <summary>
''' This function is responsible for generating the destination file name
''' from the source file name.  Some logic is used to make a proper file name
''' out of the source file name.
''' </summary>
''' <param name="SrcFile">The Source File Name</param>
''' <param name="ProcessSettings">The Audio processing to perform on the file</param>
''' <returns></returns>
''' <remarks></remarks>
Private Function GetDstFileName(ByVal SrcFile As String, ByVal ProcessSettings As String) As String

  Dim sFilePath As String = ""
  Dim sFileName As String
  Dim sData As String

  Try

    GetDstFileName = ""

    If Len(SrcFile) > 0 Then

      '1. Get the Original File Path of the Source File
      sFilePath = Path.GetDirectoryName(SrcFile)

      '2. Get the File Name, without the Extension
      sFileName = Path.GetFileNameWithoutExtension(SrcFile)

      '3. If we have a path and a file Name, then process Destination file name
      If (Len(sFilePath) > 0) And (Len(sFileName) > 0) Then

        '4. Add A processing Ext
        sData = sFileName & "-uLaw"

        '5. If this file has been processed, then add the "P" flag to the file name
        If (Len(ProcessSettings) > 0) Then
          sData = sData & "P"
        End If

        '6. Add the default Extension to the file name
        sData = sData & ".wav"

        '7. Now combine file path and file name together to make a legal Path\File name
        GetDstFileName = System.IO.Path.Combine(sFilePath, sData)

      End If

    End If

    Return GetDstFileName

  Catch ex As ThreadAbortException
    Return GetDstFileName
  Catch ex As Exception
    Trace.WriteLine(ex.ToString)
    Return GetDstFileName
  End Try

End Function

#End Region

End Class
