' Event data that hands subscribers the AudioFileItem whose conversion attempt just ended, whether
' it succeeded, failed validation or threw, so they can read its result fields.
Imports AudioConverterHelper

Public Class AudioConversionEventArgs
  Inherits EventArgs

  Private _AudioItem As AudioConverterHelper.AudioFileItem
  Public Property AudioItem() As AudioConverterHelper.AudioFileItem
    Get
      Return _AudioItem
    End Get
    Set(value As AudioConverterHelper.AudioFileItem)
      _AudioItem = value
    End Set
  End Property

  Public Sub New(ByVal AItem As AudioConverterHelper.AudioFileItem)

    Try
      _AudioItem = AItem
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

  End Sub
End Class
