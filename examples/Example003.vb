' 003 GSMPrepareScrnModSpectrumList (C#): a host passes the measured modulation-spectrum powers
' (dBm) at the limit offsets and prints the list screen: levels, deltas to the 006 limits, verdicts.
Module Example003
    Public Sub Run()
        Dim Screen As GSMPrepareScrnModSpectrumList.IGSMPrepareScrnModSpectrumList = New GSMPrepareScrnModSpectrumList.CGSMPrepareScrnModSpectrumList()
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(False)
        ' Index i of each power array pairs with index i of the offset arrays in the call below.
        ' Positive side: -10 dBm at +200 kHz and -40 dBm at +400 kHz. Negative side: -12 dBm at
        ' -200 kHz and -25 dBm at -400 kHz.
        Dim PosPowers() As Single = {-10, -40}
        Dim NegPowers() As Single = {-12, -25}
        Dim List As VelreFen.GSMPlusPlusTypes.GSMStructure.SScrnModAndTransSpectrumList = Nothing

        Console.WriteLine("== Example003 (GSMPrepareScrnModSpectrumList)")
        ' Offsets are given in Hz, as separate positive and negative lists. 30 is the reference
        ' level and 3 the attenuation, as the next printed line states.
        Screen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.MSNORMAL,
                         VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.MS4, Frame, 0, New VelreFen.GSMPlusPlusTypes.GSMStructure.SMultiCarrierConfig,
                         True, True, 30, New Single() {200000, 400000}, New Single() {-200000, -400000}, PosPowers, NegPowers, 3, List)
        Console.WriteLine("MS4 E-GSM 900, ref 30 dBm, attenuation 3 dB")
        ' The loop bounds come from OffsetFrequencies. The Upper and Lower arrays are indexed with
        ' the same i, so they must be at least as long.
        For i As Integer = 0 To List.OffsetFrequencies.Length - 1
            ' Offsets are divided by 1000 for kHz, so 200000 prints as 200. Each verdict comes
            ' from the relative LimitCheckPasseds entry of its side.
            Console.WriteLine("  {0,4} kHz  upper {1,4} dBm {2,4} dBc delta {3,4} {4}   lower {5,4} dBm {6,4} dBc delta {7,4} {8}",
                              List.OffsetFrequencies(i) / 1000,
                              List.Upper.Absolute.Values(i), List.Upper.Relative.Values(i), List.Upper.DeltaToLimts(i), If(List.Upper.Relative.LimitCheckPasseds(i), "pass", "FAIL"),
                              List.Lower.Absolute.Values(i), List.Lower.Relative.Values(i), List.Lower.DeltaToLimts(i), If(List.Lower.Relative.LimitCheckPasseds(i), "pass", "FAIL"))
        Next
        ' The list's own overall verdict, printed as it stands without combining the per-offset
        ' verdicts here.
        Console.WriteLine("Limit check passed: {0}", List.LimitCheckPassed)
    End Sub
End Module
