' Tests of 006 GSMModSpectrumLimitGenerator (modulation-spectrum limit list) and 004
' GSMPrepareScrnModSpectrumGraph (graph screen), called as their callers join them.
Namespace Global.VelreFen.GSMPlusPlusTypes.ModSpectrumTests

    Public Class GSM_ModSpectrum_Tests

        ' Eight normal GMSK slots, as a caller fills SFrameConfiguration.
        Friend Shared Function Frame(Optional ByVal Modulation As GSMEnum.EModulation = GSMEnum.EModulation.GMSK,
                                     Optional ByVal Rate As GSMEnum.ESymbolRate = GSMEnum.ESymbolRate.NSR,
                                     Optional ByVal Filter As GSMEnum.EFilter = GSMEnum.EFilter.GMSKPULSE) As GSMStructure.SFrameConfiguration
            ' SFrameConfiguration is a structure, and ReDim Slots(7) gives the eight slots 0 to 7.
            Dim F As New GSMStructure.SFrameConfiguration
            ReDim F.Slots(7)
            For i As Integer = 0 To 7
                ' Slot fields can be set through F.Slots(i) because array elements of a structure
                ' type are changed in place.
                F.Slots(i).BurstState = True
                F.Slots(i).BurstType = GSMEnum.EBurstType.NORMAL
                F.Slots(i).Modulation = Modulation
                F.Slots(i).SymbolRate = Rate
                F.Slots(i).Filter = Filter
            Next
            Return F
        End Function

        ' Limit list through the interface, both sides, sorted, sweeps 50/200 unless given.
        Private Shared Function Limits(ByVal Band As GSMEnum.EFrequencyBand, ByVal Device As GSMEnum.EDeviceType,
                                       ByVal PClass As GSMEnum.EPowerClass, ByVal Power As Single, ByVal Range1800 As Boolean,
                                       Optional ByVal Carriers As Integer = 0,
                                       Optional ByVal FrameConfig As GSMStructure.SFrameConfiguration = Nothing,
                                       Optional ByVal Avg50 As Integer = 50, Optional ByVal Avg200 As Integer = 200) As GSMStructure.SModTransSpectrumAtom()
            Dim Gen As GSMModSpectrumLimitGenerator.IGSMModSpectrumLimitGenerator = New GSMModSpectrumLimitGenerator.CGSMModSpectrumLimitGenerator()
            Dim MC As New GSMStructure.SMultiCarrierConfig
            ' With the default of 0 carriers the configuration stays single-carrier, and the
            ' multi-carrier path is only taken when a count is given.
            MC.MultiCarrierBTS = Carriers > 0
            MC.NumberOfActiveCarriers = Carriers
            ' An omitted structure parameter has Slots = Nothing, which is how the default
            ' eight-slot GMSK frame gets chosen.
            If FrameConfig.Slots Is Nothing Then FrameConfig = Frame()
            Dim Result() As GSMStructure.SModTransSpectrumAtom = Nothing
            ' Calculate fills Result through its last argument, and that filled array is what the
            ' helper returns.
            Gen.Calculate(Band, Device, PClass, MC, FrameConfig, 0, Power, True, Avg50, Avg200, Range1800, True, True, Result)
            Return Result
        End Function

        Private Shared Function At(ByVal List() As GSMStructure.SModTransSpectrumAtom, ByVal OffsetkHz As Integer) As GSMStructure.SModTransSpectrumAtom
            ' Offsets are whole kHz, so they convert exactly to Single Hz (all below 2^24). A
            ' missing offset gives a default atom whose Limit is 0.
            Return Array.Find(List, Function(A) A.FrequencyOffset = OffsetkHz * 1000.0F)
        End Function

        <Xunit.Fact>
        Public Sub LimitList_MobileEGSM900()
            Dim L = Limits(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EPowerClass.MS4, 33, False)
            ' The 62 points split 31 per side, mirrored from −5.8 MHz to +5.8 MHz, and each offset
            ' is checked on both sides.
            Xunit.Assert.Equal(62, L.Length)
            Xunit.Assert.Equal(-5800000.0F, L(0).FrequencyOffset)
            Xunit.Assert.Equal(5800000.0F, L(61).FrequencyOffset)
            Dim Expected() As Single = {0.5, -30, -33, -60, -60, -60, -63, -63, -65, -65}
            Dim Offsets() As Integer = {100, 200, 250, 400, 600, 1600, 1800, 2800, 3000, 5800}
            For i As Integer = 0 To Offsets.Length - 1
                ' The +0.5 at 100 kHz is the one limit above the carrier reference, and the limits
                ' drop to −65 by 3000 kHz.
                Xunit.Assert.Equal(Expected(i), At(L, Offsets(i)).Limit)
                Xunit.Assert.Equal(Expected(i), At(L, -Offsets(i)).Limit)
            Next
        End Sub

        ' RBW and sweeps: 30 kHz with the "200" count below 1800 kHz, 100 kHz with the "50" count from
        ' there on; with RangeLimitTo1800kHz only points up to 1800 kHz stay. Relaxation iii at 5 dBm.
        <Xunit.Fact>
        Public Sub RangeLimit1800_AndAveragingCounts()
            Dim L = Limits(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EPowerClass.MS4, 5, True, Avg50:=7, Avg200:=9)
            ' Cutting the range at 1800 kHz leaves 11 points per side, 22 in all.
            Xunit.Assert.Equal(22, L.Length)
            Xunit.Assert.Equal(1800000.0F, L.Max(Function(A) Math.Abs(A.FrequencyOffset)))
            ' At 5 dBm the limits at 400, 600 and 1800 kHz are −41, −56 and −51, against −60, −60
            ' and −63 at 33 dBm.
            Xunit.Assert.Equal(-41.0F, At(L, 400).Limit)
            Xunit.Assert.Equal(-56.0F, At(L, 600).Limit)
            Xunit.Assert.Equal(-56.0F, At(L, -1600).Limit)
            Xunit.Assert.Equal(-51.0F, At(L, 1800).Limit)
            ' The 1600 kHz point takes Avg200 (9) with 30 kHz RBW, and the 1800 kHz point takes
            ' Avg50 (7) with 100 kHz RBW.
            Xunit.Assert.Equal(9, At(L, 1600).Sweeps)
            Xunit.Assert.Equal(30000.0F, At(L, 1600).RBW)
            Xunit.Assert.Equal(7, At(L, 1800).Sweeps)
            Xunit.Assert.Equal(100000.0F, At(L, 1800).RBW)
        End Sub

        ' Rule by device and power class: base station (A2/B2), micro (A3, relaxation v), pico (A4/B4).
        <Xunit.Theory>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EPowerClass.BS2, 43.0F, -60.0F, -70.0F, -73.0F, -75.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EPowerClass.BS2, 10.0F, -60.0F, -60.0F, -63.0F, -65.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSMICRO, GSMEnum.EPowerClass.BSM1, 30.0F, -60.0F, -60.0F, -63.0F, -70.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSMICRO, GSMEnum.EPowerClass.BSM1, 10.0F, -60.0F, -60.0F, -63.0F, -69.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSPICO, GSMEnum.EPowerClass.BSP1, 10.0F, -60.0F, -60.0F, -63.0F, -70.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.BTSPICO, GSMEnum.EPowerClass.BSP1, 10.0F, -60.0F, -60.0F, -63.0F, -75.0F)>
        Public Sub RuleByDeviceAndPowerClass(ByVal Band As GSMEnum.EFrequencyBand, ByVal Device As GSMEnum.EDeviceType, ByVal PClass As GSMEnum.EPowerClass,
                                             ByVal Power As Single, ByVal L400 As Single, ByVal L600 As Single, ByVal L1200 As Single, ByVal L1800 As Single)
            Dim L = Limits(Band, Device, PClass, Power, True)
            ' Assert.Equal compares the two arrays element by element. For example, BS2 at 43 dBm
            ' gets −70/−73/−75 beyond 400 kHz, and at 10 dBm it gets −60/−63/−65.
            Xunit.Assert.Equal({L400, L600, L1200, L1800}, {At(L, 400).Limit, At(L, 600).Limit, At(L, 1200).Limit, At(L, 1800).Limit})
        End Sub

        ' Multi-carrier BTS: +10 log10(N) from 1800 kHz on only.
        <Xunit.Fact>
        Public Sub MultiCarrier_RaisesFarLimits()
            Dim One = Limits(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EPowerClass.BS2, 40, True)
            Dim Four = Limits(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EPowerClass.BS2, 40, True, Carriers:=4)
            ' With four carriers the 1800 kHz limit rises by 10 log10(4) ≈ 6.021 dB, from −72 to
            ' −65.979, on the negative side too.
            Xunit.Assert.Equal(-72.0F, At(One, 1800).Limit)
            Xunit.Assert.Equal(-65.979, At(Four, -1800).Limit, 3)
            ' Below 1800 kHz the carrier count does not change the limit.
            Xunit.Assert.Equal(At(One, 1600).Limit, At(Four, 1600).Limit)
        End Sub

        ' GetCase: 2 only for 13 kSps with the wideband filter; case 2 is a fixed mask at 30 kHz / 200 sweeps.
        <Xunit.Fact>
        Public Sub Case2_FixedMask()
            Dim Gen As New GSMModSpectrumLimitGenerator.CGSMModSpectrumLimitGenerator()
            Dim Wide = Frame(Rate:=GSMEnum.ESymbolRate.Rate_13kSps, Filter:=GSMEnum.EFilter.Wideband_Filter)
            ' GetCase returns 2 for 13 kSps with the wideband filter. The same rate with the
            ' default GMSK pulse filter gives case 1.
            Xunit.Assert.Equal(2, Gen.GetCase(Wide.Slots(0)))
            Xunit.Assert.Equal(1, Gen.GetCase(Frame(Rate:=GSMEnum.ESymbolRate.Rate_13kSps).Slots(0)))
            Dim L = Limits(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EPowerClass.MS4, 33, False, FrameConfig:=Wide)
            Dim Offsets() As Integer = {100, 200, 250, 400, 600, 800, 1600, 1800, 2800, 3000, 5800}
            ' Case 2 has its own gentler slope near the carrier (−12.3 at 200 kHz, −40 at 400 kHz)
            ' and then joins the case-1 far limits.
            Dim Expected() As Single = {0.5, -12.3, -25, -40, -55, -60, -60, -63, -63, -65, -65}
            For i As Integer = 0 To Offsets.Length - 1
                Xunit.Assert.Equal(Expected(i), At(L, Offsets(i)).Limit)
            Next
            ' Even points beyond 1800 kHz, which in case 1 use 100 kHz and the "50" count, keep 30
            ' kHz and 200 sweeps here.
            Xunit.Assert.True(L.All(Function(A) A.RBW = 30000.0F AndAlso A.Sweeps = 200))
        End Sub

        ' 004: two 1024-point traces (dBm) at OvMultiplier 4, i.e. 6.5 MHz span; limits for MS4 at ref 30.
        Private Shared Function Graph(ByVal Mode As GSMEnum.ECompatibleMode, ByVal Current() As Single, ByVal Average() As Single) As GSMStructure.SScrnModAndTransSpectrumFreqDom
            Dim Screen As GSMPrepareScrnModSpectrumGraph.IGSMPrepareScrnModSpectrumGraph = New GSMPrepareScrnModSpectrumGraph.CGSMPrepareScrnModSpectrumGraph()
            Dim Result As GSMStructure.SScrnModAndTransSpectrumFreqDom = Nothing
            ' The trace spans 6.5 MHz in 1024 points, so each input point is 6500000 / 1024 ≈
            ' 6347.656 Hz apart.
            Screen.Calculate(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EPowerClass.MS4, Frame(), 0, New GSMStructure.SMultiCarrierConfig,
                             True, True, 30, 4, Mode, Current, Average, 30, 0, Result)
            Return Result
        End Function

        Private Shared Function Flat(ByVal Level As Single) As Single()
            ' Dim T(1023) makes 1024 elements, matching the trace length the screen expects.
            Dim T(1023) As Single
            For i As Integer = 0 To 1023 : T(i) = Level : Next
            Return T
        End Function

        <Xunit.Fact>
        Public Sub GraphScreen_FspMode()
            Dim R = Graph(GSMEnum.ECompatibleMode.FSP, Flat(-80), Flat(-80))
            Xunit.Assert.True(R.LimitCheckPassed)
            Xunit.Assert.True(R.LimitCheckedAllTraces.Current.LimitCheckPassed And R.LimitCheckedAllTraces.Average.LimitCheckPassed)
            ' FSP resamples the ±1.8 MHz cut into 512 points: 512 × 7017.1 Hz ≈ 3.59 MHz, starting
            ' near −1.796 MHz.
            Xunit.Assert.Equal(512, R.LimitCheckedAllTraces.Current.Trace.Length)
            Xunit.Assert.Equal(512, R.LimitCheckedAllTraces.Average.Trace.Length)
            Xunit.Assert.Equal(512, R.LimitCheckedAllTraces.xValues.Length)
            Xunit.Assert.Equal(-1796387.0, R.LimitCheckedAllTraces.xStart, 0)
            Xunit.Assert.Equal(7017.1, R.LimitCheckedAllTraces.xStep, 1)
            Dim X = R.UpperLimitLine.xValues, Y = R.UpperLimitLine.yValues
            ' The 23 points are 11 per side plus a NaN between −100 kHz and +100 kHz, which breaks
            ' the line across the carrier.
            Xunit.Assert.Equal(23, X.Length)
            Xunit.Assert.Equal({-1800000.0F, -100000.0F, Single.NaN, 100000.0F, 1800000.0F}, {X(0), X(10), X(11), X(12), X(22)})
            ' Y values are the relative limits shifted by the reference of 30: 0.5 → 30.5, −30 →
            ' 0, −60 → −30, −63 → −33.
            Xunit.Assert.Equal({-33.0F, 30.5F, Single.NaN, 30.5F, 0.0F, -3.0F, -30.0F, -30.0F, -33.0F}, {Y(0), Y(10), Y(11), Y(12), Y(13), Y(14), Y(15), Y(21), Y(22)})
            ' The y axis spans 100 dB, from 40 dB below the lowest line value to the reference of
            ' 30.
            Xunit.Assert.Equal({-70.0, 30.0}, {R.Grid.yGridAxis.Minimum, R.Grid.yGridAxis.Maximum})
            Xunit.Assert.Equal("30 dB", R.Grid.yGridAxis.MaximumString)
        End Sub

        ' A -20 dBm bump at +600 kHz (limit -30 dBm): either trace clears its own and the overall
        ' flag. FSV keeps all 567 points of the cut.
        <Xunit.Theory>
        <Xunit.InlineData(False)>
        <Xunit.InlineData(True)>
        Public Sub LimitCheck_PerTrace(ByVal InAverage As Boolean)
            Dim Current = Flat(-80), Average = Flat(-80)
            For i As Integer = 0 To 1023
                ' Input bin i lies at −3.25 MHz + i × 6347.656 Hz, so only the bins within 7 kHz
                ' of +600 kHz get the −20 dBm bump.
                If Math.Abs(-3250000.0 + i * 6500000.0 / 1024 - 600000.0) <= 7000 Then
                    If InAverage Then Average(i) = -20 Else Current(i) = -20
                End If
            Next
            Dim R = Graph(GSMEnum.ECompatibleMode.FSV, Current, Average)
            ' FSV keeps the native step, and 567 × 6347.656 Hz ≈ 3.6 MHz covers ±1.8 MHz.
            Xunit.Assert.Equal(567, R.LimitCheckedAllTraces.Average.Trace.Length)
            Xunit.Assert.Equal(6347.656, R.LimitCheckedAllTraces.xStep, 3)
            Xunit.Assert.False(R.LimitCheckPassed)
            ' Only the trace holding the bump fails its check, and the overall flag fails with it.
            Xunit.Assert.Equal(Not InAverage, R.LimitCheckedAllTraces.Average.LimitCheckPassed)
            Xunit.Assert.Equal(InAverage, R.LimitCheckedAllTraces.Current.LimitCheckPassed)
        End Sub

        ' An empty trace: the initialised screen, nothing cut, no limit line, checks passed.
        <Xunit.Fact>
        Public Sub EmptyTrace_GivesInitialisedScreen()
            ' An empty Current trace yields empty output for both traces, even though Average
            ' holds 1024 points.
            Dim R = Graph(GSMEnum.ECompatibleMode.FSP, New Single() {}, Flat(-80))
            Xunit.Assert.True(R.LimitCheckPassed And R.LimitCheckedAllTraces.Current.LimitCheckPassed And R.LimitCheckedAllTraces.Average.LimitCheckPassed)
            Xunit.Assert.Empty(R.LimitCheckedAllTraces.Current.Trace)
            Xunit.Assert.Empty(R.LimitCheckedAllTraces.Average.Trace)
            Xunit.Assert.Empty(R.UpperLimitLine.xValues)
        End Sub

    End Class

End Namespace
