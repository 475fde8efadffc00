' Holds fixed GSM measurement constants and turns the input impedance setting into ohms for power
' conversion.
Imports System
Imports VelreFen.GSMPlusPlusTypes.GSMEnum

Friend Class GSMConstants
    ''' <summary>
    ''' Evaluates to 1625000.
    ''' </summary>
    Public Const BaseSRate As Single = 1.625 * 10 ^ 6
    Public Const FSPSweepPoints As Int32 = 512
    Public Const FreqAxisOuterLimits As Double = 1.8 * 10 ^ 6
    Public Const ModRBW_30k As Double = 30000
    Public Const ModRBW_100k As Double = 100000
    Public Const TransRBW As Double = 30000
    Public Const TransSweepCount As Int32 = 200

    Public Const ModSweepCountForStdDefine50 As Int32 = 50
    Public Const ModSweepCountForStdDefine200 As Int32 = 200

    ''' <summary>
    ''' The parameterless overload always returns the 50-ohm default.
    ''' </summary>
    Public Shared Function Impedance() As Double
        Return 50.0
    End Function

    Public Shared Function Impedance(ByVal ImpedanceValue As EInputImpedance) As Double
        Select Case ImpedanceValue
            Case EInputImpedance.Impedance_1kOhm
                Return 1000.0
            Case EInputImpedance.Impedance_1MOhm
                Return 1000000.0
            Case EInputImpedance.Impedance_50Ohm
                Return 50.0
            Case EInputImpedance.Impedance_75Ohm
                Return 75.0
            ' Any setting not listed here falls back to 50 ohms rather than raising an error.
            Case Else
                Return 50.0
        End Select
    End Function

End Class
