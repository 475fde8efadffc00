''' <summary>Class containing GSM system related constants</summary>
Friend Class GSMConstants
    ''' <summary>
    ''' Multiplied by OvMultiplier to give the sample rate of the incoming traces.
    ''' </summary>
    Public Const BaseSRate As Single = 1.625 * 1000 * 1000 '1.625MHz
    ''' <summary>
    ''' Length of both traces after resampling in Fsp compatible mode.
    ''' </summary>
    Public Const FSPSweepPoints As Integer = 512  'Points of FSP sweep
    ''' <summary>
    ''' Same +-1.8 MHz span used for cutting the traces and for the grid limits.
    ''' </summary>
    Public Const FreqAxisOuterLimits As Double = 1.8 * 1000 * 1000  'Start and stop frequency offsets for modulation and transient measurement
    Public Const ModRBW_30k As Double = 30 * 1000 'The modulation spectrum limit mask is defined for trace aquired with 30kHz RBW (one of two masks, depending on Measurement Phase
    Public Const ModRBW_100k As Double = 100 * 1000
    Public Const TransRBW As Double = 30 * 1000  '30kHz
    Public Const TransSweepCount As Integer = 200  '200 sweeps for power vs. time measurement
    Public Const ModSweepCountForStdDefine50 As Integer = 50  '50 sweeps for modulation and transient spectrum measurement
    Public Const ModSweepCountForStdDefine200 As Integer = 200  '200 sweeps for modulation and transient spectrum measurement

    ''' <summary>
    ''' Used when no input impedance is given.
    ''' </summary>
    Public Shared Function Impedance() As Double
        Return 50.0
    End Function

    Public Shared Function Impedance(ByVal ImpedanceValue As VelreFen.GSMPlusPlusTypes.GSMEnum.EInputImpedance) As Double
        Select Case ImpedanceValue
            Case VelreFen.GSMPlusPlusTypes.GSMEnum.EInputImpedance.Imp_1k : Return 1000.0
            Case VelreFen.GSMPlusPlusTypes.GSMEnum.EInputImpedance.Imp_1M : Return 1000.0 * 1000.0
            Case VelreFen.GSMPlusPlusTypes.GSMEnum.EInputImpedance.Imp_50 : Return 50.0
            Case VelreFen.GSMPlusPlusTypes.GSMEnum.EInputImpedance.Imp_75 : Return 75.0
            ' Any other enum value falls back to 50 ohm, the same as the parameterless overload.
            Case Else
                Return 50
        End Select
    End Function
End Class
