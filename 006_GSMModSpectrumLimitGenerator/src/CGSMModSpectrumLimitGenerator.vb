' Builds the modulation-spectrum mask for one burst of a GSM frame as a list of frequency-offset
' points, each carrying a resolution bandwidth, a sweep count and a limit. Calculate forwards to
' DSPRun, which reads the measured slot's burst parameters and uses GetModMeasListRuleType to pick
' one of twelve rule builders from band, link direction and power class. Each builder fills a
' shared list with either its own mask or the fixed case 2 mask. It then hands the list to a
' relaxation routine that can only raise limits toward absolute dBm floors. DSPRun then optionally
' trims points beyond 1.8 MHz, adds a multi-carrier increase, drops points on disabled sides of
' the carrier, sorts by offset and copies the result into the output array. Limits are in dB
' relative to the slot power, and the dBm floors are turned back into that form by subtracting the
' slot power.
Imports System.Runtime.InteropServices
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure
Imports VelreFen.GSMPlusPlusTypes.GSMMethods

''' <summary>
''' Holds no per-call results: each DSPRun call builds a fresh list, so nothing carries over from
''' one calculation to the next.
''' </summary>
Public Class CGSMModSpectrumLimitGenerator
    Implements IGSMModSpectrumLimitGenerator

    ''' <summary>
    ''' Helper used for the link-direction, power-class and band tests that decide which rule
    ''' applies.
    ''' </summary>
    Private GSMService As New CGSMMethods
    'Constants:
    Const F_100kHz As Double = 100000
    Const F_200kHz As Double = 200000
    Const F_250kHz As Double = 250000
    Const F_400kHz As Double = 400000
    Const F_600kHz As Double = 600000
    Const F_800kHz As Double = 800000
    Const F_1000kHz As Double = 1000000
    Const F_1200kHz As Double = 1200000
    Const F_1600kHz As Double = 1600000
    Const F_1800kHz As Double = 1800000
    Const F_2800kHz As Double = 2800000
    Const F_3000kHz As Double = 3000000
    Const F_5800kHz As Double = 5800000
    Const F_6000kHz As Double = 6000000
    ''' <summary>
    ''' Resolution bandwidths in hertz given to each point; they are instance fields rather than
    ''' constants, and RBW_100kHz takes its value from F_100kHz.
    ''' </summary>
    Private RBW_30kHz As Double = 30000
    Private RBW_100kHz As Double = F_100kHz
    'EDGE special case for A/B burst types:
    Private TightSpectrumMask As Boolean = False

    ''' <summary>
    ''' The letter is the band group chosen in GetModMeasListRuleType: A for GSM400, GSM700,
    ''' GSM850 and GSM900, B for DCS1800, C for PCS1900. The digit is 1 for a non-TX direction, and
    ''' 2, 3 and 4 for a normal, micro or pico power class in TX.
    ''' </summary>
    Private Enum eModMeasListRuleType
        ''' <summary>
        ''' GetModMeasListRuleType returns NoRule when no band, direction and power-class
        ''' combination matches; DSPRun has no case for it, so the output array ends up empty.
        ''' </summary>
        NoRule = 0
        Rule_A1 = 1
        Rule_A2 = 2
        Rule_A3 = 3
        Rule_A4 = 4
        Rule_B1 = 5
        Rule_B2 = 6
        Rule_B3 = 7
        Rule_B4 = 8
        Rule_C1 = 9
        Rule_C2 = 10
        Rule_C3 = 11
        Rule_C4 = 12
    End Enum

    Public Enum eFrequencyRange
        Range_1800kHz = 0
        Range_6000kHz = 1
        BandLimits = 2
        BandLimitsPlusOutside = 3
    End Enum

    ''' <summary>
    ''' SlotPower feeds both the power-dependent mask values and the relaxation floors. In most
    ''' builders AvgCountForStdDefine50 and AvgCountForStdDefine200 become the sweep counts of the
    ''' 100 kHz and 30 kHz points. MeasureSlot must index an existing entry of
    ''' FrameConfiguration.Slots. MeasurementPointsList is always replaced with a new array and is
    ''' never appended to.
    ''' </summary>
    Public Sub DSPRun(ByVal FrequencyBand As VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand, ByVal DeviceType As VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType, ByVal PowerClass As VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass, ByVal MultiCarrierConfig As SMultiCarrierConfig, _
  ByVal FrameConfiguration As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration, ByVal MeasureSlot As Integer, ByVal SlotPower As Single, ByVal SortList As Boolean, _
  ByVal AvgCountForStdDefine50 As Integer, ByVal AvgCountForStdDefine200 As Integer, ByVal RangeLimitTo1800kHz As Boolean, _
  ByVal EnableLeftLimit As Boolean, ByVal EnableRightLimit As Boolean, ByRef MeasurementPointsList() As VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom)
        ' Working list passed by reference to the builders and relaxation routines; each step
        ' below edits it in place before it is copied out.
        Dim MeasSpecList_new As New Collections.Generic.List(Of VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom)
        Dim BurstParameters As SBurstParameters
        Dim ModMeasListRuleType As eModMeasListRuleType
        Const MaxFreq As Single = 1800000

        'Find out the current rule case:
        ModMeasListRuleType = GetModMeasListRuleType(FrequencyBand, GSMService.GetLinkDirection(DeviceType), PowerClass)

        'Call the corresponding measurement list function corresponding to the rule:
        BurstParameters = FrameConfiguration.Slots(MeasureSlot)
        ' Each builder appends its mask points and then applies its own relaxation. NoRule matches
        ' no case and leaves the list empty, so every later step works on zero entries.
        Select Case ModMeasListRuleType
            Case eModMeasListRuleType.Rule_A1
                GetModMeasList_A1(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_A2
                GetModMeasList_A2(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_A3
                GetModMeasList_A3(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_A4
                GetModMeasList_A4(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_B1
                GetModMeasList_B1(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_B2
                GetModMeasList_B2(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_B3
                GetModMeasList_B3(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_B4
                GetModMeasList_B4(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_C1
                GetModMeasList_C1(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_C2
                GetModMeasList_C2(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_C3
                GetModMeasList_C3(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
            Case eModMeasListRuleType.Rule_C4
                GetModMeasList_C4(SlotPower, BurstParameters, AvgCountForStdDefine50, AvgCountForStdDefine200, PowerClass, MeasSpecList_new)
        End Select

        'Remove limits above 1.8 MHz (NetMode code support):
        If RangeLimitTo1800kHz = True Then
            ' Drops points whose offset magnitude is strictly above 1.8 MHz, so the ±1.8 MHz
            ' points stay; they are then the only entries the multi-carrier step below can still
            ' raise.
            MeasSpecList_new.RemoveAll(AddressOf RemoveAbove1M8)
        End If

        'Increase the limits if multi-carrier to be tested is larger than 1:
        If MultiCarrierConfig.MultiCarrierBTS = True Then
            ' The increase is 10·log10 of the active carrier count: 4 carriers give about 6.02 dB,
            ' 2 give about 3.01 dB and 1 gives 0 dB. A count of zero or less leaves it at 0, so
            ' Log10 is never called with a non-positive value.
            Dim LimitIncrease As Double
            LimitIncrease = 0
            If MultiCarrierConfig.NumberOfActiveCarriers >= 1 Then
                LimitIncrease = 10 * Math.Log10(CDbl(MultiCarrierConfig.NumberOfActiveCarriers))
            End If

            Dim ModSpecData As SModTransSpectrumAtom
            ' Loops by index so each entry can be replaced through the indexer while the loop
            ' runs.
            For idx As Integer = 0 To MeasSpecList_new.Count - 1 Step 1
                ModSpecData = MeasSpecList_new(idx)
                ' Only points at or beyond 1.8 MHz on either side are loosened. A new atom
                ' replaces the entry, keeping offset, RBW and sweeps, with the limit raised by the
                ' increase and narrowed to Single.
                If Math.Abs(ModSpecData.FrequencyOffset) >= F_1800kHz Then
                    MeasSpecList_new(idx) = New SModTransSpectrumAtom(ModSpecData.FrequencyOffset, ModSpecData.RBW, ModSpecData.Sweeps, CSng(ModSpecData.Limit + LimitIncrease))
                End If
            Next
        End If

        'Remove limits on the left:
        If EnableLeftLimit = False Then
            ' Runs after the multi-carrier step, so removing a side never changes which limits
            ' were raised; negative offsets lie below the carrier.
            MeasSpecList_new.RemoveAll(AddressOf RemoveLeftLimits)
        End If
        'Remove limits on the right:
        If EnableRightLimit = False Then
            ' Positive offsets are dropped when the right side is disabled; with both sides
            ' disabled, only points at offset zero could remain.
            MeasSpecList_new.RemoveAll(AddressOf RemoveRightLimits)
        End If

        'Sort the list:
        If SortList = True Then
            ' Orders points by ascending offset, left side first; List.Sort is not stable, so
            ' entries with equal offsets may come out in any order.
            MeasSpecList_new.Sort(AddressOf SpecDueToModAtomComparer)
        End If

        ' ToArray copies the list, so the caller gets an array independent of the working list.
        MeasurementPointsList = MeasSpecList_new.ToArray
    End Sub

    ''' <summary>
    ''' Predicate for RemoveAll that marks a point for removal when its offset magnitude exceeds 1.8
    ''' MHz; exactly ±1.8 MHz returns False and is kept.
    ''' </summary>
    Private Function RemoveAbove1M8(ByVal X As SModTransSpectrumAtom) As Boolean
        If Math.Abs(X.FrequencyOffset) > F_1800kHz Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Predicate for RemoveAll that selects points below the carrier; a zero offset is kept both by
    ''' this predicate and by RemoveRightLimits.
    ''' </summary>
    Private Function RemoveLeftLimits(ByVal X As SModTransSpectrumAtom) As Boolean
        If X.FrequencyOffset < 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Mirror of RemoveLeftLimits that selects points above the carrier.
    ''' </summary>
    Private Function RemoveRightLimits(ByVal X As SModTransSpectrumAtom) As Boolean
        If X.FrequencyOffset > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Comparison for List.Sort that returns the sign from the offsets' own CompareTo, giving
    ''' ascending order, e.g. -400 kHz before 200 kHz.
    ''' </summary>
    Private Function SpecDueToModAtomComparer(ByVal X As SModTransSpectrumAtom, ByVal Y As SModTransSpectrumAtom) As Integer
        Return X.FrequencyOffset.CompareTo(Y.FrequencyOffset)
    End Function

    ''' <summary>
    ''' Interface entry point that forwards every argument unchanged to DSPRun; the In and Out
    ''' attributes only mark the direction of each parameter for marshaling.
    ''' </summary>
    Public Sub Calculate(<[In]()> ByVal FrequencyBand As VelreFen.GSMPlusPlusTypes.GSMEnum.EFrequencyBand, <[In]()> ByVal DeviceType As VelreFen.GSMPlusPlusTypes.GSMEnum.EDeviceType, <[In]()> ByVal PowerClass As VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass, <[In]()> ByVal MultiCarrierConfig As SMultiCarrierConfig, <[In]()> ByVal FrameConfiguration As VelreFen.GSMPlusPlusTypes.GSMStructure.SFrameConfiguration, <[In]()> ByVal MeasureSlot As Integer, <[In]()> ByVal SlotPower As Single, <[In]()> ByVal SortList As Boolean, <[In]()> ByVal AvgCountForStdDefine50 As Integer, <[In]()> ByVal AvgCountForStdDefine200 As Integer, <[In]()> ByVal RangeLimitTo1800kHz As Boolean, <[In]()> ByVal EnableLeftLimit As Boolean, <[In]()> ByVal EnableRightLimit As Boolean, <Out()> ByRef MeasurementPointsList() As VelreFen.GSMPlusPlusTypes.GSMStructure.SModTransSpectrumAtom) Implements IGSMModSpectrumLimitGenerator.Calculate
        DSPRun(FrequencyBand, DeviceType, PowerClass, MultiCarrierConfig, FrameConfiguration, MeasureSlot, SlotPower, SortList, AvgCountForStdDefine50, AvgCountForStdDefine200, RangeLimitTo1800kHz, EnableLeftLimit, EnableRightLimit, MeasurementPointsList)
    End Sub

    ''' <summary>
    ''' A1 mask: fixed dBc points at 100, 200 and 250 kHz, then a 400 kHz point chosen by modulation
    ''' and power. After these come three power-dependent bands: 600–1600 kHz (6 points, 30 kHz
    ''' RBW), 1.8–2.8 MHz (6 points, 100 kHz RBW) and 3.0–5.8 MHz (15 points, 100 kHz RBW). Bursts
    ''' that GetCase puts in case 2 get the fixed Case2 mask instead, and in both cases the GSM iii
    ''' relaxation runs last.
    ''' </summary>
    Private Function GetModMeasList_A1(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                ' The looser -54 dBc at 400 kHz applies only when the modulation is not GMSK and
                ' Power is at most 33; GMSK, or a non-GMSK burst above 33, gets -60.
                If BurstParameters.Modulation <> EModulation.M_GMSK And Power <= 33 Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -54)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                End If

                ' The band value comes from the reference power that ModRefPower_to_SlotPower
                ' derives from Power and the burst, not from Power itself, with the pairs 39/-66
                ' and 33/-60; CSng rounds it to Single precision before it is stored.
                Dim ABSLimit400kHzTo1800kHz As Double = CSng(SpecUtil.InterpolPower(39, -66, 33, -60, ModRefPower_to_SlotPower(Power, BurstParameters)))
                ' The outer bands sit fixed steps below it: if the 600–1600 kHz value is -63,
                ' points at 1.8–2.8 MHz get -66 and points at 3.0–5.8 MHz get -68.
                Dim ABSLimit1800kHzTo2800kHz As Double = ABSLimit400kHzTo1800kHz - 3
                Dim ABSLimit3000kHzTo6000kHz As Double = ABSLimit400kHzTo1800kHz - 5

                ' The loop bounds and step are whole hertz values, so the counter lands exactly on
                ' 600, 800 and so on up to 1600 kHz, and the end value is included.
                For FrequencyOffset As Double = F_600kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit400kHzTo1800kHz)
                Next

                For FrequencyOffset As Double = F_1800kHz To F_2800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, ABSLimit1800kHzTo2800kHz)
                Next

                For FrequencyOffset As Double = F_3000kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, ABSLimit3000kHzTo6000kHz)
                Next

            ' Case 2 replaces the whole mask above, but the relaxation after the Select still runs
            ' on it.
            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'iii apply
        Call ApplyLimitRelaxation_iii_GSM(MeasList, Power)
    End Function

    ''' <summary>
    ''' A2 mask: the same near-carrier points as A1, but the 400 kHz value depends only on
    ''' modulation, -60 for GMSK and -56 otherwise. The power-dependent region splits into 600–1000
    ''' kHz, 1200–1600 kHz at 3 dB lower, and 1.8–5.8 MHz at 5 dB lower with 100 kHz RBW. The GSM iv
    ''' relaxation follows.
    ''' </summary>
    Private Function GetModMeasList_A2(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                ' Computed from the reference power with the pairs 43/-70 and 33/-60; unlike A1,
                ' the result keeps Double precision. Example: a value of -65 gives -68 at
                ' 1200–1600 kHz and -70 from 1.8 MHz.
                Dim ABSLimit400kHzTo1000kHz As Double = SpecUtil.InterpolPower(43, -70, 33, -60, ModRefPower_to_SlotPower(Power, BurstParameters))
                Dim ABSLimit1200kHzTo1600kHz As Double = ABSLimit400kHzTo1000kHz - 3
                Dim ABSLimit1800kHzTo6000kHz As Double = ABSLimit400kHzTo1000kHz - 5

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit400kHzTo1000kHz)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit1200kHzTo1600kHz)
                Next

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, ABSLimit1800kHzTo6000kHz)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'iv apply
        Call ApplyLimitRelaxation_iv_GSM(MeasList, Power)
    End Function

    ''' <summary>
    ''' A3 mask: fixed limits that do not depend on power, -60 at 600–1000 kHz, -63 at 1200–1600 kHz
    ''' and -70 from 1.8 to 5.8 MHz. The GSM v relaxation then picks its dBm floor from PowerClass,
    ''' and Power is still used by case 2 and by the relaxation.
    ''' </summary>
    Private Function GetModMeasList_A3(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                Dim ABSLimit600kHzTo1000kHz As Double = -60
                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit600kHzTo1000kHz)
                Next

                Dim ABSLimit1200kHzTo1600kHz As Double = -63
                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit1200kHzTo1600kHz)
                Next

                Dim ABSLimit1800kHzTo6000kHz As Double = -70
                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, ABSLimit1800kHzTo6000kHz)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'v apply
        Call ApplyLimitRelaxation_v_GSM(MeasList, Power, PowerClass)
    End Function

    ''' <summary>
    ''' Produces exactly the same points and relaxation as A3; the two stay separate rules, so a
    ''' change meant for both must be made in each.
    ''' </summary>
    Private Function GetModMeasList_A4(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                Dim ABSLimit600kHzTo1000kHz As Double = -60
                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit600kHzTo1000kHz)
                Next

                Dim ABSLimit1200kHzTo1600kHz As Double = -63
                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit1200kHzTo1600kHz)
                Next

                Dim ABSLimit1800kHzTo6000kHz As Double = -70
                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, ABSLimit1800kHzTo6000kHz)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'v apply
        Call ApplyLimitRelaxation_v_GSM(MeasList, Power, PowerClass)
    End Function

    ''' <summary>
    ''' B1 mask: the 400 kHz threshold is Power 30 instead of A1's 33, a flat -60 runs from 600 to
    ''' 1600 kHz, and a power-dependent band covers 1.8–5.8 MHz at 100 kHz RBW. The DCS/PCS variant
    ''' of the iii relaxation follows.
    ''' </summary>
    Private Function GetModMeasList_B1(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Dim Offset1800kHzTo6000kHz As Double

        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                'RBW=30kHz
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                'GMSK
                'IF power < Pmax 2 W, THEN−60 ELSE −54 [ dBc]
                'IF power < Pmax 4 W, ELSE−54 [ dBc]
                If (BurstParameters.Modulation <> EModulation.M_GMSK) And (Power <= 30) Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -54)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                End If

                For FrequencyOffset As Double = F_600kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -60)
                Next

                'RBW=100kHz
                Offset1800kHzTo6000kHz = SpecUtil.InterpolPower(36, -71, 24, -59, ModRefPower_to_SlotPower(Power, BurstParameters))  'formula is given in the 3GPP spec

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, Offset1800kHzTo6000kHz)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'iii: DCS/PCS has modified Limit relaxation code:
        Call ApplyLimitRelaxation_iii_DCSPCS(MeasList, Power)
    End Function

    ''' <summary>
    ''' B2 mask, the same shape as A2: the 400 kHz value by modulation, then one power-dependent
    ''' value at 600–1000 kHz, 3 dB less at 1200–1600 kHz and 5 dB less from 1.8 MHz with 100 kHz
    ''' RBW. The DCS/PCS iv relaxation with its -57 dBm floor follows.
    ''' </summary>
    Private Function GetModMeasList_B2(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Dim OffsetRBW50kHz, Offset1800kHzTo6000kHz As Double
        Dim OffsetRBW50kHz2 As Double

        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                'RBW=30kHz
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                '-70 [dBc], -63[dBc], FOR  600→ 1000 kHz, 1200–1600 kHz,
                OffsetRBW50kHz = SpecUtil.InterpolPower(43, -70, 33, -60, ModRefPower_to_SlotPower(Power, BurstParameters))
                OffsetRBW50kHz2 = OffsetRBW50kHz - 3

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, OffsetRBW50kHz)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, OffsetRBW50kHz2)
                Next

                Offset1800kHzTo6000kHz = OffsetRBW50kHz - 5

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, Offset1800kHzTo6000kHz)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'iv: DCS/PCS has different constants:
        Call ApplyLimitRelaxation_iv_DCSPCS(MeasList, Power)
    End Function

    ''' <summary>
    ''' B3 mask: after the common near-carrier points, the 600–1000 kHz value depends on Power,
    ''' 1200–1600 kHz sits 3 dB below it, and 1.8–5.8 MHz is a fixed -76 at 100 kHz RBW. The DCS/PCS
    ''' v relaxation follows.
    ''' </summary>
    Private Function GetModMeasList_B3(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                'IF power < Pmax 1 W, THEN −60 ELSE −58 [dBc], FOR 600→1600 kHz
                'IF power < Pmax 1 W, THEN −63 ELSE −61 [dBc]
                Dim ABSLimit600kHzTo1600kHz As Double
                ' At Power 33 or below the value is fixed at -60, so the 1200–1600 kHz points get
                ' -63; above 33 it comes from the reference power with the pairs 35/-62 and
                ' 33/-60. ABSLimit1800kHzTo6000kHz is what goes to the 1200–1600 kHz points, while
                ' the 1.8 MHz band uses the literal -76.
                If Power <= 33 Then
                    ABSLimit600kHzTo1600kHz = -60
                Else
                    ABSLimit600kHzTo1600kHz = SpecUtil.InterpolPower(35, -62, 33, -60, ModRefPower_to_SlotPower(Power, BurstParameters))
                End If
                Dim ABSLimit1800kHzTo6000kHz As Double = ABSLimit600kHzTo1600kHz - 3

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit600kHzTo1600kHz)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit1800kHzTo6000kHz)
                Next

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, -76)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'v: DCS/PCS has different constants:
        Call ApplyLimitRelaxation_v_DCSPCS(MeasList, Power, PowerClass)
    End Function

    ''' <summary>
    ''' B4 mask: only modulation changes it, with fixed bands of -60, -63 and -76; Power matters
    ''' only for case 2 and for the relaxation.
    ''' </summary>
    Private Function GetModMeasList_B4(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -60)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -63)
                Next

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, -76)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'v: DCS/PCS has different constants:
        Call ApplyLimitRelaxation_v_DCSPCS(MeasList, Power, PowerClass)
    End Function

    ''' <summary>
    ''' C1 mask: the 400 kHz threshold is Power 30 as in B1, a flat -60 runs from 600 to 1600 kHz,
    ''' and a power-dependent band covers 1.8 to 5.8 MHz. That band uses 30 kHz RBW and the AVG_200
    ''' count, and the DCS/PCS iii relaxation follows.
    ''' </summary>
    Private Function GetModMeasList_C1(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                'GMSK
                'IF power < Pmax 2 W, THEN−60 ELSE −54 [ dBc]
                'IF power < Pmax 4 W, ELSE−54 [ dBc]
                If (BurstParameters.Modulation <> EModulation.M_GMSK) And (Power <= 30) Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -54)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                End If

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -60)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -60)
                Next

                ' Uses the pairs 33/-68 and 24/-59 with the reference power; one value serves all
                ' 21 outer points.
                Dim ABSLimit1800kHzTo6000kHz As Double = SpecUtil.InterpolPower(33, -68, 24, -59, ModRefPower_to_SlotPower(Power, BurstParameters))

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit1800kHzTo6000kHz)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'iii: DCS/PCS has modified Limit relaxation code:
        Call ApplyLimitRelaxation_iii_DCSPCS(MeasList, Power)
    End Function

    ''' <summary>
    ''' Point for point the same as B2, including the DCS/PCS iv relaxation.
    ''' </summary>
    Private Function GetModMeasList_C2(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Dim OffsetRBW50kHz, Offset1800kHzTo6000kHz As Double
        Dim OffsetRBW50kHz2 As Double

        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                'RBW=30kHz
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                '-70 [dBc], -63[dBc], FOR  600→ 1000 kHz, 1200–1600 kHz,
                OffsetRBW50kHz = SpecUtil.InterpolPower(43, -70, 33, -60, ModRefPower_to_SlotPower(Power, BurstParameters))
                OffsetRBW50kHz2 = OffsetRBW50kHz - 3

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, OffsetRBW50kHz)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, OffsetRBW50kHz2)
                Next

                Offset1800kHzTo6000kHz = OffsetRBW50kHz - 5

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, Offset1800kHzTo6000kHz)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'iv: DCS/PCS has different constants:
        Call ApplyLimitRelaxation_iv_DCSPCS(MeasList, Power)
    End Function

    ''' <summary>
    ''' Same logic and numbers as B3, including the switch at Power 33 and the -76 outer band.
    ''' </summary>
    Private Function GetModMeasList_C3(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                'IF power < Pmax 1 W, THEN −60 ELSE −58 [dBc], FOR 600→1600 kHz
                'IF power < Pmax 1 W, THEN −63 ELSE −61 [dBc]
                Dim ABSLimit600kHzTo1600kHz As Double
                If Power <= 33 Then
                    ABSLimit600kHzTo1600kHz = -60
                Else
                    ABSLimit600kHzTo1600kHz = SpecUtil.InterpolPower(35, -62, 33, -60, ModRefPower_to_SlotPower(Power, BurstParameters))
                End If
                Dim ABSLimit1800kHzTo6000kHz As Double = ABSLimit600kHzTo1600kHz - 3

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit600kHzTo1600kHz)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, ABSLimit1800kHzTo6000kHz)
                Next

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, -76)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'v: DCS/PCS has different constants:
        Call ApplyLimitRelaxation_v_DCSPCS(MeasList, Power, PowerClass)
    End Function

    ''' <summary>
    ''' Same fixed mask and relaxation as B4.
    ''' </summary>
    Private Function GetModMeasList_C4(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        'Call the deviation from the mask due to amplitude modulation:
        Select Case GetCase(BurstParameters)
            Case 1
                'AM Mask  --> Table 27:
                Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
                Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -30)
                Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -33)

                If BurstParameters.Modulation = EModulation.M_GMSK Then
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -60)
                Else
                    Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -56)
                End If

                For FrequencyOffset As Double = F_600kHz To F_1000kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -60)
                Next

                For FrequencyOffset As Double = F_1200kHz To F_1600kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -63)
                Next

                For FrequencyOffset As Double = F_1800kHz To F_5800kHz Step F_200kHz
                    Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_100kHz, AVG_50, -76)
                Next

            Case 2
                Call GetModMeasList_Case2(Power, BurstParameters, AVG_50, AVG_200, PowerClass, MeasList)
        End Select

        'v: DCS/PCS has different constants:
        Call ApplyLimitRelaxation_v_DCSPCS(MeasList, Power, PowerClass)
    End Function

    ''' <summary>
    ''' Fixed mask used whenever GetCase returns 2, whatever the rule: points at 100, 200, 250, 400
    ''' and 600 kHz falling from 0.5 to -55. Then come -60 at 800–1600 kHz (5 points), -63 at
    ''' 1.8–2.8 MHz (6 points) and -65 at 3.0–5.8 MHz (15 points). Every point uses 30 kHz RBW and
    ''' the AVG_200 count, and none depends on power or burst parameters.
    ''' </summary>
    Private Function GetModMeasList_Case2(ByVal Power As Double, ByVal BurstParameters As SBurstParameters, ByVal AVG_50 As Integer, ByVal AVG_200 As Integer, ByVal PowerClass As EPowerClass, ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom)) As Boolean
        Call SpecUtil.AddSymLimit(MeasList, F_100kHz, RBW_30kHz, AVG_200, 0.5)
        Call SpecUtil.AddSymLimit(MeasList, F_200kHz, RBW_30kHz, AVG_200, -12.3)
        Call SpecUtil.AddSymLimit(MeasList, F_250kHz, RBW_30kHz, AVG_200, -25)
        Call SpecUtil.AddSymLimit(MeasList, F_400kHz, RBW_30kHz, AVG_200, -40)
        Call SpecUtil.AddSymLimit(MeasList, F_600kHz, RBW_30kHz, AVG_200, -55)

        For FrequencyOffset As Double = F_800kHz To F_1600kHz Step F_200kHz
            Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -60)
        Next

        For FrequencyOffset As Double = F_1800kHz To F_2800kHz Step F_200kHz
            Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -63)
        Next

        For FrequencyOffset As Double = F_3000kHz To F_5800kHz Step F_200kHz
            Call SpecUtil.AddSymLimit(MeasList, FrequencyOffset, RBW_30kHz, AVG_200, -65)
        Next
    End Function

    'ApplyLimitRelaxation_iii_GSM
    'This is the limit relaxation code for GSM450/480/850/900 for the
    'GSM Power Class 1,2,3,4,5 and 7:
    Private Sub ApplyLimitRelaxation_iii_GSM(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal SlotPower As Double)
        ' Raises each limit so that its absolute level, slot power plus limit, is not below a dBm
        ' floor chosen by offset: -36 below 600 kHz, -51 from 600 kHz to below 1.8 MHz, -46 from
        ' 1.8 MHz. Example: SlotPower 10 with -60 dBc at 800 kHz is -50 dBm, above -51, so it
        ' stays; at SlotPower 0 it would be -60 dBm and becomes -51 dBc.
        Dim ModSpectrumData As SModTransSpectrumAtom

        Dim idx As Integer
        ' Iterates by index so LimitRelaxation can replace the entry at idx; the count does not
        ' change during the pass.
        For idx = 0 To MeasList.Count - 1 Step 1
            ModSpectrumData = MeasList(idx)

            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            'iii. GSM 45: respectively EGSM900, power class 4: E-GSM 900, GSM 850
            '     Specifcation as above, except where otherwise stated:
            If AbsFreq(ModSpectrumData.FrequencyOffset) < F_600kHz Then
                ' Four positional arguments select the LimitRelaxation overload whose last
                ' parameter is the dBm floor, so -36 is an absolute level, not dBc.
                Call LimitRelaxation(MeasList, idx, SlotPower, -36)
            End If

            ' The three ranges do not overlap, so each point is relaxed at most once; the offset
            ' read from the earlier copy is still valid because relaxation never changes offsets.
            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_600kHz And AbsFreq(ModSpectrumData.FrequencyOffset) < F_1800kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, -51)
            End If

            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_1800kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, -46)
            End If

        Next idx
    End Sub

    'ApplyLimitRelaxation_iii_DCSPCS
    'This is the limit relaxation code for DCS/PCS for the
    'DCS/PCS Power Class 1 and 2:
    Private Sub ApplyLimitRelaxation_iii_DCSPCS(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal SlotPower As Double)
        ' Same pattern as the GSM iii routine with floors of -36, -56 and -51 dBm. Example: with
        ' SlotPower 20, a -80 dBc point beyond 1.8 MHz is at -60 dBm and is raised to -71 dBc.
        Dim ModSpectrumData As SModTransSpectrumAtom

        Dim idx As Integer
        For idx = 0 To MeasList.Count - 1 Step 1
            ModSpectrumData = MeasList(idx)

            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            'iii. DCS 1 800 power class 1: E-GSM 900 power class 4:
            '     Specifcation as above, except where otherwise stated:
            If AbsFreq(ModSpectrumData.FrequencyOffset) < F_600kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, -36)
            End If

            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_600kHz And AbsFreq(ModSpectrumData.FrequencyOffset) < F_1800kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, -56)
            End If

            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_1800kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, -51)
            End If

        Next idx
    End Sub

    'ApplyLimitRelaxation_iv
    'This is the limit relaxation code for GSM450/480/850/900 for the
    'smallest MS power class only. It actually consists of special code
    'for power cless (5) or (4+5).
    Private Sub ApplyLimitRelaxation_iv_GSM(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal SlotPower As Double)
        ' Floors come from the two-value overload: each is the higher of a dBc level (-88 below
        ' 1.8 MHz, -83 from 1.8 MHz) and -65 dBm. Example: SlotPower 5 gives -83 dBm against -65
        ' dBm below 1.8 MHz, so the floor is -70 dBc; at SlotPower 30, -58 dBm wins and the floor
        ' is -88 dBc.
        Dim ModSpectrumData As SModTransSpectrumAtom

        Dim idx As Integer
        For idx = 0 To MeasList.Count - 1 Step 1
            ModSpectrumData = MeasList(idx)

            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            If AbsFreq(ModSpectrumData.FrequencyOffset) < F_1800kHz Then
                ' Named arguments pick the five-parameter overload, and naming both values keeps
                ' the dBc and dBm numbers from being swapped by position.
                Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndB:=-88, RelaxedLimitIndBm:=-65)
            End If

            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_1800kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndB:=-83, RelaxedLimitIndBm:=-65)
            End If
        Next idx
    End Sub

    'ApplyLimitRelaxation_iv
    'This is the limit relaxation code for DCS/PCS for the
    'smallest MS power class only. It actually consists of special code
    'for power cless (5) or (4+5).
    Private Sub ApplyLimitRelaxation_iv_DCSPCS(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal SlotPower As Double)
        ' Same as the GSM iv routine but with a -57 dBm floor. Example: at SlotPower 10, 10-88 =
        ' -78 dBm is below -57, so points under 1.8 MHz may not be tighter than -67 dBc.
        Dim ModSpectrumData As SModTransSpectrumAtom

        Dim idx As Integer
        For idx = 0 To MeasList.Count - 1 Step 1
            ModSpectrumData = MeasList(idx)
            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            If AbsFreq(ModSpectrumData.FrequencyOffset) < F_1800kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndB:=-88, RelaxedLimitIndBm:=-57)
            End If

            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_1800kHz Then
                Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndB:=-83, RelaxedLimitIndBm:=-57)
            End If
        Next idx
    End Sub

    'ApplyLimitRelaxation_v ANY GSM Band
    'iv. Relaxation for E-GSM 900 and GSM 850 only:
    '    Frequency offset  >= 1800 kHz
    '    5(a) -59 dBm                     for the smallest MS power class (5)
    '    5(b) -64 dBm                     for MS power classes (4+5)
    '    5(c) -69 dBm                     for the most powerful MS power class
    '    5(d) for secondary E-GSM 900     as specified in 5(c);
    '         for secondary GSM 850 only  as specified in 3(b) for power
    '                                     classes of 24 dBm, 26 dBm, and higher.
    Private Sub ApplyLimitRelaxation_v_GSM(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal SlotPower As Double, ByVal PowerClass As EPowerClass)
        ' Only points at or beyond 1.8 MHz are touched, and the floor depends on PowerClass alone;
        ' any class other than PC_5, PC_4_5, PC_7 and PC_Secondary leaves the list unchanged.
        ' Example: PC_4_5 with SlotPower 20 and -70 dBc (-50 dBm) keeps -70, since -64 dBm is
        ' lower.
        Dim ModSpectrumData As SModTransSpectrumAtom

        Dim idx As Integer
        For idx = 0 To MeasList.Count - 1 Step 1
            ModSpectrumData = MeasList(idx)

            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_1800kHz Then
                Select Case PowerClass
                    Case EPowerClass.PC_5
                        ' Naming only RelaxedLimitIndBm selects the four-parameter overload, which
                        ' has no dBc term.
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-59)
                    Case EPowerClass.PC_4_5
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-64)
                    Case EPowerClass.PC_7
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-69)
                    Case EPowerClass.PC_Secondary
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-68)
                End Select
            End If
        Next idx
    End Sub

    'ApplyLimitRelaxation_v DCS/PCS 1990-2---- PCS SPECIFIC
    'v. DCS 1800, power class 3: PCS 1900, power class 1 and 2:
    '
    '    Frequency offset  >= 1800 kHz
    '    5(a) -57 dBm                     for the smallest MS power class (5)
    '    5(b) -62 dBm                     for MS power classes (4+5)
    '    5(c) -67 dBm                     for the most powerful MS power class
    '    5(d) for secondary PCS 1 900:    for power classes of 23 dBm or higher -63 dBm;
    '         for power classes of 21 dBm -58 dBm.
    Private Sub ApplyLimitRelaxation_v_DCSPCS(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal SlotPower As Double, ByVal PowerClass As EPowerClass)
        ' DCS/PCS counterpart with floors of -57, -62, -67 and -65 dBm. Example: PC_7 at SlotPower
        ' 0 turns a -76 dBc point into -67 dBc.
        Dim ModSpectrumData As SModTransSpectrumAtom

        Dim idx As Integer
        For idx = 0 To MeasList.Count - 1 Step 1
            ModSpectrumData = MeasList(idx)
            'Specification Level Abs (dBm) = SlotPower (Abs dBm) + Limit
            If AbsFreq(ModSpectrumData.FrequencyOffset) >= F_1800kHz Then
                Select Case PowerClass
                    Case EPowerClass.PC_5
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-57)
                    Case EPowerClass.PC_4_5
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-62)
                    Case EPowerClass.PC_7
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-67)
                    Case EPowerClass.PC_Secondary
                        Call LimitRelaxation(MeasList, idx, SlotPower, RelaxedLimitIndBm:=-65)
                End Select
            End If
        Next idx
    End Sub

    ''' <summary>
    ''' Offset magnitude as Single, so points on both sides of the carrier fall in the same
    ''' relaxation range.
    ''' </summary>
    Private Function AbsFreq(ByVal Frequency As Single) As Single
        Return Math.Abs(Frequency)
    End Function

    ''' <summary>
    ''' Single-floor relaxation: the entry is replaced only when the dBm floor is above its current
    ''' absolute level, SlotPower plus Limit, and the new limit is the floor minus SlotPower.
    ''' Example: SlotPower 5 and Limit -70 give -65 dBm; a -59 dBm floor makes the limit -64 dBc,
    ''' while a -69 dBm floor changes nothing.
    ''' </summary>
    Private Sub LimitRelaxation(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal Idx As Integer, ByVal SlotPower As Double, ByVal RelaxedLimitIndBm As Double)
        Dim NewModSpetrumAtom As SModTransSpectrumAtom
        Dim ModSpectrumData As SModTransSpectrumAtom

        'Calculate the new limit:
        ModSpectrumData = MeasList(Idx)
        If (RelaxedLimitIndBm > SlotPower + MeasList(Idx).Limit) Then
            ' A new atom replaces the entry, carrying over offset, RBW and sweeps and narrowing
            ' the new limit to Single.
            NewModSpetrumAtom = New SModTransSpectrumAtom(ModSpectrumData.FrequencyOffset, ModSpectrumData.RBW, ModSpectrumData.Sweeps, CSng(RelaxedLimitIndBm - SlotPower))
            MeasList(Idx) = NewModSpetrumAtom
        End If
    End Sub

    'In-Parameters:
    '   RelaxedLimitIndB   = Maximum value in dBc
    '   RelaxedLimitIndBm  = Maximum value in dBm
    Private Sub LimitRelaxation(ByRef MeasList As Collections.Generic.List(Of SModTransSpectrumAtom), ByVal Idx As Integer, ByVal SlotPower As Double, ByVal RelaxedLimitIndB As Single, ByVal RelaxedLimitIndBm As Single)
        Dim NewModSpetrumAtom As SModTransSpectrumAtom
        ' RelaxedLimit ends as whichever is less strict: the dBc value, or the dBm value converted
        ' to dBc. When SlotPower plus the dBc value equals the dBm value, the dBm branch is taken
        ' and gives the same number.
        Dim RelaxedLimit As Single
        Dim ModSpectrumData As SModTransSpectrumAtom

        'Is the dBm limit > than the dBc limit?
        If SlotPower + RelaxedLimitIndB > RelaxedLimitIndBm Then
            'Yes, use the dBc limit:
            RelaxedLimit = RelaxedLimitIndB

        Else
            'No, use the dBm limit:
            RelaxedLimit = CSng(RelaxedLimitIndBm - SlotPower)

        End If

        'Calculate the new limit:
        If (RelaxedLimit > MeasList(Idx).Limit) Then
            ' As in the other overload, the limit is only ever raised; an equal or stricter
            ' candidate leaves the entry untouched.
            ModSpectrumData = MeasList(Idx)
            NewModSpetrumAtom = New SModTransSpectrumAtom(ModSpectrumData.FrequencyOffset, ModSpectrumData.RBW, ModSpectrumData.Sweeps, RelaxedLimit)
            MeasList(Idx) = NewModSpetrumAtom
        End If
    End Sub

    ''' <summary>
    ''' Returns RefPower plus a fixed dB amount chosen by burst type, filter and modulation.
    ''' Combinations not listed, such as GMSK on a TCH_SDCCH_PACCH burst or 8PSK on other burst
    ''' types, return RefPower unchanged. Example: 30 on a VAMOS_TCH burst with the wideband filter
    ''' and 16QAM gives 39.5. The builders pass this result to InterpolPower, while relaxation uses
    ''' the plain slot power.
    ''' </summary>
    Private Function ModRefPower_to_SlotPower(ByVal RefPower As Double, ByRef BurstParameters As SBurstParameters) As Double
        Dim Power_new As Double
        Power_new = RefPower

        Select Case BurstParameters.BurstType
            Case VelreFen.GSMPlusPlusTypes.GSMEnum.EBurstType.TCH_SDCCH_PACCH, EBurstType.VAMOS_TCH
                'TSC= NB/SB/DB:
                Select Case BurstParameters.Filter
                    Case EFilter.GSM_Narrowband_filter
                        Select Case BurstParameters.Modulation
                            Case EModulation.M_8PSK
                                Power_new = Power_new + 7.66
                            Case EModulation.M_16QAM
                                Power_new = Power_new + 8.07
                            Case EModulation.M_32QAM
                                Power_new = Power_new + 8.51
                        End Select

                    Case EFilter.Wideband_Filter
                        Select Case BurstParameters.Modulation
                            Case EModulation.M_8PSK
                                Power_new = Power_new + 9.14
                            Case EModulation.M_16QAM
                                Power_new = Power_new + 9.5
                            Case EModulation.M_32QAM
                                Power_new = Power_new + 9.95
                        End Select
                End Select

            ' All other burst types take an offset by modulation only, whatever the filter.
            Case Else

                '   Reference power based upon 2 slot burst, in Tx mode: ab_tx.
                Select Case BurstParameters.Modulation
                    Case EModulation.M_GMSK
                        Power_new = Power_new + 7.25
                    Case EModulation.M_QPSK
                        Power_new = Power_new + 7.14
                    Case EModulation.M_AQPSK
                        Power_new = Power_new + 7.49
                    Case EModulation.M_16QAM
                        Power_new = Power_new + 7.86
                    Case EModulation.M_32QAM
                        Power_new = Power_new + 8.28
                End Select
        End Select

        Return Power_new
    End Function

    ''' <summary>
    ''' Case 2 only when the burst runs at the 13 kSps symbol rate with the wideband filter; every
    ''' other combination, including 13 kSps with another filter, is case 1.
    ''' </summary>
    Public Function GetCase(ByVal BurstParameters As SBurstParameters) As Integer
        If BurstParameters.SymbolRate = ESymbolRate.Rate_13kSps And BurstParameters.Filter = EFilter.Wideband_Filter Then
            Return 2
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Checks run in a fixed order and the first match wins: exact GSM710 first, then GSM400,
    ''' GSM900, GSM850 and GSM700 by direction and power class, then exact DCS1800 and PCS1900. A
    ''' band that GSMService places in several groups takes the earliest match. In TX, a power class
    ''' that is neither normal, micro nor pico ends at NoRule.
    ''' </summary>
    Private Function GetModMeasListRuleType(ByVal FrequencyBand As EFrequencyBand, ByVal LinkDirection As VelreFen.GSMPlusPlusTypes.GSMEnum.ELinkDirection, ByVal PowerClass As VelreFen.GSMPlusPlusTypes.GSMEnum.EPowerClass) As eModMeasListRuleType
        'TX:
        Dim IsTxMode As Boolean = IIf(LinkDirection = ELinkDirection.TX, True, False)
        Dim IsRxMode As Boolean = Not (IsTxMode)
        'Power Classes:
        Dim IsNormal, IsMicro, IsPico As Boolean
        ' If GSMService reports more than one of these for a class, normal is checked before micro
        ' and micro before pico within each band group, so the earlier check wins.
        IsNormal = GSMService.IsNormal(PowerClass)
        IsMicro = GSMService.IsMicro(PowerClass)
        IsPico = GSMService.IsPico(PowerClass)

        'GSM bands:
        Dim Is_GSM400, Is_GSM700, Is_GSM900, Is_GSM850, Is_DCS, Is_PCS As Boolean
        Is_GSM400 = GSMService.IsGSM400(FrequencyBand)
        Is_GSM700 = GSMService.IsGSM700(FrequencyBand)
        Is_GSM900 = GSMService.IsGSM900(FrequencyBand)
        Is_GSM850 = GSMService.IsGSM850(FrequencyBand)
        ' DCS and PCS are matched only on the exact enum values DCS1800 and PCS1900, not through
        ' GSMService helpers as the other bands are.
        Is_DCS = IIf(FrequencyBand = EFrequencyBand.DCS1800, True, False)
        Is_PCS = IIf(FrequencyBand = EFrequencyBand.PCS1900, True, False)

        'Rule case...
        If FrequencyBand = EFrequencyBand.GSM710 And IsRxMode Then
            ' A band equal to GSM710 is settled by these first four checks. The Is_GSM700
            ' checks further down only matter for other bands that GSMService reports as
            ' GSM700.
            Return eModMeasListRuleType.Rule_A1
        End If

        If FrequencyBand = EFrequencyBand.GSM710 And IsTxMode And IsNormal Then
            Return eModMeasListRuleType.Rule_A2
        End If

        If FrequencyBand = EFrequencyBand.GSM710 And IsTxMode And IsMicro Then
            Return eModMeasListRuleType.Rule_A3
        End If

        If FrequencyBand = EFrequencyBand.GSM710 And IsTxMode And IsPico Then
            Return eModMeasListRuleType.Rule_A4
        End If

        ' For the A group, all RX checks run before the TX checks, and each TX class is tested
        ' across all four band groups in turn; whichever group matches first, the combination maps
        ' to the same A rule.
        If Is_GSM400 And IsRxMode Then
            Return eModMeasListRuleType.Rule_A1
        End If

        If Is_GSM900 And IsRxMode Then
            Return eModMeasListRuleType.Rule_A1
        End If

        If Is_GSM850 And IsRxMode Then
            Return eModMeasListRuleType.Rule_A1
        End If

        If Is_GSM700 And IsRxMode Then
            Return eModMeasListRuleType.Rule_A1
        End If

        If Is_GSM400 And IsTxMode And IsNormal Then
            Return eModMeasListRuleType.Rule_A2
        End If

        If Is_GSM900 And IsTxMode And IsNormal Then
            Return eModMeasListRuleType.Rule_A2
        End If

        If Is_GSM850 And IsTxMode And IsNormal Then
            Return eModMeasListRuleType.Rule_A2
        End If

        If Is_GSM700 And IsTxMode And IsNormal Then
            Return eModMeasListRuleType.Rule_A2
        End If

        If Is_GSM400 And IsTxMode And IsMicro Then
            Return eModMeasListRuleType.Rule_A3
        End If

        If Is_GSM900 And IsTxMode And IsMicro Then
            Return eModMeasListRuleType.Rule_A3
        End If

        If Is_GSM850 And IsTxMode And IsMicro Then
            Return eModMeasListRuleType.Rule_A3
        End If

        If Is_GSM700 And IsTxMode And IsMicro Then
            Return eModMeasListRuleType.Rule_A3
        End If

        If Is_GSM400 And IsTxMode And IsPico Then
            Return eModMeasListRuleType.Rule_A4
        End If

        If Is_GSM900 And IsTxMode And IsPico Then
            Return eModMeasListRuleType.Rule_A4
        End If

        If Is_GSM850 And IsTxMode And IsPico Then
            Return eModMeasListRuleType.Rule_A4
        End If

        If Is_GSM700 And IsTxMode And IsPico Then
            Return eModMeasListRuleType.Rule_A4
        End If

        ' DCS and PCS are reached only after every A group check has failed.
        If Is_DCS And IsRxMode Then
            Return eModMeasListRuleType.Rule_B1
        End If

        If Is_DCS And IsTxMode And IsNormal Then
            Return eModMeasListRuleType.Rule_B2
        End If

        If Is_DCS And IsTxMode And IsMicro Then
            Return eModMeasListRuleType.Rule_B3
        End If

        If Is_DCS And IsTxMode And IsPico Then
            Return eModMeasListRuleType.Rule_B4
        End If

        If Is_PCS And IsRxMode Then
            Return eModMeasListRuleType.Rule_C1
        End If

        If Is_PCS And IsTxMode And IsNormal Then
            Return eModMeasListRuleType.Rule_C2
        End If

        If Is_PCS And IsTxMode And IsMicro Then
            Return eModMeasListRuleType.Rule_C3
        End If

        If Is_PCS And IsTxMode And IsPico Then
            Return eModMeasListRuleType.Rule_C4
        End If

        ' Reached for bands outside these groups, or in TX for a power class that none of the
        ' three tests accepts.
        Return eModMeasListRuleType.NoRule

    End Function

End Class
