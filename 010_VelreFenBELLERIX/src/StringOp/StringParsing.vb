Namespace StringOp

Public Module StringParsing


  ' ----------------------------------------------------------------------------------------------------
  ' ------ CLASS MEMBER function

  Public Function StringDelimitedBy(ByRef Buffer As String, ByVal StartID As String, ByVal StopID As String _
   , ByVal RemoveIt As Boolean) As String
    ' The result includes both markers, e.g. "x[ab]y" with "[" and "]" gives "[ab]". The stop
    ' search starts after the start marker, so the two markers cannot overlap. When either marker
    ' is missing, the result is Nothing and Buffer is unchanged.
    Dim PosFirst As Integer = Buffer.IndexOf(StartID)
    Dim PosSecond As Integer
    Dim Cutted As String
    Dim Result As String

    If PosFirst < 0 Then
      ' no start string available
      Result = Nothing

    Else
      ' second start identifiert by ending position of end point of first identifier
      PosSecond = Buffer.IndexOf(StopID, PosFirst + StartID.Length)
      If PosSecond < 0 Then
        ' no ending string available
        Result = Nothing

      Else
        ' delimited string from starting position (count length+1) to end of stop string (count length+1)
        Cutted = Buffer.Substring(PosFirst, PosSecond - PosFirst - 1 + StopID.Length + 1)
        If True = RemoveIt Then
          Buffer = Buffer.Remove(PosFirst, PosSecond - PosFirst - 1 + StopID.Length + 1)
        End If
        Result = Cutted

      End If
    End If

    Return Result
  End Function

End Module

End Namespace
