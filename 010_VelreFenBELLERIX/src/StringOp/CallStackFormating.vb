#Region " Imports "

Imports System.Environment

#End Region ' Imports 


Namespace StringOp
''' <summary>
''' Contains callstack formatting functions.
''' </summary>
Public Class CallStackFormating


#Region " FormatCallStack "

    ''' <summary>
    ''' Formats a call-stack for logging.
    ''' </summary>
    ''' <param name="StackTrace">Textual call-stack.</param>
    ''' <returns>String array containing the formatted call-stack.</returns>
    ''' <remarks></remarks>
    Public Shared Function FormatCallStack(ByVal StackTrace As String) As String()
        ' Reverses the stack and indents each earlier frame 4 more spaces: lines a, b, c become
        ' "c", "|-> b", "    |-> a". A trailing NewLine yields an empty first output line.
        Dim i As Integer
        Dim Stack() As String
        Dim FormatedStack As List(Of String)
        Dim Line As String
        Dim Buffer As String
        Dim LineFormat As String
        Dim Level As Integer

        ' Split the callstack to it components
        Stack = Manipulation.SplitFast(StackTrace, NewLine)

        ' Create a new formated stack
        FormatedStack = New List(Of String)

        ' The first entry is the last step call
        ' It starts with 0 indetting and need to be done at the end of the list
        Level = -4

        ' Handle the parts of the stack from inside out
        ' (From last to first element)
        For i = Stack.GetUpperBound(0) To 0 Step -1

            ' Trim to avoid a mixture of different indetting
            Line = Stack(i).Trim

            ' -4 marks the first handled line, which gets no arrow; the next one gets Level 0.
            If Level <> -4 Then

                ' There is nothing to indent for the last called method

                ' All other calls are indented bu a specified amount of spaces
                LineFormat = Space(Level) & "|-> "

                ' Add the intending
                Buffer = LineFormat & Line
            Else
                ' For the last entry, there is no pre-text neede
                Buffer = Line
            End If

            ' Add the current call
            FormatedStack.Add(Buffer)

            ' Increase the indent level
            Level += 4

        Next i

        Return FormatedStack.ToArray

    End Function


#End Region ' FormatCallStack 


End Class
End Namespace
