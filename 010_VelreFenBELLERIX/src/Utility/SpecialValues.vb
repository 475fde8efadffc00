Option Strict On
Option Explicit On

Namespace Utility
''' <summary>
''' Texts and values of the application that uses the library (name, version, folder, time stamps)
''' </summary>
''' <remarks>The application is the entry assembly (My.Application.Info).</remarks>
Public Class SpecialValues
    ''' <summary>
    ''' Name of the application for window titles: its product name, else its title, else its assembly name
    ''' </summary>
    Public Shared Function GetHeaderText() As String
        With My.Application.Info
            If Not String.IsNullOrEmpty(.ProductName) Then Return .ProductName
            If Not String.IsNullOrEmpty(.Title) Then Return .Title
            Return .AssemblyName
        End With
    End Function

    ''' <summary>
    ''' Version text of the application, e.g. "1.2.3.4"
    ''' </summary>
    Public Shared Function GetVersionText() As String
        Return VersionToString(My.Application.Info.Version)
    End Function

    ''' <summary>
    ''' Folder of the application, without trailing separator
    ''' </summary>
    Public Shared ReadOnly Property AssemblyPath() As String
        Get
            Return My.Application.Info.DirectoryPath.TrimEnd(IO.Path.DirectorySeparatorChar)
        End Get
    End Property

    ''' <summary>
    ''' Dotted version text ("Major.Minor.Build.Revision"), parts that are not set are left out
    ''' </summary>
    Public Shared Function VersionToString(ByVal Version As Version) As String
        If Version Is Nothing Then Return String.Empty
        Return Version.ToString
    End Function

    ''' <summary>
    ''' The current date and time as text usable in a file name, e.g. "20110124T140249"
    ''' </summary>
    Public Shared Function DateToFileName() As String
        Return TimeCalc.TimeAsISO8601FileName(Now)
    End Function
End Class
End Namespace
