' Tests of 001 GSMTransSpectrumLimitGenerator (switching-transient limits, SpecUtil, Resampler), 005
' GSMPrepareScrnTransSpectrumList (list screen) and 009 GSMPrepareScrnTransSpectrumGraph (graph screen),
' called as their callers join them.
Namespace Global.VelreFen.GSMPlusPlusTypes.TransSpectrumTests

    ''' <summary>
    ''' The limit generator is exercised directly and through the two screen builders, with all
    ''' eight slots bursting.
    ''' </summary>
    Public Class GSM_TransSpectrum_Tests

        ''' <summary>
        ''' Every slot is on and normal with one modulation. Filter and EqualTimeslotLength keep
        ''' their default values.
        ''' </summary>
        Private Shared Function Frame(Optional ByVal Modulation As GSMEnum.EModulation = GSMEnum.EModulation.GMSK) As GSMStructure.SFrameConfiguration
            Dim F As New GSMStructure.SFrameConfiguration
            ReDim F.Slots(7)
            For i As Integer = 0 To 7
                F.Slots(i).BurstState = True
                F.Slots(i).BurstType = GSMEnum.EBurstType.NORMAL
                F.Slots(i).Modulation = Modulation
            Next
            Return F
        End Function

        Private Shared Function Limits(ByVal Band As GSMEnum.EFrequencyBand, ByVal Device As GSMEnum.EDeviceType, ByVal Power As Single,
                                       Optional ByVal Modulation As GSMEnum.EModulation = GSMEnum.EModulation.GMSK,
                                       Optional ByVal Left As Boolean = True, Optional ByVal Right As Boolean = True,
                                       Optional ByVal Sort As Boolean = True) As GSMStructure.SModTransSpectrumAtom()
            Dim Gen As GSMTransSpectrumLimitGenerator.IGSMTransSpectrumLimitGenerator = New GSMTransSpectrumLimitGenerator.CGSMTransSpectrumLimitGenerator()
            Dim Result() As GSMStructure.SModTransSpectrumAtom = Nothing
            ' Calculate takes Sort before Left and Right, the reverse of this helper's parameter
            ' order. The power class is always BS2, and the multicarrier configuration is a
            ' default instance.
            Gen.Calculate(Band, Device, GSMEnum.EPowerClass.BS2, New GSMStructure.SMultiCarrierConfig, Frame(Modulation), 0, Power, Sort, Left, Right, Result)
            Return Result
        End Function

        Private Shared Function LimitAt(ByVal L() As GSMStructure.SModTransSpectrumAtom, ByVal Offset As Single) As Single
            ' Offsets are whole hertz, so exact Single equality finds them.
            Return Array.Find(L, Function(A) A.FrequencyOffset = Offset).Limit
        End Function

        <Xunit.Fact>
        Public Sub LimitList_MobileEGSM900()
            Dim L = Limits(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.MSNORMAL, 33)
            ' With sorting on, both sides come back in one ascending list of eight offsets.
            Xunit.Assert.Equal(New Single() {-1800000, -1200000, -600000, -400000, 400000, 600000, 1200000, 1800000}, L.Select(Function(A) A.FrequencyOffset).ToArray())
            ' The limits mirror each other across the carrier.
            Xunit.Assert.Equal(New Single() {-57, -54, -54, -52, -52, -54, -54, -57}, L.Select(Function(A) A.Limit).ToArray())
            ' Every point, at every offset, carries a 30 kHz RBW and 200 sweeps.
            Xunit.Assert.All(L, Sub(A)
                                    Xunit.Assert.Equal(30000.0F, A.RBW)
                                    Xunit.Assert.Equal(200, A.Sweeps)
                                End Sub)
        End Sub

        ' Mobile tables (absolute dBm made relative), base station rule max(-36 dBm - P, X dBc); slot powers
        ' exactly on a table edge (39 dBm GSM) fall in the band ending there.
        <Xunit.Theory>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EModulation.GMSK, 39.0F, -52.0F, -60.0F, -60.0F, -63.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EModulation.GMSK, 35.0F, -54.0F, -57.0F, -57.0F, -60.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.PCS1900, GSMEnum.EDeviceType.MSNORMAL, GSMEnum.EModulation.GMSK, 35.0F, -52.0F, -56.0F, -56.0F, -59.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EModulation.GMSK, 40.0F, -57.0F, -67.0F, -74.0F, -74.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EModulation.GMSK, 10.0F, -46.0F, -46.0F, -46.0F, -46.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EModulation.e8PSK, 40.0F, -52.0F, -62.0F, -74.0F, -74.0F)>
        <Xunit.InlineData(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EModulation.e8PSK, 40.0F, -50.0F, -58.0F, -66.0F, -66.0F)>
        Public Sub LimitTables_ByDeviceBandAndPower(ByVal Band As GSMEnum.EFrequencyBand, ByVal Device As GSMEnum.EDeviceType, ByVal Modulation As GSMEnum.EModulation,
                                                    ByVal Power As Single, ByVal L400 As Single, ByVal L600 As Single, ByVal L1200 As Single, ByVal L1800 As Single)
            Dim L = Limits(Band, Device, Power, Modulation)
            ' Four offsets on each side make eight points.
            Xunit.Assert.Equal(8, L.Length)
            ' At 10 dBm the base-station term is -36 - 10 = -46 dBm, which exceeds every dBc
            ' value, so all four offsets read -46.
            Xunit.Assert.Equal(New Single() {L400, L600, L1200, L1800}, New Single() {LimitAt(L, 400000), LimitAt(L, 600000), LimitAt(L, 1200000), LimitAt(L, 1800000)})
            ' The left side mirrors the right at 400 kHz.
            Xunit.Assert.Equal(L400, LimitAt(L, -400000))
        End Sub

        <Xunit.Fact>
        Public Sub DisabledSidesAndUnsortedOrder()
            ' With only the right side enabled, the four positive offsets remain.
            Dim Right = Limits(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.MSNORMAL, 30, Left:=False)
            Xunit.Assert.Equal(New Single() {400000, 600000, 1200000, 1800000}, Right.Select(Function(A) A.FrequencyOffset).ToArray())
            Xunit.Assert.Equal(New Single() {-52, -54, -54, -57}, Right.Select(Function(A) A.Limit).ToArray())
            ' Unsorted, the left side comes out from -400 kHz outward, not in ascending order.
            Dim LeftOnly = Limits(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.MSNORMAL, 30, Right:=False, Sort:=False)
            Xunit.Assert.Equal(New Single() {-400000, -600000, -1200000, -1800000}, LeftOnly.Select(Function(A) A.FrequencyOffset).ToArray())
            Dim None = Limits(GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EDeviceType.MSNORMAL, 30, Left:=False, Right:=False)
            ' With neither side enabled, the result is an empty array, not Nothing.
            Xunit.Assert.NotNull(None)
            Xunit.Assert.Empty(None)
        End Sub

        <Xunit.Fact>
        Public Sub SpecUtil_Interpolation()
            ' The point 32 lies halfway between 31 and 33, so the result is halfway between -21
            ' and -19. Swapping the two points changes nothing.
            Xunit.Assert.Equal(-20.0, GSMTransSpectrumLimitGenerator.SpecUtil.InterpolPower(31, -21, 33, -19, 32), 6)
            Xunit.Assert.Equal(-20.0, GSMTransSpectrumLimitGenerator.SpecUtil.InterpolPower(33, -19, 31, -21, 32), 6)
            ' Arguments outside the range clamp to the nearer endpoint's value: 10 gives -21, and
            ' 50 gives -19.
            Xunit.Assert.Equal(-21.0, GSMTransSpectrumLimitGenerator.SpecUtil.InterpolPower(31, -21, 33, -19, 10))
            Xunit.Assert.Equal(-19.0, GSMTransSpectrumLimitGenerator.SpecUtil.InterpolPower(31, -21, 33, -19, 50))
        End Sub

        ' Join both sides per |f|, write values by side, unknown offsets refused, global status ANDs all flags.
        <Xunit.Fact>
        Public Sub SpecUtil_ListHelpers()
            ' The sides are joined on |f| in ascending order, with flags recording which side held
            ' each magnitude. 400 kHz is positive only, 600 kHz is on both sides, and 1200 kHz is
            ' negative only.
            Dim Joined = GSMTransSpectrumLimitGenerator.SpecUtil.BuildJoinedFrequencyList(New Single() {400000, 600000}, New Single() {-600000, -1200000})
            Xunit.Assert.Equal(New Single() {400000, 600000, 1200000}, Joined.Select(Function(J) J.Frequency).ToArray())
            Xunit.Assert.Equal(New Boolean() {False, True, True}, Joined.Select(Function(J) J.NegativePresent).ToArray())
            Xunit.Assert.Equal(New Boolean() {True, True, False}, Joined.Select(Function(J) J.PositivePresent).ToArray())
            Dim List As New GSMStructure.SScrnModAndTransSpectrumList
            ' 2 is used as the highest index: index 2 is written below, so the arrays hold three
            ' entries to match the three offsets.
            GSMTransSpectrumLimitGenerator.SpecUtil.ReDimScrnModSpectrumList(List, 2)
            List.OffsetFrequencies = Joined.Select(Function(J) J.Frequency).ToArray()
            ' Arguments are offset, measured value and reference. The positive offset writes the
            ' Upper side at index 1, with relative -20 - 30 = -50.
            Xunit.Assert.True(GSMTransSpectrumLimitGenerator.SpecUtil.WriteMeasValue(List, 600000, -20, 30))
            Xunit.Assert.True(GSMTransSpectrumLimitGenerator.SpecUtil.WriteMeasValue(List, -600000, -25, 30))
            ' 500 kHz is not in OffsetFrequencies, so nothing is written and False is returned.
            Xunit.Assert.False(GSMTransSpectrumLimitGenerator.SpecUtil.WriteMeasValue(List, 500000, -25, 30))
            Xunit.Assert.Equal(-50.0F, List.Upper.Relative.Values(1))
            Xunit.Assert.Equal(-25.0F, List.Lower.Absolute.Values(1))
            ' Entries that were never written keep the NaN set by ReDimScrnModSpectrumList.
            Xunit.Assert.True(Single.IsNaN(List.Upper.Absolute.Values(0)))
            GSMTransSpectrumLimitGenerator.SpecUtil.SetGlobalLimitStatus(List)
            ' Right after ReDimScrnModSpectrumList every flag is passed, so the AND is True.
            Xunit.Assert.True(List.LimitCheckPassed)
            List.Lower.Absolute.LimitCheckPasseds(2) = False
            GSMTransSpectrumLimitGenerator.SpecUtil.SetGlobalLimitStatus(List)
            ' A single failed flag on any side and scale makes the global status fail.
            Xunit.Assert.False(List.LimitCheckPassed)
        End Sub

        <Xunit.Fact>
        Public Sub Resampler_CutAndDecimate()
            Dim Data(1023) As Single
            ' A ramp makes every output value equal to its source index.
            For i As Integer = 0 To 1023 : Data(i) = i : Next
            Dim XStart As Single
            ' Bins are 6500000 / 1024 = 6347.66 Hz wide, so 3.6 MHz keeps 567 of them, 283 on each
            ' side of centre bin 512. The first kept bin is 229, and XStart = -3250000 + 229 ×
            ' 6347.66 ≈ -1796387 Hz.
            Dim Cut = GSMTransSpectrumLimitGenerator.Resampler.CutSymmetric(Data, 6500000, 3600000, XStart)
            Xunit.Assert.Equal(567, Cut.Length)
            Xunit.Assert.Equal(229.0F, Cut(0))
            Xunit.Assert.Equal(-1796387.0, XStart, 0)
            ' an odd length kept whole stays in place
            Xunit.Assert.Equal(New Single() {1, 2, 3}, GSMTransSpectrumLimitGenerator.Resampler.CutSymmetric(New Single() {1, 2, 3}, 3, 3, XStart))
            ' XStart is minus half the span, -3 / 2.
            Xunit.Assert.Equal(-1.5F, XStart)
            Dim Scale As Single
            ' Scale is (length - 1) / target: 566 / 512 = 1.105469, and 8 / 4 = 2 below.
            Xunit.Assert.Equal(512, GSMTransSpectrumLimitGenerator.Resampler.Resample(Cut, 512, GSMTransSpectrumLimitGenerator.Resampler.eDetector.Max, Scale).Length)
            Xunit.Assert.Equal(1.105469, Scale, 5)
            Dim Nine() As Single = {0, 1, 2, 3, 4, 5, 6, 7, 8}
            ' Each output takes the maximum of a two-sample bin: {0,1}, {2,3}, {4,5}, and the last
            ' bin also absorbs the leftover sample 8.
            Xunit.Assert.Equal(New Single() {1, 3, 5, 8}, GSMTransSpectrumLimitGenerator.Resampler.Resample(Nine, 4, GSMTransSpectrumLimitGenerator.Resampler.eDetector.Max, Scale))
            Xunit.Assert.Equal(2.0F, Scale)
            Dim Short3() As Single = {5, 6, 7}
            ' Data shorter than the target is copied, and the remaining positions are zero.
            Xunit.Assert.Equal(New Single() {5, 6, 7, 0}, GSMTransSpectrumLimitGenerator.Resampler.Resample(Short3, 4, GSMTransSpectrumLimitGenerator.Resampler.eDetector.Max, Scale))
        End Sub

        ' Bin 0 holds {-100, 0}: Rms is the power mean of the dB values, not their mean.
        <Xunit.Theory>
        <Xunit.InlineData(GSMTransSpectrumLimitGenerator.Resampler.eDetector.Sample, -100.0)>
        <Xunit.InlineData(GSMTransSpectrumLimitGenerator.Resampler.eDetector.Mean, -50.0)>
        <Xunit.InlineData(GSMTransSpectrumLimitGenerator.Resampler.eDetector.Rms, -3.0103)>
        Public Sub Resampler_Detectors(ByVal Detector As GSMTransSpectrumLimitGenerator.Resampler.eDetector, ByVal Expected As Double)
            ' Rms gives 10 × log10((10^-10 + 1) / 2) ≈ -3.0103, while Mean gives (-100 + 0) / 2 =
            ' -50.
            Dim Data() As Single = {-100, 0, -100, 0, -100, 0, -100, 0, -100}
            Dim Scale As Single
            Xunit.Assert.Equal(Expected, GSMTransSpectrumLimitGenerator.Resampler.Resample(Data, 4, Detector, Scale)(0), 3)
        End Sub

        ' 005 as a caller joins it: base station EGSM900, ref 40 dBm, 3 dB attenuation; the limits come from 001.
        Private Shared Function ListScreen(ByVal PosPow() As Single, ByVal NegPow() As Single, Optional ByVal Left As Boolean = True,
                                           Optional ByVal PosOff() As Single = Nothing) As GSMStructure.SScrnModAndTransSpectrumList
            Dim Screen As GSMPrepareScrnTransSpectrumList.IGSMPrepareScrnTransSpectrumList = New GSMPrepareScrnTransSpectrumList.CGSMPrepareScrnTransSpectrumList()
            Dim Result As GSMStructure.SScrnModAndTransSpectrumList
            If PosOff Is Nothing Then PosOff = New Single() {400000, 600000}
            ' 40 is the reference level and 3 the attenuation. Only the positive offsets change
            ' from call to call; the negative ones stay at -400 and -600 kHz.
            Screen.Calculate(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EPowerClass.BS2, Frame(), 0,
                             New GSMStructure.SMultiCarrierConfig, Left, True, 40, PosOff, New Single() {-400000, -600000},
                             PosPow, NegPow, 3, GSMEnum.EInputImpedance.e50OHM, Result)
            Return Result
        End Function

        <Xunit.Fact>
        Public Sub ListScreen_BaseStation()
            Dim PosPow() As Single = {-20, -30}
            Dim NegPow() As Single = {-15, -30}
            Dim R = ListScreen(PosPow, NegPow)
            Xunit.Assert.Equal(New Single() {400000, 600000}, R.OffsetFrequencies)
            ' The absolute values add the 3 dB attenuation: -20 + 3 = -17 and -30 + 3 = -27.
            Xunit.Assert.Equal(New Single() {-17, -27}, R.Upper.Absolute.Values)
            ' The relative values are the raw power minus the 40 dBm reference (-20 - 40 = -60),
            ' without the attenuation.
            Xunit.Assert.Equal(New Single() {-60, -70}, R.Upper.Relative.Values)
            ' Each delta is the limit minus the relative value: -57 - (-60) = 3 at 400 kHz, and
            ' -67 - (-70) = 3 at 600 kHz.
            Xunit.Assert.Equal(New Single() {3, 3}, R.Upper.DeltaToLimts)
            Xunit.Assert.Equal(New Boolean() {True, True}, R.Upper.Relative.LimitCheckPasseds)
            Xunit.Assert.Equal(New Single() {-55, -70}, R.Lower.Relative.Values)
            ' On the lower side, -15 - 40 = -55 gives -57 - (-55) = -2 and fails, while -70 gives
            ' 3.
            Xunit.Assert.Equal(New Single() {-2, 3}, R.Lower.DeltaToLimts)
            Xunit.Assert.Equal(New Boolean() {False, True}, R.Lower.Relative.LimitCheckPasseds)
            ' The absolute flag fails along with the relative flag at the same offset.
            Xunit.Assert.Equal(New Boolean() {False, True}, R.Lower.Absolute.LimitCheckPasseds)
            Xunit.Assert.False(R.LimitCheckPassed)
            ' The caller's power array is left unchanged.
            Xunit.Assert.Equal(New Single() {-20, -30}, PosPow)
        End Sub

        ' A disabled side and an offset off the mask get no limit: no delta, flags stay passed.
        <Xunit.Fact>
        Public Sub ListScreen_PointsWithoutLimit()
            ' The left side is disabled, and 500 kHz has no mask point.
            Dim R = ListScreen(New Single() {-20, -30}, New Single() {0, 0}, Left:=False, PosOff:=New Single() {400000, 500000})
            Xunit.Assert.True(Single.IsNaN(R.Upper.DeltaToLimts(1)))
            ' A point without a limit still gets its value written (-30 - 40 = -70), but its delta
            ' stays NaN.
            Xunit.Assert.Equal(-70.0F, R.Upper.Relative.Values(1))
            Xunit.Assert.True(Single.IsNaN(R.Lower.DeltaToLimts(0)))
            ' A point without a limit keeps its passed flag, so the global status stays True.
            Xunit.Assert.True(R.Lower.Relative.LimitCheckPasseds(0))
            Xunit.Assert.True(R.LimitCheckPassed)
        End Sub

        ' Offsets and powers that don't pair up: the initialised (empty, passed) list comes back.
        <Xunit.Fact>
        Public Sub ListScreen_MismatchedLengths_ReturnsInitialised()
            ' One positive power against two positive offsets is a length mismatch.
            Dim R = ListScreen(New Single() {-20}, New Single() {-15, -30})
            Xunit.Assert.True(R.LimitCheckPassed)
            Xunit.Assert.Empty(R.OffsetFrequencies)
            Xunit.Assert.Empty(R.Upper.DeltaToLimts)
        End Sub

        ' 009 as a caller joins it: base station EGSM900 GMSK, ref 40, OvMultiplier 4, traces in mW.
        Private Shared Function GraphScreen(ByVal Mode As GSMEnum.ECompatibleMode, ByVal Current() As Single, ByVal MaxHold() As Single) As GSMStructure.SScrnModAndTransSpectrumFreqDom
            Dim Screen As GSMPrepareScrnTransSpectrumGraph.IGSMPrepareScrnTransSpectrumGraph = New GSMPrepareScrnTransSpectrumGraph.CGSMPrepareScrnTransSpectrumGraph()
            Dim Result As GSMStructure.SScrnModAndTransSpectrumFreqDom
            ' The two constants 40 and 4 are the reference and the multiplier named in the comment
            ' above. Mode selects how the traces are cut and decimated.
            Screen.Calculate(GSMEnum.EFrequencyBand.EGSM900, GSMEnum.EDeviceType.BTSNORMAL, GSMEnum.EPowerClass.BS2, Frame(), 0,
                             New GSMStructure.SMultiCarrierConfig, True, True, 40, 4, Mode, Current, MaxHold, 40, 0,
                             GSMEnum.EInputImpedance.e50OHM, Result)
            Return Result
        End Function

        Private Shared Function Flat(ByVal mW As Single) As Single()
            ' Every trace has 1024 points, the length the cut and decimation in
            ' Resampler_CutAndDecimate start from.
            Return Enumerable.Repeat(mW, 1024).ToArray()
        End Function

        <Xunit.Fact>
        Public Sub GraphScreen_CurveMode()
            ' 0.00000001 mW is 10 × log10(1e-8) = -80 dBm, far below every limit.
            Dim R = GraphScreen(GSMEnum.ECompatibleMode.Curve, Flat(0.00000001F), Flat(0.00000001F))
            Xunit.Assert.True(R.LimitCheckPassed)
            Xunit.Assert.True(R.LimitCheckedAllTraces.Current.LimitCheckPassed)
            Xunit.Assert.True(R.LimitCheckedAllTraces.MaxHold.LimitCheckPassed)
            ' Curve mode cuts the trace to 567 bins and then decimates it to 512, as in
            ' Resampler_CutAndDecimate.
            Xunit.Assert.Equal(512, R.LimitCheckedAllTraces.Current.Trace.Length)
            Xunit.Assert.Equal(512, R.LimitCheckedAllTraces.MaxHold.Trace.Length)
            Xunit.Assert.Equal(-80.0, R.LimitCheckedAllTraces.MaxHold.Trace(100), 3)
            ' The x axis starts at the same -1796387 Hz that CutSymmetric returns.
            Xunit.Assert.Equal(-1796387.0, R.LimitCheckedAllTraces.xStart, 0)
            ' The step is the bin width times the scale: 6347.66 × 1.105469 ≈ 7017.1 Hz.
            Xunit.Assert.Equal(7017.1, R.LimitCheckedAllTraces.xStep, 1)
            ' The upper line runs through the left side, a NaN break, then the right side.
            Xunit.Assert.Equal(New Single() {-1800000, -1200000, -600000, -400000, Single.NaN, 400000, 600000, 1200000, 1800000}, R.UpperLimitLine.xValues)
            ' The dBc limits are moved to dBm by adding the 40 reference: -57 + 40 = -17, -67 + 40
            ' = -27, and -74 + 40 = -34.
            Xunit.Assert.Equal(New Single() {-34, -34, -27, -17, Single.NaN, -17, -27, -34, -34}, R.UpperLimitLine.yValues)
            Xunit.Assert.Equal(40.0, CDbl(R.Grid.yGridAxis.Maximum))
            ' The y grid runs from -60 to 40 dBm.
            Xunit.Assert.Equal(-60.0, CDbl(R.Grid.yGridAxis.Minimum))
        End Sub

        ' Without decimation (FSV) a 1 mW spike within 7 kHz of -400 kHz fails the trace it is in, and the overall flag.
        <Xunit.Theory>
        <Xunit.InlineData(True)>
        <Xunit.InlineData(False)>
        Public Sub GraphScreen_EitherTraceFails(ByVal SpikeInMaxHold As Boolean)
            Dim Spiked = Flat(0.00000001F)
            For i As Integer = 0 To 1023
                ' Bin i lies at -3250000 + i × 6347.66 Hz. Bins 448 to 450 (about -406, -400 and
                ' -394 kHz) fall within 7 kHz and become 1 mW, which is 0 dBm, above the -17 dBm
                ' limit.
                If Math.Abs(-3250000.0 + i * 6500000.0 / 1024 + 400000.0) <= 7000 Then Spiked(i) = 1
            Next
            Dim R = If(SpikeInMaxHold, GraphScreen(GSMEnum.ECompatibleMode.FSV, Flat(0.00000001F), Spiked),
                                       GraphScreen(GSMEnum.ECompatibleMode.FSV, Spiked, Flat(0.00000001F)))
            ' In FSV mode the trace stays at the 567 cut bins, with no decimation.
            Xunit.Assert.Equal(567, R.LimitCheckedAllTraces.MaxHold.Trace.Length)
            Xunit.Assert.False(R.LimitCheckPassed)
            ' Each trace is checked separately, so only the spiked one fails.
            Xunit.Assert.Equal(Not SpikeInMaxHold, R.LimitCheckedAllTraces.MaxHold.LimitCheckPassed)
            Xunit.Assert.Equal(SpikeInMaxHold, R.LimitCheckedAllTraces.Current.LimitCheckPassed)
        End Sub

        ' A Nothing or empty trace skips the work: the initialised result, passed, with empty traces.
        <Xunit.Theory>
        <Xunit.InlineData(True)>
        <Xunit.InlineData(False)>
        Public Sub GraphScreen_NothingOrEmptyTrace(ByVal CurrentIsNothing As Boolean)
            ' One case passes a Nothing current trace, the other an empty max-hold trace.
            Dim R = If(CurrentIsNothing, GraphScreen(GSMEnum.ECompatibleMode.Curve, Nothing, Flat(1)),
                                         GraphScreen(GSMEnum.ECompatibleMode.Curve, Flat(1), New Single() {}))
            Xunit.Assert.True(R.LimitCheckPassed)
            Xunit.Assert.True(R.LimitCheckedAllTraces.MaxHold.LimitCheckPassed)
            Xunit.Assert.Empty(R.LimitCheckedAllTraces.Current.Trace)
            ' The limit line is left empty as well.
            Xunit.Assert.Empty(R.UpperLimitLine.xValues)
        End Sub

    End Class

End Namespace
