' Builds a spectrum graph for display from two power traces, a current one and a max-hold one.
' Each trace is converted from mW to dBm, shifted by the external attenuation and cut to a
' symmetric window of twice FreqAxisOuterLimits. In Curve mode it is also resampled to the sweep
' point count. A limit generator supplies limit atoms keyed by frequency offset, which become an
' upper limit line placed relative to the reference power. Each segment of that line is checked
' against both traces to set the pass flags. Calculate only forwards to DSPRun, which fills the
' axis grid last.
Imports System.Runtime.InteropServices
Imports VelreFen.GSMPlusPlusTypes.GSMStructure
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.BELLERIX.Math.LimitChecking
Imports VelreFen.BELLERIX.SignalGen.SimpleSignal

Public Class CGSMPrepareScrnTransSpectrumGraph

    Implements IGSMPrepareScrnTransSpectrumGraph

    ''' <summary>
    ''' Created again on every run that passes validation, so nothing from an earlier Calculate call
    ''' carries over into the limits.
    ''' </summary>
    Private LimitGen As GSMTransSpectrumLimitGenerator.CGSMTransSpectrumLimitGenerator
    ''' <summary>
    ''' Handed to the generator and read right after it; the dictionary is built from whatever the
    ''' array holds at that point.
    ''' </summary>
    Private Limits As SModTransSpectrumAtom() = New SModTransSpectrumAtom() {}
    ''' <summary>
    ''' Maps each atom's FrequencyOffset to the atom. Adding a duplicate offset throws
    ''' ArgumentException, so the generator must return unique offsets.
    ''' </summary>
    Private LimitDictionary As Dictionary(Of Single, SModTransSpectrumAtom)

