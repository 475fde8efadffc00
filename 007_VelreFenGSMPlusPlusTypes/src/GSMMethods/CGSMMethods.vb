' Computes GSM timing, channel-number, frequency and power values from fixed tables behind the
' IGSMMethods interface. Each public property forwards to a private My-prefixed twin. The twins
' call each other and the Int-prefixed helpers directly, so internal calls never go through the
' public path. The constructor fills ARFCNLists once with every band's channel numbers, and
' channel validation and both frequency lookups read that shared dictionary afterwards. Timing
' results are symbol counts times a per-burst-type symbol duration, and power results are dBm
' table values, with PCLs mapped to and from nominal levels.
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure

Namespace GSMMethods

''' <summary>
''' No member writes a field after construction: every field is set by its initializer or the
''' constructor and is only read afterwards, so one instance can answer repeated queries.
''' </summary>
Public Class CGSMMethods
    Implements IGSMMethods

#Region "Structure Declaration"

    ''' <summary>
    ''' Scale from microseconds to seconds; the symbol durations below are written in microseconds
    ''' and multiplied by this, so every timing property returns seconds.
    ''' </summary>
    Private us As Double = 0.000001
    ''' <summary>
    ''' Normal-rate symbol duration in microseconds, about 3.6923; 1250 of these give the frame
    ''' length of about 4615.38 microseconds in MyFrameDuration.
    ''' </summary>
    Private SymbolDurInusNSR As Double = 3.6923076923076925
    ''' <summary>
    ''' Higher-rate symbol duration, exactly the normal one divided by 1.2 (3.6923 / 1.2 ≈ 3.0769).
    ''' This is why the higher-rate symbol counts elsewhere are 1.2 times the normal counts and land
    ''' on nearly the same times.
    ''' </summary>
    Private SymbolDurInusHSR As Double = 3.076923076923077

    ''' <summary>
    ''' Inclusive PCL range enforced by MyPCLToNominal and scanned by MyNominalToPCL; values outside
    ''' 0 to 31 yield NaN there.
    ''' </summary>
    Private PCLLowerLimit As Short = 0
    Private PCLUpperLimit As Short = 31

    ''' <summary>
    ''' First channel number for the bands that count from an offset. It feeds both MyARFCNFirst and
    ''' PrecalcARFCNList, so changing it shifts the channel lists and the channel-to-frequency
    ''' mapping together and keeps them consistent.
    ''' </summary>
    Private ARFCNOffset As Short = 0

    ''' <summary>
    ''' Instance field initializers run in declaration order, so these must stay below the fields
    ''' they read; placed above them they would multiply zeros and every duration would become 0.
    ''' </summary>
    Private SymbolDurationNSR As Double = SymbolDurInusNSR * us
    Private SymbolDurationHSR As Double = SymbolDurInusHSR * us

    ''' <summary>
    ''' Useful part of a burst: 147 normal symbols ≈ 542.77 µs and 176 higher-rate symbols ≈ 541.54
    ''' µs.
    ''' </summary>
    Private UsefulPartDurationNSR As Double = SymbolDurationNSR * 147
    Private UsefulPartDurationHSR As Double = SymbolDurationHSR * 176

    ''' <summary>
    ''' The active part is one symbol longer than the useful part: 148 × 3.6923 ≈ 546.46 µs and 177
    ''' × 3.0769 ≈ 544.62 µs. The guard durations are the burst lengths minus these counts.
    ''' </summary>
    Private ActivePartDurationNSR As Double = SymbolDurationNSR * 148
    Private ActivePartDurationHSR As Double = SymbolDurationHSR * 177

    ''' <summary>
    ''' Band-to-channel table filled once by the constructor with a key for every EFrequencyBand
    ''' value; MyARFCNValid indexes it with Item and relies on that key being present.
    ''' </summary>
    Private ARFCNLists As New Dictionary(Of EFrequencyBand, List(Of Integer))


#End Region 'Structure Declaration

#Region "Structure Initialize"

    ''' <summary>
    ''' Enumerates every defined EFrequencyBand value. A band with no case in PrecalcARFCNList still
    ''' gets a key holding an empty list, so later lookups of defined bands never miss.
    ''' </summary>
    Public Sub New()
        For Each EnumValue As EFrequencyBand In System.Enum.GetValues(GetType(EFrequencyBand))
            ' Copies the precalculated array into a List so MyARFCNValid can use Contains and
            ' MyARFCNList can hand out fresh arrays with ToArray.
            ARFCNLists.Add(EnumValue, New List(Of Integer)(PrecalcARFCNList(EnumValue)))
        Next
    End Sub

#End Region 'Structure Initialize

