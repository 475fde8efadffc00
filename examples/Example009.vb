' 009 GSMPrepareScrnTransSpectrumGraph: a host passes the Current and MaxHold traces (linear mW,
' 1024 points at 4 x 1.625 MHz) and prints the graph screen: cut traces, limit line, check per trace.
Module Example009
    Public Sub Run()
        Dim Screen As GSMPrepareScrnTransSpectrumGraph.IGSMPrepareScrnTransSpectrumGraph = New GSMPrepareScrnTransSpectrumGraph.CGSMPrepareScrnTransSpectrumGraph()
        ' Passing False gives all eight slots on, each with a GMSK normal burst.
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(False)
        ' Both traces get upper bound 1023, so they hold 1024 points, which is the length the
        ' comment above the module gives.
        Dim Current(1023) As Single, MaxHold(1023) As Single
        For i As Integer = 0 To 1023
            ' Point i lies at -3250000 + i x 6500000/1024 Hz, a step of about 6347.66 Hz. Only i =
            ' 448, 449 and 450 fall within 7 kHz of -400 kHz, since they are 6250, 98 and 6445 Hz
            ' away. So just three MaxHold points carry the 1 mW peak, and Current stays flat.
            Current(i) = 0.00000001F : MaxHold(i) = 0.00000001F  ' -80 dBm
            ' A 1 mW (0 dBm) transient at -400 kHz in the MaxHold trace.
            If Math.Abs(-3250000.0 + i * 6500000.0 / 1024 + 400000.0) <= 7000 Then MaxHold(i) = 1
        Next
        Dim Graph As VelreFen.GSMPlusPlusTypes.GSMStructure.SScrnModAndTransSpectrumFreqDom = Nothing

        Console.WriteLine("== Example009 (GSMPrepareScrnTransSpectrumGraph)")
        ' The same inputs run once in Curve mode and once in FSV mode, so any difference in the
        ' printed trace lengths, x axis and verdicts comes from the mode alone.
        For Each Mode As VelreFen.GSMPlusPlusTypes.GSMEnum.ECompatibleMode In {VelreFen.GSMPlusPlusTypes.GSMEnum.ECompatibleMode.Curve, VelreFen.GSMPlusPlusTypes.GSMEnum.ECompatibleMode.FSV}
            Screen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.BTSNORMAL,
                             VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.BS2, Frame, 0, New VelreFen.GSMPlusPlusTypes.GSMStructure.SMultiCarrierConfig,
                             True, True, 40, 4, Mode, Current, MaxHold, 40, 0, VelreFen.GSMPlusPlusTypes.GSMEnum.EInputImpedance.e50OHM, Graph)
            With Graph.LimitCheckedAllTraces
                ' The trace lengths, xStart and xStep are read from the result after the call, so
                ' they show how each mode cut and resampled the 1024 points passed in.
                Console.WriteLine("BTS E-GSM 900 GMSK, ref 40 dBm, {0} mode: {1} / {2} points, x from {3:F0} Hz step {4:F1} Hz",
                                  If(Mode = VelreFen.GSMPlusPlusTypes.GSMEnum.ECompatibleMode.FSV, "FSV", "Curve (FSP)"),
                                  .Current.Trace.Length, .MaxHold.Trace.Length, .xStart, .xStep)
            End With
            ' LimitLineText prints each point as kHz:dBm and puts "|" wherever an x value is NaN,
            ' so breaks in the limit line show up as gaps.
            Console.WriteLine("  Limit line (kHz:dBm): {0}", ExampleShared.LimitLineText(Graph.UpperLimitLine))
            ' Each trace gets its own pass flag besides the overall one. Only MaxHold carries the
            ' 0 dBm peak, so the two per-trace flags can differ.
            Console.WriteLine("  Grid y {0} .. {1}; Current passed {2}, MaxHold passed {3}, overall {4}",
                              Graph.Grid.yGridAxis.MinimumString, Graph.Grid.yGridAxis.MaximumString,
                              Graph.LimitCheckedAllTraces.Current.LimitCheckPassed, Graph.LimitCheckedAllTraces.MaxHold.LimitCheckPassed, Graph.LimitCheckPassed)
        Next
    End Sub
End Module
