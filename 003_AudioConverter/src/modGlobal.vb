Module modGlobal

  ''' <summary>
  ''' Read by GetActiveSettings on every launch. Empty means files are queued without processing
  ''' settings.
  ''' </summary>
  Public PROCESS_SETTINGS As String = ""

  Public AudioFileHandler As clsFileHandler

End Module
