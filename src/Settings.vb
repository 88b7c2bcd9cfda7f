' Keeps per-user program settings as named values under one current-user registry key, with each
' setter paired with a getter that reads the same value name. Getters fall back to a default when
' the value is absent, and the password is round-tripped through Base64 text.
Imports Microsoft.Win32

Module Settings
    Const RegKey As String = "HKEY_CURRENT_USER\Software\RACE\eDoc"

    Public Sub SetUserId(ByVal User As String)
        Registry.SetValue(RegKey & "\Settings", "UserId", User)
    End Sub

    Public Function GetUserId() As String
        Return Registry.GetValue(RegKey & "\Settings", "UserId", "")
    End Function

    Public Sub SetPassword(ByVal Value As String)
        ' The password is stored encrypted for the current Windows account, never as clear text.
        Registry.SetValue(RegKey & "\Settings", "Password", Convert.ToBase64String(ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(Value), Nothing, DataProtectionScope.CurrentUser)))
    End Sub

    Public Function GetPassword() As String
        Dim Value As String = Registry.GetValue(RegKey & "\Settings", "Password", "")
        If String.IsNullOrEmpty(Value) Then Return Value
        ' Unprotect succeeds only for the Windows account that wrote the value, so a value from
        ' another account or text that is not valid Base64 makes this read throw.
        Return Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(Value), Nothing, DataProtectionScope.CurrentUser))
    End Function

    Public Sub SetPassive(ByVal Value As Boolean)
        Registry.SetValue(RegKey & "\Settings", "Passive", Value)
    End Sub

    Public Function GetPassive() As Boolean
        ' The Boolean is stored as text such as "True" and converted back here; if the Settings
        ' subkey itself is missing, GetValue yields Nothing, which converts to False rather than
        ' the True default.
        Return Registry.GetValue(RegKey & "\Settings", "Passive", True)
    End Function

    Public Sub SetMachineAuthorization(ByVal Value As String)
        Registry.SetValue(RegKey & "\Settings", "MachineAuthorization", Value)
    End Sub

    Public Function GetMachineAuthorization() As String
        Return Registry.GetValue(RegKey & "\Settings", "MachineAuthorization", "")
    End Function

    Public Sub SetSoftwareAuthorization(ByVal Value As String)
        Registry.SetValue(RegKey & "\Settings", "SoftwareAuthorization", Value)
    End Sub

    Public Function GetSoftwareAuthorization() As String
        Return Registry.GetValue(RegKey & "\Settings", "SoftwareAuthorization", "")
    End Function

End Module
