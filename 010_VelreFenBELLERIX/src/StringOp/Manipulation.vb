#Region " Imports "


#End Region ' Imports 

Namespace StringOp
Public Class Manipulation

#Region " Constants "

    Private Const CharSpace As Char = " "c    '' Seperator char
    Private Const CharCr As Char = ControlChars.Cr
    Private Const CharLf As Char = ControlChars.Lf

#End Region ' Constants 


#Region " SplitFast "

    ''' <summary>
    ''' Splits a string a bit faster than standard.
    ''' </summary>
    ''' <param name="Buffer">String to slit.</param>
    ''' <returns>Splitted string.</returns>
    ''' <remarks></remarks>
    Public Shared Function SplitFast(ByRef Buffer As String, ByVal Splitter As String) As String()

        ' StringSplitOptions.None keeps empty entries, so "a,,b" split on "," gives three parts.
        ' Splitter is matched as a whole string.
        Return Buffer.Split(New String() {Splitter}, StringSplitOptions.None)

    End Function

#End Region ' SplitFast 


#Region " TabInAllLines "

    ''' <summary>
    ''' Inserts a specified tab sign in each line of a text
    ''' </summary>
    ''' <param name="Text">Text that indented lines should be returned</param>
    ''' <param name="Splitter">String to split the text</param>
    ''' <param name="TabSign">Sign that should be used for tabulator</param>
    ''' <param name="TabSize">Size of the tabulator.</param>
    ''' <returns>The text with indented lines seperated by KeyEnter.</returns>
    ''' <remarks></remarks>
    Public Shared Function TabInAllLines(ByRef Text As String, ByRef Splitter As String, ByVal TabSign As String, ByVal TabSize As Integer) As String
        ' Every segment gets the indent, empty ones included: TabSign " " and TabSize 2 turn "a|b"
        ' into "  a|  b".
        Dim IndentText As String
        Dim Lines() As String
        Dim Indent As New List(Of String)

        't0033: Create indent line
        ' This line will be used for tabulation
        IndentText = Init.Repeat(TabSign, TabSize)

        't0034: Divide the text in its components
        Lines = SplitFast(Text, Splitter)

        't0035: Tabulate each line
        For Each TextLine As String In Lines

            ' Add the current Indent to the current line
            Indent.Add(IndentText & TextLine)
        Next

        't0036: Return the indent text
        Return String.Join(Splitter, Indent.ToArray)

    End Function

#End Region ' TabInAllLines 


#Region " GetLeftPart "

    ''' <summary>
    ''' Gets the left part of a buffer (through splitter).
    ''' </summary>
    ''' <param name="Text">Buffer to get from (will be overwritten).</param>
    ''' <param name="Splitter">Splitter.</param>
    ''' <returns>Left part of the string (not containing splitter).</returns>
    ''' <remarks></remarks>
    Public Shared Function GetLeftPart(ByRef Text As String, ByRef Splitter As String) As String
        Dim retval As String = String.Empty
        Dim Index As Integer

        ' Text loses everything up to and including the first Splitter: "k=v=x" with "=" returns
        ' "k" and leaves "v=x". Without a Splitter, String.Empty is returned and Text is
        ' unchanged.
        Index = Text.IndexOf(Splitter)
        If Index >= 0 Then
            retval = Text.Substring(0, Index)
            Text = Text.Substring(Index + Splitter.Length)
        End If
        Return retval

    End Function

#End Region ' GetLeftPart 