#Region "Timing"

    ''' <summary>
    ''' Seconds per symbol; IntSymbolDuration returns the higher-rate value only for
    ''' HIGHERSYMBOLRATE and ALLDATAHSR and the normal-rate value for every other burst type.
    ''' </summary>
    Public ReadOnly Property SymbolDuration(ByVal BurstType As EBurstType) As Double Implements IGSMMethods.SymbolDuration
        Get
            Return MySymbolDuration(BurstType)
        End Get
    End Property
    Private ReadOnly Property MySymbolDuration(ByVal BurstType As EBurstType) As Double
        Get
            Return IntSymbolDuration(BurstType)
        End Get
    End Property

    Public ReadOnly Property MidOfMidambleOffset(ByVal BurstType As EBurstType) As Double Implements IGSMMethods.MidOfMidambleOffset
        Get
            Return MyMidOfMidambleOffset(BurstType)
        End Get
    End Property
    ''' <summary>
    ''' Time from burst start to the middle of the midamble, as a symbol count times the symbol
    ''' duration: 74 × 3.6923 ≈ 273.23 µs at normal rate, 88.5 × 3.0769 ≈ 272.31 µs at the higher
    ''' rate.
    ''' </summary>
    Private ReadOnly Property MyMidOfMidambleOffset(ByVal BurstType As EBurstType) As Double
        Get
            ' The two higher-rate types are tested the same way here, in IntSymbolDuration and in
            ' the other duration properties. A new higher-rate burst type has to be added to every
            ' one of these checks, or it gets normal-rate counts.
            If BurstType = EBurstType.HIGHERSYMBOLRATE Or BurstType = EBurstType.ALLDATAHSR Then
                Return 88.5 * IntSymbolDuration(BurstType)
            Else
                Return 74 * IntSymbolDuration(BurstType)
            End If
        End Get
    End Property

    Public ReadOnly Property MidambleEnd(ByVal BurstType As EBurstType) As Double Implements IGSMMethods.MidambleEnd
        Get
            Return MyMidambleEnd(BurstType)
        End Get
    End Property
    ''' <summary>
    ''' End of the midamble measured from burst start: 86.5 normal symbols ≈ 319.38 µs, or 103.5
    ''' higher-rate symbols ≈ 318.46 µs.
    ''' </summary>
    Private ReadOnly Property MyMidambleEnd(ByVal BurstType As EBurstType) As Double
        Get
            If BurstType = EBurstType.HIGHERSYMBOLRATE Or BurstType = EBurstType.ALLDATAHSR Then
                Return 103.5 * IntSymbolDuration(BurstType)
            Else
                Return 86.5 * IntSymbolDuration(BurstType)
            End If
        End Get
    End Property

    Public ReadOnly Property ActivePartDuration(ByVal BurstType As EBurstType) As Double Implements IGSMMethods.ActivePartDuration
        Get
            Return MyActivePartDuration(BurstType)
        End Get
    End Property
    ''' <summary>
    ''' Returns the field computed at construction instead of multiplying on each call; the value is
    ''' already in seconds.
    ''' </summary>
    Private ReadOnly Property MyActivePartDuration(ByVal BurstType As EBurstType) As Double
        Get

            If BurstType = EBurstType.HIGHERSYMBOLRATE Or BurstType = EBurstType.ALLDATAHSR Then
                Return ActivePartDurationHSR
            Else
                Return ActivePartDurationNSR
            End If

        End Get
    End Property

    Public ReadOnly Property UsefulPartDuration(ByVal BurstType As EBurstType) As Double Implements IGSMMethods.UsefulPartDuration
        Get
            Return MyUsefulPartDuration(BurstType)
        End Get
    End Property
    ''' <summary>
    ''' Uses the same burst-type test as MyActivePartDuration but returns the useful-part fields.
    ''' </summary>
    Private ReadOnly Property MyUsefulPartDuration(ByVal BurstType As EBurstType) As Double
        Get

            If BurstType = EBurstType.HIGHERSYMBOLRATE Or BurstType = EBurstType.ALLDATAHSR Then
                Return UsefulPartDurationHSR
            Else
                Return UsefulPartDurationNSR
            End If

        End Get
    End Property

    Public ReadOnly Property BurstDuration(ByVal BurstType As EBurstType, ByVal TimeslotLengths As ETimeslotLengths) As Double Implements IGSMMethods.BurstDuration
        Get
            Return MyBurstDuration(BurstType, TimeslotLengths)
        End Get
    End Property
    ''' <summary>
    ''' Burst (slot) length in seconds. The higher-rate counts are the normal counts times 1.2
    ''' (156→187.2, 156.25→187.5, 157→188.4), so both rates give about 576.00, 576.92 and 579.69 µs
    ''' for SHORT, EQUAL and LONG.
    ''' </summary>
    Private ReadOnly Property MyBurstDuration(ByVal BurstType As EBurstType, ByVal TimeslotLengths As ETimeslotLengths) As Double
        Get

            Select Case BurstType

                Case EBurstType.HIGHERSYMBOLRATE, EBurstType.ALLDATAHSR

                    Select Case TimeslotLengths
                        Case ETimeslotLengths.SHORT : Return 187.2 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.EQUAL : Return 187.5 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.LONG : Return 188.4 * IntSymbolDuration(BurstType)
                    End Select

                Case Else

                    Select Case TimeslotLengths
                        Case ETimeslotLengths.SHORT : Return 156 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.EQUAL : Return 156.25 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.LONG : Return 157 * IntSymbolDuration(BurstType)
                    End Select

            End Select

        End Get
    End Property

    Public ReadOnly Property GuardDuration(ByVal BurstType As EBurstType, ByVal TimeslotLengths As ETimeslotLengths) As Double Implements IGSMMethods.GuardDuration
        Get
            Return MyGuardDuration(BurstType, TimeslotLengths)
        End Get
    End Property
    ''' <summary>
    ''' Guard length is the burst length minus the active part in symbols: 156.25 − 148 = 8.25 for
    ''' EQUAL at normal rate, 187.2 − 177 = 10.2 for SHORT at the higher rate. Changing one table
    ''' without the other breaks BurstDuration = ActivePartDuration + GuardDuration.
    ''' </summary>
    Private ReadOnly Property MyGuardDuration(ByVal BurstType As EBurstType, ByVal TimeslotLengths As ETimeslotLengths) As Double
        Get

            Select Case BurstType

                Case EBurstType.HIGHERSYMBOLRATE, EBurstType.ALLDATAHSR
                    Select Case TimeslotLengths
                        Case ETimeslotLengths.SHORT : Return 10.2 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.EQUAL : Return 10.5 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.LONG : Return 11.4 * IntSymbolDuration(BurstType)
                    End Select

                Case Else

                    Select Case TimeslotLengths
                        Case ETimeslotLengths.SHORT : Return 8 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.EQUAL : Return 8.25 * IntSymbolDuration(BurstType)
                        Case ETimeslotLengths.LONG : Return 9 * IntSymbolDuration(BurstType)
                    End Select

            End Select

        End Get
    End Property

    ''' <summary>
    ''' Has no Implements clause, so it is reachable only through a CGSMMethods reference, not
    ''' through IGSMMethods.
    ''' </summary>
    Public ReadOnly Property SlotTimeSlotLength(ByVal EqualTimeslotLength As Boolean, ByVal SlotIndex As Integer) As ETimeslotLengths
        Get
            Return MySlotTimeSlotLength(EqualTimeslotLength, SlotIndex)
        End Get
    End Property
    ''' <summary>
    ''' With equal lengths every slot is EQUAL. Otherwise a slot index divisible by 4 is LONG and
    ''' the rest are SHORT. Indices 0..7 give two LONG slots (0 and 4) and six SHORT ones, and 2 ×
    ''' 579.69 + 6 × 576.00 ≈ 4615.38 µs matches the frame duration.
    ''' </summary>
    Private ReadOnly Property MySlotTimeSlotLength(ByVal EqualTimeslotLength As Boolean, ByVal SlotIndex As Integer) As ETimeslotLengths
        Get
            If EqualTimeslotLength Then
                Return ETimeslotLengths.EQUAL
            ElseIf SlotIndex Mod 4 = 0 Then
                Return ETimeslotLengths.LONG
            Else
                Return ETimeslotLengths.SHORT
            End If
        End Get
    End Property

    ''' <summary>
    ''' Also outside the interface; combines the slot-length pattern with MyBurstDuration to give
    ''' one slot's length in seconds.
    ''' </summary>
    Public ReadOnly Property SlotDuration(ByVal BurstType As EBurstType, ByVal EqualTimeslotLength As Boolean, ByVal SlotIndex As Integer) As Double
        Get
            Return MySlotDuration(BurstType, EqualTimeslotLength, SlotIndex)
        End Get
    End Property
    ''' <summary>
    ''' Example: NORMAL burst, unequal lengths, slot 4 → LONG → 157 × 3.6923 µs ≈ 579.69 µs; slot 5
    ''' → SHORT → 576.00 µs.
    ''' </summary>
    Private ReadOnly Property MySlotDuration(ByVal BurstType As EBurstType, ByVal EqualSlotLength As Boolean, ByVal SlotIndex As Integer) As Double
        Get
            Return MyBurstDuration(BurstType, MySlotTimeSlotLength(EqualSlotLength, SlotIndex))
        End Get
    End Property

    Public ReadOnly Property FrameDuration() As Double Implements IGSMMethods.FrameDuration
        Get
            Return MyFrameDuration()
        End Get
    End Property
    ''' <summary>
    ''' Always uses the normal-rate symbol duration: 1250 × 3.6923 µs ≈ 4615.38 µs, which equals
    ''' eight EQUAL normal-rate slots (8 × 576.92 µs).
    ''' </summary>
    Private ReadOnly Property MyFrameDuration() As Double
        Get
            Return 1250 * IntSymbolDuration(EBurstType.NORMAL)
        End Get
    End Property

#End Region 'Timing

#Region "Frequency and ARFCN property"

    Public ReadOnly Property ARFCNFirst(ByVal FrequencyBand As EFrequencyBand) As Integer Implements IGSMMethods.ARFCNFirst
        Get
            Return MyARFCNFirst(FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Interface callers get the base channel without giving a specific ARFCN. Passing -1 lands
    ''' outside both extended ranges, so EGSM900 and RGSM900 report 0 here.
    ''' </summary>
    Private ReadOnly Property MyARFCNFirst(ByVal FrequencyBand As EFrequencyBand) As Integer
        Get
            Return MyARFCNFirst(FrequencyBand, -1)
        End Get
    End Property
    ''' <summary>
    ''' Base channel subtracted in MyARFCNToFrequency. For EGSM900 and RGSM900 the upper channels
    ''' get base 1024, which makes their offset negative. Example: ARFCN 975 gives 975 − 1024 = −49,
    ''' so 890.0 MHz − 49 × 0.2 MHz = 880.2 MHz uplink.
    ''' </summary>
    Private ReadOnly Property MyARFCNFirst(ByVal FrequencyBand As EFrequencyBand, ByVal ARFCN As Integer) As Integer
        Get
            Select Case FrequencyBand
                Case EFrequencyBand.PGSM900 : Return 0
                Case EFrequencyBand.EGSM900 : If ARFCN >= 975 And ARFCN <= 1023 Then Return 1024 Else Return 0
                ' RGSM900 starts its upper block lower than EGSM900 (955 instead of 975), matching
                ' the ranges built in PrecalcARFCNList.
                Case EFrequencyBand.RGSM900 : If ARFCN >= 955 And ARFCN <= 1023 Then Return 1024 Else Return 0
                Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : Return 512
                Case EFrequencyBand.GSM450 : Return 259
                Case EFrequencyBand.GSM480 : Return 306
                Case EFrequencyBand.GSM850 : Return 128
                Case EFrequencyBand.GSM750 : Return 438
                ' These bands share ARFCNOffset as their base, the same value PrecalcARFCNList
                ' starts their lists at, so their first listed channel maps to the start
                ' frequency.
                Case EFrequencyBand.TGSM380 : Return ARFCNOffset
                Case EFrequencyBand.TGSM410 : Return ARFCNOffset
                Case EFrequencyBand.GSM710 : Return ARFCNOffset
                Case EFrequencyBand.TGSM810 : Return ARFCNOffset
                Case EFrequencyBand.TGSM900 : Return ARFCNOffset
                Case Else : Return -1
            End Select
        End Get
    End Property

    Public ReadOnly Property ARFCNList(ByVal FrequencyBand As EFrequencyBand) As Integer() Implements IGSMMethods.ARFCNList
        Get
            Return MyARFCNList(FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' ToArray copies the list, so callers can alter the result without touching ARFCNLists.
    ''' Nothing is returned only for a value that is not a defined EFrequencyBand member, since the
    ''' constructor adds every defined one.
    ''' </summary>
    Private ReadOnly Property MyARFCNList(ByVal FrequencyBand As EFrequencyBand) As Integer()
        Get
            If ARFCNLists.ContainsKey(FrequencyBand) Then
                Return ARFCNLists(FrequencyBand).ToArray
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property StartFrequency(ByVal FrequencyBand As EFrequencyBand) As Double Implements IGSMMethods.StartFrequency
        Get
            Return MyStartFrequency(FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Reports the uplink frequency of the band's base channel; downlink values are higher by
    ''' UplinkFrequencyOffset.
    ''' </summary>
    Private ReadOnly Property MyStartFrequency(ByVal FrequencyBand As EFrequencyBand) As Double
        Get
            Return IntUplinkStartFrequency(FrequencyBand)
        End Get
    End Property

    Public ReadOnly Property ChannelSpacing(ByVal FrequencyBand As EFrequencyBand) As Double Implements IGSMMethods.ChannelSpacing
        Get
            Return MyChannelSpacing(FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Every band gets the same 200 kHz spacing; the band parameter is accepted but not read.
    ''' </summary>
    Private ReadOnly Property MyChannelSpacing(ByVal FrequencyBand As EFrequencyBand) As Double
        Get
            Return 200000.0
        End Get
    End Property

    Public ReadOnly Property UplinkFrequencyOffset(ByVal FrequencyBand As EFrequencyBand) As Double Implements IGSMMethods.UplinkFrequencyOffset
        Get
            Return MyUplinkFrequencyOffset(FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Duplex offset in hertz added to an uplink frequency for downlink: 10 MHz for the 380–480
    ''' bands, 30 MHz for 710/750, 45 MHz for 810–900, 80 MHz for PCS1900 and 95 MHz for DCS1800.
    ''' </summary>
    Private ReadOnly Property MyUplinkFrequencyOffset(ByVal FrequencyBand As EFrequencyBand) As Double
        Get
            Select Case FrequencyBand
                Case EFrequencyBand.TGSM380, EFrequencyBand.TGSM410, EFrequencyBand.GSM450, EFrequencyBand.GSM480 : Return 10000000.0
                Case EFrequencyBand.GSM710, EFrequencyBand.GSM750 : Return 30000000.0
                Case EFrequencyBand.TGSM810, EFrequencyBand.GSM850, EFrequencyBand.PGSM900, EFrequencyBand.EGSM900, EFrequencyBand.RGSM900, EFrequencyBand.TGSM900 : Return 45000000.0
                Case EFrequencyBand.PCS1900 : Return 80000000.0
                Case EFrequencyBand.DCS1800 : Return 95000000.0
            End Select
        End Get
    End Property

    Public ReadOnly Property ARFCNToFrequency(ByVal ARFCN As Integer, ByVal LinkDirection As ELinkDirection, ByVal FrequencyBand As EFrequencyBand, ByVal OnlyValidChannels As Boolean) As Double Implements IGSMMethods.ARFCNToFrequency
        Get
            Return MyARFCNToFrequency(ARFCN, LinkDirection, FrequencyBand, OnlyValidChannels)
        End Get
    End Property
    ''' <summary>
    ''' Frequency in hertz = uplink start + spacing × (ARFCN − base channel), plus the duplex offset
    ''' for DOWNLINK. Example, DCS1800 ARFCN 600: 1710.2 MHz + 0.2 MHz × 88 = 1727.8 MHz uplink and
    ''' 1822.8 MHz downlink.
    ''' </summary>
    Private ReadOnly Property MyARFCNToFrequency(ByVal ARFCN As Integer, _
                                                 ByVal LinkDirection As ELinkDirection, _
                                                 ByVal FrequencyBand As EFrequencyBand, _
                                                 ByVal OnlyValidChannels As Boolean) As Double
        Get
            ' NaN marks a rejected channel; callers must test it with Double.IsNaN, since NaN
            ' never compares equal to anything.
            Dim ReturnValue As Double = Double.NaN
            ' Computes unless validation is requested and fails. With OnlyValidChannels False any
            ' integer, even outside the band, is mapped linearly. With True, PGSM900 ARFCN 0
            ' returns NaN because its list starts at 1.
            If Not (OnlyValidChannels = True And Not MyARFCNValid(ARFCN, FrequencyBand)) Then
                ' The ARFCN is passed to MyARFCNFirst so that upper-block EGSM900 and RGSM900
                ' channels pick base 1024.
                ReturnValue = IntUplinkStartFrequency(FrequencyBand) + IntChannelSpacing(FrequencyBand) * (ARFCN - MyARFCNFirst(FrequencyBand, ARFCN))
                If LinkDirection = ELinkDirection.DOWNLINK Then
                    ReturnValue = ReturnValue + MyUplinkFrequencyOffset(FrequencyBand)
                End If
            End If
            Return CDbl(ReturnValue)
        End Get
    End Property

    Public ReadOnly Property FrequencyToARFCN(ByVal CenterFrequency As Double, ByVal LinkDirection As ELinkDirection, ByVal FrequencyBand As EFrequencyBand) As Integer Implements IGSMMethods.FrequencyToARFCN
        Get
            Return MyFrequencyToARFCN(CenterFrequency, LinkDirection, FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Reverse lookup: scans the band's channel list in stored order and recomputes each frequency,
    ''' returning the first channel whose value equals Frequency exactly, or -1 if none does.
    ''' Because the test is exact floating-point equality, only a value produced the same way as
    ''' MyARFCNToFrequency's result is certain to match.
    ''' </summary>
    Private ReadOnly Property MyFrequencyToARFCN(ByVal Frequency As Double, ByVal LinkDirection As ELinkDirection, ByVal FrequencyBand As EFrequencyBand) As Integer
        Get
            ' MyARFCNList returns a copy, so the scan runs over a snapshot. For EGSM900 the
            ' 975–1023 block is tried before 0–124.
            For Each ARFCN As Integer In MyARFCNList(FrequencyBand)
                If MyARFCNToFrequency(ARFCN, LinkDirection, FrequencyBand, True) = Frequency Then
                    Return ARFCN
                End If
            Next
            Return -1
        End Get
    End Property

    Public ReadOnly Property ARFCNValid(ByVal ARFCN As Integer, ByVal FrequencyBand As EFrequencyBand) As Boolean Implements IGSMMethods.ARFCNValid
        Get
            Return MyARFCNValid(ARFCN, FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Linear Contains over the precomputed list; Item throws KeyNotFoundException for a key the
    ''' constructor did not add.
    ''' </summary>
    Private ReadOnly Property MyARFCNValid(ByVal ARFCN As Integer, ByVal FrequencyBand As EFrequencyBand) As Boolean
        Get
            Return ARFCNLists.Item(FrequencyBand).Contains(ARFCN)
        End Get
    End Property

    Public ReadOnly Property GetLinkDirection(ByVal DeviceType As EDeviceType) As ELinkDirection Implements IGSMMethods.GetLinkDirection
        Get
            Return MyGetLinkDirection(DeviceType)
        End Get
    End Property
    ''' <summary>
    ''' Base-station types give DOWNLINK and mobile types UPLINK; passed on to ARFCNToFrequency,
    ''' this decides whether the duplex offset is added.
    ''' </summary>
    Private ReadOnly Property MyGetLinkDirection(ByVal DeviceType As EDeviceType) As ELinkDirection
        Get
            Select Case DeviceType
                Case EDeviceType.BTSNORMAL, EDeviceType.BTSMICRO, EDeviceType.BTSPICO : Return ELinkDirection.DOWNLINK
                Case EDeviceType.MSNORMAL, EDeviceType.MSSMALL : Return ELinkDirection.UPLINK
            End Select
        End Get
    End Property

#End Region 'Frequency and ARFCN property

#Region "Powerlevels"

    Public ReadOnly Property IsNormal(ByVal PowerClass As EPowerClass) As Boolean Implements IGSMMethods.IsNormal
        Get
            Return MyIsNormal(PowerClass)
        End Get
    End Property
    ''' <summary>
    ''' Everything that is not a micro or pico base-station class counts as normal, including every
    ''' mobile-station class.
    ''' </summary>
    Private ReadOnly Property MyIsNormal(ByVal PowerClass As EPowerClass) As Boolean
        Get
            Select Case PowerClass
                Case EPowerClass.BSM1, EPowerClass.BSM2, EPowerClass.BSM3, EPowerClass.BSP1 : Return False
                Case Else : Return True
            End Select
        End Get
    End Property

    Public ReadOnly Property IsMicro(ByVal PowerClass As EPowerClass) As Boolean Implements IGSMMethods.IsMicro
        Get
            Return MyIsMicro(PowerClass)
        End Get
    End Property
    ''' <summary>
    ''' True only for the three micro base-station classes; MyIsNormal is false for exactly these
    ''' plus BSP1.
    ''' </summary>
    Private ReadOnly Property MyIsMicro(ByVal PowerClass As EPowerClass) As Boolean
        Get
            Select Case PowerClass
                Case EPowerClass.BSM1, EPowerClass.BSM2, EPowerClass.BSM3 : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsPico(ByVal PowerClass As EPowerClass) As Boolean Implements IGSMMethods.IsPico
        Get
            Return MyIsPico(PowerClass)
        End Get
    End Property
    ''' <summary>
    ''' BSP1 is the only pico class.
    ''' </summary>
    Private ReadOnly Property MyIsPico(ByVal PowerClass As EPowerClass) As Boolean
        Get
            Select Case PowerClass
                Case EPowerClass.BSP1 : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsGSM400(ByVal FrequencyBand As EFrequencyBand) As Boolean Implements IGSMMethods.IsGSM400
        Get
            Return MyIsGSM400(FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Band groupings used by MyPCLToNominal; the 400, 700, 850 and 900 groups all share one PCL
    ''' table.
    ''' </summary>
    Private ReadOnly Property MyIsGSM400(ByVal FrequencyBand As EFrequencyBand) As Boolean
        Get
            Select Case FrequencyBand
                Case EFrequencyBand.TGSM380, EFrequencyBand.TGSM410, EFrequencyBand.GSM450, EFrequencyBand.GSM480 : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsGSM700(ByVal FrequencyBand As EFrequencyBand) As Boolean Implements IGSMMethods.IsGSM700
        Get
            Return MyIsGSM700(FrequencyBand)
        End Get
    End Property
    Private ReadOnly Property MyIsGSM700(ByVal FrequencyBand As EFrequencyBand) As Boolean
        Get
            Select Case FrequencyBand
                Case EFrequencyBand.GSM710, EFrequencyBand.GSM750 : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsGSM850(ByVal FrequencyBand As EFrequencyBand) As Boolean Implements IGSMMethods.IsGSM850
        Get
            Return MyIsGSM850(FrequencyBand)
        End Get
    End Property
    Private ReadOnly Property MyIsGSM850(ByVal FrequencyBand As EFrequencyBand) As Boolean
        Get
            Select Case FrequencyBand
                Case EFrequencyBand.GSM850 : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsGSM900(ByVal FrequencyBand As EFrequencyBand) As Boolean Implements IGSMMethods.IsGSM900
        Get
            Return MyIsGSM900(FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' TGSM810 is grouped with the 900 bands here, so MyPCLToNominal gives it the 900 PCL table.
    ''' </summary>
    Private ReadOnly Property MyIsGSM900(ByVal FrequencyBand As EFrequencyBand) As Boolean
        Get
            Select Case FrequencyBand
                Case EFrequencyBand.EGSM900, EFrequencyBand.PGSM900, EFrequencyBand.RGSM900, EFrequencyBand.TGSM900 : Return True
                Case EFrequencyBand.TGSM810 : Return True 'TETRA820,TETRA870
                Case Else : Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property GetBurstPower(ByVal FrequencyBand As EFrequencyBand, ByVal DeviceType As EDeviceType, ByVal PowerClass As EPowerClass, ByVal StaticPCL As Integer, ByVal Slot As SBurstParameters) As Double Implements IGSMMethods.GetBurstPower
        Get
            Return MyGetBurstPower(FrequencyBand, DeviceType, PowerClass, StaticPCL, Slot)
        End Get
    End Property
    ''' <summary>
    ''' Mobile stations take their level from the PCL table using the slot's PCL. Base stations
    ''' start from the class maximum and drop 2 dB per static and per dynamic PCL step. Both then
    ''' subtract PCLAttenuation. Example: BS2 in PGSM900 is 10·log10(320 W / 1 mW) ≈ 55.05 dBm;
    ''' StaticPCL 1 and DynamicPCL 2 give 55.05 − 2 − 4 = 49.05 dBm before attenuation.
    ''' </summary>
    Private ReadOnly Property MyGetBurstPower(ByVal FrequencyBand As EFrequencyBand, ByVal DeviceType As EDeviceType, ByVal PowerClass As EPowerClass, ByVal StaticPCL As Integer, ByVal Slot As SBurstParameters) As Double
        Get
            Dim ReturnValue As Double = Double.NaN

            Select Case DeviceType
                Case EDeviceType.MSNORMAL, EDeviceType.MSSMALL
                    ' For mobiles StaticPCL and PowerClass are not read; an out-of-range PCL gives
                    ' NaN, which stays NaN through the subtraction below.
                    ReturnValue = MyPCLToNominal(Slot.PCL, FrequencyBand)
                Case Else
                    ' A class and band pair without a defined maximum returns NaN, which carries
                    ' through to the result.
                    ReturnValue = MyMaxNomOutput(FrequencyBand, PowerClass, Slot.Modulation)
                    ReturnValue = ReturnValue - 2 * StaticPCL
                    ReturnValue = ReturnValue - 2 * Slot.DynamicPCL
            End Select

            ReturnValue = ReturnValue - Slot.PCLAttenuation

            Return CDbl(ReturnValue)
        End Get
    End Property

    Public ReadOnly Property MaxNomOutput(ByVal FrequencyBand As EFrequencyBand, ByVal PowerClass As EPowerClass, ByVal Modulation As EModulation) As Double Implements IGSMMethods.MaxNomOutput
        Get
            Return MyMaxNomOutput(FrequencyBand, PowerClass, Modulation)
        End Get
    End Property
    ''' <summary>
    ''' Maximum nominal output in dBm by power class, with one value for DCS1800/PCS1900 and another
    ''' for every other band. NaN marks a combination the table leaves undefined, and a class with
    ''' no case keeps the initial NaN. Base-station classes are given in watts and converted by
    ''' WattTodBm.
    ''' </summary>
    Private ReadOnly Property MyMaxNomOutput(ByVal FrequencyBand As EFrequencyBand, ByVal PowerClass As EPowerClass, ByVal Modulation As EModulation) As Double
        Get
            Dim ReturnValue As Double = Double.NaN

            'Mobile Stations
            Select Case PowerClass
                Case EPowerClass.MS1
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 30
                        Case Else : ReturnValue = Double.NaN
                    End Select
                Case EPowerClass.MS2
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 24
                        Case Else : ReturnValue = 39
                    End Select
                Case EPowerClass.MS3
                    Select Case FrequencyBand
                        ' MS3 is the only class whose DCS1800 and PCS1900 values differ (36 vs 33
                        ' dBm).
                        Case EFrequencyBand.DCS1800 : ReturnValue = 36
                        Case EFrequencyBand.PCS1900 : ReturnValue = 33
                        Case Else : ReturnValue = 37
                    End Select
                Case EPowerClass.MS4
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = Double.NaN
                        Case Else : ReturnValue = 33
                    End Select
                Case EPowerClass.MS5
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = Double.NaN
                        Case Else : ReturnValue = 29
                    End Select
                Case EPowerClass.MSE1
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 30
                        Case Else : ReturnValue = 33
                    End Select
                Case EPowerClass.MSE2
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 26
                        Case Else : ReturnValue = 27
                    End Select
                Case EPowerClass.MSE3
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 22
                        Case Else : ReturnValue = 23
                    End Select
                Case EPowerClass.BS1
                    Select Case FrequencyBand
                        ' 40 W → 10·log10(40 / 0.001) ≈ 46.02 dBm; 640 W ≈ 58.06 dBm.
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = WattTodBm(40)
                        Case Else : ReturnValue = WattTodBm(640)
                    End Select
                Case EPowerClass.BS2
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = WattTodBm(20)
                        Case Else : ReturnValue = WattTodBm(320)
                    End Select
                Case EPowerClass.BS3
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = WattTodBm(10)
                        Case Else : ReturnValue = WattTodBm(160)
                    End Select
                Case EPowerClass.BS4
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = WattTodBm(5)
                        Case Else : ReturnValue = WattTodBm(80)
                    End Select
                Case EPowerClass.BS5
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = Double.NaN
                        Case Else : ReturnValue = WattTodBm(40)
                    End Select
                Case EPowerClass.BS6
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = Double.NaN
                        Case Else : ReturnValue = WattTodBm(20)
                    End Select
                Case EPowerClass.BS7
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = Double.NaN
                        Case Else : ReturnValue = WattTodBm(10)
                    End Select
                Case EPowerClass.BS8
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = Double.NaN
                        Case Else : ReturnValue = WattTodBm(5)
                    End Select
                Case EPowerClass.BSM1
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 32
                        Case Else : ReturnValue = 24
                    End Select
                Case EPowerClass.BSM2
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 27
                        Case Else : ReturnValue = 19
                    End Select
                Case EPowerClass.BSM3
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 22
                        Case Else : ReturnValue = 14
                    End Select
                Case EPowerClass.BSP1
                    Select Case FrequencyBand
                        Case EFrequencyBand.DCS1800, EFrequencyBand.PCS1900 : ReturnValue = 23
                        Case Else : ReturnValue = 20
                    End Select
            End Select

            ' The 2 dB reduction for the MSE classes with 16QAM or 32QAM is applied after the
            ' table lookup and skipped for NaN. MSE1 in GSM900 with 16QAM gives 33 − 2 = 31 dBm,
            ' while other modulations keep 33.
            If Not Double.IsNaN(ReturnValue) Then
                Select Case PowerClass
                    Case EPowerClass.MSE1, EPowerClass.MSE2, EPowerClass.MSE3
                        Select Case Modulation
                            Case EModulation.e16QAM, EModulation.e32QAM
                                ReturnValue = ReturnValue - 2
                        End Select
                End Select
            End If

            Return CDbl(ReturnValue)
        End Get
    End Property

    ''' <summary>
    ''' Watts to dBm: dividing by 0.001 gives milliwatts, so 1 W → 30 dBm and 20 W → ≈ 43.01 dBm;
    ''' zero watts gives negative infinity.
    ''' </summary>
    Private Function WattTodBm(ByVal Watt As Double) As Double
        Return 10 * Math.Log10(Watt / 0.001)
    End Function

    Public ReadOnly Property PCLToNominal(ByVal PCL As Integer, ByVal FrequencyBand As EFrequencyBand) As Double Implements IGSMMethods.PCLToNominal
        Get
            Return MyPCLToNominal(PCL, FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Maps a power control level to nominal output in dBm, with one table for the grouped low
    ''' bands and separate ones for DCS1800 and PCS1900. PCLs outside PCLLowerLimit..PCLUpperLimit
    ''' give NaN, and a band matched by none of these keeps the initial NaN.
    ''' </summary>
    Private ReadOnly Property MyPCLToNominal(ByVal PCL As Integer, ByVal FrequencyBand As EFrequencyBand) As Double
        Get
            Dim ReturnValue As Double = Double.NaN

            If PCL < PCLLowerLimit Or PCL > PCLUpperLimit Then 'Invalid PCL
                ReturnValue = Double.NaN

            ElseIf _
            MyIsGSM400(FrequencyBand) Or _
            MyIsGSM900(FrequencyBand) Or _
            MyIsGSM700(FrequencyBand) Or _
            MyIsGSM850(FrequencyBand) Then

                ' Low-band table: PCL 0–2 are capped at 39 dBm, 3–18 fall 2 dB per step from 37
                ' dBm (PCL 5 → 33, PCL 18 → 7), and 19–31 stay at 5 dBm.
                Select Case PCL
                    Case 0 To 2 'MS Only
                        ReturnValue = 39
                    Case 19 To PCLUpperLimit 'MS Only
                        ReturnValue = 5
                    Case Else
                        ReturnValue = 43 - CInt(PCL) * 2
                End Select

            Else

                Select Case FrequencyBand
                    Case EFrequencyBand.DCS1800
                        ' DCS1800: PCL 0–14 give 30 − 2·PCL (0 → 30, 14 → 2), 15–28 give 0 dBm,
                        ' and 29–31 rise above 30 by 94 − 2·PCL (29 → 36, 30 → 34, 31 → 32).
                        Select Case PCL
                            Case 15 To 28 'MS Only
                                ReturnValue = 0
                            Case 29 To PCLUpperLimit
                                ReturnValue = 94 - CInt(PCL) * 2
                            Case Else
                                ReturnValue = 30 - CInt(PCL) * 2
                        End Select

                    Case EFrequencyBand.PCS1900
                        ' PCS1900 uses the same formulas but returns NaN for 16–29; 15 still gives
                        ' 30 − 30 = 0 dBm, and 30–31 give 34 and 32 dBm.
                        Select Case PCL
                            Case 22 To 29, 16 To 21 'MS Only
                                ReturnValue = Double.NaN
                            Case 30 To PCLUpperLimit
                                ReturnValue = 94 - CInt(PCL) * 2
                            Case Else
                                ReturnValue = 30 - CInt(PCL) * 2
                        End Select

                End Select
            End If

            Return CDbl(ReturnValue)
        End Get
    End Property

    Public ReadOnly Property NominalToPCL(ByVal CarrierPower As Double, ByVal FrequencyBand As EFrequencyBand) As Integer Implements IGSMMethods.NominalToPCL
        Get
            Return MyNominalToPCL(CarrierPower, FrequencyBand)
        End Get
    End Property
    ''' <summary>
    ''' Inverse of MyPCLToNominal by brute force: tries every PCL from 0 to 31 and keeps the one
    ''' whose nominal level is closest to CarrierPower. The strict &lt; keeps the lowest PCL on
    ''' ties: in GSM900, 39 dBm gives PCL 0 rather than 1 or 2, and 34 dBm (1 dB from both PCL 4 and
    ''' PCL 5) gives 4.
    ''' </summary>
    Private ReadOnly Property MyNominalToPCL(ByVal CarrierPower As Double, ByVal FrequencyBand As EFrequencyBand) As Integer
        Get
            Dim x As Short
            Dim y As Double
            Dim RetValue As Short = -1
            ' Starting at Double.MaxValue lets the first numeric candidate win. A NaN table entry
            ' makes the difference NaN, which fails the < test, so undefined PCLs are skipped; a
            ' NaN CarrierPower leaves RetValue at -1.
            Dim retPCLToDbmValue As Double = Double.MaxValue
            For x = PCLLowerLimit To PCLUpperLimit
                y = MyPCLToNominal(x, FrequencyBand)
                If Math.Abs(CarrierPower - y) < retPCLToDbmValue Then
                    RetValue = x
                    retPCLToDbmValue = Math.Abs(CarrierPower - y)
                End If
            Next
            Return RetValue
        End Get
    End Property

    Public ReadOnly Property PCLTolerance(ByVal PCL As Integer, ByVal FrequencyBand As EFrequencyBand, ByVal PowerClass As EPowerClass, ByVal Conditions As EConditions) As Double Implements IGSMMethods.PCLTolerance
        Get
            Return MyPCLTolerance(PCL, FrequencyBand, PowerClass, Conditions)
        End Get
    End Property
    ''' <summary>
    ''' Tolerance in dB for a PCL from a band-specific table; NORMAL conditions take the first value
    ''' and any other condition the second, wider one. PCLs outside 0–31 return NaN in the first two
    ''' tables and in PCS1900's 16–29, and bands with no case, TGSM380 and TGSM810 among them,
    ''' return NaN through Case Else.
    ''' </summary>
    Private ReadOnly Property MyPCLTolerance(ByVal PCL As Integer, ByVal FrequencyBand As EFrequencyBand, ByVal PowerClass As EPowerClass, ByVal Conditions As EConditions) As Double
        Get
            Dim ReturnValue As Double
            Select Case FrequencyBand
                Case EFrequencyBand.TGSM410, EFrequencyBand.GSM450, EFrequencyBand.GSM480, EFrequencyBand.GSM710, EFrequencyBand.GSM750, _
                     EFrequencyBand.GSM850, EFrequencyBand.PGSM900, EFrequencyBand.EGSM900, EFrequencyBand.RGSM900, EFrequencyBand.TGSM900
                    Select Case PCL
                        Case 0, 1, 2
                            ' IIf returns Object, so each value is converted to Double on
                            ' assignment; both branches are constants, so evaluating both has no
                            ' side effects.
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 2, 2.5)
                        Case 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 3, 4)
                        Case 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27, 28, 29, 30, 31
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 5, 6)
                        Case Else : Return Double.NaN
                    End Select

                Case EFrequencyBand.DCS1800
                    Select Case PCL
                        ' PCL 29 has the tightest DCS1800 tolerance. Example: PCL 10 gives 4 dB
                        ' under NORMAL and 5 dB otherwise.
                        Case 29
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 2, 2.5)
                        Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 30, 31
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 3, 4)
                        Case 9, 10, 11, 12, 13
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 4, 5)
                        Case 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27, 28
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 5, 6)
                        Case Else : Return Double.NaN
                    End Select

                Case EFrequencyBand.PCS1900
                    Select Case PCL
                        ' PCS1900 returns NaN for PCL 16–29, the same range for which
                        ' MyPCLToNominal gives NaN in this band.
                        Case 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27, 28, 29 : Return Double.NaN
                        Case 30, 31
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 2, 2.5)
                        Case 0, 3
                            ' PCS1900 PCL 0 and 3 are the only entries that depend on the power
                            ' class: MS1 and MS2 get 2/2.5 dB and every other class 3/4 dB.
                            Select Case PowerClass
                                Case EPowerClass.MS1, EPowerClass.MS2
                                    ReturnValue = IIf(Conditions = EConditions.NORMAL, 2, 2.5)
                                Case Else
                                    ReturnValue = IIf(Conditions = EConditions.NORMAL, 3, 4)
                            End Select
                        Case 1, 2, 4, 5, 6, 7, 8
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 3, 4)
                        Case 9, 10, 11, 12, 13
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 4, 5)
                        Case 14, 15
                            ReturnValue = IIf(Conditions = EConditions.NORMAL, 5, 6)
                    End Select

                Case Else
                    Return Double.NaN

            End Select

            Return CDbl(ReturnValue)
        End Get
    End Property

    Public ReadOnly Property PowerClassesOfDeviceType(ByVal DeviceType As EDeviceType) As EPowerClass() Implements IGSMMethods.PowerClassesOfDeviceType
        Get
            Return MyPowerClassesOfDeviceType(DeviceType)
        End Get
    End Property
    ''' <summary>
    ''' Returns a newly allocated array on each call, so callers may modify it; an unlisted device
    ''' type gets an empty array, not Nothing.
    ''' </summary>
    Private ReadOnly Property MyPowerClassesOfDeviceType(ByVal DeviceType As EDeviceType) As EPowerClass()
        Get
            Select Case DeviceType
                Case EDeviceType.BTSNORMAL : Return New EPowerClass() {EPowerClass.BS1, EPowerClass.BS2, EPowerClass.BS3, EPowerClass.BS4, EPowerClass.BS5, EPowerClass.BS6, EPowerClass.BS7, EPowerClass.BS8}
                Case EDeviceType.BTSMICRO : Return New EPowerClass() {EPowerClass.BSM1, EPowerClass.BSM2, EPowerClass.BSM3}
                Case EDeviceType.BTSPICO : Return New EPowerClass() {EPowerClass.BSP1}
                Case EDeviceType.MSNORMAL, EDeviceType.MSSMALL : Return New EPowerClass() {EPowerClass.MS1, EPowerClass.MS2, EPowerClass.MS3, EPowerClass.MS4, EPowerClass.MS5, EPowerClass.MSE1, EPowerClass.MSE2, EPowerClass.MSE3}
                Case Else : Return New EPowerClass() {}
            End Select
        End Get
    End Property

