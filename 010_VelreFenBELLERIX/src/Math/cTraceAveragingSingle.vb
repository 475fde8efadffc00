Namespace Math
'Averaging of traces
Public Class cTraceAveragingSingle
    Dim TraceSum() As Single
    Dim SumCounter As Integer

    '<summary>AddTrace Adds one more trace data to the average</summary>
    '<history>11.10.2010, Taken from EMCView</history>
    Public Sub AddTrace(ByRef Trace() As Single)
        ' The first trace fixes the length. Later traces of another length are skipped and not
        ' counted.
        If IsNothing(TraceSum) Then
            'No Trace Summing yet => start it
            ReDim TraceSum(Trace.GetUpperBound(0))
            Array.Copy(Trace, TraceSum, Trace.Length)
            SumCounter += 1
        Else
            If Trace.Length = TraceSum.Length Then
                'Tracelength equals Summing Length => Add trace
                For ii As Integer = 0 To Trace.GetUpperBound(0)
                    TraceSum(ii) += Trace(ii)
                Next
                SumCounter += 1
            End If
        End If
    End Sub

    '<summary>AVGTrace returns the average </summary>
    '<history>11.10.2010, Taken from EMCView</history>
    Public Function AVGTrace() As Single()
        If SumCounter > 0 Then
            ' The division works on a copy, so TraceSum keeps the plain sum for further traces.
            Dim ReturnData(TraceSum.GetUpperBound(0)) As Single
            Array.Copy(TraceSum, ReturnData, TraceSum.Length)
            Vector.DivC_I(ReturnData, SumCounter)

            Return ReturnData
        Else
            ' With no trace added, an empty array is returned, not Nothing.
            Return New Single() {}
        End If
    End Function
End Class
End Namespace
