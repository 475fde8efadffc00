Namespace InstControl
Partial Public Class cAnalyzerProperties

    ''' <summary>
    ''' OptionList holds the entries of an *OPT? answer; they are normalised as sOptioning.GetOptionList does.
    ''' </summary>
    Public Sub New(ByVal Instrument As eInstrument, ByVal OptionList() As String)
        MyInstrument = Instrument
        Dim OPT As String = String.Empty
        If Not IsNothing(OptionList) Then OPT = Join(OptionList, ",")
        Options = New sOptioning(Instrument, OPT)
        MyOPTs = Options.GetOptionList(OPT)
    End Sub

End Class

Partial Public Structure sOptioning

    ''' <summary>
    ''' Trims blanks and quotes, drops empty and "0" entries, the instrument-ID entry (e.g. "FSQ") and
    ''' a leading model prefix ("FSU-B25" becomes "B25"), and keeps only unique entries.
    ''' </summary>
    Private Sub ClearInstIDFromOptionList(ByRef Options As List(Of String))
        Dim Names() As String = [Enum].GetNames(GetType(eInstrument))
        Dim Cleared As New List(Of String)
        For Each Entry As String In Options
            If IsNothing(Entry) Then Continue For
            Entry = Entry.Trim(" "c, """"c, "'"c)
            If OptionIsEmpty(Entry) Then Continue For
            Dim Dash As Integer = Entry.IndexOf("-"c)
            Dim IsInstID As Boolean = False
            For Each Name As String In Names
                If String.Compare(Entry, Name, True) = 0 Then IsInstID = True
                If Dash > 0 AndAlso Entry.ToUpper.StartsWith(Name.ToUpper) AndAlso Name <> "Unknown" Then
                    Entry = Entry.Substring(Dash + 1).Trim
                    Dash = -1
                End If
            Next
            If IsInstID OrElse OptionIsEmpty(Entry) Then Continue For
            If Not Cleared.Contains(Entry) Then Cleared.Add(Entry)
        Next
        Options = Cleared
    End Sub

End Structure
End Namespace