#End Region 'Powerlevels

#Region "Precalc Frequency Band Matrix"

    ''' <summary>
    ''' Builds each band's inclusive channel list with LinArray. EGSM900 and RGSM900 put their upper
    ''' block (975–1023 or 955–1023) before 0–124, giving 174 and 194 channels. PGSM900 starts at 1,
    ''' so it has 124 channels, and DCS1800 has 885 − 512 + 1 = 374. A band without a case returns
    ''' an empty array.
    ''' </summary>
    Private ReadOnly Property PrecalcARFCNList(ByVal FrequencyBand As EFrequencyBand) As Integer()
        Get
            Dim Channels As New List(Of Integer)
            Select Case FrequencyBand
                ' The offset-based bands start at ARFCNOffset so their lists agree with
                ' MyARFCNFirst; TGSM380 spans 49 channels, from the offset to offset + 48.
                Case EFrequencyBand.TGSM380 : Channels.AddRange(LinArray(ARFCNOffset, ARFCNOffset + 48))
                Case EFrequencyBand.TGSM410 : Channels.AddRange(LinArray(ARFCNOffset, ARFCNOffset + 48))
                Case EFrequencyBand.TGSM810 : Channels.AddRange(LinArray(ARFCNOffset, ARFCNOffset + 75)) 'TETRA820,TETRA870
                Case EFrequencyBand.GSM710 : Channels.AddRange(LinArray(ARFCNOffset, ARFCNOffset + 90))
                Case EFrequencyBand.TGSM900 : Channels.AddRange(LinArray(ARFCNOffset, ARFCNOffset + 28))
                Case EFrequencyBand.PGSM900 : Channels.AddRange(LinArray(1, 124))
                Case EFrequencyBand.EGSM900 : Channels.AddRange(LinArray(975, 1023)) : Channels.AddRange(LinArray(0, 124))
                Case EFrequencyBand.RGSM900 : Channels.AddRange(LinArray(955, 1023)) : Channels.AddRange(LinArray(0, 124))
                Case EFrequencyBand.DCS1800 : Channels.AddRange(LinArray(512, 885))
                Case EFrequencyBand.PCS1900 : Channels.AddRange(LinArray(512, 810))
                Case EFrequencyBand.GSM450 : Channels.AddRange(LinArray(259, 293))
                Case EFrequencyBand.GSM480 : Channels.AddRange(LinArray(306, 340))
                Case EFrequencyBand.GSM850 : Channels.AddRange(LinArray(128, 251))
                Case EFrequencyBand.GSM750 : Channels.AddRange(LinArray(438, 511))
            End Select
            Return Channels.ToArray
        End Get
    End Property

