Imports Microsoft.Win32

''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Ustawienia programu w rejestrze: HKEY_CURRENT_USER\Software\JK_Fiskalizator_POSNET
' (pod Mono: $HOME/.mono/registry)
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Public Module JK_Rejestry

    Private Const Klucz_Programu As String = "Software\JK_Fiskalizator_POSNET"

    ''' <summary>
    ''' Returns the string value _nazwa of the program's key, or "" when the key or the value is
    ''' missing.
    ''' </summary>
    Public Function Rejestr_Odczytaj(ByVal _nazwa As String) As String
        Using klucz As RegistryKey = Registry.CurrentUser.OpenSubKey(Klucz_Programu)
            If klucz Is Nothing Then Return ""
            Return klucz.GetValue(_nazwa, "").ToString()
        End Using
    End Function

End Module
