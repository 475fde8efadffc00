Namespace StringOp

Public Module StringManipulation

#Region "columns"

  ' ----------------------------------------------------------------------------------------------------
  ' ------ CLASS MEMBER variables
  Private Const CharSpace As Char = " "c
  ''' <summary>
  ''' These three characters are the ones TrimCrLf strips.
  ''' </summary>
  Private Const CharCr As Char = ControlChars.Cr
  Private Const CharLf As Char = ControlChars.Lf

#End Region


  ' ------------------------------------------------------------------------------------------------
  ' ------
  ' ------------------------------------------------------------------------------------------------


#Region "methods"

  ' ----------------------------------------------------------------------------------------------------
  ' ------ CLASS MEMBER function
  ''' <summary>
  ''' function pairs: GetrLeftPart, GetRightPart
  ''' get the part of the Text until the Find String appears. Remove text part including Find string
  ''' from buffer and return the text until before the find string.
  ''' </summary>
  ''' <param name="Text">text to search for find string</param>
  ''' <param name="Splitter">string to search for</param>
  ''' <returns>text before first occurrence of find string or empty string otherwise</returns>
  Public Function GetLeftPart(ByRef Text As String, ByRef Splitter As String) As String

    Dim Leave As String = String.Empty
    Dim Idx As Integer
    ' String.IndexOf(String) compares using the current culture.
    Idx = Text.IndexOf(Splitter)
    ' For "a=b=c" split at "=", the result is "a" and Text becomes "b=c". When no splitter is
    ' found, Text is unchanged and the result is empty, which is the same result as a splitter at
    ' the start.
    If 0 <= Idx Then
      Leave = Text.Substring(0, Idx)
      Text = Text.Substring(Idx + Splitter.Length)
    End If

    Return Leave
  End Function


#End Region


  ' ------------------------------------------------------------------------------------------------
  ' ------
  ' ------------------------------------------------------------------------------------------------


#Region "methods"
  ' ----------------------------------------------------------------------------------------------------
  ' ------ CLASS MEMBER function
  ''' <summary>
  ''' function pairs: GetrLeftPart, GetRightPart
  ''' get the part of the Text from the Find String on. Remove text part starting after find string 
  ''' from Text buffer and return the text after the find string.
  ''' </summary>
  ''' <param name="Text">text to search for find string</param>
  ''' <param name="Splitter">string to search for</param>
  ''' <returns>text after last occurrence of find string or empty string otherwise</returns>
  Public Function GetRightPart(ByRef Text As String, ByRef Splitter As String) As String
    Dim Leave As String = String.Empty
    Dim Idx As Integer

    ' LastIndexOf splits at the last occurrence, so "a=b=c" returns "c" and leaves "a=b" in Text.
    Idx = Text.LastIndexOf(Splitter)
    If 0 <= Idx Then
      Leave = Text.Substring(Idx + Splitter.Length)
      Text = Text.Substring(0, Idx)
    End If

    Return Leave
  End Function


#End Region


  ' ------------------------------------------------------------------------------------------------
  ' ------
  ' ------------------------------------------------------------------------------------------------

#Region "methods"

   Public Function TrimCrLf(ByVal Text As String) As String
      ' Only spaces, CR and LF are removed, at both ends. Tabs and inner line breaks remain.
      Return Text.Trim(CharSpace, CharCr, CharLf)
   End Function

#End Region

End Module

End Namespace
