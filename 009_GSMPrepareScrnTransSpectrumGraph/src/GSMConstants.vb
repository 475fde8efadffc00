' Holds the fixed sample rate, sweep point count, frequency window and bandwidth values, and maps
' input impedance settings to ohms for the graph code's power conversion.
Imports VelreFen.GSMPlusPlusTypes.GSMEnum

Class GSMConstants
    ''' <summary>
    ''' 13 MHz divided by 8 gives 1,625,000; multiplied by the oversampling factor, it is the span
    ''' over which trace bins are spread.
    ''' </summary>
    Public Const BaseSRate As Single = 13 * 1000 * 1000 / 8   '1.625MHz
    Public Const FSPSweepPoints As Integer = 512

    ''' <summary>
    ''' Half-width of the displayed window; the cut uses twice this value.
    ''' </summary>
    Public Const FreqAxisOuterLimits As Double = 1.8 * 1000 * 1000

    Public Const ModRBW_30k As Double = 30000
    Public Const ModRBW_100k As Double = 100000
    Public Const TransRBW As Double = 30000

    Public Const TransSweepCount As Integer = 200

    Public Const ModSweepCountForStdDefine50 As Integer = 50
    Public Const ModSweepCountForStdDefine200 As Integer = 200

    Public Shared Function Impedance() As Double
        Return 50
    End Function

    Public Shared Function Impedance(ByVal ImpedanceValue As EInputImpedance) As Double
        Select Case ImpedanceValue
            Case EInputImpedance.Zhighvol
                Return 1000
            Case EInputImpedance.Zopen
                Return 1000 * 1000
            Case EInputImpedance.Zfifty
                Return 50
            Case EInputImpedance.Zseventyfive
                Return 75
            Case Else
                ' Any setting not listed falls back to 50, the same value as the parameterless
                ' overload.
                Return 50 'default
        End Select
    End Function

End Class
