' Turns a pair of modulation-spectrum traces (current and average) into a graph that is ready to
' draw, with an upper limit line and a pass/fail verdict. Calculate is the interface entry point
' and passes every argument unchanged to DSPRun. DSPRun validates both traces, adds the external
' attenuation to the traces and to the reference power, and builds the limit mask through
' CGSMModSpectrumLimitGenerator. It then cuts each trace symmetrically and, in Fsp compatible
' mode, resamples it to 512 points. The mask atoms are stored in the LimitDictionary field and
' turned into a polyline that is broken by NaN wherever the offset changes sign. Each unbroken
' segment is checked against both traces, and finally the x and y grid axes are filled.
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure
Imports GSMModSpectrumLimitGenerator

''' <summary>Class to prepare the screen representation for a Modulation and Transient spectrum measurement</summary>
''' <remarks>Coding rules
''' <list type="number">
''' <item>Temporary local function data shall be defined as "temp..."</item>
''' <item>Variables defined as Public or Module Dim, with type matching a structure defined in GsmPlusPlusType are typed with the structure name</item>
''' <item>Custom implementations of methods and classes that are already supported by dot Net framework are prohibited</item>
''' </list></remarks>
Public Class CGSMPrepareScrnModSpectrumGraph

    Implements IGSMPrepareScrnModSpectrumGraph

    ''' <summary>
    ''' Created anew on every DSPRun, so the generator object carries no state from one measurement
    ''' to the next.
    ''' </summary>
    Private LimitGen As CGSMModSpectrumLimitGenerator
    ' The limit input data
    Private Limits() As SModTransSpectrumAtom = New SModTransSpectrumAtom() {}
    ''' <summary>
    ''' Maps each limit atom's FrequencyOffset to the atom and is rebuilt on every run;
    ''' Dictionary.Add throws if two atoms share the same offset.
    ''' </summary>
    Private LimitDictionary As Dictionary(Of Single, SModTransSpectrumAtom)

    ''' <summary>
    ''' Does all the work for Calculate. The output is reset through SpecUtil first and is only
    ''' filled further when both traces pass IsValidVector; otherwise it keeps just the initialized
    ''' values.
    ''' </summary>
    Private Sub DSPRun( _
    ByVal FrequencyBand As EFrequencyBand, _
    ByVal DeviceType As EDeviceType, _
    ByVal PowerClass As EPowerClass, _
    ByVal FrameConfiguration As SFrameConfiguration, _
    ByVal MeasureSlot As Integer, _
    ByVal MultiCarrierConfig As SMultiCarrierConfig, _
    ByVal EnableLeftLimit As Boolean, _
    ByVal EnableRightLimit As Boolean, _
    ByVal ModSpectrumRefPower As Single, _
    ByVal OvMultiplier As Integer, _
    ByVal CompatibleMode As ECompatibleMode, _
    ByVal ModSpectrumTraceCurrent() As Single, _
    ByVal ModSpectrumTraceAverage() As Single, _
    ByVal ReferenceLevel As Single, _
    ByVal ExternalAttenuation As Single, _
    ByRef ScrnModSpectrumFreqDom As SScrnModAndTransSpectrumFreqDom)

        ' Stays True only if both input vectors are valid, and gates everything from the
        ' attenuation correction onward.
        Dim temp_func_result_ok As Boolean = True

        ' init the output structures
        SpecUtil.InitReturnValueScrnModSpectrumFreqDom(ScrnModSpectrumFreqDom)

        ' Receives the start offset of the cut trace from CutSymmetric and is later published as
        ' xStart for both traces.
        Dim tempXStartCurrent As Single
        Dim tempXStartAverage As Single

        ' Local Variables used for all traces
        Dim tempFsp512FactorCurr As Single
        Dim tempFsp512FactorAvg As Single
        ' Frequency spacing of the raw trace bins. Example: OvMultiplier 4 and 1024 points give 4
        ' · 1.625 MHz / 1024 = 6347.66 Hz.
        Dim tempXStepCurrent As Single

        'Check the input vectors
        If VelreFen.BELLERIX.Generics.IsValidVector(ModSpectrumTraceCurrent) = False Then
            temp_func_result_ok = False
        End If
        If VelreFen.BELLERIX.Generics.IsValidVector(ModSpectrumTraceAverage) = False Then
            temp_func_result_ok = False
        End If

        ' Raised by the external attenuation so that the limit mask, which is placed relative to
        ' this power, moves by the same amount as the traces shifted below. Example: a 25 dB
        ' reference with 3 dB attenuation becomes 28.
        ModSpectrumRefPower = ModSpectrumRefPower + ExternalAttenuation

        If temp_func_result_ok = True Then
            ' compensate for input attenuation not yet compensated by DSP (comming from source measurement)
            VelreFen.BELLERIX.Math.Vector.AddC_I(ModSpectrumTraceCurrent, ExternalAttenuation)
            VelreFen.BELLERIX.Math.Vector.AddC_I(ModSpectrumTraceAverage, ExternalAttenuation)

            LimitGen = New CGSMModSpectrumLimitGenerator
            LimitDictionary = New Dictionary(Of Single, SModTransSpectrumAtom)

            ' calculate the limit, same lmimit for current and average trace
            LimitGen.Calculate(FrequencyBand, DeviceType, PowerClass, MultiCarrierConfig, FrameConfiguration, MeasureSlot, ModSpectrumRefPower, True, 50, 200, True, EnableLeftLimit, EnableRightLimit, Limits)

            ' Indexes the generator's atoms by frequency offset so the polyline loop below can
            ' look each limit up by key.
            For Each atom As SModTransSpectrumAtom In Limits
                LimitDictionary.Add(atom.FrequencyOffset, atom)
            Next


            'Preparation of current  trace

            tempFsp512FactorCurr = 1.0

            'create the axis infos x
            tempXStepCurrent = OvMultiplier * GSMConstants.BaseSRate / ModSpectrumTraceCurrent.Length

            'Cut and resample the trace
            'Cut
            ' cut to +- 1.8 MHz

            Dim tempCutCurr() As Single = VelreFen.BELLERIX.Generics.CreateCopy(ModSpectrumTraceCurrent)

            ' Cuts a copy of the trace to a 3.6 MHz span, which matches the ±1.8 MHz x axis set up
            ' in the grid, at the oversampled rate OvMultiplier · 1.625 MHz.
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace = Resampler.CutSymmetric(tempCutCurr, OvMultiplier * GSMConstants.BaseSRate, 3600 * 1000, tempXStartCurrent)

            ' Only in Fsp compatible mode is the cut trace reduced to the 512 FSP sweep points.
            ' The returned factor scales the frequency step so that the points still cover the
            ' same width; for example, a factor of 2 turns 6347.66 Hz into 12695.31 Hz.
            If CompatibleMode = ECompatibleMode.Fsp Then
                ' resample
                tempCutCurr = Resampler.Resample(ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace, GSMConstants.FSPSweepPoints, Resampler.eDetector.MaximumFrequencyOffset, tempFsp512FactorCurr)
                tempXStepCurrent *= tempFsp512FactorCurr ' correct
                ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace = tempCutCurr
            End If

            'Preparation of average trace

            tempFsp512FactorAvg = 1.0

            'Cut and resample the trace
            'Cut
            ' cut to +- 1.8 MHz
            Dim tempCutAvg() As Single = VelreFen.BELLERIX.Generics.CreateCopy(ModSpectrumTraceAverage)
            ' The average trace is cut with the same span and rate as the current trace, so both
            ' are drawn on one x axis.
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Average.Trace = Resampler.CutSymmetric(tempCutAvg, OvMultiplier * GSMConstants.BaseSRate, 3600 * 1000, tempXStartCurrent)

            If CompatibleMode = ECompatibleMode.Fsp Then
                ' resample
                tempCutAvg = Resampler.Resample(ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Average.Trace, GSMConstants.FSPSweepPoints, Resampler.eDetector.MaximumFrequencyOffset, tempFsp512FactorAvg)
                ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Average.Trace = tempCutAvg
            End If

            ' Both traces are drawn against the start and step derived from the current trace.
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStart = tempXStartCurrent
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStep = tempXStepCurrent
            ' Builds one x value per current-trace point: xStart, xStart+xStep, and so on. With
            ' 512 points the last value is xStart + 511 · xStep.
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xValues = VelreFen.BELLERIX.SignalGen.SimpleSignal.Linear_StartElementsStepping( _
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStart, _
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace.Length, _
            ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStep)

            ' The limit polyline holds frequency offsets and absolute limit levels, with NaN pairs
            ' inserted to break the line between negative and positive offsets.
            Dim tempUpperLimitKeysList As New List(Of Single)
            Dim tempUpperLimitYValues As New List(Of Single)

            ' NaN marks that no point has been added yet, so the first key never triggers a break.
            Dim tempOldPut As Single = Single.NaN

            For Each frPoint As Single In LimitDictionary.Keys

                If Single.IsNaN(tempOldPut) Then
                    'add the first point
                    tempOldPut = frPoint
                Else
                    'check if we have switched sides
                    If System.Math.Sign(tempOldPut) <> System.Math.Sign(frPoint) Then
                        ' switch sign will occur so put a NaN
                        tempUpperLimitKeysList.Add(Single.NaN)
                        ' Example: offsets of -600 kHz and then +600 kHz produce -600k, NaN,
                        ' +600k, so no line is drawn across the carrier. Math.Sign of 0 is 0, so
                        ' an offset of exactly 0 is separated from both of its neighbours.
                        tempUpperLimitYValues.Add(Single.NaN)
                    End If
                    'update the point
                    tempOldPut = frPoint
                End If

                tempUpperLimitKeysList.Add(frPoint)
                ' Atom limits are relative, and adding the reference power gives absolute levels.
                ' Example: a reference of 28 and a limit of -60 give -32.
                tempUpperLimitYValues.Add(ModSpectrumRefPower + LimitDictionary.Item(frPoint).Limit)
            Next

            ScrnModSpectrumFreqDom.UpperLimitLine.xValues = tempUpperLimitKeysList.ToArray
            ScrnModSpectrumFreqDom.UpperLimitLine.yValues = tempUpperLimitYValues.ToArray

            'do the final comparison of traces and mask
            ScrnModSpectrumFreqDom.LimitCheckPassed = True

            ' Walks consecutive point pairs; stopping one before the upper bound keeps i+1 in
            ' range. Pairs touching a NaN gap are skipped, so no segment spans the sign change.
            For i As Integer = 0 To ScrnModSpectrumFreqDom.UpperLimitLine.xValues.GetUpperBound(0) - 1
                If Single.IsNaN(ScrnModSpectrumFreqDom.UpperLimitLine.yValues(i)) = False _
                And Single.IsNaN(ScrnModSpectrumFreqDom.UpperLimitLine.yValues(i + 1)) = False Then

                    ' One straight mask segment between two neighbouring limit points, used for
                    ' both traces.
                    Dim tempLimitSegment As VelreFen.BELLERIX.Math.LimitChecking.sLimitSegment = _
                    New VelreFen.BELLERIX.Math.LimitChecking.sLimitSegment( _
                    ScrnModSpectrumFreqDom.UpperLimitLine.xValues(i), _
                    ScrnModSpectrumFreqDom.UpperLimitLine.xValues(i + 1), _
                    ScrnModSpectrumFreqDom.UpperLimitLine.yValues(i), _
                    ScrnModSpectrumFreqDom.UpperLimitLine.yValues(i + 1))

                    Dim tempDistLimAverage As Single = _
                    VelreFen.BELLERIX.Math.LimitChecking.DistanceToLimit(ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Average.Trace, _
                    ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStart, ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStep, _
                    tempLimitSegment, True, tempXStartAverage)

                    ' A negative distance means the trace rises above the segment. A failing trace
                    ' also fails the overall verdict, and nothing in this loop sets a flag back to
                    ' True.
                    If tempDistLimAverage < 0.0 Then
                        ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Average.LimitCheckPassed = False
                        ScrnModSpectrumFreqDom.LimitCheckPassed = False
                    End If

                    Dim tempDistLimCurrent As Single = _
                    VelreFen.BELLERIX.Math.LimitChecking.DistanceToLimit(ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Current.Trace, _
                    ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStart, ScrnModSpectrumFreqDom.LimitCheckedAllTraces.xStep, _
                    tempLimitSegment, True, tempXStartAverage)

                    ' Checks the current trace against the same segment, with the same rule as the
                    ' average trace.
                    If tempDistLimCurrent < 0.0 Then
                        ScrnModSpectrumFreqDom.LimitCheckedAllTraces.Current.LimitCheckPassed = False
                        ScrnModSpectrumFreqDom.LimitCheckPassed = False
                    End If

                End If
            Next

            ' set up the grid

            ScrnModSpectrumFreqDom.Grid.xGridAxis.CaptionString = "Frequency Offset"
            ' The x axis is fixed at ±1.8 MHz with ten divisions of 0.36 MHz, regardless of
            ' OvMultiplier or CompatibleMode.
            ScrnModSpectrumFreqDom.Grid.xGridAxis.Minimum = -GSMConstants.FreqAxisOuterLimits
            ScrnModSpectrumFreqDom.Grid.xGridAxis.Maximum = GSMConstants.FreqAxisOuterLimits
            ScrnModSpectrumFreqDom.Grid.xGridAxis.PerDivision = 360000.0
            ScrnModSpectrumFreqDom.Grid.xGridAxis.MinimumString = "- 1.8 MHz"
            ScrnModSpectrumFreqDom.Grid.xGridAxis.MaximumString = "+ 1.8 MHz"
            ScrnModSpectrumFreqDom.Grid.xGridAxis.PerDivisionString = "0.36 MHz/div"

            '** y-axis
            ScrnModSpectrumFreqDom.Grid.yGridAxis.CaptionString = String.Empty

            Dim grid999 As Single
            ' The top of the y axis is the reference level plus the external attenuation minus 6
            ' dB, rounded up to the next multiple of 10. Example: 10 + 3 - 6 = 7 rounds to 10, and
            ' -26 rounds to -20.
            grid999 = ReferenceLevel + ExternalAttenuation - 6.0

            ScrnModSpectrumFreqDom.Grid.yGridAxis.Maximum = Math.Ceiling(grid999 / 10) * 10

            ' The axis always spans 100 dB in ten 10 dB divisions, for example 10 down to -90.
            ScrnModSpectrumFreqDom.Grid.yGridAxis.Minimum = ScrnModSpectrumFreqDom.Grid.yGridAxis.Maximum - 100.0
            ScrnModSpectrumFreqDom.Grid.yGridAxis.PerDivision = 10.0

            ' Label strings are built from the numeric axis limits so the labels always match the
            ' scale.
            ScrnModSpectrumFreqDom.Grid.yGridAxis.MaximumString = ScrnModSpectrumFreqDom.Grid.yGridAxis.Maximum.ToString.Trim + " dB"
            ScrnModSpectrumFreqDom.Grid.yGridAxis.MinimumString = ScrnModSpectrumFreqDom.Grid.yGridAxis.Minimum.ToString.Trim + " dB"
            ScrnModSpectrumFreqDom.Grid.yGridAxis.PerDivisionString = "10 dB/div"

        End If

    End Sub

    ''' <summary>Implementation of the prepare screen method</summary>
    ''' <param name="FrequencyBand">Input: GSM frequency band indicator</param>
    ''' <param name="DeviceType">Input: GSM device type</param>
    ''' <param name="PowerClass">Input: GSM power class</param>
    ''' <param name="FrameConfiguration">Input: Framde configuration containing modulations of slots</param>
    ''' <param name="MultiCarrierConfig">Input: Multicarriere configuration</param>
    Public Sub Calculate( _
    ByVal FrequencyBand As EFrequencyBand, _
    ByVal DeviceType As EDeviceType, _
    ByVal PowerClass As EPowerClass, _
    ByVal FrameConfiguration As SFrameConfiguration, _
    ByVal MeasureSlot As Integer, _
    ByVal MultiCarrierConfig As SMultiCarrierConfig, _
    ByVal EnableLeftLimit As Boolean, _
    ByVal EnableRightLimit As Boolean, _
    ByVal ModSpectrumRefPower As Single, _
    ByVal OvMultiplier As Integer, _
    ByVal CompatibleMode As ECompatibleMode, _
    ByVal ModSpectrumTraceCurrent() As Single, _
    ByVal ModSpectrumTraceAverage() As Single, _
    ByVal ReferenceLevel As Single, _
    ByVal ExternalAttenuation As Single, _
    ByRef ScrnModSpectrumFreqDom As SScrnModAndTransSpectrumFreqDom) Implements IGSMPrepareScrnModSpectrumGraph.Calculate

        ' Forwards every argument unchanged, including the ByRef output structure that DSPRun
        ' fills.
        DSPRun(FrequencyBand, DeviceType, PowerClass, FrameConfiguration, MeasureSlot, MultiCarrierConfig, EnableLeftLimit, EnableRightLimit, ModSpectrumRefPower, OvMultiplier, CompatibleMode, ModSpectrumTraceCurrent, ModSpectrumTraceAverage, ReferenceLevel, ExternalAttenuation, ScrnModSpectrumFreqDom)

    End Sub

End Class
