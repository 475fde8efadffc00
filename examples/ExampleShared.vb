' Shared pieces of the GSM examples: the frame they describe (8 slots with GMSK normal bursts, all on or only
' slot 0 on) and the text of a limit line.
Module ExampleShared
    Public Function GMSKFrame(ByVal OnlySlot0On As Boolean) As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration
        Dim Frame As New VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration
        ReDim Frame.Slots(7)
        For i As Integer = 0 To 7
            Frame.Slots(i).BurstState = (i = 0) OrElse Not OnlySlot0On
            Frame.Slots(i).BurstType = VelreFen.GSMPlusPlusTypes.GSMEnum.EBurstType.NORMAL
            Frame.Slots(i).Modulation = VelreFen.GSMPlusPlusTypes.GSMEnum.EModulation.GMSK
            Frame.Slots(i).PCL = -1
        Next
        Return Frame
    End Function

    ' "kHz:dBm" per point, "|" for a break.
    Public Function LimitLineText(ByVal Line As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitLine) As String
        Dim Points As New List(Of String)
        For i As Integer = 0 To Line.xValues.Length - 1
            If Single.IsNaN(Line.xValues(i)) Then
                Points.Add("|")
            Else
                Points.Add(String.Format("{0}:{1}", Line.xValues(i) / 1000, Line.yValues(i)))
            End If
        Next
        Return String.Join(" ", Points)
    End Function
End Module
