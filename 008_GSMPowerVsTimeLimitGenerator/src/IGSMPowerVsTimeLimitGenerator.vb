Imports System.Runtime.InteropServices
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports VelreFen.GSMPlusPlusTypes.GSMStructure

''' <summary>
''' Calculator for power vs. time using a combination of symbolic and numeric processing.  
''' </summary>
Public Interface IGSMPowerVsTimeLimitGenerator

    ''' <summary>
    ''' Carry out power calculations (carried out numerically)
    ''' </summary>
    ''' <param name="FrameConfiguration">Conveys number of bursts and frame number</param>
    ''' <param name="FrequencyBand">Conveys the lower limit of the frequency grid</param>
    ''' <param name="DeviceType">Conveys the current modulation GSM400, GSM900...</param>
    ''' <param name="MeasureSlot">Conveys the slot being measured</param>
    ''' <param name="TimeAtFrameStart">Time offset with respect to frame start of MaskLimits to be created (assumed 0.0)</param>
    ''' <param name="UpperLimitLine">Upper Limit Line</param>
    ''' <param name="LowerLimitLine">Lower Limit Line</param>
    ''' <param name="LimitSegments">Limit Segments</param>
    ''' <remarks>This is the main routine which handles all cases</remarks>
    Sub Calculate(<[In]> ByVal FrameConfiguration As SFrameConfiguration, <[In]> ByVal FrequencyBand As EFrequencyBand, <[In]> ByVal DeviceType As EDeviceType, <[In]> ByVal MeasureSlot As Integer, <[In]> ByVal TimeAtFrameStart As Single, <[In]> ByVal SlotPowers() As Single, <[In]> ByVal SlotStartTimes() As Single, <Out()> ByRef UpperLimitLine As SLimitLine, <Out()> ByRef LowerLimitLine As SLimitLine, <Out()> ByRef LimitSegments() As SLimitSegment)
End Interface
