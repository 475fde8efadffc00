' Declares the contract for producing a transient spectrum list: band, device, power class, frame
' and slot settings, limit switches, measured spectra, attenuation and impedance go in, and one
' filled list comes out.
Imports System

Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure

Public Interface IGSMPrepareScrnTransSpectrumList
    ''' <summary>
    ''' Every input is marked In, and the result is returned through the ByRef argument marked Out.
    ''' Each offset array must match its power array in length, otherwise the implementation returns
    ''' only an initialized list.
    ''' </summary>
    Sub Calculate(<System.Runtime.InteropServices.In()> ByVal FrequencyBand As EFrequencyBand, _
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
                  <System.Runtime.InteropServices.Out()> ByRef ScrnTransSpectrumList As SScrnModAndTransSpectrumList)
End Interface
