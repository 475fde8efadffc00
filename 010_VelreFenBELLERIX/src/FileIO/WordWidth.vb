Namespace FileIO
Public Class WordWidth
    ''' <summary>
    ''' Number of Bytes of a Type
    ''' </summary>
    ''' <param name="VariableType">Just Add the Variable of the Type you want to know e.g. typeof(Int32)</param>
    Public Shared Function Bytes(ByVal VariableType As Type) As Int16

        If VariableType Is GetType(Byte) Then
            Return 1
        ElseIf VariableType Is GetType(Int16) Then
            Return 2
        ElseIf VariableType Is GetType(Int32) Then
            Return 4
        ElseIf VariableType Is GetType(Int64) Then
            Return 8
        ElseIf VariableType Is GetType(UInt16) Then
            Return 2
        ElseIf VariableType Is GetType(UInt32) Then
            Return 4
        ElseIf VariableType Is GetType(UInt64) Then
            Return 8
        ElseIf VariableType Is GetType(Single) Then
            Return 4
        ElseIf VariableType Is GetType(Double) Then
            Return 8
        Else
            ' Any other type, including Nothing, returns -1. Callers must check for it before
            ' using the result as a byte count or divisor.
            Return -1
        End If


    End Function
End Class
End Namespace
