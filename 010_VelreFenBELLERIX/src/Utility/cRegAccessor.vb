' Reads one registry value as text. The scope enum picks a root-key name, which is joined to the
' subkey path and handed to Registry.GetValue.
Imports Microsoft.Win32.Registry
Namespace Utility
    Public Class cRegAccessor

        Public Enum eScope
            HKEY_LOCAL_MACHINE
            HKEY_CLASSES_ROOT
            HKEY_CURRENT_USER
            HKEY_USERS
            HKEY_CURRENT_CONFIG
            HKEY_DYN_DATA
        End Enum

        Public Function QueryKey(ByVal Scope As eScope, ByVal Key As String, ByVal ValueName As String) As String
            Dim Result As Object
            Dim S As String = ""
            Select Case Scope
                ' For example, HKEY_CURRENT_USER with Key "Software\App" gives the path
                ' "HKEY_CURRENT_USER\Software\App".
                Case eScope.HKEY_LOCAL_MACHINE : S = "HKEY_LOCAL_MACHINE\"
                Case eScope.HKEY_CLASSES_ROOT : S = "HKEY_CLASSES_ROOT\"
                Case eScope.HKEY_CURRENT_USER : S = "HKEY_CURRENT_USER\"
                Case eScope.HKEY_USERS : S = "HKEY_USERS\"
                Case eScope.HKEY_CURRENT_CONFIG : S = "HKEY_CURRENT_CONFIG\"
                Case eScope.HKEY_DYN_DATA : S = "HKEY_DYN_DATA\"
            End Select
            ' The empty-string default comes back when the key exists but the value name does not;
            ' a missing key gives Nothing instead.
            Result = Microsoft.Win32.Registry.GetValue(S & Key, ValueName, "")
            ' Non-string data such as a DWORD is converted to its decimal text.
            Return CStr(Result)
        End Function

    End Class
End Namespace
