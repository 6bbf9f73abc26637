''' <summary>
''' Carries the full source path of the file that has just started. It is raised on the conversion
''' thread.
''' </summary>
Public Class ActiveFileEventArgs
  Inherits EventArgs


  '**************************************************
  '1. Private Data
  Private _FileName As String = ""


  '**************************************************
  '2. Public Properties

  ''' <summary>
  ''' This is the Source File name that is currently being converted.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property FileName() As String
    Get
      Return _FileName
    End Get
    Set(ByVal Value As String)
      _FileName = Value
    End Set
  End Property

  ''' <summary>
  ''' The Constructor for an Active File Event Args Object
  ''' </summary>
  ''' <param name="ItemName"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal ItemName As String)

    Try
      _FileName = ItemName
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub
End Class
