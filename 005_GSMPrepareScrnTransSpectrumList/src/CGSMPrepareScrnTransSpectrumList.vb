' Builds a display-ready transient spectrum list from measured power at positive and negative
' offset frequencies, and checks it against generated limits. Calculate passes its arguments
' unchanged to the private DSPRun. DSPRun checks array lengths, converts the power using the
' chosen input impedance, and adds the external attenuation to both spectra and to the reference
' power. It then builds limits with CGSMTransSpectrumLimitGenerator and indexes them by offset.
' Finally it fills the output list through SpecUtil, writes a limit delta and a pass flag for each
' point, and sets the overall status. LimitGen and LimitDictionary are recreated on every call,
' and all three fields are shared by calls on the same instance.
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure
Imports System
Imports System.Collections.Generic
Imports VelreFen.BELLERIX.Math
Imports GSMTransSpectrumLimitGenerator

Public Class CGSMPrepareScrnTransSpectrumList
    Implements IGSMPrepareScrnTransSpectrumList

    ''' <summary>
    ''' The generator is created anew in each DSPRun, so no generator state carries over between
    ''' calls.
    ''' </summary>
    Private LimitGen As CGSMTransSpectrumLimitGenerator
    ''' <summary>
    ''' Starts as an empty array, so it is never Nothing before the first call; the generator's
    ''' DSPRun receives it as its output argument.
    ''' </summary>
    Private Limits(-1) As SModTransSpectrumAtom
    ''' <summary>
    ''' Maps each limit's FrequencyOffset to its atom so the check loop can find a limit by exact
    ''' Single equality. An offset that differs from a limit offset only by rounding gets no limit
    ''' check.
    ''' </summary>
    Private LimitDictionary As Dictionary(Of Single, SModTransSpectrumAtom)

    ''' <summary>
    ''' Fills ScrnTransSpectrumList in four stages: an initialized empty result, then the joined
    ''' offset axis, then measured values for both sides, then limit deltas and pass flags. Each
    ''' stage depends on the one before it.
    ''' </summary>
    Private Sub DSPRun(ByVal FrequencyBand As EFrequencyBand, _
                       ByVal DeviceType As EDeviceType, _
                       ByVal PowerClass As EPowerClass, _
                       ByVal FrameConfiguration As SFrameConfiguration, _
                       ByVal MeasureSlot As Int32, _
                       _
                       ByVal MultiCarrierConfig As SMultiCarrierConfig, _
                       ByVal EnableLeftLimit As Boolean, _
                       ByVal EnableRightLimit As Boolean, _
                       _
                       ByVal TransSpectrumRefPower As Single, _
                       ByVal PositiveOffsetFrequencies() As Single, _
                       ByVal NegativeOffsetFrequencies() As Single, _
                       ByVal TransSpectrumPowerPositiveFrequencies() As Single, _
                       ByVal TransSpectrumPowerNegativeFrequencies() As Single, _
                       _
                       ByVal ExternalAttenuation As Single, _
                       ByVal InputImpedance As EInputImpedance, _
                       ByRef ScrnTransSpectrumList As SScrnModAndTransSpectrumList)
        Dim UpperBoundOfLinearIndexArray As Int32

        Dim TransSpectrumPositive() As Single
        Dim TransSpectrumNegative() As Single
        Dim idx1 As Int32
        Dim idx2 As Int32
        Dim idx3 As Int32
        Dim CurrentLimitValue As SModTransSpectrumAtom
        Dim CurrentLimitCheckValue As SModTransSpectrumAtom

        ' Initialization runs before the length checks, so an early exit still returns a list in
        ' its initialized state.
        SpecUtil.InitReturnValueScrnModSpectrumList(ScrnTransSpectrumList)

        ' The fill loops index the power arrays with the frequency arrays' indices, so each
        ' frequency array must have the same length as its power array.
        If PositiveOffsetFrequencies.Length <> TransSpectrumPowerPositiveFrequencies.Length Then
            Exit Sub
        End If

        If NegativeOffsetFrequencies.Length <> TransSpectrumPowerNegativeFrequencies.Length Then
            Exit Sub
        End If


        ' Source and target unit are both dBm. The impedance comes from GSMConstants.Impedance,
        ' which falls back to 50 ohms for unknown values.
        TransSpectrumPositive = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower( _
                                (TransSpectrumPowerPositiveFrequencies), UnitConversion.ePower.dBm, _
                                UnitConversion.ePower.dBm, GSMConstants.Impedance(InputImpedance))

        TransSpectrumNegative = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower( _
                                (TransSpectrumPowerNegativeFrequencies), UnitConversion.ePower.dBm, _
                                UnitConversion.ePower.dBm, GSMConstants.Impedance(InputImpedance))

        '=========================================================
        ' Store the external attenuation in the reference levels
        '=========================================================
        TransSpectrumRefPower = TransSpectrumRefPower + ExternalAttenuation

        ' Shifting the spectra by the same amount as the reference power keeps them on one scale.
        ' For example, with a reference of -10 dBm and 3 dB of attenuation, the reference becomes
        ' -7 dBm and every point rises by 3 dB.
        Vector.AddC_I(TransSpectrumPositive, ExternalAttenuation)
        Vector.AddC_I(TransSpectrumNegative, ExternalAttenuation)

        '=========================================================
        ' Prepare spectrum limit
        '=========================================================
        LimitGen = New CGSMTransSpectrumLimitGenerator
        LimitDictionary = New Dictionary(Of Single, SModTransSpectrumAtom)()

        ' Receives the reference power after attenuation, so the limits follow the same shifted
        ' level as the measured values.
        LimitGen.DSPRun(FrequencyBand, _
                        DeviceType, _
                        PowerClass, _
                        MultiCarrierConfig, _
                        FrameConfiguration, _
                        MeasureSlot, _
                        TransSpectrumRefPower, _
                        True, _
                        EnableLeftLimit, EnableRightLimit, _
                        Limits)

        For Each limit As SModTransSpectrumAtom In Limits
            ' Dictionary.Add throws if two limits share a FrequencyOffset, so the generator must
            ' return unique offsets.
            LimitDictionary.Add(limit.FrequencyOffset, limit)
        Next

        '=========================================================
        ' reserve the memory like we need
        '=========================================================
        Dim RealInputFreq(-1) As SpecUtil.sInputFrequency

        ' The joined list decides the length and order of the output rows; both sides' measured
        ' values are written against it afterwards.
        RealInputFreq = SpecUtil.BuildJoinedFrequencyList(PositiveOffsetFrequencies, _
                                                          NegativeOffsetFrequencies)

        ' An empty joined list gives -1 here, and each later loop over the list then runs zero
        ' times.
        UpperBoundOfLinearIndexArray = RealInputFreq.GetUpperBound(0)

        SpecUtil.ReDimScrnModSpectrumList(ScrnTransSpectrumList, UpperBoundOfLinearIndexArray)

        '=========================================================
        ' fill index array
        '=========================================================
        For idx1 = 0 To RealInputFreq.GetUpperBound(0) Step 1
            ' Copies the joined offsets in order, one output row per entry.
            ScrnTransSpectrumList.OffsetFrequencies(idx1) = RealInputFreq(idx1).Frequency
        Next

        '=========================================================
        ' fill right side of frequency and values
        '=========================================================
        For idx2 = 0 To PositiveOffsetFrequencies.GetUpperBound(0) Step 1
            ' Each positive-side point is handed over with its offset and the shifted reference
            ' power.
            SpecUtil.WriteMeasValue(ScrnTransSpectrumList, _
                                    PositiveOffsetFrequencies(idx2), _
                                    TransSpectrumPositive(idx2), _
                                    TransSpectrumRefPower)
        Next idx2

        '=========================================================
        ' fill left side of frequency and values
        '=========================================================
        For idx2 = 0 To NegativeOffsetFrequencies.GetUpperBound(0) Step 1
            ' The negative side uses the same call; which half of the list receives the value is
            ' left to SpecUtil.
            SpecUtil.WriteMeasValue(ScrnTransSpectrumList, _
                                    NegativeOffsetFrequencies(idx2), _
                                    TransSpectrumNegative(idx2), _
                                    TransSpectrumRefPower)
        Next idx2

        '=========================================================
        ' Check against limits
        '=========================================================
        For idx3 = 0 To ScrnTransSpectrumList.OffsetFrequencies.GetUpperBound(0) Step 1
            ' A NaN value means nothing was written for this row's upper side, so that side keeps
            ' no delta and no pass flag.
            If Not Single.IsNaN(ScrnTransSpectrumList.Upper.Relative.Values(idx3)) Then
                If LimitDictionary.ContainsKey(ScrnTransSpectrumList.OffsetFrequencies(idx3)) Then
                    CurrentLimitValue = LimitDictionary(ScrnTransSpectrumList.OffsetFrequencies(idx3))
                    ' Delta is the limit minus the relative value. For example, a limit of -50
                    ' with a value of -55 gives +5 (pass), and a value of -45 gives -5 (fail).
                    ScrnTransSpectrumList.Upper.DeltaToLimts(idx3) = CurrentLimitValue.Limit - ScrnTransSpectrumList.Upper.Relative.Values(idx3)
                    ' A delta of exactly 0 counts as passed.
                    ScrnTransSpectrumList.Upper.Relative.LimitCheckPasseds(idx3) = CBool(IIf(ScrnTransSpectrumList.Upper.DeltaToLimts(idx3) < 0.0!, False, True))
                    ' The absolute result reuses the relative verdict instead of checking again.
                    ScrnTransSpectrumList.Upper.Absolute.LimitCheckPasseds(idx3) = ScrnTransSpectrumList.Upper.Relative.LimitCheckPasseds(idx3)
                End If
            End If

            If Not Single.IsNaN(ScrnTransSpectrumList.Lower.Relative.Values(idx3)) Then
                ' The lower side looks up the negated row offset. A row at 400000 is checked
                ' against the limit keyed -400000, and it is skipped when that key is absent, for
                ' example when the left limit yields no entry there.
                If LimitDictionary.ContainsKey(-ScrnTransSpectrumList.OffsetFrequencies(idx3)) Then
                    CurrentLimitCheckValue = LimitDictionary(-ScrnTransSpectrumList.OffsetFrequencies(idx3))
                    ScrnTransSpectrumList.Lower.DeltaToLimts(idx3) = CurrentLimitCheckValue.Limit - ScrnTransSpectrumList.Lower.Relative.Values(idx3)
                    ScrnTransSpectrumList.Lower.Relative.LimitCheckPasseds(idx3) = CBool(IIf(ScrnTransSpectrumList.Lower.DeltaToLimts(idx3) < 0.0!, False, True))
                    ScrnTransSpectrumList.Lower.Absolute.LimitCheckPasseds(idx3) = ScrnTransSpectrumList.Lower.Relative.LimitCheckPasseds(idx3)
                End If
            End If
        Next idx3

        ' Runs only after every row's flags are set, since the overall status is derived from the
        ' finished list.
        SpecUtil.SetGlobalLimitStatus(ScrnTransSpectrumList)

    End Sub

    ''' <summary>
    ''' The public entry point required by IGSMPrepareScrnTransSpectrumList; it adds no logic of its
    ''' own.
    ''' </summary>
    Public Sub Calculate(<System.Runtime.InteropServices.In()> ByVal FrequencyBand As EFrequencyBand, _
                         <System.Runtime.InteropServices.In()> ByVal DeviceType As EDeviceType, _
                         <System.Runtime.InteropServices.In()> ByVal PowerClass As EPowerClass, _
                         <System.Runtime.InteropServices.In()> ByVal FrameConfiguration As SFrameConfiguration, _
                         <System.Runtime.InteropServices.In()> ByVal MeasureSlot As Int32, _
                         _
                         <System.Runtime.InteropServices.In()> ByVal MultiCarrierConfig As SMultiCarrierConfig, _
                         <System.Runtime.InteropServices.In()> ByVal EnableLeftLimit As Boolean, _
                         <System.Runtime.InteropServices.In()> ByVal EnableRightLimit As Boolean, _
                         _
                         <System.Runtime.InteropServices.In()> ByVal TransSpectrumRefPower As Single, _
                         <System.Runtime.InteropServices.In()> ByVal PositiveOffsetFrequencies() As Single, _
                         <System.Runtime.InteropServices.In()> ByVal NegativeOffsetFrequencies() As Single, _
                         <System.Runtime.InteropServices.In()> ByVal TransSpectrumPowerPositiveFrequencies() As Single, _
                         <System.Runtime.InteropServices.In()> ByVal TransSpectrumPowerNegativeFrequencies() As Single, _
                         <System.Runtime.InteropServices.In()> ByVal ExternalAttenuation As Single, _
                         <System.Runtime.InteropServices.In()> ByVal InputImpedance As EInputImpedance, _
                         <System.Runtime.InteropServices.Out()> ByRef ScrnTransSpectrumList As SScrnModAndTransSpectrumList) Implements IGSMPrepareScrnTransSpectrumList.Calculate

        ' The arguments keep their order, so the two signatures must be changed together.
        DSPRun(FrequencyBand, _
               DeviceType, _
               PowerClass, _
               FrameConfiguration, _
               MeasureSlot, _
               MultiCarrierConfig, _
               EnableLeftLimit, EnableRightLimit, _
               TransSpectrumRefPower, _
               PositiveOffsetFrequencies, _
               NegativeOffsetFrequencies, _
               TransSpectrumPowerPositiveFrequencies, _
               TransSpectrumPowerNegativeFrequencies, _
               ExternalAttenuation, _
               InputImpedance, _
               ScrnTransSpectrumList)
    End Sub
End Class