#Region " GetRightPart "

    ''' <summary>
    ''' Gets the right part of a buffer (through splitter).
    ''' </summary>
    ''' <param name="Text">Buffer to get from (will be overwritten).</param>
    ''' <param name="Splitter">Splitter.</param>
    ''' <returns>Right part of the string (not containing splitter).</returns>
    ''' <remarks></remarks>
    Public Shared Function GetRightPart(ByRef Text As String, ByRef Splitter As String) As String
        Dim retval As String = String.Empty
        Dim Index As Integer

        ' Uses the last Splitter: "a.b.c" with "." returns "c" and leaves "a.b".
        Index = Text.LastIndexOf(Splitter)
        If Index >= 0 Then
            retval = Text.Substring(Index + Splitter.Length)
            Text = Text.Substring(0, Index)
        End If
        Return retval

    End Function

#End Region ' GetRightPart 


#Region " TrimCrLf "

    ''' <summary>
    ''' Trims carriage-returns and line-feeds
    ''' </summary>
    ''' <param name="Text">String to trim.</param>
    ''' <returns>Trimed string.</returns>
    ''' <remarks></remarks>
    Public Shared Function TrimCrLf(ByVal Text As String) As String
        ' Spaces are trimmed too; tabs are not.
        Return Text.Trim(CharSpace, CharCr, CharLf)

    End Function

#End Region ' TrimCrLf 


#Region " Replace "

    ''' <summary>
    ''' Replaces multiple strings with another string.
    ''' </summary>
    ''' <param name="Text">Text that should be modified.</param>
    ''' <param name="OldStrings">Array of strings which should be replaced.</param>
    ''' <param name="NewString">String that should be inserted instead of OldStrings.</param>
    ''' <remarks></remarks>
    Public Shared Sub ReplaceInPlace(ByRef Text As String, ByVal OldStrings() As String, ByVal NewString As String)
        ' Replacements run in order, so text produced by one entry can be matched by a later one:
        ' "ab" with {"a", "bb"} and "b" gives "b". An empty entry makes String.Replace throw.
        For Each OldString As String In OldStrings
            Text = Text.Replace(OldString, NewString)
        Next

    End Sub
#End Region ' Replace 


#Region " Replace "

    ''' <summary>
    ''' Replaces multiple strings with another string.
    ''' </summary>
    ''' <param name="Text">Text that should be modified.</param>
    ''' <param name="OldStrings">Array of strings which should be replaced.</param>
    ''' <param name="NewString">String that should be inserted instead of OldStrings.</param>
    ''' <returns>Modified text.</returns>
    ''' <remarks></remarks>
    Public Shared Function Replace(ByRef Text As String, ByVal OldStrings() As String, ByVal NewString As String) As String
        ' Text is left as it is; only the copy is changed.
        Replace = String.Copy(Text)
        For Each OldString As String In OldStrings
            Replace = Replace.Replace(OldString, NewString)
        Next

    End Function
#End Region ' Replace 


#Region " StringDelimitedBy "

    ''' <summary>
    ''' Returns a substring from a string buffer. Buffer must be enclosed into '[StartMark]content[StopMark]'.
    ''' </summary>
    ''' <param name="Buffer">Buffer containing the string.</param>
    ''' <param name="StartMark">String that is the start mark.</param>
    ''' <param name="StopMark">String that is the stop mark.</param>
    ''' <returns>Extracted string including brackets.</returns>
    ''' <remarks></remarks>
    Public Shared Function StringDelimitedBy(ByRef Buffer As String, ByVal StartMark As String, ByVal StopMark As String, ByVal RemoveIt As Boolean) As String
        Dim Start As Integer
        Dim [Stop] As Integer
        Dim RetVal As String

        Start = Buffer.IndexOf(StartMark)
        ' Nothing is returned when a mark is missing, and Buffer is then unchanged.
        If Start < 0 Then Return Nothing

        ' The stop mark is searched after the start mark, so both may be the same string.
        [Stop] = Buffer.IndexOf(StopMark, Start + StartMark.Length)
        If [Stop] < 0 Then Return Nothing

        ' The length Stop - Start + StopMark.Length keeps both marks: "x[ab]y" with "[" and "]"
        ' returns "[ab]", and RemoveIt leaves "xy".
        RetVal = Buffer.Substring(Start, ([Stop] - Start - 1) + StopMark.Length + 1)

        If RemoveIt Then Buffer = Buffer.Remove(Start, ([Stop] - Start - 1) + StopMark.Length + 1)

        Return RetVal

    End Function

#End Region ' StringDelimitedBy 


End Class
End Namespace
