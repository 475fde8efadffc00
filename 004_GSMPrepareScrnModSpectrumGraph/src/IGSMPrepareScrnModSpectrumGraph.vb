Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure


''' <summary>Interface for the preparation of a screen representation for Modulation and Transient measurement</summary>
Public Interface IGSMPrepareScrnModSpectrumGraph

    ''' <summary>Prepares the screen representation of modulation spectrum measurement traces</summary>
    ''' <param name="FrequencyBand">Input: Mobile frequency band</param>
    ''' <param name="DeviceType">Input: GSM system device type</param>
    ''' <param name="PowerClass">Input: GPRS Power class</param>
    ''' <param name="FrameConfiguration">Input: Frame configuration containing modulation setting for slots</param>
    ''' <param name="MultiCarrierConfig">Input: Multicarrier handling</param>
    ''' <param name="ModSpectrumRefPower">Input: Reference power used for DSP</param>
    ''' <param name="ModSpectrumTraceCurrent">Input: Current trace</param>
    ''' <param name="ModSpectrumTraceAverage">Input: Average trace</param>
    ''' <param name="ReferenceLevel">Input: Reference level setting</param>
    ''' <param name="ExternalAttenuation">Input: External attenuation</param>
    ''' <param name="ScrnModSpectrumFreqDom">Output: Screen representation</param>
    Sub Calculate( _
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

End Interface
