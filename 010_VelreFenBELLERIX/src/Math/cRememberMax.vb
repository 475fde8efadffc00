' Holds traces in public arrays: plain Single values, and sMemTrace entries pairing a text label
' with one value. GetMeanTrace divides MeanTrace element by element by AVGCount, so MeanTrace is
' read as a sum over AVGCount traces.
Namespace Math
    Public Class cRememberMax
        Public MemoryTrace() As sMemTrace = New sMemTrace() {}
        Public WorstTrace() As Single = New Single() {}
        Private MeanTrace() As Single = New Single() {}
        Private AVGCount As Integer = 0

        Public Function GetMeanTrace() As Single()
            Return Math.Vector.DivC(MeanTrace, AVGCount)
        End Function

        Public Structure sMemTrace
            Public Descriptor As String
            Public Data As Single
            Public Sub New(ByVal Descriptor As String, ByVal Data As Single)
                Me.Descriptor = Descriptor
                Me.Data = Data
            End Sub
        End Structure
    End Class
End Namespace
