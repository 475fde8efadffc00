' 001 GSMTransSpectrumLimitGenerator: a host asks for the switching-transient limit points of a
' mobile and a base station and prints them (offset, RBW, sweeps, limit in dBc).
Module Example001
    Public Sub Run()
        ' Typed as the interface, so only IGSMTransSpectrumLimitGenerator members are used here.
        Dim Gen As GSMTransSpectrumLimitGenerator.IGSMTransSpectrumLimitGenerator = New GSMTransSpectrumLimitGenerator.CGSMTransSpectrumLimitGenerator()
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(False)
        ' Starts as Nothing. Print reads Points.Length without a Nothing check, so each Calculate
        ' call must leave Points filled.
        Dim Points() As VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom = Nothing

        Console.WriteLine("== Example001 (GSMTransSpectrumLimitGenerator)")
        ' Mobile case: E-GSM 900, MSNORMAL, power class MS4, a default multi-carrier
        ' configuration, the shared frame, then 0, 33 and three True flags.
        Gen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.MSNORMAL,
                      VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.MS4, New VelreFen.GSMPlusPlusTypes.GSMStructure.SMultiCarrierConfig,
                      Frame, 0, 33, True, True, True, Points)
        Print("MS E-GSM 900, 33 dBm", Points)
        ' Reuses Frame and overwrites Points. The only difference in the flags from the first call
        ' is the second one, False here, which the printed title labels "right side only".
        Gen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.BTSNORMAL,
                      VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.BS2, New VelreFen.GSMPlusPlusTypes.GSMStructure.SMultiCarrierConfig,
                      Frame, 0, 40, True, False, True, Points)
        Print("BTS E-GSM 900 GMSK, 40 dBm, right side only", Points)
    End Sub

    Private Sub Print(ByVal Title As String, ByVal Points() As VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom)
        Console.WriteLine("{0}: {1} points", Title, Points.Length)
        For Each P As VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom In Points
            ' Offset and RBW are divided by 1000 to show kHz, so an offset of 400000 prints as 400
            ' in a six-character right-aligned column.
            Console.WriteLine("  {0,6} kHz  RBW {1} kHz  {2} sweeps  limit {3} dBc", P.FrequencyOffset / 1000, P.RBW / 1000, P.Sweeps, P.Limit)
        Next
    End Sub
End Module
