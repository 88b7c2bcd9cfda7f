Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The settings module keeps each value in the current user's registry.
''' </summary>
Public Class SettingsTests

  <Fact>
  Public Sub PasswordIsStoredEncryptedAndReadBack()
    SetPassword("pass word 1")
    Assert.DoesNotContain("pass word 1", CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\RACE\eDoc\Settings", "Password", "")))
    Assert.Equal("pass word 1", GetPassword())
  End Sub

End Class
