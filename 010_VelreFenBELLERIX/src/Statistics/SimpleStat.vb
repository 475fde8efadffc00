Namespace Statistics
Public Module SimpleStat

    '<summary>Determine the maximum value of the given array</summary>
    '<history>07.10.2010, Created</history>
    Public Function Max(ByRef Vector() As Single) As Single
        ' The literal 0 is passed as a temporary, so the position is discarded.
        Return Max(Vector, 0)
    End Function

    '<summary>Determine the maximum value and the position of the given array</summary>
    '<history>07.10.2010, Created</history>
    Public Function Max(ByRef Vector() As Single, ByRef Pos As Integer) As Single
        ' An empty array returns Single.MinValue with Pos 0. NaN values never win the comparison,
        ' and ties keep the first position.
        Dim ResultMax As Single = Single.MinValue
        Pos = 0
        For n As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(n) > ResultMax Then
                ResultMax = Vector(n)
                Pos = n
            End If
        Next
        Return ResultMax
    End Function

    '<summary>Determine the minimum value of the given array</summary>
    '<history>07.10.2010, Created</history>
    Public Function Min(ByRef Vector() As Single) As Single
        Return Min(Vector, 0)
    End Function

    '<summary>Determine the minimum value and the position of the given array</summary>
    '<history>07.10.2010, Created</history>
    Public Function Min(ByRef Vector() As Single, ByRef Pos As Integer) As Single
        ' An empty array returns Single.MaxValue with Pos 0.
        Dim ResultMin As Single = Single.MaxValue
        Pos = 0
        For n As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(n) < ResultMin Then
                ResultMin = Vector(n)
                Pos = n
            End If
        Next
        Return ResultMin
    End Function

End Module
End Namespace
