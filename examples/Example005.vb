' 005 GSMPrepareScrnTransSpectrumList: a host passes the levels measured at the limit offsets (dBm)
' and prints the list screen: absolute and relative levels, distance to the 001 limit, pass/fail.
Module Example005
    Public Sub Run()
        Dim Screen As GSMPrepareScrnTransSpectrumList.IGSMPrepareScrnTransSpectrumList = New GSMPrepareScrnTransSpectrumList.CGSMPrepareScrnTransSpectrumList()
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(False)
        Dim List As VelreFen.GSMPlusPlusTypes.GSMStructure.SScrnModAndTransSpectrumList = Nothing

        Console.WriteLine("== Example005 (GSMPrepareScrnTransSpectrumList)")
        ' BTS case with reference 40. Upper-side levels are -20 and -30 dBm at +400 and +600 kHz;
        ' lower-side levels are -15 and -30 dBm at -400 and -600 kHz. The call also passes 0 and a
        ' 50-ohm input impedance.
        Screen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.BTSNORMAL,
                         VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.BS2, Frame, 0, New VelreFen.GSMPlusPlusTypes.GSMStructure.SMultiCarrierConfig,
                         True, True, 40, New Single() {400000, 600000}, New Single() {-400000, -600000},
                         New Single() {-20, -30}, New Single() {-15, -30}, 0, VelreFen.GSMPlusPlusTypes.GSMEnum.EInputImpedance.e50OHM, List)
        Console.WriteLine("BTS E-GSM 900 GMSK, ref 40 dBm")
        For i As Integer = 0 To List.OffsetFrequencies.Length - 1
            ' Placeholder {0} is used twice, so both sides print the same magnitude from
            ' OffsetFrequencies(i), with the sign written in the format text. The boolean verdicts
            ' print as True or False.
            Console.WriteLine("  +{0} kHz: {1} dBm, {2} dBc, delta {3} dB, passed {4};  -{0} kHz: {5} dBm, {6} dBc, delta {7} dB, passed {8}",
                              List.OffsetFrequencies(i) / 1000,
                              List.Upper.Absolute.Values(i), List.Upper.Relative.Values(i), List.Upper.DeltaToLimts(i), List.Upper.Relative.LimitCheckPasseds(i),
                              List.Lower.Absolute.Values(i), List.Lower.Relative.Values(i), List.Lower.DeltaToLimts(i), List.Lower.Relative.LimitCheckPasseds(i))
        Next
        ' The list's own overall verdict across both sides.
        Console.WriteLine("Overall passed {0}", List.LimitCheckPassed)
    End Sub
End Module
