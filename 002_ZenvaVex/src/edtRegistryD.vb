Option Strict Off
Option Explicit On

Imports Microsoft.Win32

'現在のユーザーのレジストリ（HKEY_CURRENT_USER\Software\アプリ名）に設定値を読み書きする
Public Class edtRegistryD

    ''' <summary>
    ''' Reads one value from HKEY_CURRENT_USER\Software\&lt;strAppName&gt;. It returns "" when
    ''' either the key or the value is missing, so callers cannot tell a missing setting from an
    ''' empty one.
    ''' </summary>
    Public Function gfnc_strRegistry(ByVal strAppName As String, _
                                     ByVal strKey As String) As String

        Dim objKey As RegistryKey
        Dim strValue As String = ""

        objKey = Registry.CurrentUser.OpenSubKey("Software\" & strAppName)
        If objKey IsNot Nothing Then
            strValue = objKey.GetValue(strKey, "")
            objKey.Close()
        End If

        Return strValue

    End Function

    ''' <summary>
    ''' Creates the key if it does not exist and writes the value as a string. The result is True
    ''' whenever the function returns; a registry error propagates as an exception instead.
    ''' </summary>
    Public Function gfnc_blnSetRegistry(ByVal strAppName As String, _
                                        ByVal strKey As String, _
                                        ByVal strValue As String) As Boolean

        Dim objKey As RegistryKey

        objKey = Registry.CurrentUser.CreateSubKey("Software\" & strAppName)
        objKey.SetValue(strKey, strValue)
        objKey.Close()

        Return True

    End Function

End Class
