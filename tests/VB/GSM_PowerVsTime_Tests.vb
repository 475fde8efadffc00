' Tests of 008 GSMPowerVsTimeLimitGenerator (power-vs-time limit segments and lines) and 002
' GSMPowerVsTimeLimitEvaluator (the check of max/min traces against them). Times in µs, levels in dBm.
Namespace Global.VelreFen.GSMPlusPlusTypes.PowerVsTimeTests

    ''' <summary>
    ''' Each test builds frames with the Frame helper, passes them through Generate or MSSegments,
    ''' and either checks the resulting segments and lines or hands the same segments to Evaluate
    ''' with synthetic traces.
    ''' </summary>
    Public Class GSM_PowerVsTime_Tests

        ' An 8-slot frame; the slots in OnSlots burst, all with one burst type, modulation and filter.
        Private Shared Function Frame(ByVal OnSlots() As Integer, ByVal Burst As GSMEnum.EBurstType, ByVal Modulation As GSMEnum.EModulation,
                                      Optional ByVal Filter As GSMEnum.EFilter = GSMEnum.EFilter.GMSKPULSE,
                                      Optional ByVal EqualLength As Boolean = False) As GSMStructure.SFrameConfiguration
            ' Leaving EqualLength at its default of False keeps EqualTimeslotLength False, the
            ' unequal-length layout checked in Generator_EqualAndUnequalTimeslotLengths.
            Dim F As New GSMStructure.SFrameConfiguration With {.EqualTimeslotLength = EqualLength}
            ' ReDim with an upper bound of 7 gives eight slots, indices 0 to 7.
            ReDim F.Slots(7)
            For i As Integer = 0 To 7
                ' Array.IndexOf returns -1 for a slot missing from OnSlots, so only listed slots
                ' burst, and a slot listed twice is still on once. Every slot gets PCL -1 and the
                ' same burst type, modulation and filter, whether it is on or off.
                F.Slots(i) = New GSMStructure.SBurstParameters With {.BurstState = Array.IndexOf(OnSlots, i) >= 0,
                    .BurstType = Burst, .Modulation = Modulation, .Filter = Filter, .PCL = -1}
            Next
            Return F
        End Function

        ''' <summary>
        ''' The band is always EGSM900. Upper and Lower are ByRef, so callers that pass variables
        ''' receive the generated lines, and callers that omit them just discard the lines.
        ''' </summary>
        Private Shared Function Generate(ByVal F As GSMStructure.SFrameConfiguration, ByVal Device As GSMEnum.EDeviceType, ByVal MeasureSlot As Integer,
                                         ByVal Powers() As Single, Optional ByRef Upper As GSMStructure.SLimitLine = Nothing,
                                         Optional ByRef Lower As GSMStructure.SLimitLine = Nothing, Optional ByVal FrameStart As Single = 0) As GSMStructure.SLimitSegment()
            ' Segments starts as Nothing and is filled through the ByRef output of Calculate.
            Dim Segments() As GSMStructure.SLimitSegment = Nothing
            Dim G As GSMPowerVsTimeLimitGenerator.IGSMPowerVsTimeLimitGenerator = New GSMPowerVsTimeLimitGenerator.CGSMPowerVsTimeLimitGenerator()
            ' FrameStart is in seconds, like every x value here: 0.0001 later means 100 µs. The
            ' eight NaN values fill the per-slot array that follows the powers.
            G.Calculate(F, GSMEnum.EFrequencyBand.EGSM900, Device, MeasureSlot, FrameStart, Powers, Enumerable.Repeat(Single.NaN, 8).ToArray(), Upper, Lower, Segments)
            Return Segments
        End Function

        ''' <summary>
        ''' This is the baseline mobile fixture: only slot 0 bursts (normal GMSK), slot 0 is
        ''' measured, and all eight powers are 30 dBm. The evaluator tests reuse it, so they check
        ''' traces against exactly the segments asserted in the generator test.
        ''' </summary>
        Private Shared Function MSSegments(Optional ByRef Upper As GSMStructure.SLimitLine = Nothing, Optional ByRef Lower As GSMStructure.SLimitLine = Nothing) As GSMStructure.SLimitSegment()
            Return Generate(Frame({0}, GSMEnum.EBurstType.NORMAL, GSMEnum.EModulation.GMSK), GSMEnum.EDeviceType.MSNORMAL, 0,
                            Enumerable.Repeat(30.0F, 8).ToArray(), Upper, Lower)
        End Function

        ' The first segment of one slot, kind and line type.
        Private Shared Function Seg(ByVal S() As GSMStructure.SLimitSegment, ByVal Slot As Integer, ByVal Kind As GSMEnum.EPowerVsTimeLimitSegment,
                                    Optional ByVal Type As GSMEnum.ELimitLineType = GSMEnum.ELimitLineType.UPPER) As GSMStructure.SLimitSegment
            ' First throws when no segment matches, so a missing slot, kind or line type fails the
            ' test with an exception rather than an assertion.
            Return S.First(Function(x) x.SlotIndex = Slot AndAlso x.PowerVsTimeLimitSegment = Kind AndAlso x.Type = Type)
        End Function

        Private Shared Function Us(ByVal Seconds As Single) As Double
            ' Segment x values are Single seconds. Rounding the µs to two decimals lets them
            ' compare exactly with literals: for example, a start near 0.00000185 s becomes 1.85.
            Return Math.Round(Seconds * 1000000.0, 2)
        End Function

        ' Traces of 800 samples, 1 µs apart from -100 µs: 30.5 (max) / 29.5 (min) over the burst, -60 elsewhere.
        Private Shared Sub Traces(ByRef MaxTrace() As Single, ByRef MinTrace() As Single)
            ' Both traces are redimensioned here because the caller's arrays may be Nothing.
            ReDim MaxTrace(799) : ReDim MinTrace(799)
            For n As Integer = 0 To 799
                ' Sample n lies at (n - 100) µs, so samples 102 to 645 (2 to 545 µs) carry the
                ' burst. The 30.5 and 29.5 levels sit 0.5 dB inside the 31 dBm upper and 29 dBm
                ' lower useful-part limits.
                Dim InBurst As Boolean = n > 101 And n < 646
                MaxTrace(n) = If(InBurst, 30.5F, -60.0F)
                MinTrace(n) = If(InBurst, 29.5F, -60.0F)
            Next
        End Sub

        ''' <summary>
        ''' XStart and XStep are in seconds and describe both traces. The return value is the
        ''' per-slot verdict, while Out, UpperPassed and LowerPassed come back by reference.
        ''' </summary>
        Private Shared Function Evaluate(ByVal MaxTrace() As Single, ByVal MinTrace() As Single, ByVal XStart As Single, ByVal XStep As Single,
                                         ByVal Segments() As GSMStructure.SLimitSegment, ByRef Out() As GSMStructure.SLimitSegment,
                                         ByRef UpperPassed As Boolean, ByRef LowerPassed As Boolean) As Boolean()
            Dim SlotPassed() As Boolean = Nothing
            Dim E As GSMPowerVsTimeLimitEvaluator.IGSMPowerVsTimeLimitEvaluator = New GSMPowerVsTimeLimitEvaluator.CGSMPowerVsTimeLimitEvaluator()
            ' Calculate takes the traces and their x axis, then the segments, and writes the slot
            ' verdicts, the evaluated segments and the two line verdicts.
            E.Calculate(MaxTrace, MinTrace, XStart, XStep, Segments, SlotPassed, Out, UpperPassed, LowerPassed)
            Return SlotPassed
        End Function

        <Xunit.Fact>
        Public Sub Generator_MSFrame_SegmentsAndContinuousLines()
            ' Both lines are declared unassigned and filled through the ByRef parameters of
            ' MSSegments.
            Dim Upper, Lower As GSMStructure.SLimitLine
            Dim S() As GSMStructure.SLimitSegment = MSSegments(Upper, Lower)

            ' This frame yields sixteen segments in total, counting the off slots.
            Xunit.Assert.Equal(16, S.Length)
            Dim Main As GSMStructure.SLimitSegment = Seg(S, 0, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart)
            ' The useful part's upper level of 31 is the 30 dBm slot power plus 1 dB, and its
            ' lower level of 29 below is the power minus 1 dB.
            Xunit.Assert.Equal({1.85, 544.62, 31}, {Us(Main.XStart), Us(Main.XStop), Main.YStart})
            Xunit.Assert.Equal(29.0F, Seg(S, 0, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.LOWER).YStart)
            ' The ramp-up segment starts 26.15 µs before the frame start of 0, so the upper line
            ' begins at negative time.
            Xunit.Assert.Equal({-26.15, 0}, {Us(Seg(S, 0, GSMEnum.EPowerVsTimeLimitSegment.Pre30dB).XStart), Seg(S, 0, GSMEnum.EPowerVsTimeLimitSegment.Pre30dB).YStart})
            Dim Guard As GSMStructure.SLimitSegment = Seg(S, 0, GSMEnum.EPowerVsTimeLimitSegment.Guard2)
            ' This guard follows the slot 0 burst and sits at -29 dBm.
            Xunit.Assert.Equal({572.62, 577.08, -29}, {Us(Guard.XStart), Us(Guard.XStop), Guard.YStart})
            Dim Off7 As GSMStructure.SLimitSegment = Seg(S, 7, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart)
            ' Slot 7 is off: its useful part holds -29 dBm and ends at 4584 µs, which is also
            ' where the upper line ends.
            Xunit.Assert.Equal({4024.62, 4584.0, -29}, {Us(Off7.XStart), Us(Off7.XStop), Off7.YStart})

            ' Upper: one leading break, then joined segments at -29 to the frame end.
            Xunit.Assert.Equal(31, Upper.xValues.Length)
            ' The only NaN is the break at index 0 (its y value is NaN too), so points 1 to 30
            ' form one unbroken polyline.
            Xunit.Assert.Equal(1, Upper.xValues.Count(Function(x) Single.IsNaN(x)))
            Xunit.Assert.True(Single.IsNaN(Upper.yValues(0)))
            ' Point 1 is the Pre30dB start at -26.15 µs and 0 dBm. Point 30 is the frame end at
            ' 4584 µs and -29 dBm.
            Xunit.Assert.Equal({-26.15, 0, 4584.0, -29}, {Us(Upper.xValues(1)), Upper.yValues(1), Us(Upper.xValues(30)), Upper.yValues(30)})
            ' Lower: the useful part rising from and falling to the -400 floor.
            Xunit.Assert.Equal({1.85, 1.85, 544.62, 544.62}, Lower.xValues.Select(AddressOf Us).ToArray())
            Xunit.Assert.Equal({-400.0F, 29.0F, 29.0F, -400.0F}, Lower.yValues)
        End Sub

        <Xunit.Fact>
        Public Sub Evaluator_ChecksTracesAgainstGeneratorSegments()
            Dim MaxTrace(), MinTrace() As Single
            Traces(MaxTrace, MinTrace)
            Dim Out() As GSMStructure.SLimitSegment = Nothing
            Dim UpperPassed, LowerPassed As Boolean
            ' -0.0001 s and 0.000001 s are the -100 µs start and 1 µs step that Traces assumes.
            Dim Slots() As Boolean = Evaluate(MaxTrace, MinTrace, -0.0001F, 0.000001F, MSSegments(), Out, UpperPassed, LowerPassed)
            Xunit.Assert.Equal({True, True}, {UpperPassed, LowerPassed})
            ' All eight slots pass, including the seven off slots, whose traces sit at -60 dBm.
            Xunit.Assert.Equal(Enumerable.Repeat(True, 8), Slots)

            ' Sample 300 lies at 300 - 100 = 200 µs, and 33 is 2 dB above the 31 dBm upper line.
            MaxTrace(300) = 33 ' 200 µs, 2 dB over the upper line
            ' Sample 200 lies at 100 µs, and 20 is 9 dB below the 29 dBm lower line.
            MinTrace(200) = 20 ' 100 µs, 9 dB under the lower line
            Slots = Evaluate(MaxTrace, MinTrace, -0.0001F, 0.000001F, MSSegments(), Out, UpperPassed, LowerPassed)
            Xunit.Assert.Equal({False, False}, {UpperPassed, LowerPassed})
            ' Both faults lie in slot 0, so only that slot fails.
            Xunit.Assert.Equal({False, True, True, True, True, True, True, True}, Slots)
            ' Upper segments come first, then lower ones.
            Xunit.Assert.Equal(15, Out.TakeWhile(Function(x) x.Type = GSMEnum.ELimitLineType.UPPER).Count())
            ' SlotSummary condenses the evaluated segments of one slot into one verdict, the
            ' smallest margin and its position.
            Dim Summary = New GSMPowerVsTimeLimitEvaluator.CGSMPowerVsTimeLimitEvaluator().SlotSummary(Out, 0)
            ' The distance of -9 is the smaller of the two margins (-2 and -9). The position of
            ' 200 is the sample index of the min-trace fault, which lies at 100 µs, not 200 µs. If
            ' maps Passed to 0 or 1 so that all three values compare as one Integer array.
            Xunit.Assert.Equal({0, -9, 200}, {If(Summary.Passed, 1, 0), Summary.MinimumLimitDistance, Summary.MinimumLimitPos})
        End Sub

        ' Each line is judged on its own: a max trace over the upper line fails only Upper, a min trace
        ' under the lower line only Lower; the position found is the offending sample.
        <Xunit.Theory>
        <Xunit.InlineData(300, 33.0F, True, -2.0F)>
        <Xunit.InlineData(200, 20.0F, False, -9.0F)>
        Public Sub Evaluator_OverUpperOrUnderLower(ByVal Sample As Integer, ByVal Level As Single, ByVal OnMaxTrace As Boolean, ByVal Delta As Single)
            Dim MaxTrace(), MinTrace() As Single
            Traces(MaxTrace, MinTrace)
            ' Only one trace is changed, so exactly one line can fail.
            If OnMaxTrace Then MaxTrace(Sample) = Level Else MinTrace(Sample) = Level
            Dim Out() As GSMStructure.SLimitSegment = Nothing
            Dim UpperPassed, LowerPassed As Boolean
            Evaluate(MaxTrace, MinTrace, -0.0001F, 0.000001F, MSSegments(), Out, UpperPassed, LowerPassed)
            ' Changing the max trace fails only Upper; changing the min trace fails only Lower.
            Xunit.Assert.Equal({Not OnMaxTrace, OnMaxTrace}, {UpperPassed, LowerPassed})
            ' Single throws unless exactly one evaluated segment has a margin of zero or below.
            ' Any NaN margin fails the comparison and is not counted.
            Dim Failed = Out.Single(Function(x) x.MinDelta <= 0)
            ' For the upper line the margin is limit minus trace (31 - 33 = -2); for the lower
            ' line it is trace minus limit (20 - 29 = -9). MinDeltaPos is the sample index that
            ' was altered.
            Xunit.Assert.Equal({Delta, Sample}, {Failed.MinDelta, CSng(Failed.MinDeltaPos)})
        End Sub

        ' A segment lying between two samples is skipped (NaN, position -1) and so passes, as does a floor
        ' segment left unchecked for want of a minimum trace (the constructor's NaN).
        <Xunit.Fact>
        Public Sub Evaluator_SegmentWithNoSampleOrNoTracePasses()
            ' With samples at x = 0, 1, 2 and so on, no sample falls between 2.3 and 2.8. The
            ' constructor argument 2 matches the slot summarised below.
            Dim Between As New GSMStructure.SLimitSegment(2) With {.Type = GSMEnum.ELimitLineType.UPPER, .XStart = 2.3F, .XStop = 2.8F}
            ' The floor at 50 spans every sample and would fail against the 10.0 trace if a
            ' minimum trace were given.
            Dim Floor As New GSMStructure.SLimitSegment(0) With {.Type = GSMEnum.ELimitLineType.LOWER, .XStart = 0, .XStop = 9, .YStart = 50, .YStop = 50}
            Dim Out() As GSMStructure.SLimitSegment = Nothing
            Dim UpperPassed, LowerPassed As Boolean
            ' The x axis starts at 0 with a step of 1, and the minimum trace is Nothing.
            Dim Slots() As Boolean = Evaluate(Enumerable.Repeat(10.0F, 10).ToArray(), Nothing, 0, 1, {Between, Floor}, Out, UpperPassed, LowerPassed)
            Xunit.Assert.Equal({True, True}, {UpperPassed, LowerPassed})
            ' Three slot entries come back, all passed, though only slots 0 and 2 carry segments.
            Xunit.Assert.Equal({True, True, True}, Slots)
            ' Out(0) is the Between segment, so the output keeps the input order.
            Xunit.Assert.True(Single.IsNaN(Out(0).MinDelta))
            Xunit.Assert.Equal(-1, Out(0).MinDeltaPos)
            Dim Summary = New GSMPowerVsTimeLimitEvaluator.CGSMPowerVsTimeLimitEvaluator().SlotSummary(Out, 2)
            Xunit.Assert.True(Summary.Passed)
            ' No segment of slot 2 has a checked sample, so the summary passes with a NaN
            ' distance.
            Xunit.Assert.True(Double.IsNaN(Summary.MinimumLimitDistance))
        End Sub

        ' Extended 32QAM narrow bursts (B_6, higher symbol rate) have their own timing, level and edge
        ' segments around the useful part.
        <Xunit.Fact>
        Public Sub Generator_ExtendedBurst()
            Dim S() As GSMStructure.SLimitSegment = Generate(Frame({0}, GSMEnum.EBurstType.Extended, GSMEnum.EModulation.QAM32, GSMEnum.EFilter.Narrow),
                                                             GSMEnum.EDeviceType.MSNORMAL, 0, Enumerable.Repeat(30.0F, 8).ToArray())
            Dim Main As GSMStructure.SLimitSegment = Seg(S, 0, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart)
            ' This useful part (6.54 to 538.08 µs) is narrower than the normal GMSK one (1.85 to
            ' 544.62 µs).
            Xunit.Assert.Equal({6.54, 538.08}, {Us(Main.XStart), Us(Main.XStop)})
            ' At 30 dBm, the upper level here is 4.5 dB above the power, compared with 1 dB for
            ' normal GMSK.
            Xunit.Assert.Equal(34.5F, Main.YStart)
            ' Only segments of slot 0 are counted here; the other slots are off.
            Xunit.Assert.Equal(15, S.Count(Function(x) x.SlotIndex = 0))
        End Sub

        ' With unequal lengths slots 0 and 4 last 157 symbols, the others 156; with equal lengths all 156.25.
        <Xunit.Theory>
        <Xunit.InlineData(False, 581.54, 2889.23)>
        <Xunit.InlineData(True, 578.77, 2886.46)>
        Public Sub Generator_EqualAndUnequalTimeslotLengths(ByVal EqualLength As Boolean, ByVal Slot1Start As Double, ByVal Slot5Start As Double)
            ' All eight slots burst, so every slot start depends on the lengths of the slots
            ' before it.
            Dim S() As GSMStructure.SLimitSegment = Generate(Frame({0, 1, 2, 3, 4, 5, 6, 7}, GSMEnum.EBurstType.NORMAL, GSMEnum.EModulation.GMSK, EqualLength:=EqualLength),
                                                             GSMEnum.EDeviceType.MSNORMAL, 0, Enumerable.Repeat(30.0F, 8).ToArray())
            ' Slot 0 starts at 1.85 µs in both layouts.
            Xunit.Assert.Equal(1.85, Us(Seg(S, 0, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.LOWER).XStart))
            ' With a 48/13 µs symbol period, slot 1 starts at 1.85 + 157 × 3.6923 = 581.54 µs with
            ' unequal lengths, or 1.85 + 156.25 × 3.6923 = 578.77 µs with equal lengths.
            Xunit.Assert.Equal(Slot1Start, Us(Seg(S, 1, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.LOWER).XStart))
            ' Slots 0 to 4 add up to 157 + 156 + 156 + 156 + 157 = 782 symbols, giving 2889.23 µs,
            ' against 5 × 156.25 = 781.25 symbols, giving 2886.46 µs. The gap is the same 0.75
            ' symbols (2.77 µs) as for slot 1.
            Xunit.Assert.Equal(Slot5Start, Us(Seg(S, 5, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.LOWER).XStart))
        End Sub

        ' BTS, 8-PSK normal bursts in slots 0 and 1, slot 1 measured: levels follow each slot's power, the
        ' guard between two bursts takes max(neighbour, own + 3), and an off slot sits at -30 dBc of slot 1.
        <Xunit.Fact>
        Public Sub Generator_BTSGuardsLevelledAgainstNeighbours()
            Dim S() As GSMStructure.SLimitSegment = Generate(Frame({0, 1}, GSMEnum.EBurstType.NORMAL, GSMEnum.EModulation.BPSK8PSK),
                                                             GSMEnum.EDeviceType.BTSNORMAL, 1, {40, 43, 40, 40, 40, 40, 40, 40})
            ' The BTS frame yields 31 segments, against 16 in the mobile frame.
            Xunit.Assert.Equal(31, S.Length)
            ' 47 is slot 1's 43 dBm plus 4 dB, and the lower level of 23 is 43 minus 20 dB.
            Xunit.Assert.Equal(47.0F, Seg(S, 1, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart).YStart)
            Xunit.Assert.Equal(23.0F, Seg(S, 1, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.LOWER).YStart)
            ' 50 is the measured slot's useful-part upper level of 47 plus 3 dB.
            Xunit.Assert.Equal(50.0F, Seg(S, 1, GSMEnum.EPowerVsTimeLimitSegment.Guard1).YStart)
            ' Post30dB sits at 13 = 43 - 30 dBm.
            Xunit.Assert.Equal(13.0F, Seg(S, 1, GSMEnum.EPowerVsTimeLimitSegment.Post30dB).YStart)
            ' Slot 2 is off, so its useful part takes the same 43 - 30 = 13 dBm.
            Xunit.Assert.Equal(13.0F, Seg(S, 2, GSMEnum.EPowerVsTimeLimitSegment.UsefulPart).YStart)
        End Sub

        ' A frame start of 100 µs gives the same segments and line points as frame start 0, each 100 µs later,
        ' off slots included.
        <Xunit.Fact>
        Public Sub Generator_FrameStartShiftsAllSegments()
            Dim F As GSMStructure.SFrameConfiguration = Frame({2, 3}, GSMEnum.EBurstType.NORMAL, GSMEnum.EModulation.GMSK)
            ' Slot 3 alone runs at 7 dBm, so a shift that changed any level would also show up
            ' between the two runs.
            Dim Powers() As Single = {5, 5, 5, 7, 5, 5, 5, 5}
            Dim Upper0, Upper100 As GSMStructure.SLimitLine
            Dim S0() As GSMStructure.SLimitSegment = Generate(F, GSMEnum.EDeviceType.MSNORMAL, 2, Powers, Upper0)
            ' 0.0001 s is the 100 µs frame start.
            Dim S100() As GSMStructure.SLimitSegment = Generate(F, GSMEnum.EDeviceType.MSNORMAL, 2, Powers, Upper100, FrameStart:=0.0001F)
            ' Tuples compare element by element in sequence, so the two runs must also produce the
            ' same count and order of segments.
            Xunit.Assert.Equal(S0.Select(Function(x) (x.SlotIndex, x.PowerVsTimeLimitSegment, Us(x.XStart) + 100, Us(x.XStop) + 100)),
                               S100.Select(Function(x) (x.SlotIndex, x.PowerVsTimeLimitSegment, Us(x.XStart), Us(x.XStop))))
            ' Every point of the upper line, breaks included, must move by the same 100 µs.
            Xunit.Assert.Equal(Upper0.xValues.Select(Function(x) Us(x) + 100), Upper100.xValues.Select(AddressOf Us))
        End Sub

    End Class

End Namespace