#Region "DSP"

    Private Sub DSPRun( _
                        ByVal FrequencyBand As EFrequencyBand, _
                        ByVal DeviceType As EDeviceType, _
                        ByVal PowerClass As EPowerClass, _
                        ByVal FrameConfiguration As SFrameConfiguration, _
                        ByVal MeasureSlot As Integer, _
                        ByVal MultiCarrierConfig As SMultiCarrierConfig, _
                        ByVal EnableLeftLimit As Boolean, _
                        ByVal EnableRightLimit As Boolean, _
                        ByVal TransSpectrumRefPower As Single, _
                        ByVal OvMultiplier As Integer, _
                        ByVal CompatibleMode As ECompatibleMode, _
                        ByVal TransSpectrumTraceCurrent() As Single, _
                        ByVal TransSpectrumTraceMaxHold() As Single, _
                        ByVal ReferenceLevel As Single, _
                        ByVal ExternalAttenuation As Single, _
                        ByVal InputImpedance As EInputImpedance, _
                        ByRef ScrnTransSpectrumFreqDom As SScrnModAndTransSpectrumFreqDom _
                      )

        Dim Run As Boolean = True
        Dim LimitOffset As Single
        Dim Index As Integer

        ' Called before any validation, so every path, including invalid input, returns an output
        ' that went through this initialiser.
        InitReturnValueScrnModSpectrumFreqDom(ScrnTransSpectrumFreqDom)

        If Not VelreFen.BELLERIX.Generics.IsValidVector(TransSpectrumTraceCurrent) Then
            Run = False
        End If

        If Not VelreFen.BELLERIX.Generics.IsValidVector(TransSpectrumTraceMaxHold) Then
            Run = False
        End If

        Dim TransSpectrumTraceWorkCurrent() As Single = Nothing
        Dim TransSpectrumTraceWorkMaxHold() As Single = Nothing

        ' Shifts the reference by the attenuation, the same shift the traces get below, so limit
        ' values and trace values share one level reference. Example: a reference of 10 with 2 dB
        ' attenuation gives 12.
        TransSpectrumRefPower = TransSpectrumRefPower + ExternalAttenuation

        If Run Then
            ' Converted only once both traces are known valid, so a Nothing or empty trace gives the initialised result.
            TransSpectrumTraceWorkCurrent = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(TransSpectrumTraceCurrent, VelreFen.BELLERIX.Math.UnitConversion.ePower.mW, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm, GSMConstants.Impedance(InputImpedance))
            TransSpectrumTraceWorkMaxHold = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(TransSpectrumTraceMaxHold, VelreFen.BELLERIX.Math.UnitConversion.ePower.mW, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm, GSMConstants.Impedance(InputImpedance))
            ' Adds the attenuation to each dBm value of the working copy; the caller's mW arrays
            ' are left unchanged.
            VelreFen.BELLERIX.Math.Vector.AddC_I(TransSpectrumTraceWorkCurrent, ExternalAttenuation)
            VelreFen.BELLERIX.Math.Vector.AddC_I(TransSpectrumTraceWorkMaxHold, ExternalAttenuation)
        End If

        If Run Then
            'Prepare Limit
            LimitGen = New GSMTransSpectrumLimitGenerator.CGSMTransSpectrumLimitGenerator
            LimitDictionary = New Dictionary(Of Single, SModTransSpectrumAtom)

            LimitGen.DSPRun(FrequencyBand, _
                            DeviceType, _
                            PowerClass, _
                            MultiCarrierConfig, _
                            FrameConfiguration, _
                            MeasureSlot, _
                            TransSpectrumRefPower, _
                            True, _
                            EnableLeftLimit, _
                            EnableRightLimit, _
                            Limits _
                            )

            For Each Limit As SModTransSpectrumAtom In Limits
                ' Add, not the indexer, so a repeated offset raises an exception instead of
                ' silently overwriting an atom.
                LimitDictionary.Add(Limit.FrequencyOffset, Limit)
            Next
        End If


        'Screen
        If Run Then
            Dim StepSize As Single
            Dim Trace() As Single
            Dim TraceLimited() As Single
            Dim CenterFrequencyOffset As Single
            Dim Resolution As Single
            Dim ResolutionMaxHold As Single

            If Run Then
                'Normalisations
                StepSize = OvMultiplier * GSMConstants.BaseSRate / TransSpectrumTraceWorkCurrent.Length()
                ' The copy goes to the cutter, so the working trace itself is not handed on.
                Trace = VelreFen.BELLERIX.Generics.CreateCopy(TransSpectrumTraceWorkCurrent)

                ' Keeps a span of 2 * 1.8 MHz = 3.6 MHz around the centre. The value
                ' CenterFrequencyOffset holds afterwards becomes xStart below.
                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace = _
                    Resampler.CutSymmetric( _
                                            Trace, _
                                            OvMultiplier * GSMConstants.BaseSRate, _
                                            GSMConstants.FreqAxisOuterLimits * 2, _
                                            CenterFrequencyOffset _
                                            )

                ' Sample detector for the current trace. Resolution scales StepSize so that the x
                ' spacing still covers the same span after resampling to 512 points.
                If CompatibleMode = ECompatibleMode.Curve Then
                    Trace = Resampler.Resample( _
                                                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace, _
                                                GSMConstants.FSPSweepPoints, _
                                                Resampler.eDetector.Sample, _
                                                Resolution _
                                                )

                    'Adjust
                    StepSize = StepSize * Resolution

                    'Pass On
                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace = Trace
                End If

                TraceLimited = VelreFen.BELLERIX.Generics.CreateCopy(TransSpectrumTraceWorkMaxHold)

                ' The max-hold trace uses the same cut, so its points line up with the same x axis
                ' as the current trace.
                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.MaxHold.Trace = _
                    Resampler.CutSymmetric( _
                                            TraceLimited, _
                                            OvMultiplier * GSMConstants.BaseSRate, _
                                            GSMConstants.FreqAxisOuterLimits * 2, _
                                            CenterFrequencyOffset _
                                            )

                If CompatibleMode = ECompatibleMode.Curve Then
                    ' Rms detector for max hold; ResolutionMaxHold is not used for the x axis,
                    ' which comes only from the current trace.
                    TraceLimited = Resampler.Resample( _
                                                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.MaxHold.Trace, _
                                                GSMConstants.FSPSweepPoints, _
                                                Resampler.eDetector.Rms, _
                                                ResolutionMaxHold _
                                                )

                    'Pass On
                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.MaxHold.Trace = TraceLimited
                End If

                'Common items
                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStart = CenterFrequencyOffset
                ' One x axis is shared by both traces, and its point count is taken from the
                ' current trace only.
                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStep = StepSize
                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xValues = Linear_StartElementsStepping( _
                                                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStart, _
                                                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace.Length, _
                                                ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStep _
                                                )

                'Upper Limit Line
                Dim ScreenLimitsX As New List(Of Single)
                Dim ScreenLimitsY As New List(Of Single)
                ' NaN marks that no key has been seen yet, so the first key is only stored and
                ' never triggers a gap.
                Dim KeyLast As Single = Single.NaN

                For Each Key As Single In LimitDictionary.Keys

                    If Single.IsNaN(KeyLast) Then
                        KeyLast = Key
                    Else
                        ' A change of sign between consecutive offsets inserts a NaN point into
                        ' both lists. The plot then breaks the line instead of joining the last
                        ' negative offset to the first positive one, and the segment check below
                        ' skips that pair.
                        If Math.Sign(KeyLast) <> Math.Sign(Key) Then
                            ScreenLimitsX.Add(Single.NaN)
                            ScreenLimitsY.Add(Single.NaN)
                        End If

                        KeyLast = Key
                    End If

                    ScreenLimitsX.Add(Key)
                    ' Limit atoms hold values relative to the reference, so each is added to the
                    ' attenuation-adjusted reference power.
                    ScreenLimitsY.Add(TransSpectrumRefPower + LimitDictionary(Key).Limit)
                Next

                ScrnTransSpectrumFreqDom.UpperLimitLine.xValues = ScreenLimitsX.ToArray()
                ScrnTransSpectrumFreqDom.UpperLimitLine.yValues = ScreenLimitsY.ToArray()

                ' Starts as passed; the loop only ever clears it, and any failing segment on
                ' either trace fails the whole result.
                ScrnTransSpectrumFreqDom.LimitCheckPassed = True

                ' Walks consecutive pairs of limit points. With an empty line the upper bound is
                ' -1, the loop does not run and the check stays passed.
                For Index = 0 To ScrnTransSpectrumFreqDom.UpperLimitLine.xValues.GetUpperBound(0) - 1S
                    'NaN is for indicating discontinuities in x when plotting
                    'If both y are NaN we don't have continuity

                    If Not Single.IsNaN(ScrnTransSpectrumFreqDom.UpperLimitLine.yValues(Index)) And Not Single.IsNaN(ScrnTransSpectrumFreqDom.UpperLimitLine.yValues(Index + 1S)) Then

                        Dim LimitXOffset As Integer

                        ' Any pair touching a NaN separator is skipped above, so a segment always
                        ' joins two real points on the same side of the carrier.
                        Dim LimitSegment As New VelreFen.BELLERIX.Math.LimitChecking.sLimitSegment( _
                                                              ScrnTransSpectrumFreqDom.UpperLimitLine.xValues(Index), _
                                                              ScrnTransSpectrumFreqDom.UpperLimitLine.xValues(Index + 1S), _
                                                              ScrnTransSpectrumFreqDom.UpperLimitLine.yValues(Index), _
                                                              ScrnTransSpectrumFreqDom.UpperLimitLine.yValues(Index + 1S) _
                                                              )
                        ' A negative distance from DistanceToLimit counts as a violation; max hold
                        ' and current are judged separately against the same segment.
                        LimitOffset = DistanceToLimit( _
                                                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.MaxHold.Trace, _
                                                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStart, _
                                                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStep, _
                                                    LimitSegment, True, LimitXOffset _
                                                    )

                        If LimitOffset < 0 Then 'Limit exceeded
                            ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.MaxHold.LimitCheckPassed = False
                            ScrnTransSpectrumFreqDom.LimitCheckPassed = False
                        End If

                        LimitOffset = DistanceToLimit( _
                                                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace, _
                                                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStart, _
                                                    ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.xStep, _
                                                    LimitSegment, True, LimitXOffset _
                                                    )

                        ' A failure on the current trace clears its own flag and the overall flag,
                        ' but leaves the max-hold flag untouched.
                        If LimitOffset < 0 Then 'Limit exceeded
                            ScrnTransSpectrumFreqDom.LimitCheckedAllTraces.Current.LimitCheckPassed = False
                            ScrnTransSpectrumFreqDom.LimitCheckPassed = False
                        End If

                    End If
                Next Index

                ScrnTransSpectrumFreqDom.Grid.xGridAxis.CaptionString = "Frequency Offset"
                ScrnTransSpectrumFreqDom.Grid.xGridAxis.Minimum = -GSMConstants.FreqAxisOuterLimits
                ScrnTransSpectrumFreqDom.Grid.xGridAxis.Maximum = +GSMConstants.FreqAxisOuterLimits
                ScrnTransSpectrumFreqDom.Grid.xGridAxis.PerDivision = GSMConstants.FreqAxisOuterLimits / 5
                ' These fixed captions match FreqAxisOuterLimits of 1.8 MHz and a fifth of it,
                ' 0.36 MHz, per division. They must be edited by hand if that constant changes.
                ScrnTransSpectrumFreqDom.Grid.xGridAxis.MinimumString = "- 1.8 MHz"
                ScrnTransSpectrumFreqDom.Grid.xGridAxis.MaximumString = "+ 1.8 MHz"
                ScrnTransSpectrumFreqDom.Grid.xGridAxis.PerDivisionString = "0.36 MHz/div"


                ScrnTransSpectrumFreqDom.Grid.yGridAxis.CaptionString = String.Empty
                Dim ACLR_TOP As Single = ReferenceLevel + ExternalAttenuation

                ' Rounds the top of the axis up to the next multiple of 10 dB, and the axis then
                ' spans 100 dB. Example: a reference level of 12 plus 5 dB attenuation gives 17,
                ' so the top is 20 and the bottom is -80.
                ScrnTransSpectrumFreqDom.Grid.yGridAxis.Maximum = Math.Ceiling(ACLR_TOP / 10) * 10
                ScrnTransSpectrumFreqDom.Grid.yGridAxis.Minimum = ScrnTransSpectrumFreqDom.Grid.yGridAxis.Maximum - 100
                ScrnTransSpectrumFreqDom.Grid.yGridAxis.PerDivision = 10
                ScrnTransSpectrumFreqDom.Grid.yGridAxis.MaximumString = ScrnTransSpectrumFreqDom.Grid.yGridAxis.Maximum.ToString().Trim() & " dB"
                ScrnTransSpectrumFreqDom.Grid.yGridAxis.MinimumString = ScrnTransSpectrumFreqDom.Grid.yGridAxis.Minimum.ToString().Trim() & " dB"
                ScrnTransSpectrumFreqDom.Grid.yGridAxis.PerDivisionString = "10 dB/div"

            End If

        End If


    End Sub

