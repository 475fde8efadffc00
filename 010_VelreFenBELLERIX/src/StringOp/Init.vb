#Region " Imports "

Imports System.Text

#End Region ' Imports 


Namespace StringOp
''' <summary>
''' Init functions.
''' </summary>
''' <remarks></remarks>
Public Class Init


#Region " Repeat "

    ''' <summary>
    ''' Multiplies an arbitary text.
    ''' </summary>
    ''' <param name="Text">Text that should be filled with data.</param>
    ''' <param name="RepeatCount">Amound of repeatitions.</param>
    ''' <returns>Filled text</returns>
    ''' <remarks></remarks>
    Public Shared Function Repeat(ByVal Text As String, ByVal RepeatCount As Integer) As String
        Dim i As Integer
        ' RepeatCount must not be negative, since the StringBuilder capacity would then be
        ' negative; 0 gives an empty string.
        Dim RetVal As New StringBuilder(Text.Length * RepeatCount)

        For i = 1 To RepeatCount
            RetVal.Append(Text)
        Next i

        Return RetVal.ToString

    End Function

#End Region ' Repeat 


End Class
End Namespace
