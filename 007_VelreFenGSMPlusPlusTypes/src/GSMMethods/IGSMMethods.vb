Namespace GSMMethods

''' <summary>
''' GSM timing, band and power arithmetic (seconds, hertz, dBm), as CGSMMethods computes it.
''' </summary>
Public Interface IGSMMethods

    ''' <summary>
    ''' Timing results are in seconds. An alias burst type is the same value as its member, so
    ''' SymbolDuration(EBurstType.Extended) is the same call as
    ''' SymbolDuration(EBurstType.HIGHERSYMBOLRATE).
    ''' </summary>
    ReadOnly Property SymbolDuration(ByVal BurstType As GSMEnum.EBurstType) As Double
    ReadOnly Property MidOfMidambleOffset(ByVal BurstType As GSMEnum.EBurstType) As Double
    ReadOnly Property MidambleEnd(ByVal BurstType As GSMEnum.EBurstType) As Double
    ReadOnly Property ActivePartDuration(ByVal BurstType As GSMEnum.EBurstType) As Double
    ReadOnly Property UsefulPartDuration(ByVal BurstType As GSMEnum.EBurstType) As Double
    ''' <summary>
    ''' BurstDuration and GuardDuration also depend on the slot length choice (EQUAL, LONG or
    ''' SHORT); the other timing properties take only the burst type.
    ''' </summary>
    ReadOnly Property BurstDuration(ByVal BurstType As GSMEnum.EBurstType, ByVal TimeslotLengths As GSMEnum.ETimeslotLengths) As Double
    ReadOnly Property GuardDuration(ByVal BurstType As GSMEnum.EBurstType, ByVal TimeslotLengths As GSMEnum.ETimeslotLengths) As Double
    ReadOnly Property FrameDuration() As Double
    ''' <summary>
    ''' Band properties are keyed by the fourteen EFrequencyBand values, which have no aliases;
    ''' frequencies and spacings are in hertz.
    ''' </summary>
    ReadOnly Property ARFCNFirst(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Integer
    ReadOnly Property ARFCNList(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Integer()
    ReadOnly Property StartFrequency(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Double
    ReadOnly Property ChannelSpacing(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Double
    ReadOnly Property UplinkFrequencyOffset(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Double
    ''' <summary>
    ''' LinkDirection selects the uplink or the downlink side. FrequencyToARFCN takes the same
    ''' direction and band and returns an Integer channel number.
    ''' </summary>
    ReadOnly Property ARFCNToFrequency(ByVal ARFCN As Integer, ByVal LinkDirection As GSMEnum.ELinkDirection, ByVal FrequencyBand As GSMEnum.EFrequencyBand, ByVal OnlyValidChannels As Boolean) As Double
    ReadOnly Property FrequencyToARFCN(ByVal CenterFrequency As Double, ByVal LinkDirection As GSMEnum.ELinkDirection, ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Integer
    ReadOnly Property ARFCNValid(ByVal ARFCN As Integer, ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Boolean
    ''' <summary>
    ''' The result is one of the two ELinkDirection values, so aliases such as TX or FORWARD_LINK
    ''' compare equal to it.
    ''' </summary>
    ReadOnly Property GetLinkDirection(ByVal DeviceType As GSMEnum.EDeviceType) As GSMEnum.ELinkDirection
    ''' <summary>
    ''' The PC_ aliases are the BSM and BSP values, so IsMicro(EPowerClass.PC_5) is the same call as
    ''' IsMicro(EPowerClass.BSM1).
    ''' </summary>
    ReadOnly Property IsNormal(ByVal PowerClass As GSMEnum.EPowerClass) As Boolean
    ReadOnly Property IsMicro(ByVal PowerClass As GSMEnum.EPowerClass) As Boolean
    ReadOnly Property IsPico(ByVal PowerClass As GSMEnum.EPowerClass) As Boolean
    ReadOnly Property IsGSM400(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Boolean
    ReadOnly Property IsGSM700(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Boolean
    ReadOnly Property IsGSM850(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Boolean
    ReadOnly Property IsGSM900(ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Boolean
    ''' <summary>
    ''' The slot's PCL of -1 means the level comes from measured power, and DynamicPCL counts 2 dB
    ''' steps, so 3 steps is 6 dB. The result is in dBm.
    ''' </summary>
    ReadOnly Property GetBurstPower(ByVal FrequencyBand As GSMEnum.EFrequencyBand, ByVal DeviceType As GSMEnum.EDeviceType, ByVal PowerClass As GSMEnum.EPowerClass, ByVal StaticPCL As Integer, ByVal Slot As GSMStructure.SBurstParameters) As Double
    ReadOnly Property MaxNomOutput(ByVal FrequencyBand As GSMEnum.EFrequencyBand, ByVal PowerClass As GSMEnum.EPowerClass, ByVal Modulation As GSMEnum.EModulation) As Double
    ''' <summary>
    ''' PCLToNominal and NominalToPCL convert, within one band, between a power control level and a
    ''' nominal power in dBm.
    ''' </summary>
    ReadOnly Property PCLToNominal(ByVal PCL As Integer, ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Double
    ReadOnly Property NominalToPCL(ByVal CarrierPower As Double, ByVal FrequencyBand As GSMEnum.EFrequencyBand) As Integer
    ReadOnly Property PCLTolerance(ByVal PCL As Integer, ByVal FrequencyBand As GSMEnum.EFrequencyBand, ByVal PowerClass As GSMEnum.EPowerClass, ByVal Conditions As GSMEnum.EConditions) As Double
    ReadOnly Property PowerClassesOfDeviceType(ByVal DeviceType As GSMEnum.EDeviceType) As GSMEnum.EPowerClass()

End Interface

End Namespace
