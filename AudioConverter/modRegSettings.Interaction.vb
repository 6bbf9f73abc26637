Partial Module modRegSettings

    ''' <summary>
    ''' Values are stored per user under the application title and this section, so changing the
    ''' title, this section or the key names below leaves earlier saved values unread.
    ''' </summary>
    Public Const REG_KEY_SETTINGS As String = "Settings"

    ' each of these constant strings represent a specific main application
    Public Const REG_KEY_MAIN_LEFT As String = "MainLeft"
    Public Const REG_KEY_MAIN_TOP As String = "MainTop"
    Public Const REG_KEY_MAIN_WIDTH As String = "MainWidth"
    Public Const REG_KEY_MAIN_HEIGHT As String = "MainHeight"
    Public Const REG_KEY_MAIN_STATE As String = "MainWinState"
    Public Const REG_KEY_PROCESS_AUDIO As String = "ProcessAudio"
    Public Const REG_DEF_PROCESS_AUDIO As Boolean = True

    Public Function GetBoolFromReg(ByVal KeyName As String, ByVal DefaultVal As Boolean) As Boolean
        Dim DefStr As String
        Dim Result As String
        Dim Setting As Boolean
        Try

            ' transform the default boolean value into a string
            DefStr = IIf(DefaultVal, "1", "0")

            'Fetch value from registry...
            Result = Trim(Interaction.GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, DefStr))
            ' Only a value that Val reads as 1 gives True; "True", "2" or an empty stored string
            ' all read as False.
            Setting = IIf(Val(Result) = 1, True, False)

            ' return the boolean retreived from the registry
            GetBoolFromReg = Setting

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

            ' return the parameter default value since an error occured
            GetBoolFromReg = DefaultVal
        End Try

    End Function

    Public Function GetStringFromReg(ByVal KeyName As String, ByVal DefaultStr As String) As String
        Dim Result As String
        Try
            ' Surrounding spaces are trimmed, so a saved string with leading or trailing spaces
            ' does not read back unchanged.
            Result = Trim(Interaction.GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, DefaultStr))
            GetStringFromReg = Result

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

            ' return the default string if an error occured
            GetStringFromReg = DefaultStr

        End Try
    End Function

    ''' <summary>
    ''' Failures are only traced, so callers must check for False to know the value was not stored.
    ''' </summary>
    Public Function SaveBoolToReg(ByVal KeyName As String, ByVal ItemValue As Boolean) As Boolean
        Dim SetStr As String

        Try

            'Save setting to the registry...
            SetStr = IIf(ItemValue, "1", "0")
            Interaction.SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, SetStr)

            ' return true since save successful
            SaveBoolToReg = True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

            ' return false since error occured
            SaveBoolToReg = False
        End Try

    End Function

    Public Function SaveStringToReg(ByVal KeyName As String, ByVal ItemStr As String) As Boolean
        Try

            'Save setting to the registry...
            Interaction.SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, ItemStr)

            ' return true since save successful
            SaveStringToReg = True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString())

            ' return false since error occured
            SaveStringToReg = False

        End Try

    End Function

End Module