#End Region 'Precalc Frequency Band Matrix

#Region "Internal Methods"

    ''' <summary>
    ''' Single place that picks between the two symbol durations; every timing property built on
    ''' symbol counts multiplies by its result.
    ''' </summary>
    Private ReadOnly Property IntSymbolDuration(ByVal BurstType As EBurstType) As Double
        Get
            If BurstType = EBurstType.HIGHERSYMBOLRATE Or BurstType = EBurstType.ALLDATAHSR Then
                Return SymbolDurationHSR
            Else
                Return SymbolDurationNSR
            End If
        End Get
    End Property

    ''' <summary>
    ''' Routes through MyChannelSpacing, so a per-band spacing would only need to change there.
    ''' </summary>
    Private ReadOnly Property IntChannelSpacing(ByVal FrequencyBand As EFrequencyBand) As Double
        Get
            Return MyChannelSpacing(FrequencyBand)
        End Get
    End Property

    ''' <summary>
    ''' Uplink frequency in hertz of each band's base channel, the one MyARFCNFirst returns for it;
    ''' for example 890.0 MHz for PGSM900, EGSM900 and RGSM900 at channel 0.
    ''' </summary>
    Private ReadOnly Property IntUplinkStartFrequency(ByVal FrequencyBand As EFrequencyBand) As Double
        Get
            Select Case FrequencyBand
                Case EFrequencyBand.TGSM380 : Return 380200000.0 'Double
                Case EFrequencyBand.TGSM410 : Return 410200000.0 'Double
                Case EFrequencyBand.GSM450 : Return 450600000.0 'Double
                Case EFrequencyBand.GSM480 : Return 479000000.0 'Double
                Case EFrequencyBand.GSM710 : Return 698200000.0 'Double
                Case EFrequencyBand.GSM750 : Return 747200000.0 'Double
                Case EFrequencyBand.TGSM810 : Return 806200000.0 'Double
                Case EFrequencyBand.GSM850 : Return 824200000.0 'Double
                Case EFrequencyBand.PGSM900 : Return 890000000.0 'Double
                Case EFrequencyBand.EGSM900 : Return 890000000.0 'Double
                Case EFrequencyBand.RGSM900 : Return 890000000.0 'Double
                Case EFrequencyBand.TGSM900 : Return 870400000.0 'Double
                Case EFrequencyBand.DCS1800 : Return 1710200000.0 'Double
                Case EFrequencyBand.PCS1900 : Return 1850200000.0 'Double
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns FirstValue..LastValue inclusive. VB array declarations give the upper index, so Dim
    ''' a(LastValue − FirstValue) has LastValue − FirstValue + 1 elements; LinArray(259, 293) holds
    ''' 35 values and equal bounds give one.
    ''' </summary>
    Private Function LinArray(ByVal FirstValue As Integer, ByVal LastValue As Integer) As Integer()
        Dim a(LastValue - FirstValue) As Integer
        For i As Integer = 0 To a.GetUpperBound(0)
            a(i) = FirstValue + i
        Next
        Return a
    End Function

#End Region 'Internal Methods

End Class 'CGSMMethods

End Namespace 'VelreFen.GSMPlusPlusTypes.GSMMethods
