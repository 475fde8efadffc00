' Buffers rows of string cells in memory until WriteAll writes each row as one semicolon-joined
' line. Rows stay buffered afterwards, so a repeated call writes them all again.
Imports System.IO

Namespace FileIO
Public Class cCSVWriter

    Private Rows As New List(Of sRow)
    Public Sub New()

    End Sub

    Public Sub Append(ByVal Cells() As String)
        Rows.Add(New sRow(Cells))
    End Sub
    Public Function WriteAll(ByVal FileName As String) As Boolean
        Dim ort As New StreamWriter(FileName)

        For Each r As sRow In Rows
            ort.WriteLine(Join(r.Cells, ";"))
        Next
        ort.Flush()
        ort.Close()
        Return True

    End Function

#Region "Private Strucs"
    Private Structure sRow
        Dim Cells() As String
        Public Sub New(ByRef Cells() As String)
            ' Only the array reference is kept, so later changes to the caller's array show up in
            ' the written output.
            Me.Cells = Cells
        End Sub
    End Structure
#End Region

End Class
End Namespace
