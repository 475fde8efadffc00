Imports VelreFen.GSMPlusPlusTypes.GSMEnum

''' <summary>
''' Collects the GSM Constants for project GSMPlusPlus
''' </summary>
Class GSMConstants

	''' <summary>
	''' Base sampling rate
	''' </summary>
	Public Const BaseSRate As Single = 1.625E+06F '= 1.625 e06

	'The below constants are nicer places for the following data. 
	'Helps to avoid the hard coded constants everywhere! 

	Public Const FSPSweepPoints As Integer = 512
	Public Const FreqAxisOuterLimits As Double = 1.8E+06
	Public Const ModRBW_30k As Double = 30000
	Public Const ModRBW_100k As Double = 100000
	''' <summary>
	''' Same value as ModRBW_30k but kept separate, so this bandwidth can change without touching
	''' the modulation ones.
	''' </summary>
	Public Const TransRBW As Double = 30000
	Public Const TransSweepCount As Integer = 200
	''' <summary>
	''' The count is part of the name, so change both together.
	''' </summary>
	Public Const ModSweepCountForStdDefine50 As Integer = 50
	Public Const ModSweepCountForStdDefine200 As Integer = 200

	''' <summary>
	''' Returns the GSM Constant input impedance
	''' </summary>
	''' <remarks>This function will be phased out for BB60</remarks>
	Public Shared Function Impedance() As Double
		Const InputImpedance As Double = 50.0
		Return InputImpedance
	End Function

	''' <summary>
	''' This function will replace "Impedance" for backcompatibility
	''' </summary>
	''' <param name="ImpedanceValue">value from enum EInputImpedance</param>
	''' <returns>Returns Impedance for specific constants</returns>
    Public Shared Function Impedance(ByVal ImpedanceValue As EInputImpedance) As Double
        Select Case ImpedanceValue
            Case EInputImpedance.G1K
                Return 1000
            Case EInputImpedance.G1M
                Return 1000000
            Case EInputImpedance.G50
                Return 50
            Case EInputImpedance.G75
                Return 75
            ' Unknown or unset values fall back to the same 50 that the parameterless overload
            ' returns, so moving callers to this overload keeps their result.
            Case Else
                'Default at 50 if not set
                Return 50
        End Select
    End Function

End Class
