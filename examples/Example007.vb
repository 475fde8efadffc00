' 007 VelreFen.GSMPlusPlusTypes: a caller asks CGSMMethods for GSM timing and channel figures and
' CEnumServices for display texts, and prints what comes back.
Module Example007
    ''' <summary>
    ''' Run builds one IGSMMethods and one IEnumServices object. It fixes a normal burst, E-GSM 900
    ''' and a normal mobile station, and feeds these three choices into every query below, so
    ''' changing one of them changes all the printed lines.
    ''' </summary>
    Public Sub Run()
        Dim M As VelreFen.GSMPlusPlusTypes.GSMMethods.IGSMMethods = New VelreFen.GSMPlusPlusTypes.GSMMethods.CGSMMethods()
        Dim ES As VelreFen.GSMPlusPlusTypes.GSMEnum.IEnumServices = New VelreFen.GSMPlusPlusTypes.GSMEnum.CEnumServices()
        Dim Normal As VelreFen.GSMPlusPlusTypes.GSMEnum.EBurstType = VelreFen.GSMPlusPlusTypes.GSMEnum.EBurstType.NORMAL
        Dim Band As VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand = VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900
        Dim Device As VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType = VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.MSNORMAL

        Console.WriteLine("== Example007 (GSMPlusPlusTypes)")
        ' The four durations come back in seconds, and the factor 1000000.0 turns them into
        ' microseconds for the "us" labels. Burst and guard are asked for with
        ' ETimeslotLengths.EQUAL, so both belong to the equal-slot case.
        Console.WriteLine("Frame {0:F2} us, symbol {1:F4} us, burst {2:F2} us, guard {3:F2} us ({4})",
                          M.FrameDuration * 1000000.0, M.SymbolDuration(Normal) * 1000000.0,
                          M.BurstDuration(Normal, VelreFen.GSMPlusPlusTypes.GSMEnum.ETimeslotLengths.EQUAL) * 1000000.0,
                          M.GuardDuration(Normal, VelreFen.GSMPlusPlusTypes.GSMEnum.ETimeslotLengths.EQUAL) * 1000000.0,
                          ES.EBurstType_ToString(Normal))
        ' The link direction is worked out from the device type alone, and it is reused below both
        ' as the direction given to ARFCNToFrequency and as its printed text.
        Dim Link As VelreFen.GSMPlusPlusTypes.GSMEnum.ELinkDirection = M.GetLinkDirection(Device)
        ' The channel range prints the first and last elements of the returned array, so this line
        ' needs ARFCNList to return at least one channel for the band; an empty array would fail
        ' at Channels(0).
        Dim Channels As Integer() = M.ARFCNList(Band)
        Console.WriteLine("{0}: {1} channels, ARFCN {2}..{3}; {4} sends {5}",
                          ES.EFrequencyBand_ToString(Band), Channels.Length, Channels(0), Channels(Channels.Length - 1),
                          ES.EDeviceType_ToString(Device), ES.ELinkDirection_ToString(Link))
        ' ARFCN 975 belongs to the channels that E-GSM adds below the P-GSM range, while P-GSM
        ' starts at channel 1. The second call therefore asks P-GSM 900 for a channel number it
        ' does not cover, and its result is printed without the division by 1000000.0.
        Console.WriteLine("ARFCN 975 {0}: {1} MHz; ARFCN 0 on {2}: {3} MHz",
                          ES.ELinkDirection_ToString(Link), M.ARFCNToFrequency(975, Link, Band, True) / 1000000.0,
                          ES.EFrequencyBand_ToString(VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.PGSM900),
                          M.ARFCNToFrequency(0, Link, VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.PGSM900, True))
        ' The power control level is turned into a nominal level in dBm for the band. In the GSM
        ' 900 mobile table, PCL 5 is 33 dBm.
        Console.WriteLine("PCL 5 on {0}: {1} dBm; power classes: {2}", ES.EFrequencyBand_ToString(Band),
                          M.PCLToNominal(5, Band), String.Join(", ", ES.EPowerClass_AllStrings()))
    End Sub
End Module
