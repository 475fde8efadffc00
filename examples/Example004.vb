' 004 GSMPrepareScrnModSpectrumGraph: a host passes the Current and Average traces (dBm, 1024
' points at 4 x 1.625 MHz) and prints the graph screen: cut traces, limit line, check per trace.
Module Example004
    Public Sub Run()
        Dim Screen As GSMPrepareScrnModSpectrumGraph.IGSMPrepareScrnModSpectrumGraph = New GSMPrepareScrnModSpectrumGraph.CGSMPrepareScrnModSpectrumGraph()
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(False)
        Dim Current(1023) As Single, Average(1023) As Single
        ' Point i lies at -3.25 MHz + i × 6347.65625 Hz, which spans the 6.5 MHz = 4 × 1.625 MHz
        ' width. Only points 606 (596.68 kHz, 3.3 kHz off) and 607 (603.03 kHz, 3.0 kHz off) fall
        ' within 7 kHz of 600 kHz, while 605 and 608 miss by about 9.7 and 9.4 kHz. So the spur is
        ' two points wide.
        For i As Integer = 0 To 1023
            Current(i) = -80 : Average(i) = -80
            ' A -20 dBm spur at +600 kHz in the Average trace.
            If Math.Abs(-3250000.0 + i * 6500000.0 / 1024 - 600000.0) <= 7000 Then Average(i) = -20
        Next
        Dim Graph As VelreFen.GSMPlusPlusTypes.GSMStructure.SScrnModAndTransSpectrumFreqDom = Nothing

        Console.WriteLine("== Example004 (GSMPrepareScrnModSpectrumGraph)")
        ' Both traces are passed with FSP compatible mode and 4 as the span multiple named in the
        ' header. The reference level is 30, as the printed line states.
        Screen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.MSNORMAL,
                         VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.MS4, Frame, 0, New VelreFen.GSMPlusPlusTypes.GSMStructure.SMultiCarrierConfig,
                         True, True, 30, 4, VelreFen.GSMPlusPlusTypes.GSMEnum.ECompatibleMode.FSP, Current, Average, 30, 0, Graph)
        ' Prints the lengths of the traces the screen returns, which are read from Graph and not
        ' from the 1024-point inputs, and its x axis formatted as whole Hz and tenths of Hz.
        With Graph.LimitCheckedAllTraces
            Console.WriteLine("MS4 E-GSM 900, ref 30 dBm, FSP mode: {0} / {1} points, x from {2:F0} Hz step {3:F1} Hz",
                              .Current.Trace.Length, .Average.Trace.Length, .xStart, .xStep)
        End With
        Console.WriteLine("Limit line (kHz:dBm): {0}", ExampleShared.LimitLineText(Graph.UpperLimitLine))
        Console.WriteLine("Grid y {0} .. {1}, x {2} .. {3}", Graph.Grid.yGridAxis.MinimumString, Graph.Grid.yGridAxis.MaximumString,
                          Graph.Grid.xGridAxis.MinimumString, Graph.Grid.xGridAxis.MaximumString)
        ' Shows the per-trace verdicts next to the overall one, so the spur's effect on Average
        ' can be seen separately from Current.
        Console.WriteLine("Current passed {0}, Average passed {1}, overall {2}", Graph.LimitCheckedAllTraces.Current.LimitCheckPassed,
                          Graph.LimitCheckedAllTraces.Average.LimitCheckPassed, Graph.LimitCheckPassed)
    End Sub
End Module
