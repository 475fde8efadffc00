Imports VelreFen.GSMPlusPlusTypes
Imports VelreFen.GSMPlusPlusTypes.GSMMethods
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure

''' <summary>
''' Interface for GSM Modulation Spectrum Limit generator algorithms
''' </summary>
Public Interface IGSMModSpectrumLimitGenerator
    ''' <summary>
    ''' calculates limit values for spectrum due to modulation
    ''' </summary>
    ''' <param name="FrequencyBand">frequency band</param>
    ''' <param name="DeviceType">device type (MS, BTS)</param>
    ''' <param name="PowerClass">power class</param>
    ''' <param name="MultiCarrierConfig">multi carrier configuration</param>
    ''' <param name="FrameConfiguration">frame configuration</param>
    ''' <param name="MeasureSlot">slot index (1..7)</param>
    ''' <param name="SlotPower">measured slot power in dBm</param>
    ''' <param name="SortList">sort list ascending by SModTransSpectrumAtom.FrequencyOffset</param>
    ''' <param name="AvgCountForStdDefine50">sweep count used where the standard defines 50 averages</param>
    ''' <param name="AvgCountForStdDefine200">sweep count used where the standard defines 200 averages</param>
    ''' <param name="RangeLimitTo1800kHz">drop the limit values above 1800 kHz offset</param>
    ''' <param name="EnableLeftLimit">enable or disable limit values at left (negative) frequency offset</param>
    ''' <param name="EnableRightLimit">enable or disable limit values at right (positive) frequency offset</param>
    ''' <param name="MeasurementPointsList">list of measurement points</param>
    Sub Calculate(<System.Runtime.InteropServices.In()> ByVal FrequencyBand As EFrequencyBand, <System.Runtime.InteropServices.In()> ByVal DeviceType As EDeviceType, <System.Runtime.InteropServices.In()> ByVal PowerClass As EPowerClass, <System.Runtime.InteropServices.In()> ByVal MultiCarrierConfig As SMultiCarrierConfig, <System.Runtime.InteropServices.In()> ByVal FrameConfiguration As SFrameConfiguration, <System.Runtime.InteropServices.In()> ByVal MeasureSlot As Int32, <System.Runtime.InteropServices.In()> ByVal SlotPower As Single, <System.Runtime.InteropServices.In()> ByVal SortList As Boolean, <System.Runtime.InteropServices.In()> ByVal AvgCountForStdDefine50 As Int32, <System.Runtime.InteropServices.In()> ByVal AvgCountForStdDefine200 As Int32, <System.Runtime.InteropServices.In()> ByVal RangeLimitTo1800kHz As Boolean, <System.Runtime.InteropServices.In()> ByVal EnableLeftLimit As Boolean, <System.Runtime.InteropServices.In()> ByVal EnableRightLimit As Boolean, <System.Runtime.InteropServices.Out()> ByRef MeasurementPointsList() As SModTransSpectrumAtom)

End Interface
