' 008 GSMPowerVsTimeLimitGenerator: a caller describes an MS frame (EGSM900, 8 slots, only slot 0 on with a
' GMSK normal burst, 30 dBm each) and asks for the power-vs-time limits of slot 0; it prints the limit
' segments and both continuous limit lines (times in µs, levels in dBm).
Module Example008
    Public Sub Run()
        Dim ES As New VelreFen.GSMPlusPlusTypes.GSMEnum.CEnumServices()
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(True)
        Dim Powers() As Single = {30, 30, 30, 30, 30, 30, 30, 30}
        Dim Starts() As Single = {Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN}
        Dim Upper, Lower As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitLine
        Dim Segments() As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitSegment = Nothing

        Dim Generator As GSMPowerVsTimeLimitGenerator.IGSMPowerVsTimeLimitGenerator = New GSMPowerVsTimeLimitGenerator.CGSMPowerVsTimeLimitGenerator()
        Generator.Calculate(Frame, VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900,
                            VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.MSNORMAL, 0, 0, Powers, Starts, Upper, Lower, Segments)

        Console.WriteLine("== Example008 (GSMPowerVsTimeLimitGenerator)")
        Console.WriteLine("{0} segments:", Segments.Length)
        For Each S As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitSegment In Segments
            Console.WriteLine("  slot {0} {1,-6} {2,-22} [{3,8:F2}, {4,8:F2}] us  {5,6:F2} .. {6,6:F2} dBm", S.SlotIndex,
                              ES.ELimitLineType_ToString(S.Type), ES.EPowerVsTimeLimitSegment_ToString(S.PowerVsTimeLimitSegment),
                              S.XStart * 1000000.0, S.XStop * 1000000.0, S.YStart, S.YStop)
        Next
        PrintLine("Upper line", Upper)
        PrintLine("Lower line", Lower)
    End Sub

    Private Sub PrintLine(ByVal Name As String, ByVal Line As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitLine)
        Dim Points As New List(Of String)
        For i As Integer = 0 To Line.xValues.Length - 1
            Points.Add(String.Format("({0:F2}, {1:F2})", Line.xValues(i) * 1000000.0, Line.yValues(i)))
        Next
        Console.WriteLine("{0} ({1} points): {2}", Name, Points.Count, String.Join(" ", Points))
    End Sub
End Module
