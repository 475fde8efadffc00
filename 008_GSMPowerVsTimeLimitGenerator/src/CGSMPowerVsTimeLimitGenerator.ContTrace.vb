Partial Public Class CGSMPowerVsTimeLimitGenerator

    ''' <summary>
    ''' Builds one continuous limit line from the segments of one line type over all slots.
    ''' Out-of-scope slots hold no limits and add nothing. A new cLineBuilder is made for each
    ''' line, since it keeps the first trace it computes; VerticalLow stays at its -400 floor.
    ''' </summary>
    Private Sub ContTrace(ByRef SlotList() As sSlot, ByVal Type As VelreFen.GSMPlusPlusTypes.GSMEnum.ELimitLineType, ByRef LimitLine As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitLine)
        Dim Builder As New cLineBuilder
        For Each Slot As sSlot In SlotList
            If Not IsNothing(Slot.Limits) Then
                For Each Segment As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitSegment In Slot.Limits
                    If Segment.Type = Type Then Builder.Add(Segment)
                Next
            End If
        Next
        LimitLine.xValues = Builder.XTrace(Type)
        LimitLine.yValues = Builder.YTrace(Type)
    End Sub

End Class
