' 006 GSMModSpectrumLimitGenerator: a caller fills the frame configuration and asks for the
' modulation-spectrum limit points of an E-GSM 900 mobile and a DCS 1800 multi-carrier BTS.
Module Example006
    Public Sub Run()
        Dim Gen As GSMModSpectrumLimitGenerator.IGSMModSpectrumLimitGenerator = New GSMModSpectrumLimitGenerator.CGSMModSpectrumLimitGenerator()
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(False)
        ' Starts as the default configuration. It is changed between the two calls, so the first
        ' call sees only default values.
        Dim MC As New VelreFen.GSMPlusPlusTypes.GSMStructure.SMultiCarrierConfig
        Dim Points() As VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom = Nothing

        Console.WriteLine("== Example006 (GSMModSpectrumLimitGenerator)")
        ' E-GSM 900 mobile at 33 with flags True, False, True after the 50 and 200 arguments, as
        ' the printed line reports.
        Gen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.MSNORMAL,
                      VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.MS4, MC, Frame, 0, 33, True, 50, 200, True, False, True, Points)
        Console.WriteLine("MS4 E-GSM 900, 33 dBm, up to 1800 kHz, right side: {0} points", Points.Length)
        Print(Points)

        ' Set only after the first call has returned, so only the DCS 1800 call sees a
        ' multi-carrier BTS with 4 active carriers.
        MC.MultiCarrierBTS = True
        MC.NumberOfActiveCarriers = 4
        ' Same frame, flags and 50/200 arguments as before; band, device type, power class and
        ' level change.
        Gen.Calculate(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.DCS1800, VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.BTSNORMAL,
                      VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass.BS2, MC, Frame, 0, 40, True, 50, 200, True, False, True, Points)
        Console.WriteLine("BS2 DCS 1800, 40 dBm, 4 carriers, up to 1800 kHz, right side: {0} points", Points.Length)
        Print(Points)
    End Sub

    Private Sub Print(ByVal Points() As VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom)
        For Each P In Points
            ' Offset and RBW are shown in kHz (1800000 prints as 1800), and the limit is shown
            ' with three decimals in eight columns.
            Console.WriteLine("  {0,6} kHz  RBW {1,3} kHz  {2,3} sweeps  limit {3,8:F3} dBc", P.FrequencyOffset / 1000, P.RBW / 1000, P.Sweeps, P.Limit)
        Next
    End Sub
End Module
