Imports AudioConverterHelper

Module modGlobal
    ''' <summary>
    ''' The form uses this in Load and on close. If it is Nothing, those calls throw and are only
    ''' traced.
    ''' </summary>
    Public AudioFileHandler As clsFileHandler
    ''' <summary>
    ''' When empty, the Process Audio check is hidden.
    ''' </summary>
    Public PROCESS_SETTINGS As String = ""
End Module
