' Appends timestamped lines to a text log file, either for an exception or for a plain message.
' Each write returns True on success and False when no file is set or the write throws. Both write
' methods share one lock, the append flag and the stack flag. Each one opens, writes, flushes and
' closes the file inside the lock, then turns appending back on.
#Region "Imports"

Option Strict On

Imports System.IO

#End Region

Public Class clsLogWriter
    Public Sub New()
        MyBase.New()
        Try
            m_Append = True
            m_LogFile = ""
            m_WriteStack = False
        Catch ex As Exception
        End Try
    End Sub
    Public Sub New(ByVal FileName As String)
        MyBase.New()
        Try
            m_Append = True
            m_LogFile = FileName
            m_WriteStack = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reset to True after each successful write, so False truncates the file only once. A failed
    ''' write leaves it unchanged.
    ''' </summary>
    Private m_Append As Boolean = True
    Public Property AppendFile() As Boolean
        Get
            Return m_Append
        End Get
        Set(ByVal Value As Boolean)
            m_Append = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty name turns logging off: both write methods return False without touching disk.
    ''' </summary>
    Private m_LogFile As String = ""
    Public Property LogFile() As String
        Get
            Return m_LogFile
        End Get
        Set(ByVal Value As String)
            m_LogFile = Value
        End Set
    End Property

    Private m_WriteStack As Boolean = False
    Public Property WriteStack() As Boolean
        Get
            Return m_WriteStack
        End Get
        Set(ByVal Value As Boolean)
            m_WriteStack = Value
        End Set
    End Property

    ''' <summary>
    ''' The lock belongs to this instance, so it only orders writes made through this same object.
    ''' </summary>
    Private FileLock As Object = New Object()
    Public Function WriteException(ByVal ex As System.Exception) As Boolean
        Dim WriteStr As String
        Dim sw As StreamWriter = Nothing

        '--ファイル関連の例外が発生しても無視
        Try
            If m_LogFile = "" Then Return False

            ' The backslashes make the slashes and colons literal, so the timestamp keeps this
            ' layout under any culture's separators.
            WriteStr = String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", Now)
            WriteStr = WriteStr & " " & ex.Message
            If (Not ex.TargetSite Is Nothing) Then
                WriteStr = WriteStr & " " & ex.TargetSite.DeclaringType.Name() & " " & ex.TargetSite.Name
            End If
            ' Fields are joined by single spaces: time, message, declaring type and method name,
            ' then the stack trace when enabled.
            If (m_WriteStack = True) AndAlso (Not ex.StackTrace Is Nothing) Then
                WriteStr = WriteStr & " " & ex.StackTrace
            End If

            SyncLock (FileLock)
                sw = New System.IO.StreamWriter(m_LogFile, m_Append)
                sw.WriteLine(WriteStr)
                ' With stack output on, a blank line follows each entry; WriteMessage does this
                ' too, though it writes no stack.
                If (m_WriteStack = True) Then sw.WriteLine("")
                sw.Flush()
                sw.Close()
                sw = Nothing
            End SyncLock
            m_Append = True
            Return True    '正常終了
        Catch writeEx As Exception
            Return False   '異常終了
        Finally
            SyncLock (FileLock)
                If (sw Is Nothing) = False Then sw.Close() : sw = Nothing
            End SyncLock
        End Try
    End Function

    Public Function WriteMessage(ByVal msgStr As String) As Boolean
        Dim WriteStr As String
        Dim sw As StreamWriter = Nothing

        '--ファイル関連の例外が発生しても無視
        Try
            If m_LogFile = "" Then Return False

            WriteStr = String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", Now)
            WriteStr = WriteStr & " " & msgStr

            SyncLock (FileLock)
                sw = New System.IO.StreamWriter(m_LogFile, m_Append)
                sw.WriteLine(WriteStr)
                If (m_WriteStack = True) Then sw.WriteLine("")
                sw.Flush()
                sw.Close()
                sw = Nothing
            End SyncLock
            m_Append = True
            Return True    '正常終了
        Catch ex As Exception
            Return False   '異常終了
        Finally
            SyncLock (FileLock)
                ' Closes a writer left open when WriteLine or Flush threw before Close ran.
                If (sw Is Nothing) = False Then sw.Close() : sw = Nothing
            End SyncLock
        End Try
    End Function

End Class
