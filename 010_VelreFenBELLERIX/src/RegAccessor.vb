''' <summary>
''' Provides access to the registry
''' </summary>
''' <remarks></remarks>
Public Class RegAccessor
  ''' <summary>
  ''' Used scope for the Registry root key
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum eScope
    ''' <summary>
    ''' Use the key HKEY_LOCAL_MACHINE
    ''' </summary>
    ''' <remarks></remarks>
    HKEY_LOCAL_MACHINE

    ''' <summary>
    ''' Use the key HKEY_CLASSES_ROOT
    ''' </summary>
    ''' <remarks></remarks>
    HKEY_CLASSES_ROOT

    ''' <summary>
    ''' Use the key HKEY_CURRENT_USER
    ''' </summary>
    ''' <remarks></remarks>
    HKEY_CURRENT_USER

    ''' <summary>
    ''' Use the key HKEY_USERS
    ''' </summary>
    ''' <remarks></remarks>
    HKEY_USERS

    ''' <summary>
    ''' Use the key HKEY_CURRENT_CONFIG
    ''' </summary>
    ''' <remarks></remarks>
    HKEY_CURRENT_CONFIG

    ''' <summary>
    ''' Use the key HKEY_DYN_DATA
    ''' </summary>
    ''' <remarks></remarks>
    HKEY_DYN_DATA
  End Enum

  ''' <summary>
  ''' Decipts an registry entry below the defined scope and key
  ''' </summary>
  ''' <param name="Scope">Key to query for the given Key and ValueName</param>
  ''' <param name="Key">The entire path and key-name to scan for</param>
  ''' <param name="ValueName">Name of the entry to look for</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function QueryKey(ByVal Scope As eScope, ByVal Key As String, ByVal ValueName As String) As String
    Dim RetVal As Object
    Dim DriveKey As String = String.Empty

    ' Set default key-value
    RetVal = Nothing

    ' Only these roots build a prefix; a scope value outside the enum leaves it empty, so Key
    ' would then have to carry its own root.
    Select Case Scope
      Case eScope.HKEY_LOCAL_MACHINE
        DriveKey = "HKEY_LOCAL_MACHINE\"
      Case eScope.HKEY_CLASSES_ROOT
        DriveKey = "HKEY_CLASSES_ROOT\"
      Case eScope.HKEY_CURRENT_USER
        DriveKey = "HKEY_CURRENT_USER\"
      Case eScope.HKEY_USERS
        DriveKey = "HKEY_USERS\"
      Case eScope.HKEY_CURRENT_CONFIG
        DriveKey = "HKEY_CURRENT_CONFIG\"
      Case eScope.HKEY_DYN_DATA
        DriveKey = "HKEY_DYN_DATA\"
    End Select

    Try
      ' Registry.GetValue returns Nothing when the key does not exist and String.Empty when only
      ' the value is missing. DWORD values come back as Integer and are turned into decimal text
      ' by CStr. Any exception leaves RetVal as Nothing.
      RetVal = Microsoft.Win32.Registry.GetValue(DriveKey & Key, ValueName, String.Empty)
    Catch ex As Exception
      '' try to ignore the exception
    End Try

    ' CStr of Nothing yields Nothing, so callers should test with String.IsNullOrEmpty rather than
    ' compare against an empty string.
    Try
      Return CStr(RetVal)
    Catch ex As InvalidCastException
      Return Nothing
    End Try
  End Function
End Class
