Module modGlobal

  ''' <summary>
  ''' Read by GetActiveSettings on every launch. Empty means files are queued without processing
  ''' settings.
  ''' When empty, the Process Audio check is hidden.
  ''' </summary>
  Public PROCESS_SETTINGS As String = ""

  ''' <summary>
  ''' The form uses this in Load and on close. If it is Nothing, those calls throw and are only
  ''' traced.
  ''' </summary>
  Public AudioFileHandler As clsFileHandler

End Module
