Option Strict On
Option Explicit On

Imports VelreFen.GSMPlusPlusTypes

''' <summary>
''' Collectes all constants used in the lib
''' </summary>
''' <remarks></remarks>
Class GSMConstants
    Public Const BaseSRate As Single = 1625000.0!
    Public Const FSPSweepPoints As Integer = 512

    'Define the opt. value for the freq axe# --> always +-FreqAxisOuterLimits! 
    '(must be bigger than the max value to generate 
    'all spurious
    Public Const FreqAxisOuterLimits As Double = 1800000.0#

    'RBW
    Public Const ModRBW_30k As Double = 30000.0#
    Public Const ModRBW_100k As Double = 100000.0#
    Public Const TransRBW As Double = 30000.0#

    'Sweep Counts
    Public Const TransSweepCount As Integer = 200
    Public Const ModSweepCountForStdDefine50 As Integer = 50
    Public Const ModSweepCountForStdDefine200 As Integer = 200

    'Impedance
    Public Shared Overloads Function Impedance() As Double

        ' Default input impedance in ohms, the same value the enum overload returns for unlisted
        ' members.
        Return 50


    End Function
    ''' <summary>
    ''' Maps the impedance setting to ohms; any value not listed falls back to 50.
    ''' </summary>
    Public Shared Overloads Function Impedance(ByVal ImpedanceValue As GSMEnum.EInputImpedance) As Double

        Select Case ImpedanceValue
            Case GSMEnum.EInputImpedance.k1
                Return 1000
            Case GSMEnum.EInputImpedance.M1
                Return 1000000
            Case GSMEnum.EInputImpedance.R50
                Return 50
            Case GSMEnum.EInputImpedance.R75
                Return 75
            Case Else

                Return 50

        End Select


    End Function


End Class
