' The frame every GSM example describes: 8 slots with GMSK normal bursts, all on or only slot 0 on.
Module ExampleFrame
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
End Module
