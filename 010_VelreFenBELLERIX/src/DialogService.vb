''' <summary>
''' Implements various functions to preprocess the filter entries for requesters
''' </summary>
''' <remarks></remarks>
Public Class DialogService
  ''' <summary>
  ''' Formats a filter-string suitable if the only entry is the description
  ''' </summary>
  ''' <param name="Entries">Filter Entries to process.</param>
  ''' <returns>Value to assign to Filter</returns>
  ''' <remarks></remarks>
  Public Shared Function GetDialogFilterFormated(ByRef Entries As String()) As String
    Dim fsel As String
    ' An empty array gives an empty filter, while Nothing throws.
    Dim FormatedEntries(Entries.GetUpperBound(0)) As String
    Dim Pos As Integer

    For ilauf As Integer = 0 To Entries.GetUpperBound(0)
      ' The text after the last "(" becomes the pattern, so "Text (*.txt)" gives "Text
      ' (*.txt)|*.txt". Without parentheses, "*.*" is used.
      Pos = Entries(ilauf).LastIndexOf("(")
      If Pos <> -1 Then
        fsel = Entries(ilauf).Substring(Pos + 1)
        If fsel.EndsWith(")") Then
          fsel = fsel.Substring(0, fsel.Length - 1)
        End If
      Else
        fsel = "*.*"
      End If
      FormatedEntries(ilauf) = Entries(ilauf) & "|" & fsel
    Next

    Return Join(FormatedEntries, "|")
  End Function
End Class
