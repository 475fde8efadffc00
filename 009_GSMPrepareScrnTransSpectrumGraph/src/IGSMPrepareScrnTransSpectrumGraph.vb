' Sets the contract for preparing the spectrum graph. A single Calculate call takes band, device,
' power class, frame and carrier setup, limit switches, reference power, oversampling factor,
' display mode, two traces in mW, reference level, attenuation and input impedance. It writes
' everything into one output structure: cut traces, x axis, upper limit line, pass flags and grid.
' The In and Out attributes mark the data direction, and the output is passed ByRef so that the
' call replaces it as a whole.
Imports System.Runtime.InteropServices
Imports VelreFen.GSMPlusPlusTypes.GSMStructure
Imports VelreFen.GSMPlusPlusTypes.GSMEnum

Public Interface IGSMPrepareScrnTransSpectrumGraph

    ''' <summary>
    ''' Both traces are expected to be valid vectors; the shown implementation gives only the
    ''' initialised output when either one fails validation.
    ''' </summary>
    Sub Calculate( _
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
                  )

End Interface
