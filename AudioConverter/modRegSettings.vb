Option Explicit On
Option Strict On

Imports System.IO
Imports Microsoft.Win32
Imports AudioConverterHelper


''' <summary>
''' Settings live under one key in HKEY_CURRENT_USER. Every failure is traced and turned into False
''' or the caller's default, so callers never receive an exception from this module.
''' </summary>
Partial Module modRegSettings


  '2.  You can't write to Local Machine because we do not run as an Administrator.  All writes go to
  '    the Local User ONLY
  Private Const SETTING_ROOT As String = "Software\Nortavio\AudioConverter"


  ''' <summary>
  ''' This function can be called to set a setting in the registry.  It sets the setting in HKEY_CURRENT_USER area of
  ''' the registry.  The full key path will be: Software\Nortavio\AudioConverter\ParamName
  ''' </summary>
  ''' <param name="ParamName">Name of Setting to save</param>
  ''' <param name="Value">Value of the Setting to save</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function SaveSetting(ByVal ParamName As String, ByVal Value As Object) As Boolean
    Try

      Dim regKey As RegistryKey = Nothing

      SaveSetting = False

      ' CreateSubKey opens the key or creates the whole path if it is missing, so the first save
      ' for a user also creates the key.
      regKey = Registry.CurrentUser.CreateSubKey(SETTING_ROOT)
      ' Using closes the key whether SetValue succeeds or throws.
      Using regKey
        If (regKey Is Nothing) Then

        Else
          ' SetValue picks the registry type from the .NET type: an Integer is stored as a DWORD,
          ' and most other values are stored as strings.
          regKey.SetValue(ParamName, Value)
          SaveSetting = True
        End If
      End Using


      Return SaveSetting

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SaveSetting = False
    Finally

	End Try
  End Function


  ''' <summary>
  ''' This function will attempt to retrieve a Setting from the resgistry.  It looks in the
  ''' HKEY_CURRENT_USER area.  If the User key has a value for this setting, then the User's
  ''' value is returned.  If the User does not have a value for this setting, then the default
  ''' value will be returned.
  ''' </summary>
  ''' <param name="ParamName">Name of Setting to Read from Registry</param>
  ''' <param name="DefaultValue">Value to return if no setting is found</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetSetting(ByVal ParamName As String, ByVal DefaultValue As Object) As Object
    Try
      Dim regKey As RegistryKey = Nothing
      Dim dReturn As Object

      '1. Return default value unless a good value is found
      dReturn = DefaultValue

      '2. You can't write to Local Machine because we do not run as an Administrator.  All writes go to
      '    the Local User ONLY

      '3. If a value exists for the User, then that takes priority, because A. The user explicitly saved this value,
      '   or B. Local Admin successfully set a value for the local machine Some time in the past.
      regKey = Registry.CurrentUser.OpenSubKey(SETTING_ROOT)
      If (regKey IsNot Nothing) Then

        ' GetValue returns DefaultValue when the name is absent, so a missing value gives the same
        ' result as a missing key.
        dReturn = regKey.GetValue(ParamName, DefaultValue)
        regKey.Close()

      End If

      GetSetting = dReturn

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      GetSetting = DefaultValue
    Finally

    End Try

  End Function

  ''' <summary>
  ''' This function will attempt to retrieve a Setting from the resgistry.  It looks in the
  ''' HKEY_CURRENT_USER area.  If the User key has a value for this setting, then the User's
  ''' value is returned.  If the User does not have a value for this setting, then the default
  ''' value will be returned.
  ''' </summary>
  ''' <param name="ParamName">Name of Setting to Read from Registry</param>
  ''' <param name="DefaultValue">Value to return if no setting is found</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetStringSetting(ByVal ParamName As String, ByVal DefaultValue As String) As String
    Try
      Dim regKey As RegistryKey = Nothing
      Dim dReturn As Object

      '1. Return default value unless a good value is found
      dReturn = DefaultValue

      '2. You can't write to Local Machine because we do not run as an Administrator.  All writes go to
      '    the Local User ONLY

      '3. If a value exists for the User, then that takes priority, because A. The user explicitly saved this value,
      '   or B. Local Admin successfully set a value for the local machine Some time in the past.
      regKey = Registry.CurrentUser.OpenSubKey(SETTING_ROOT)
      If (regKey IsNot Nothing) Then

        dReturn = regKey.GetValue(ParamName, DefaultValue)
        regKey.Close()

      End If

      ' This is reached when no value is stored and the default itself is Nothing; callers get ""
      ' instead.
      If dReturn Is Nothing Then Return ""

      ' If the stored value cannot be converted to a String, the Catch returns DefaultValue.
      Return CType(dReturn, String)

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return DefaultValue
    End Try

  End Function


End Module
