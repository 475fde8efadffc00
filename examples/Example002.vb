' 002 GSMPowerVsTimeLimitEvaluator: a caller takes the limit segments 008 makes for an MS frame (EGSM900,
' only slot 0 on, 30 dBm), records a maximum and a minimum trace (800 samples, 1 µs apart from -100 µs:
' 30.5 / 29.5 dBm over the burst, -60 dBm elsewhere), checks them against the segments, then again with a
' 33 dBm spike at 200 µs and a 20 dBm dip at 100 µs; it prints the flags, each failed segment and slot 0's
' summary (position = sample index).
Module Example002
    Public Sub Run()
        Dim Frame As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration = ExampleShared.GMSKFrame(True)
        ' One power per slot; eight entries, all 30.
        Dim Powers() As Single = {30, 30, 30, 30, 30, 30, 30, 30}
        ' One start value per slot, all NaN.
        Dim Starts() As Single = {Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN, Single.NaN}
        Dim Upper, Lower As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitLine
        Dim Segments() As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitSegment = Nothing
        Dim Generator As New GSMPowerVsTimeLimitGenerator.CGSMPowerVsTimeLimitGenerator()
        ' Fills Upper, Lower and Segments. Only Segments is used afterwards.
        Generator.Calculate(Frame, VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand.EGSM900,
                            VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType.MSNORMAL, 0, 0, Powers, Starts, Upper, Lower, Segments)

        ' Sample n lies at -100 µs + n µs, so the 800 samples cover -100 µs to 699 µs.
        Const XStart As Single = -0.0001F, XStep As Single = 0.000001F
        Dim MaxTrace(799), MinTrace(799) As Single
        For n As Integer = 0 To 799
            Dim t As Double = XStart + n * XStep
            ' Strictly between 1 µs and 546 µs, which is about samples 102 to 645. A boundary
            ' sample can shift by one because XStart and XStep are Single values widened to
            ' Double.
            Dim InBurst As Boolean = t > 0.000001 And t < 0.000546
            ' Inside the burst the maximum trace sits 0.5 dB above and the minimum trace 0.5 dB
            ' below 30. Outside the burst both traces are -60.
            MaxTrace(n) = If(InBurst, 30.5F, -60.0F)
            MinTrace(n) = If(InBurst, 29.5F, -60.0F)
        Next

        ' Segments.Length assumes the generator filled Segments.
        Console.WriteLine("== Example002 (GSMPowerVsTimeLimitEvaluator), {0} segments from 008", Segments.Length)
        Evaluate("Clean burst", MaxTrace, MinTrace, XStart, XStep, Segments)
        ' Sample 300 is at -100 + 300 = 200 µs and sample 200 at 100 µs, both inside the burst.
        ' The arrays are changed in place after the clean run, so only the second evaluation sees
        ' the spike and the dip.
        MaxTrace(300) = 33
        MinTrace(200) = 20
        Evaluate("Spike 33 dBm at sample 300, dip 20 dBm at sample 200", MaxTrace, MinTrace, XStart, XStep, Segments)
    End Sub

    Private Sub Evaluate(ByVal Title As String, ByVal MaxTrace() As Single, ByVal MinTrace() As Single, ByVal XStart As Single,
                         ByVal XStep As Single, ByVal Segments() As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitSegment)
        ' A new evaluator is made for each call, so no state carries over from the clean run to
        ' the faulty one.
        Dim Evaluator As GSMPowerVsTimeLimitEvaluator.IGSMPowerVsTimeLimitEvaluator = New GSMPowerVsTimeLimitEvaluator.CGSMPowerVsTimeLimitEvaluator()
        Dim SlotPassed() As Boolean = Nothing
        Dim Checked() As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitSegment = Nothing
        Dim UpperPassed, LowerPassed As Boolean
        Evaluator.Calculate(MaxTrace, MinTrace, XStart, XStep, Segments, SlotPassed, Checked, UpperPassed, LowerPassed)

        Console.WriteLine("{0}: upper passed {1}, lower passed {2}, slots [{3}]", Title, UpperPassed, LowerPassed,
                          String.Join(", ", Array.ConvertAll(SlotPassed, Function(b) If(b, "T", "F"))))
        For Each S As VelreFen.GSMPlusPlusTypes.GSMStructure.SLimitSegment In Checked
            ' A segment counts as failed only when its closest distance is zero or negative and a
            ' position was recorded. A MinDeltaPos of -1 is treated as no position, so that
            ' segment is skipped even if MinDelta <= 0.
            If S.MinDelta <= 0 And S.MinDeltaPos <> -1 Then
                ' XStart and XStop are in seconds and are scaled by 1e6 to µs, so 0.000546 prints
                ' as 546.00.
                Console.WriteLine("  failed: slot {0} [{1:F2}, {2:F2}] us, distance {3} dB at sample {4}", S.SlotIndex,
                                  S.XStart * 1000000.0, S.XStop * 1000000.0, S.MinDelta, S.MinDeltaPos)
            End If
        Next
        ' SlotSummary is called through the class type, so the cast throws InvalidCastException if
        ' Evaluator ever holds another implementation. Index 0 selects slot 0.
        Dim Summary As GSMPowerVsTimeLimitEvaluator.CGSMPowerVsTimeLimitEvaluator.sPvTSlotSummary =
            DirectCast(Evaluator, GSMPowerVsTimeLimitEvaluator.CGSMPowerVsTimeLimitEvaluator).SlotSummary(Checked, 0)
        Console.WriteLine("  slot 0 summary: passed {0}, closest distance {1} dB at sample {2}", Summary.Passed,
                          Summary.MinimumLimitDistance, Summary.MinimumLimitPos)
    End Sub
End Module
