' Computes the spectrum limit lines at four fixed frequency offsets for one measured slot and
' returns them as an array of measurement points. Calculate hands every argument to DSPRun. DSPRun
' first chooses one limit per offset: for the forward link it uses a per-band table of slot-power
' ranges, and for the reverse link it calls SpecUtil.GetGreatestIndBc with constants chosen by
' band and, outside DCS1800 and PCS1900, by the slot's modulation. The four limits are then turned
' into points by SpecUtil.AddSymLimit, filtered by the sign of their offset, optionally sorted,
' and copied into the ByRef array. For the forward link only, the slot power is subtracted from
' each point's limit. Nothing written during a run is kept in fields, so calls do not affect each
' other through this class.
Imports VelreFen.GSMPlusPlusTypes
Imports VelreFen.GSMPlusPlusTypes.GSMMethods
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure

''' <summary>
''' Implements the Tx Spectrum on Air algorithm
''' </summary>
Public Class CGSMTransSpectrumLimitGenerator
    Implements IGSMTransSpectrumLimitGenerator

    ''' <summary>
    ''' Only used to map DeviceType to a link direction. It is asked twice per run with the same
    ''' DeviceType: once to pick the limit source and once to decide whether slot power is
    ''' subtracted at the end.
    ''' </summary>
    Private GSMService As New GSMMethods.CGSMMethods

    ''' <summary>
    ''' frequency offset of measurement point 1
    ''' </summary>
    Private F_400kHz As Double = 400000
    ''' <summary>
    ''' frequency offset of measurement point 2
    ''' </summary>
    Private F_600kHz As Double = 600000
    ''' <summary>
    ''' frequency offset of measurement point 3
    ''' </summary>
    Private F_1200kHz As Double = 1200000
    ''' <summary>
    ''' frequency offset of measurement point 4
    ''' </summary>
    Private F_1800kHz As Double = 1800000

    ''' <summary>
    ''' performs DSP
    ''' </summary>
    Public Sub DSPRun(ByVal FrequencyBand As EFrequencyBand, ByVal DeviceType As EDeviceType, ByVal PowerClass As EPowerClass, ByVal MultiCarrierConfig As SMultiCarrierConfig, ByVal FrameConfiguration As SFrameConfiguration, ByVal MeasureSlot As Int32, ByVal SlotPower As Single, ByVal SortList As Boolean, ByVal EnableLeftLimit As Boolean, ByVal EnableRightLimit As Boolean, ByRef MeasurementPointsList() As SModTransSpectrumAtom)

        ' Points gather here first so that List.RemoveAll and List.Sort can work on them before
        ' the result is copied out as an array.
        Dim MeasurementPoints As New List(Of SModTransSpectrumAtom)
        'limit line for measurement points 1..4 (ETS 300 577 - 7.2.2 - equation 4, 5)
        Dim Lmt400kHz, Lmt600kHz, Lmt1200kHz, Lmt1800kHz As Double
        'Prepare limit values
        Lmt400kHz = Double.NaN
        ' NaN marks a limit that no branch set. For example, if the link direction is neither
        ' forward nor reverse, or if SlotPower is NaN (every comparison with NaN is False, so no
        ' range matches), NaN goes into AddSymLimit. For the forward link it stays NaN after slot
        ' power is subtracted.
        Lmt600kHz = Double.NaN
        Lmt1800kHz = Double.NaN
        Lmt1200kHz = Double.NaN

        ' Every branch below assigns all four limits together or leaves all four at NaN, so the
        ' points added later always share one origin.
        Select Case GSMService.GetLinkDirection(DeviceType)
            Case ELinkDirection.FORWARD_LINK
                'Get GSM/DCS with PCS1900 according to GSM05.05 - Table 1 col 8-9
                Dim LwrEndPSL_dbm, UprEndPSL_dbm As Double 'lower end PSL, upper end PSL
                ' Each range is half-open, (lower, upper]. The ranges meet end to end from
                ' Double.MinValue to Double.MaxValue, so a finite SlotPower matches exactly one.
                ' Because the blocks are separate If statements rather than ElseIf, the ranges
                ' must stay disjoint when an edge is changed: if two overlapped, the later block
                ' would overwrite the values set by the earlier one.
                If FrequencyBand = EFrequencyBand.PCS1900 Then
                    ' line with PCS1900 according to GSM05.05 - Table 6 col 6-7
                    LwrEndPSL_dbm = Double.MinValue : UprEndPSL_dbm = 20
                    ' Boundary case: SlotPower = 20 passes 20 <= 20 here and fails 20 > 20 in the
                    ' next block, so it keeps the fixed -32 and -36 at 1200 and 1800 kHz. A power
                    ' of 20.5 goes to the next block instead.
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = -32 : Lmt1800kHz = -36
                    End If

                    LwrEndPSL_dbm = 20 : UprEndPSL_dbm = 22
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        ' Inside a range, SpecUtil.InterpolPower receives the two range edges, the
                        ' limit at each edge and SlotPower. Here the 1200 kHz value at the lower
                        ' edge, -32, is the same as the fixed value used in the range below, so
                        ' the table has no step at 20 dBm.
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -32, UprEndPSL_dbm, -31, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -36, UprEndPSL_dbm, -35, SlotPower)
                    End If

                    LwrEndPSL_dbm = 22 : UprEndPSL_dbm = 24
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -31, UprEndPSL_dbm, -30, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -35, UprEndPSL_dbm, -33, SlotPower)
                    End If

                    LwrEndPSL_dbm = 24 : UprEndPSL_dbm = 26
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -30, UprEndPSL_dbm, -28, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -33, UprEndPSL_dbm, -31, SlotPower)
                    End If

                    LwrEndPSL_dbm = 26 : UprEndPSL_dbm = 28
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        ' From 26 dBm the 600 kHz limit also depends on slot power, while 400 kHz
                        ' stays fixed at -23 up to 28 dBm.
                        Lmt400kHz = -23
                        Lmt600kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -26, UprEndPSL_dbm, -25, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -28, UprEndPSL_dbm, -26, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -31, UprEndPSL_dbm, -29, SlotPower)
                    End If

                    LwrEndPSL_dbm = 28 : UprEndPSL_dbm = 30
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        ' From 28 dBm all four limits are passed through InterpolPower. Each
                        ' range's edge values start where the previous range's upper edge values
                        ' ended, for example -26 at 1200 kHz.
                        Lmt400kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -23, UprEndPSL_dbm, -22, SlotPower)
                        Lmt600kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -25, UprEndPSL_dbm, -24, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -26, UprEndPSL_dbm, -24, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -29, UprEndPSL_dbm, -27, SlotPower)
                    End If

                    LwrEndPSL_dbm = 30 : UprEndPSL_dbm = 32
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -22, UprEndPSL_dbm, -20, SlotPower)
                        Lmt600kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -24, UprEndPSL_dbm, -22, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -24, UprEndPSL_dbm, -22, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -27, UprEndPSL_dbm, -25, SlotPower)
                    End If
                    LwrEndPSL_dbm = 32 : UprEndPSL_dbm = 34
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -20, UprEndPSL_dbm, -18, SlotPower)
                        Lmt600kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -22, UprEndPSL_dbm, -21, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -22, UprEndPSL_dbm, -21, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -25, UprEndPSL_dbm, -24, SlotPower)
                    End If
                    ' In (34,36] only 400 kHz still varies. The other three are fixed at the
                    ' values the (32,34] range has at its upper edge: -21, -21 and -24.
                    LwrEndPSL_dbm = 34 : UprEndPSL_dbm = 36
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -18, UprEndPSL_dbm, -16, SlotPower)
                        Lmt600kHz = -21 : Lmt1200kHz = -21 : Lmt1800kHz = -24
                    End If
                    ' Double.MaxValue closes the table, so any finite power above 36 dBm gets this
                    ' constant set, which matches the upper edge values of the range below.
                    LwrEndPSL_dbm = 36 : UprEndPSL_dbm = Double.MaxValue
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -16 : Lmt600kHz = -21 : Lmt1200kHz = -21 : Lmt1800kHz = -24
                    End If
                ElseIf FrequencyBand = EFrequencyBand.DCS1800 Then
                    ' line with GSM/DCS1800 according to GSM05.05 - Table 6 col 2-3
                    LwrEndPSL_dbm = Double.MinValue : UprEndPSL_dbm = 20
                    ' Up to 32 dBm this table matches the PCS1900 one value for value. They
                    ' differ only in the top bands: this one is fixed above 33 dBm, the other
                    ' above 36 dBm.
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = -32 : Lmt1800kHz = -36
                    End If

                    LwrEndPSL_dbm = 20 : UprEndPSL_dbm = 22
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -32, UprEndPSL_dbm, -31, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -36, UprEndPSL_dbm, -35, SlotPower)
                    End If

                    LwrEndPSL_dbm = 22 : UprEndPSL_dbm = 24
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -31, UprEndPSL_dbm, -30, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -35, UprEndPSL_dbm, -33, SlotPower)
                    End If

                    LwrEndPSL_dbm = 24 : UprEndPSL_dbm = 26
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -30, UprEndPSL_dbm, -28, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -33, UprEndPSL_dbm, -31, SlotPower)
                    End If

                    LwrEndPSL_dbm = 26 : UprEndPSL_dbm = 28
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -23
                        Lmt600kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -26, UprEndPSL_dbm, -25, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -28, UprEndPSL_dbm, -26, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -31, UprEndPSL_dbm, -29, SlotPower)
                    End If

                    LwrEndPSL_dbm = 28 : UprEndPSL_dbm = 30
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -23, UprEndPSL_dbm, -22, SlotPower)
                        Lmt600kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -25, UprEndPSL_dbm, -24, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -26, UprEndPSL_dbm, -24, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -29, UprEndPSL_dbm, -27, SlotPower)
                    End If

                    LwrEndPSL_dbm = 30 : UprEndPSL_dbm = 32
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -22, UprEndPSL_dbm, -20, SlotPower)
                        Lmt600kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -24, UprEndPSL_dbm, -22, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -24, UprEndPSL_dbm, -22, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -27, UprEndPSL_dbm, -25, SlotPower)
                    End If
                    ' This range is only 1 dB wide. The 400 kHz edge values -20 and -19 go to
                    ' InterpolPower with edges 32 and 33, while the other three limits are already
                    ' fixed.
                    LwrEndPSL_dbm = 32 : UprEndPSL_dbm = 33
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = SpecUtil.InterpolPower(LwrEndPSL_dbm, -20, UprEndPSL_dbm, -19, SlotPower)
                        Lmt600kHz = -22 : Lmt1200kHz = -22 : Lmt1800kHz = -25
                    End If
                    ' For example, 35 dBm gets a fixed -19 at 400 kHz here. For the same power,
                    ' the PCS1900 table would pass edge values -18 and -16 to InterpolPower.
                    LwrEndPSL_dbm = 33 : UprEndPSL_dbm = Double.MaxValue
                    If (SlotPower > LwrEndPSL_dbm And SlotPower <= UprEndPSL_dbm) Then
                        Lmt400kHz = -19 : Lmt600kHz = -22 : Lmt1200kHz = -22 : Lmt1800kHz = -25
                    End If
                Else
                    'Get GSM with GSM900 according to GSM05.05 - Table 1 col 2-4
                    Dim lwrPSL, uprPSL As Double 'lower end PSL, upper end PSL
                    ' Every band other than PCS1900 and DCS1800 takes this table, not
                    ' only GSM900. Its edges sit 1 dB above the DCS ones (21, 23, up to 39). Only
                    ' the 400 kHz limit keeps rising above 33 dBm, reaching -13 from 39 dBm on.
                    lwrPSL = Double.MinValue : uprPSL = 21
                    ' The first range of this table ends at 21 dBm rather than 20, and it uses the
                    ' same fixed values as the other two tables.
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = -32 : Lmt1800kHz = -36
                    End If
                    ' At 1800 kHz the first interpolated range here runs from -36 to -34. In the
                    ' DCS and PCS tables the same step is -36 to -35.
                    lwrPSL = 21 : uprPSL = 23
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(lwrPSL, -32, uprPSL, -31, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(lwrPSL, -36, uprPSL, -34, SlotPower)
                    End If
                    lwrPSL = 23 : uprPSL = 25
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(lwrPSL, -31, uprPSL, -29, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(lwrPSL, -34, uprPSL, -32, SlotPower)
                    End If
                    lwrPSL = 25 : uprPSL = 27
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = -23 : Lmt600kHz = -26
                        Lmt1200kHz = SpecUtil.InterpolPower(lwrPSL, -29, uprPSL, -27, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(lwrPSL, -32, uprPSL, -30, SlotPower)
                    End If
                    lwrPSL = 27 : uprPSL = 29
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = -23
                        Lmt600kHz = SpecUtil.InterpolPower(lwrPSL, -26, uprPSL, -25, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(lwrPSL, -27, uprPSL, -25, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(lwrPSL, -30, uprPSL, -28, SlotPower)
                    End If
                    lwrPSL = 29 : uprPSL = 31
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = SpecUtil.InterpolPower(lwrPSL, -23, uprPSL, -21, SlotPower)
                        Lmt600kHz = SpecUtil.InterpolPower(lwrPSL, -25, uprPSL, -23, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(lwrPSL, -25, uprPSL, -23, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(lwrPSL, -28, uprPSL, -26, SlotPower)
                    End If
                    lwrPSL = 31 : uprPSL = 33
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = SpecUtil.InterpolPower(lwrPSL, -21, uprPSL, -19, SlotPower)
                        Lmt600kHz = SpecUtil.InterpolPower(lwrPSL, -23, uprPSL, -21, SlotPower)
                        Lmt1200kHz = SpecUtil.InterpolPower(lwrPSL, -23, uprPSL, -21, SlotPower)
                        Lmt1800kHz = SpecUtil.InterpolPower(lwrPSL, -26, uprPSL, -24, SlotPower)
                    End If
                    lwrPSL = 33 : uprPSL = 35
                    ' From 33 dBm the 600, 1200 and 1800 kHz limits are fixed at -21, -21 and -24
                    ' in every remaining range. Only 400 kHz continues through three 2 dB ranges,
                    ' with edge values rising from -19 to -13.
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = SpecUtil.InterpolPower(lwrPSL, -19, uprPSL, -17, SlotPower)
                        Lmt600kHz = -21 : Lmt1200kHz = -21 : Lmt1800kHz = -24
                    End If
                    lwrPSL = 35 : uprPSL = 37
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = SpecUtil.InterpolPower(lwrPSL, -17, uprPSL, -15, SlotPower)
                        Lmt600kHz = -21 : Lmt1200kHz = -21 : Lmt1800kHz = -24
                    End If
                    lwrPSL = 37 : uprPSL = 39
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        Lmt400kHz = SpecUtil.InterpolPower(lwrPSL, -15, uprPSL, -13, SlotPower)
                        Lmt600kHz = -21 : Lmt1200kHz = -21 : Lmt1800kHz = -24
                    End If
                    lwrPSL = 39 : uprPSL = Double.MaxValue
                    If (SlotPower > lwrPSL And SlotPower <= uprPSL) Then
                        ' Any finite power above 39 dBm ends here. The 400 kHz value -13 equals
                        ' the upper edge value of the (37,39] range.
                        Lmt400kHz = -13 : Lmt600kHz = -21 : Lmt1200kHz = -21 : Lmt1800kHz = -24
                    End If
                End If
            ' Reverse-link limits come from SpecUtil.GetGreatestIndBc, called with SlotPower, -36
            ' as the second argument in every call, and a third constant that depends on offset,
            ' band and modulation. Unlike the forward link, these limits are not shifted by
            ' SlotPower after the array is built.
            Case ELinkDirection.REVERSE_LINK 'MS
                Select Case FrequencyBand
                    ' DCS1800 and PCS1900 share one set of constants and ignore modulation, so
                    ' FrameConfiguration is not read on this path.
                    Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 'Get DCS1800 and DCS with PCS1900
                        Lmt400kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -50)
                        Lmt600kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -58)
                        Lmt1200kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -66)
                        Lmt1800kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -66)
                    ''********************************************************
                    '' check for GSM with GSM900 (not DCS1800, not PCS1900) 
                    '' remark: INFO „flag indicating 2-bit data symbol stream“ NOT USED
                    ''********************************************************
                    Case Else
                        ' MeasureSlot is used directly as the index into FrameConfiguration.Slots,
                        ' so on this path it must be a valid index for that collection. The
                        ' forward link and the DCS/PCS reverse path never read it.
                        Select Case FrameConfiguration.Slots(MeasureSlot).Modulation
                            ' GMSK passes -57 and -67 as the third constant at 400 and 600 kHz,
                            ' against -52 and -62 for any other modulation. At 1200 and 1800 kHz
                            ' both cases pass -74.
                            Case EModulation.GMSK 'case GMSK modulation
                                Lmt400kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -57)
                                Lmt600kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -67)
                                Lmt1200kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -74)
                                Lmt1800kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -74)
                            ' Every modulation value other than GMSK lands here, whatever its
                            ' name.
                            Case Else 'case 8-PSK modulation or PAM modulation
                                Lmt400kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -52)
                                Lmt600kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -62)
                                Lmt1200kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -74)
                                Lmt1800kHz = SpecUtil.GetGreatestIndBc(SlotPower, -36, -74)
                        End Select
                End Select
        End Select

        'add wanted SpecDueToTrans_Atoms to internal MeasurementPoints list
        SpecUtil.AddSymLimit(MeasurementPoints, F_400kHz, 30000, 200, Lmt400kHz)
        ' Each call receives the list, one of the four offsets, the constants 30000 and 200, and
        ' that offset's limit; a NaN limit is passed as is. The offsets of the points these calls
        ' add decide what the left and right filters below can remove.
        SpecUtil.AddSymLimit(MeasurementPoints, F_600kHz, 30000, 200, Lmt600kHz)
        SpecUtil.AddSymLimit(MeasurementPoints, F_1200kHz, 30000, 200, Lmt1200kHz)
        SpecUtil.AddSymLimit(MeasurementPoints, F_1800kHz, 30000, 200, Lmt1800kHz)

        'to delete unwanted SpecDueToTrans_Atoms 
        If EnableLeftLimit = False Then MeasurementPoints.RemoveAll(AddressOf RemoveLeftLimits)
        ' Both predicates test a strict sign, so a point whose FrequencyOffset is exactly 0
        ' survives either filter, and it is the only kind left when both sides are disabled. The
        ' predicates are independent of each other, so the order of the two RemoveAll calls does
        ' not change the result.
        If EnableRightLimit = False Then MeasurementPoints.RemoveAll(AddressOf RemoveRightLimits)

        'sort list ascending by FrequencyOffset
        If SortList Then MeasurementPoints.Sort(AddressOf SpecDueToTransAtomComparer)
        'give internal list to reference list
        MeasurementPointsList = MeasurementPoints.ToArray

        ' The link direction is asked for again here. Normalization runs on the array, after
        ' ToArray, so it changes the returned points. Filtering and sorting do not look at limit
        ' values, so doing them before this step does not affect which points are returned.
        If GSMService.GetLinkDirection(DeviceType) = ELinkDirection.FORWARD_LINK Then
            ' normalize the limit value from dBc to dBm
            For x As Int32 = 0 To MeasurementPointsList.GetUpperBound(0)
                ' Worked example: PCS1900 forward link with SlotPower = 40 falls in the range
                ' above 36 dBm, so the 400 kHz limit is -16, and each 400 kHz point here becomes
                ' -16 - 40 = -56.
                MeasurementPointsList(x).Limit -= SlotPower
            Next
        End If
    End Sub
    ''' <summary>
    ''' removes all SModTransSpectrumAtom's that have negative frequency offset 
    ''' </summary>
    ''' <param name="X">SModTransSpectrumAtom to check</param>
    ''' <returns>true if offset is negative</returns>
    Private Function RemoveLeftLimits(ByVal X As SModTransSpectrumAtom) As Boolean
        ' Returning True tells List.RemoveAll to drop the point. An offset of exactly 0 returns
        ' False and is kept.
        If X.FrequencyOffset < 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' removes all SModTransSpectrumAtom's that have positive frequency offset 
    ''' </summary>
    ''' <param name="X">SModTransSpectrumAtom to check</param>
    ''' <returns>true if offset is positive</returns>
    Private Function RemoveRightLimits(ByVal X As SModTransSpectrumAtom) As Boolean
        ' Mirror of RemoveLeftLimits: only a strictly positive offset is dropped, and 0 is kept.
        If X.FrequencyOffset > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' satisfies the System.Comparison(Of T) delegate
    ''' to sort 2 SModTransSpectrumAtom by Frequency Offset
    ''' </summary>
    Private Function SpecDueToTransAtomComparer(ByVal X As SModTransSpectrumAtom, ByVal Y As SModTransSpectrumAtom) As Int32
        ' Double.CompareTo gives ascending order by offset. List.Sort is not stable, so points
        ' with equal offsets may come out in any order relative to each other.
        Return X.FrequencyOffset.CompareTo(Y.FrequencyOffset)
    End Function

    ''' <summary>
    ''' calculates limit values for spectrum due to switching transients
    ''' </summary>
    ''' <param name="FrequencyBand">frequency band</param>
    ''' <param name="DeviceType">device type (MS, BTS)</param>
    ''' <param name="PowerClass">power class</param>
    ''' <param name="MultiCarrierConfig">multi carrier configuration</param>
    ''' <param name="FrameConfiguration">frame configuration</param>
    ''' <param name="MeasureSlot">slot index (1..7)</param>
    ''' <param name="SlotPower">measured slot power in dBm</param>
    ''' <param name="SortList">sort list ascending by SModTransSpectrumAtom.FrequencyOffset</param>
    ''' <param name="EnableLeftLimit">enable or disable limit values at left (negative) frequency offset</param>
    ''' <param name="EnableRightLimit">enable or disable limit values at right (positive) frequency offset</param>
    ''' <param name="MeasurementPointsList">list of measurement points</param>
    Public Sub Calculate(<System.Runtime.InteropServices.In()> ByVal FrequencyBand As EFrequencyBand, <System.Runtime.InteropServices.In()> ByVal DeviceType As EDeviceType, <System.Runtime.InteropServices.In()> ByVal PowerClass As EPowerClass, <System.Runtime.InteropServices.In()> ByVal MultiCarrierConfig As SMultiCarrierConfig, <System.Runtime.InteropServices.In()> ByVal FrameConfiguration As SFrameConfiguration, <System.Runtime.InteropServices.In()> ByVal MeasureSlot As Integer, <System.Runtime.InteropServices.In()> ByVal SlotPower As Single, <System.Runtime.InteropServices.In()> ByVal SortList As Boolean, <System.Runtime.InteropServices.In()> ByVal EnableLeftLimit As Boolean, <System.Runtime.InteropServices.In()> ByVal EnableRightLimit As Boolean, <System.Runtime.InteropServices.Out()> ByRef MeasurementPointsList() As SModTransSpectrumAtom) Implements IGSMTransSpectrumLimitGenerator.Calculate
        ' Interface entry point. Every argument goes to DSPRun unchanged, and
        ' MeasurementPointsList ends up as the new array that DSPRun creates with ToArray on each
        ' call.
        DSPRun(FrequencyBand, DeviceType, PowerClass, MultiCarrierConfig, FrameConfiguration, MeasureSlot, SlotPower, SortList, EnableLeftLimit, EnableRightLimit, MeasurementPointsList)
    End Sub
End Class