#End Region

#Region "Interface"

    ''' <summary>
    ''' Public entry point; it forwards every argument unchanged, and the output is written only by
    ''' DSPRun.
    ''' </summary>
    Public Sub Calculate( _
                        <[In]()> ByVal FrequencyBand As EFrequencyBand, _
                        <[In]()> ByVal DeviceType As EDeviceType, _
                        <[In]()> ByVal PowerClass As EPowerClass, _
                        <[In]()> ByVal FrameConfiguration As SFrameConfiguration, _
                        <[In]()> ByVal MeasureSlot As Integer, _
                        <[In]()> ByVal MultiCarrierConfig As SMultiCarrierConfig, _
                        <[In]()> ByVal EnableLeftLimit As Boolean, _
                        <[In]()> ByVal EnableRightLimit As Boolean, _
                        <[In]()> ByVal TransSpectrumRefPower As Single, _
                        <[In]()> ByVal OvMultiplier As Integer, _
                        <[In]()> ByVal CompatibleMode As ECompatibleMode, _
                        <[In]()> ByVal TransSpectrumTraceCurrent() As Single, _
                        <[In]()> ByVal TransSpectrumTraceMaxHold() As Single, _
                        <[In]()> ByVal ReferenceLevel As Single, _
                        <[In]()> ByVal ExternalAttenuation As Single, _
                        <[In]()> ByVal InputImpedance As EInputImpedance, _
                        <Out()> ByRef ScrnTransSpectrumFreqDom As SScrnModAndTransSpectrumFreqDom _
                      ) Implements IGSMPrepareScrnTransSpectrumGraph.Calculate

        DSPRun( _
                FrequencyBand, _
                DeviceType, _
                PowerClass, _
                FrameConfiguration, _
                MeasureSlot, _
                MultiCarrierConfig, _
                EnableLeftLimit, _
                EnableRightLimit, _
                TransSpectrumRefPower, _
                OvMultiplier, _
                CompatibleMode, _
                TransSpectrumTraceCurrent, _
                TransSpectrumTraceMaxHold, _
                ReferenceLevel, _
                ExternalAttenuation, _
                InputImpedance, _
                ScrnTransSpectrumFreqDom _
                )

    End Sub


#End Region

End Class
