Option Explicit On
Imports System
Imports System.Security
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Namespace Security
''' <summary> Allows Passwort-Authentification and determines member groups </summary>
Public Class cAuthentification

    Private MyDomain As String
    Public Sub New()
        MyDomain = String.Empty
    End Sub

    ''' <summary> Domain to be used </summary>
    Public Property Domain() As String
        Get
            Return MyDomain
        End Get
        Set(ByVal value As String)
            MyDomain = value
        End Set
    End Property

    ''' <summary>
    ''' The characters are copied one at a time. After MakeReadOnly nothing more can be appended.
    ''' </summary>
    Public Function PasswordAsSecureString(ByRef Password As String) As SecureString
        'create new string
        Dim retValue As New SecureString

        For Each Character As Char In Password
            retValue.AppendChar(Character)
        Next

        retValue.MakeReadOnly()

        Return retValue
    End Function

    ''' <summary> Authenticates a user on a domain with given username and password </summary>
    Public Overloads Function Authenticate(ByVal Username As String, _
                                           ByRef Password As SecureString) As Boolean

        Dim retValue As Boolean = False
        Dim DirEntry As DirectoryEntry = Nothing

        ' DirectoryEntry binds lazily. RefreshCache forces the bind with these credentials (as
        ' reading NativeObject does, which Mono lacks), so a wrong password or an unreachable
        ' domain throws at that point.
        Try
            'create new directory entry
            DirEntry = GetDirectoryEntry(Me.Domain, Username, Password)

            'bind to the directory
            DirEntry.RefreshCache()

            'if code is reached then authentification was successful ...
            retValue = True

        Catch ex As Exception
            ' Every failure maps to False, so a rejected password and a network failure look the
            ' same to the caller.
            retValue = False
        Finally
            'close and dispose directory entry
            If DirEntry IsNot Nothing Then
                DirEntry.Close()
                DirEntry.Dispose()
            End If
        End Try

        Return retValue
    End Function

    ''' <summary> Returns a list of names of the groups the user is member of </summary>
    Public Overloads Function GetUserMemberOf(ByVal Username As String, _
                                              ByVal Password As SecureString, _
                                              Optional ByRef exeption As Exception = Nothing) As List(Of String)

        ' On an error the exception is handed back through exeption. The returned list holds the
        ' groups collected up to that point.
        Dim DirEntry As DirectoryEntry = Nothing
        Dim DirSearch As DirectorySearcher = Nothing
        Dim SearchResult As SearchResult
        Dim ActMember As String

        'create returnvalue
        Dim retValue As New List(Of String)

        'do the following
        Try

            'create new directory entry
            DirEntry = GetDirectoryEntry(Me.Domain, Username, Password)

            'create new directory searcher
            DirSearch = New DirectorySearcher(DirEntry)

            'set filter to group-membership (no blank between the parts: RFC 4515 allows none, and Mono refuses it)
            DirSearch.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapFilterValue(Username) & "))"
            DirSearch.PropertiesToLoad.Add("MemberOf")

            'find first entry
            SearchResult = DirSearch.FindOne()

            'run through all members
            For MemberIdx As Integer = 0 To SearchResult.Properties("MemberOf").Count - 1
                'begint at 3 and ends at first ","
                ActMember = CStr(SearchResult.Properties("MemberOf").Item(MemberIdx))
                ' Takes the text between the first three characters and the first comma. For
                ' example, "CN=Admins,OU=Groups,DC=x" gives "Admins".
                retValue.Add(ActMember.Substring(3, ActMember.IndexOf(",") - 3))
            Next

        Catch ex As Exception
            'set exeption value, if error occured
            exeption = ex

        Finally
            If DirSearch IsNot Nothing Then DirSearch.Dispose()
            If DirEntry IsNot Nothing Then DirEntry.Dispose()
        End Try

        'return list
        Return retValue
    End Function


#Region "Private Helpter"

    ''' <summary> Returns a BSTR ... </summary>
    Private Shared Function GetPasswordPointer(ByRef Password As SecureString) As IntPtr
        Return Marshal.SecureStringToBSTR(Password)
    End Function

    ''' <summary> Creates a new DirectoryEntry from a given username and password </summary>
    Private Shared Function GetDirectoryEntry(ByVal Domain As String, _
                                              ByVal UserName As String, _
                                              ByRef Password As SecureString) As DirectoryEntry
        ' DirectoryEntry takes the password as a String, so the SecureString is turned back into
        ' plain text here.
        Dim PasswordPointer As IntPtr = GetPasswordPointer(Password)
        Try
            Return New DirectoryEntry("LDAP://" & Domain, UserName, Marshal.PtrToStringBSTR(PasswordPointer))
        Finally
            Marshal.ZeroFreeBSTR(PasswordPointer)
        End Try
    End Function

    ''' <summary> Escapes special characters of a value used in an LDAP search filter </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then Return Value
        Dim Builder As New System.Text.StringBuilder
        For Each Character As Char In Value
            Select Case Character
                ' Each character is escaped on its own, so the backslash escape never re-escapes
                ' the output of another case. For example, "a*b" becomes "a\2ab".
                Case "\"c : Builder.Append("\5c")
                Case "*"c : Builder.Append("\2a")
                Case "("c : Builder.Append("\28")
                Case ")"c : Builder.Append("\29")
                Case ChrW(0) : Builder.Append("\00")
                Case Else : Builder.Append(Character)
            End Select
        Next
        Return Builder.ToString
    End Function

    ''' <summary> Retrieves all Properties as Dictionary Of String, String </summary>
    Private Shared Function GetPropDict(ByRef DEntry As DirectoryEntry) As Dictionary(Of String, String)
        'create dictionary of settings
        Dim retValue As New Dictionary(Of String, String)
        Dim PropName As String

        'loop thorugh all Property names
        For Each PropName In DEntry.Properties.PropertyNames
            retValue.Add(PropName, DEntry.Properties(PropName).Value.ToString)
        Next

        Return retValue
    End Function
#End Region

End Class
End Namespace
