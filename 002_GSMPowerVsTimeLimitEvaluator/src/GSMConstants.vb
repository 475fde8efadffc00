Imports VelreFen.GSMPlusPlusTypes.GSMEnum

Friend Class GSMConstants

    ' Max 1 MHz, and min on demodulation side is 1.x 
    ' with 7 points down to both sides...
    Public Const BaseSRate As Single = 1625000.0F ' in Hz


    ' General FSP sweep
    Public Const FSPSweepPoints As Integer = 512
    Public Const FreqAxisOuterLimits As Double = +1800000  ' in Hz
    Public Const ModRBW_30k As Double = 30 * 1000  ' in Hz
    Public Const ModRBW_100k As Double = 100 * 1000  ' in Hz
    Public Const TransRBW As Double = 30 * 1000  ' in Hz
    Public Const TransSweepCount As Integer = 200       ' Count for one sweep for Transient
    Public Const ModSweepCountForStdDefine50 As Integer = 50 'For Modulation standard
    Public Const ModSweepCountForStdDefine200 As Integer = 200  'For Reference band Mod spectrum

    ''' <summary>
    ''' Always 50 ohms, the same result the overload below gives for I50Ohm or an unlisted value.
    ''' </summary>
    Public Shared Function Impedance() As Double
        Return 50
    End Function

    ''' <summary>
    ''' Converts the input impedance setting to ohms, e.g. I1MOhm gives 1000000.
    ''' </summary>
    Public Shared Function Impedance(ByVal ImpedanceValue As EInputImpedance) As Double

        Select Case ImpedanceValue
            Case EInputImpedance.I1kOhm
                Return 1000
            Case EInputImpedance.I1MOhm
                Return 1000000
            Case EInputImpedance.I50Ohm
                Return 50
            Case EInputImpedance.I75Ohm
                Return 75
            Case Else
                ' Any unlisted enum value falls back to 50 ohms, matching the parameterless
                ' overload.
                Return 50 ' Default
        End Select

    End Function

End Class
