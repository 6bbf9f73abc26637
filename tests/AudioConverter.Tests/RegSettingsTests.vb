Imports Xunit

Public Class RegSettingsTests

  <Fact>
  Public Sub SaveBoolToReg_IsReadBackByGetBoolFromReg_AnUnsetKeyGivesTheDefault()
    ' A fresh random key has no stored value, so the first two reads show the default being
    ' returned.
    Dim key As String = "Test" & Guid.NewGuid().ToString("N")
    Try
      Assert.True(GetBoolFromReg(key, True))
      Assert.False(GetBoolFromReg(key, False))

      Assert.True(SaveBoolToReg(key, False))
      Assert.False(GetBoolFromReg(key, True))
      Assert.True(SaveBoolToReg(key, True))
      Assert.True(GetBoolFromReg(key, False))
    Finally
      ' Runs in Finally so the test key is removed even if an assertion fails.
      Interaction.DeleteSetting("AudioConverter", REG_KEY_SETTINGS, key)
    End Try
  End Sub

End Class
