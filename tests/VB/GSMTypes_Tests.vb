' Tests of 007 VelreFen.GSMPlusPlusTypes: the GSM timing, band and power arithmetic of CGSMMethods,
' and the enumeration texts and value lists of CEnumServices.
Namespace Global.VelreFen.GSMPlusPlusTypes.Tests

    Public Class GSMTypes_Tests

        Private ReadOnly M As GSMMethods.IGSMMethods = New GSMMethods.CGSMMethods()
        Private ReadOnly ES As GSMEnum.IEnumServices = New GSMEnum.CEnumServices()

        ' Durations in µs, rounded to 2 places.
        Private Shared Function Us(ByVal Seconds As Double) As Double
            ' Rounding to two places in µs turns the long double results into figures that
            ' Assert.Equal can compare exactly, e.g. a frame of about 0.00461538 s becomes
            ' 4615.38.
            Return Math.Round(Seconds * 1000000.0, 2)
        End Function

        <Xunit.Fact>
        Public Sub Timing_NormalAndHigherSymbolRate()
            ' The expected figures fit together: eight equal bursts of 576.92 µs make up the
            ' 4615.38 µs frame, and the normal symbol (3.69 µs) is about 1.2 times the higher-rate
            ' one (3.08 µs).
            Xunit.Assert.Equal(4615.38, Us(M.FrameDuration))
            Xunit.Assert.Equal(3.69, Us(M.SymbolDuration(GSMEnum.EBurstType.NORMAL)))
            Xunit.Assert.Equal(3.08, Us(M.SymbolDuration(GSMEnum.EBurstType.HIGHERSYMBOLRATE)))
            Xunit.Assert.Equal(576.92, Us(M.BurstDuration(GSMEnum.EBurstType.NORMAL, GSMEnum.ETimeslotLengths.EQUAL)))
            ' An ALLDATAHSR burst in an equal slot has the same 576.92 µs length as a normal
            ' burst.
            Xunit.Assert.Equal(576.92, Us(M.BurstDuration(GSMEnum.EBurstType.ALLDATAHSR, GSMEnum.ETimeslotLengths.EQUAL)))
            Xunit.Assert.Equal(30.46, Us(M.GuardDuration(GSMEnum.EBurstType.NORMAL, GSMEnum.ETimeslotLengths.EQUAL)))
            ' The LONG timeslot setting gives a longer guard, 33.23 µs against 30.46 µs for EQUAL.
            Xunit.Assert.Equal(33.23, Us(M.GuardDuration(GSMEnum.EBurstType.NORMAL, GSMEnum.ETimeslotLengths.LONG)))
            ' The active part plus the equal guard (546.46 + 30.46) gives the 576.92 µs burst, and
            ' the useful part is one normal symbol (3.69 µs) shorter than the active part.
            Xunit.Assert.Equal(542.77, Us(M.UsefulPartDuration(GSMEnum.EBurstType.NORMAL)))
            Xunit.Assert.Equal(546.46, Us(M.ActivePartDuration(GSMEnum.EBurstType.NORMAL)))
            ' For a normal burst the middle of the midamble sits at half the active part, 546.46 /
            ' 2 = 273.23 µs.
            Xunit.Assert.Equal(273.23, Us(M.MidOfMidambleOffset(GSMEnum.EBurstType.NORMAL)))
            Xunit.Assert.Equal(272.31, Us(M.MidOfMidambleOffset(GSMEnum.EBurstType.HIGHERSYMBOLRATE)))
        End Sub

        ' Slot 0 of 4 is long unless all slots are equal; the others are short.
        <Xunit.Theory>
        <Xunit.InlineData(False, 0, 579.69)>
        <Xunit.InlineData(False, 1, 576.0)>
        <Xunit.InlineData(True, 1, 576.92)>
        Public Sub SlotDuration_FollowsTimeslotLength(ByVal Equal As Boolean, ByVal Slot As Integer, ByVal Expected As Double)
            Dim Methods As New GSMMethods.CGSMMethods()
            ' Unequal slots still fill half a frame: 579.69 + 3 × 576.0 = 2307.69 µs, which is
            ' 4615.38 / 2.
            Xunit.Assert.Equal(Expected, Us(Methods.SlotDuration(GSMEnum.EBurstType.NORMAL, Equal, Slot)))
        End Sub

        <Xunit.Theory>
        <Xunit.InlineData(128, GSMEnum.ELinkDirection.UPLINK, GSMEnum.EFrequencyBand.GSM850, 824200000.0)>
        <Xunit.InlineData(128, GSMEnum.ELinkDirection.DOWNLINK, GSMEnum.EFrequencyBand.GSM850, 869200000.0)>
        <Xunit.InlineData(975, GSMEnum.ELinkDirection.UPLINK, GSMEnum.EFrequencyBand.EGSM900, 880200000.0)>
        <Xunit.InlineData(0, GSMEnum.ELinkDirection.UPLINK, GSMEnum.EFrequencyBand.PGSM900, Double.NaN)>
        Public Sub ARFCNToFrequency_ValidChannels(ByVal ARFCN As Integer, ByVal Link As GSMEnum.ELinkDirection, ByVal Band As GSMEnum.EFrequencyBand, ByVal Expected As Double)
            ' Downlink lies 45 MHz above uplink for GSM 850 channel 128 (824.2 to 869.2 MHz), and
            ' channel 0 is not a P-GSM 900 channel, so that case expects NaN.
            Xunit.Assert.Equal(Expected, M.ARFCNToFrequency(ARFCN, Link, Band, True))
        End Sub

        <Xunit.Fact>
        Public Sub ARFCNRanges_AndReverseLookup()
            ' The 374 DCS 1800 channels end at 885, so they run 512 to 885 (885 − 512 + 1 = 374),
            ' which fits channel 512 mapping to 1805.2 MHz below.
            Dim Dcs As Integer() = M.ARFCNList(GSMEnum.EFrequencyBand.DCS1800)
            Xunit.Assert.Equal(374, Dcs.Length)
            Xunit.Assert.Equal(885, Dcs(373))
            ' The E-GSM 900 list starts at 975 rather than 0, even though channel 0 is valid in
            ' that band.
            Xunit.Assert.Equal(975, M.ARFCNList(GSMEnum.EFrequencyBand.EGSM900)(0))
            Xunit.Assert.False(M.ARFCNValid(0, GSMEnum.EFrequencyBand.PGSM900))
            Xunit.Assert.True(M.ARFCNValid(0, GSMEnum.EFrequencyBand.EGSM900))
            Xunit.Assert.Equal(512, M.FrequencyToARFCN(1805200000.0, GSMEnum.ELinkDirection.DOWNLINK, GSMEnum.EFrequencyBand.DCS1800))
            ' Off the channel grid, or the uplink frequency asked as downlink: no channel.
            Xunit.Assert.Equal(-1, M.FrequencyToARFCN(1805300000.0, GSMEnum.ELinkDirection.DOWNLINK, GSMEnum.EFrequencyBand.DCS1800))
            ' 1710.2 MHz is 95 MHz below the downlink of channel 512, so as a downlink frequency
            ' it matches no channel.
            Xunit.Assert.Equal(-1, M.FrequencyToARFCN(1710200000.0, GSMEnum.ELinkDirection.DOWNLINK, GSMEnum.EFrequencyBand.DCS1800))
            ' A band the tables don't hold.
            Xunit.Assert.Throws(Of Collections.Generic.KeyNotFoundException)(Function() M.ARFCNValid(1, CType(99, GSMEnum.EFrequencyBand)))
        End Sub

        <Xunit.Fact>
        Public Sub LinkDirection_OfDeviceType()
            ' Base-station device types map to downlink and mobile types to uplink.
            Xunit.Assert.Equal(GSMEnum.ELinkDirection.DOWNLINK, M.GetLinkDirection(GSMEnum.EDeviceType.BTSMICRO))
            Xunit.Assert.Equal(GSMEnum.ELinkDirection.UPLINK, M.GetLinkDirection(GSMEnum.EDeviceType.MSSMALL))
            ' Unknown device: the zero value.
            Xunit.Assert.Equal(GSMEnum.ELinkDirection.DOWNLINK, M.GetLinkDirection(CType(99, GSMEnum.EDeviceType)))
            ' The micro BTS offers three power classes, M1 to M3, in this order.
            Xunit.Assert.Equal(New GSMEnum.EPowerClass() {GSMEnum.EPowerClass.BSM1, GSMEnum.EPowerClass.BSM2, GSMEnum.EPowerClass.BSM3},
                               M.PowerClassesOfDeviceType(GSMEnum.EDeviceType.BTSMICRO))
        End Sub

        <Xunit.Fact>
        Public Sub PowerLevels_PCLTablesAndClassMaximum()
            ' PCL 5 in E-GSM 900 is 33 dBm and PCL 30 in PCS 1900 is 34 dBm, while PCLs outside a
            ' band's table (20 in PCS 1900, 32 in E-GSM 900) give NaN.
            Xunit.Assert.Equal(33.0, M.PCLToNominal(5, GSMEnum.EFrequencyBand.EGSM900))
            Xunit.Assert.Equal(34.0, M.PCLToNominal(30, GSMEnum.EFrequencyBand.PCS1900))
            Xunit.Assert.True(Double.IsNaN(M.PCLToNominal(20, GSMEnum.EFrequencyBand.PCS1900)))
            Xunit.Assert.True(Double.IsNaN(M.PCLToNominal(32, GSMEnum.EFrequencyBand.EGSM900)))
            Xunit.Assert.Equal(15, M.NominalToPCL(0, GSMEnum.EFrequencyBand.DCS1800))
            ' Tolerances, class maxima and nominal powers all signal a band or class with no table
            ' entry by NaN, not by an exception.
            Xunit.Assert.Equal(4.0, M.PCLTolerance(5, GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EPowerClass.MS4, GSMEnum.EConditions.EXTREME))
            Xunit.Assert.True(Double.IsNaN(M.PCLTolerance(5, GSMEnum.EFrequencyBand.TGSM380, GSMEnum.EPowerClass.MS4, GSMEnum.EConditions.NORMAL)))
            Xunit.Assert.Equal(31.0, M.MaxNomOutput(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EPowerClass.MSE1, GSMEnum.EModulation.e16QAM))
            Xunit.Assert.True(Double.IsNaN(M.MaxNomOutput(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EPowerClass.MS4, GSMEnum.EModulation.GMSK)))
            Dim Slot As New GSMStructure.SBurstParameters With {.DynamicPCL = 1, .PCL = 5, .Modulation = GSMEnum.EModulation.GMSK}
            ' The same slot with PCL 5 gives 43.031 dBm for a BS4 base station. For a mobile it
            ' gives 33 dBm, the PCL 5 nominal level.
            Xunit.Assert.Equal(43.031, Math.Round(M.GetBurstPower(GSMEnum.EFrequencyBand.PGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EPowerClass.BS4, 2, Slot), 3))
            Xunit.Assert.Equal(33.0, M.GetBurstPower(GSMEnum.EFrequencyBand.PGSM900, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EPowerClass.BS4, 2, Slot))
        End Sub

        <Xunit.Fact>
        Public Sub EnumTexts_ListedAndUnlisted()
            Xunit.Assert.Equal("E-GSM 900", ES.EFrequencyBand_ToString(GSMEnum.EFrequencyBand.EGSM900))
            Xunit.Assert.Equal("Freq. Correction (FC)", ES.EBurstType_ToString(GSMEnum.EBurstType.FREQUENCYCORRECTION))
            Xunit.Assert.Equal("Higher 325 kHz", ES.ESymbolRate_ToString(GSMEnum.ESymbolRate.HSR))
            ' Values CEnumServices does not list give String.Empty.
            Xunit.Assert.Equal("", ES.EAnswer_ToString(CType(99, GSMEnum.EAnswer)))
            ' Index 54 points to the same enumeration member in the value list and in the text
            ' list.
            Xunit.Assert.Equal(GSMEnum.ELimitCheckType.BURSTPOWER_MAXHOLD, ES.ELimitCheckType_AllValues()(54))
            Xunit.Assert.Equal("Burst Power(MaxHold)", ES.ELimitCheckType_AllStrings()(54))
            ' The power-class texts repeat "1" to "5", so a text alone does not identify a class.
            Xunit.Assert.Equal(New String() {"1", "2", "3", "4", "5", "6", "7", "8", "M1", "M2", "M3", "P1", "1", "2", "3", "4", "5", "E1", "E2", "E3"},
                               ES.EPowerClass_AllStrings())
        End Sub

        ' For every enumeration: AllValues(i) has value i and text AllStrings(i), and the list holds
        ' all values but the names other parts add after the listed ones.
        <Xunit.Fact>
        Public Sub EnumLists_IndexAlignedForAll39()
            Dim Count As Integer = 0
            ' Each _AllValues method on the interface is matched by name with its _AllStrings and
            ' _ToString partners.
            For Each Fn As Reflection.MethodInfo In GetType(GSMEnum.IEnumServices).GetMethods()
                If Not Fn.Name.EndsWith("_AllValues") Then Continue For
                ' "_AllValues" is 10 characters long, so this leaves the enumeration prefix, e.g.
                ' "EAnswer".
                Dim E As String = Fn.Name.Substring(0, Fn.Name.Length - 10)
                ' These methods take no parameters, so Nothing is passed as the argument list.
                Dim Values As Array = CType(Fn.Invoke(ES, Nothing), Array)
                Dim Texts As String() = CType(GetType(GSMEnum.IEnumServices).GetMethod(E & "_AllStrings").Invoke(ES, Nothing), String())
                Dim ToText As Reflection.MethodInfo = GetType(GSMEnum.IEnumServices).GetMethod(E & "_ToString")
                Xunit.Assert.Equal(Values.Length, Texts.Length)
                For i As Integer = 0 To Values.Length - 1
                    ' The values must be 0, 1, 2 … in list order, so a gap or a reordering in an
                    ' enumeration fails here.
                    Xunit.Assert.Equal(i, Convert.ToInt32(Values.GetValue(i)))
                    ' The boxed enumeration value is passed to _ToString, whose text must equal
                    ' the text at the same index.
                    Xunit.Assert.Equal(Texts(i), CStr(ToText.Invoke(ES, New Object() {Values.GetValue(i)})))
                Next
                Count += 1
            Next
            ' Adding or removing an enumeration that has an _AllValues method changes this count.
            Xunit.Assert.Equal(39, Count)
        End Sub

    End Class

End Namespace
