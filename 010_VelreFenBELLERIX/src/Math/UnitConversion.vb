' Converts between power and voltage units, and between ratio scales. ConvertPower passes every
' conversion through one value in watts: the first Select turns the input into watts, using the
' impedance (50 Ω unless given) for the voltage units. The second Select turns watts into the
' target unit, and the array overloads loop over the scalar one. The ratio functions work the same
' way through a linear power ratio. ConvertFromVoltageRatio instead treats its input as an
' amplitude ratio, so its dB uses 20·log10.
Imports System.ComponentModel

Namespace Math
    ''' <summary></summary>
    ''' <remarks>
    ''' In this namespace the following prefix should be used:
    ''' V = Voltage
    ''' P = Power
    ''' dB = dB, dBc
    ''' </remarks>
    Public Module UnitConversion
        ''' <summary>
        ''' The Description texts are display labels. The numeric values are what both Select Case
        ''' blocks in ConvertPower switch on.
        ''' </summary>
        Public Enum ePower
            <Description("dBm")> dBm = 0
            <Description("dBW")> dBW = 1
            <Description("Watt")> Watt = 2
            <Description("mW")> mW = 3
            <Description("dBVolt")> dBV = 4
            <Description("dBµV")> dBuV = 5
            <Description("Volt")> Volt = 6
            <Description("Volt²")> VoltSquare = 7
        End Enum
        ''' <summary>
        ''' Linear is the raw ratio. How dB and Percent derive from it depends on whether the
        ''' function treats the ratio as power or as amplitude.
        ''' </summary>
        Public Enum eLinear
            <Description("Linear")> Linear = 0
            <Description("dB")> dB = 1
            <Description("%")> Percent = 2
        End Enum

        ''' <summary>
        ''' The overloads without an impedance argument fix it at 50 Ω.
        ''' </summary>
        Public Function ConvertPower(ByVal Value As Double, ByVal FromUnit As ePower, ByVal ToUnit As ePower) As Double
            Return ConvertPower(Value, FromUnit, ToUnit, 50)
        End Function

        Public Function ConvertPower(ByVal Value() As Single, ByVal FromUnit As ePower, ByVal ToUnit As ePower) As Single()
            Return ConvertPower(Value, FromUnit, ToUnit, 50)
        End Function

        Public Function ConvertPower(ByVal Value() As Single, ByVal FromUnit As ePower, ByVal ToUnit As ePower, ByVal Imped As Double) As Single()
            Dim ResultVector(UBound(Value)) As Single
            Dim i As Integer
            For i = 0 To Value.GetUpperBound(0)
                ' Each Single is widened to Double for the scalar conversion, and the result is
                ' narrowed back into the Single array.
                ResultVector(i) = ConvertPower(Value(i), FromUnit, ToUnit, Imped)
            Next
            Return ResultVector
        End Function

        Public Function ConvertPower(ByVal Value() As Double, ByVal FromUnit As ePower, ByVal ToUnit As ePower) As Double()
            ' A Nothing array returns Nothing, whereas the ratio functions below return an empty
            ' array.
            If IsNothing(Value) Then Return Nothing
            Dim ResultVector(UBound(Value)) As Double
            Dim i As Integer
            For i = 0 To Value.GetUpperBound(0)
                ResultVector(i) = ConvertPower(Value(i), FromUnit, ToUnit, 50)
            Next
            Return ResultVector
        End Function

        ''' <summary>Power Conversion</summary>
        ''' <remarks>20040205</remarks>
        Public Function ConvertPower(ByVal Value As Double, ByVal FromUnit As ePower, ByVal ToUnit As ePower, ByVal Imped As Double) As Double
            Dim WorkSpace As Double
            Dim SignIsNegative As Boolean = False
            Dim SignValue As Double = 1
            ' NaN or infinite input skips both Select blocks and returns NaN.
            If Not Double.IsNaN(Value) And Not Double.IsInfinity(Value) Then
                Select Case FromUnit
                    ' Example: 0 dBm gives 10^((0-30)/10) = 0.001 W, and 1 V at 50 Ω gives 1·1/50
                    ' = 0.02 W.
                    Case ePower.dBm : WorkSpace = (System.Math.Pow(10, (Value - 30) / 10))
                    Case ePower.dBW : WorkSpace = (System.Math.Pow(10, (Value / 10)))
                    Case ePower.Watt : WorkSpace = System.Math.Abs(Value) : SignIsNegative = True
                    Case ePower.mW : WorkSpace = System.Math.Abs(Value) / 1000 : SignIsNegative = True
                    ' The dB voltage units are read as 10·log10 of a squared voltage, giving
                    ' 10^(Value/10)/Imped watts. The matching output cases apply
                    ' 10·log10(Imped·W), so a round trip returns the input.
                    Case ePower.dBV : WorkSpace = ((1 / Imped * System.Math.Pow(10, (Value / 10))))
                    Case ePower.dBuV : WorkSpace = ((1 / Imped * System.Math.Pow(10, ((Value - 120) / 10))))
                    Case ePower.Volt : WorkSpace = ((1 / Imped * (Value) * (Value))) : SignIsNegative = True
                    Case ePower.VoltSquare : WorkSpace = (1 / Imped * Value) : SignIsNegative = False
                End Select
                ' Ermittlung des Vorzeichens
                If WorkSpace = 0 Then WorkSpace = System.Double.Epsilon
                ' WorkSpace holds only a magnitude. The sign of a Watt, mW or Volt input is reapplied
                ' only to Watt, mW and Volt outputs. For example, -2 W gives 33.01 dBm but stays -2 W
                ' as Watt. VoltSquare and the log units carry no sign.
                If SignIsNegative And System.Math.Sign(Value) <> 0 Then SignValue = System.Math.Sign(Value)

                ' Zero power was raised to Double.Epsilon above so the logarithms stay finite: 0 W
                ' comes out near -3203 dBm rather than negative infinity. A FromUnit that matches
                ' no case also leaves WorkSpace at 0 and takes this path. A ToUnit that matches no
                ' case falls out of this Select, and the function returns 0.
                Select Case ToUnit
                    Case ePower.dBm : Return (10 * System.Math.Log(WorkSpace, 10) + 30)
                    Case ePower.dBW : Return (10 * System.Math.Log(WorkSpace, 10))
                    Case ePower.Watt : Return (WorkSpace * SignValue)
                    Case ePower.mW : Return (WorkSpace * 1000 * SignValue)
                    Case ePower.dBV : Return ((10 * System.Math.Log(Imped * WorkSpace, 10)))
                    Case ePower.dBuV : Return ((10 * System.Math.Log(Imped * WorkSpace, 10)) + 120)
                    ' Reverses P = V²/R. For example, 0.001 W at 50 Ω gives sqrt(0.05) ≈ 0.2236 V.
                    Case ePower.Volt : Return ((System.Math.Sqrt(WorkSpace * Imped)) * SignValue)
                    Case ePower.VoltSquare : Return (WorkSpace * Imped)
                End Select
            Else
                Return Double.NaN
            End If
        End Function

        ''' <summary>
        ''' Averages in the linear domain: each dBm value becomes volts at 50 Ω, the squares are
        ''' averaged, and the root goes back to dBm, so the impedance cancels out. For example, 0
        ''' dBm and 10 dBm are 1 mW and 10 mW, whose mean of 5.5 mW is about 7.40 dBm. An empty
        ''' array gives 0/0 = NaN, which comes back as NaN.
        ''' </summary>
        Public Function RMSOfdBm(ByRef Field() As Single) As Double
            Dim Ampl As Double
            Dim AmplSum As Double = 0
            For i As Integer = 0 To Field.GetUpperBound(0)
                Ampl = ConvertPower(Field(i), ePower.dBm, ePower.Volt)
                AmplSum += Ampl * Ampl
            Next
            Return ConvertPower(System.Math.Sqrt(AmplSum / Field.Length), ePower.Volt, ePower.dBm)
        End Function

        ''' <summary>Used for linear units e.g. ACLR</summary>
        Public Function ConvertPowerRatio( _
            ByRef Value As Double, _
            ByVal FromUnit As eLinear, _
            ByVal ToUnit As eLinear _
        ) As Double
            ' Value is only read. It is wrapped in a one-element array so the array overloads do
            ' the work. For example, -20 dB to Percent gives 10^-2 = 0.01, then 100·sqrt(0.01) =
            ' 10 %.
            Dim Vector(0) As Double
            Vector(0) = Value
            Vector = ConvertToPowerRatio(Vector, FromUnit)
            Vector = ConvertFromPowerRatio(Vector, ToUnit)
            Return Vector(0)
        End Function

        ''' <summary>Used for linear units e.g. ACLR</summary>
        Public Function ConvertPowerRatio( _
            ByRef Vector() As Double, _
            ByVal FromUnit As eLinear, _
            ByVal ToUnit As eLinear _
        ) As Double()
            Dim ResultVector() As Double = New Double() {}
            ' The input is first converted to a linear power ratio, then to the output unit. Where
            ' either unit is Linear, that stage returns the very array it received.
            ResultVector = ConvertToPowerRatio(Vector, FromUnit)
            Return ConvertFromPowerRatio(ResultVector, ToUnit)
        End Function

#Region "Convert FromPowerRatio"
        ''' <summary>Convert From Power Ratio</summary>
        Public Function ConvertFromPowerRatio(ByRef Value As Single, ByVal Unit As eLinear) As Single
            ' Percent is of amplitude: 100 times the square root of the power ratio, so 0.0025
            ' gives 5 %. A Unit that matches no case returns 0.
            Select Case Unit
                Case eLinear.Linear : Return Value
                Case eLinear.dB : Return CSng(10 * System.Math.Log10(Value))
                Case eLinear.Percent : Return CSng(100 * System.Math.Sqrt(Value))
            End Select
        End Function
        Public Function ConvertFromPowerRatio(ByRef Value As Double, ByVal Unit As eLinear) As Double
            Select Case Unit
                Case eLinear.Linear : Return Value
                Case eLinear.dB : Return 10 * System.Math.Log10(Value)
                Case eLinear.Percent : Return 100 * System.Math.Sqrt(Value)
            End Select
        End Function
        Public Function ConvertFromPowerRatio(ByRef Vector As Single(), ByVal Unit As eLinear) As Single()
            Dim ResultVector() As Single = New Single() {}
            Dim SqrtVector() As Single
            If Not IsNothing(Vector) Then
                Select Case Unit
                    ' Linear returns the input array itself, so changing the result changes the
                    ' caller's array. A Nothing input, or a Unit that matches no case, gives an
                    ' empty array.
                    Case eLinear.Linear : ResultVector = Vector
                    Case eLinear.dB
                        ResultVector = Math.Vector.Log(Vector, 10)
                        ' MulC_I's return value is not used, so the factor 10 has to take effect
                        ' on ResultVector itself.
                        Math.Vector.MulC_I(ResultVector, 10)
                    Case eLinear.Percent
                        SqrtVector = Math.Vector.Sqrt(Vector)
                        ResultVector = Math.Vector.MulC(SqrtVector, 100.0F)
                End Select
            End If
            Return ResultVector
        End Function
        Public Function ConvertFromPowerRatio(ByRef Vector As Double(), ByVal Unit As eLinear) As Double()
            Dim ResultVector() As Double = New Double() {}
            Dim SqrtVector() As Double
            If Not IsNothing(Vector) Then
                Select Case Unit
                    ' As in the Single overload, Linear returns the caller's own array, and
                    ' Nothing gives an empty array.
                    Case eLinear.Linear : ResultVector = Vector
                    Case eLinear.dB
                        ResultVector = Math.Vector.Log(Vector, 10)
                        Math.Vector.MulC_I(ResultVector, 10)
                    Case eLinear.Percent
                        SqrtVector = Math.Vector.Sqrt(Vector)
                        ResultVector = Math.Vector.MulC(SqrtVector, 100.0)
                End Select
            End If
            Return ResultVector
        End Function
#End Region

#Region "Convert To PowerRatio"
        Public Function ConvertToPowerRatio(ByRef Value As Double, ByVal Unit As eLinear) As Double
            ' This is the inverse of ConvertFromPowerRatio: 30 dB gives 10^3 = 1000, and 5 % gives
            ' (5/100)² = 0.0025. A Unit that matches no case returns 0.
            Select Case Unit
                Case eLinear.Linear : Return Value
                Case eLinear.dB : Return System.Math.Pow(10, Value / 10)
                Case eLinear.Percent : Return System.Math.Pow(Value / 100, 2)
            End Select
        End Function
        Public Function ConvertToPowerRatio(ByRef Vector As Single(), ByVal Unit As eLinear) As Single()
            Dim ResultVector() As Single = New Single() {}
            Dim DivVector() As Single
            If Not IsNothing(Vector) Then
                Select Case Unit
                    Case eLinear.Linear : ResultVector = Vector
                    Case eLinear.dB
                        ' In VB, 1 / 10 is the Double 0.1, not integer zero, and likewise 1 / 100
                        ' below is 0.01.
                        ResultVector = Math.Vector.MulC(Vector, 1 / 10)
                        ResultVector = Math.ArrayMath.Power(10, ResultVector)
                    Case eLinear.Percent
                        DivVector = Math.Vector.MulC(Vector, 1 / 100)
                        ResultVector = Math.Vector.Power(DivVector, 2)
                End Select
            End If
            Return ResultVector
        End Function
        Public Function ConvertToPowerRatio(ByRef Vector As Double(), ByVal Unit As eLinear) As Double()
            Dim ResultVector() As Double = New Double() {}
            Dim DivVector() As Double
            If Not IsNothing(Vector) Then
                Select Case Unit
                    Case eLinear.Linear : ResultVector = Vector
                    Case eLinear.dB
                        ResultVector = Math.Vector.DivC(Vector, 10)
                        ResultVector = Math.ArrayMath.Power(10, ResultVector)
                    Case eLinear.Percent
                        DivVector = Math.Vector.DivC(Vector, 100)
                        ResultVector = Math.Vector.Power(DivVector, 2)
                End Select
            End If
            Return ResultVector
        End Function
#End Region

#Region "Convert From Voltage Ratio"
        Public Function ConvertFromVoltageRatio(ByRef EVMValue As Double, ByVal EVMUnit As eLinear) As Double
            If Not IsNothing(EVMValue) Then
                ' Because the input is an amplitude ratio, 0.1 gives 20·log10(0.1) = -20 dB and 10
                ' %. These are the same figures ConvertFromPowerRatio gives for the power ratio
                ' 0.01. An EVMUnit that matches no case returns 0.
                Select Case EVMUnit
                    Case eLinear.Linear : Return EVMValue
                    Case eLinear.dB : Return 20 * System.Math.Log10(EVMValue)
                    Case eLinear.Percent : Return EVMValue * 100
                End Select
            End If
        End Function
        Public Function ConvertFromVoltageRatio(ByRef EVMVector() As Single, ByVal EVMUnit As eLinear) As Single()
            Dim ResultVector() As Single = New Single() {}
            If Not IsNothing(EVMVector) Then
                Select Case EVMUnit
                    ' Linear hands back the input array itself. Nothing, or a unit that matches no
                    ' case, gives an empty array.
                    Case eLinear.Linear : ResultVector = EVMVector
                    Case eLinear.dB
                        ResultVector = Math.Vector.Log(EVMVector, 10)
                        Math.Vector.MulC_I(ResultVector, 20)
                    Case eLinear.Percent : ResultVector = Math.Vector.MulC(EVMVector, 100)
                End Select
            End If
            Return ResultVector
        End Function
        Public Function ConvertFromVoltageRatio(ByRef EVMVector() As Double, ByVal EVMUnit As eLinear) As Double()
            Dim ResultVector() As Double = New Double() {}
            If Not IsNothing(EVMVector) Then
                Select Case EVMUnit
                    Case eLinear.Linear : ResultVector = EVMVector
                    Case eLinear.dB
                        ResultVector = Math.Vector.Log(EVMVector, 10)
                        Math.Vector.MulC_I(ResultVector, 20)
                    Case eLinear.Percent : ResultVector = Math.Vector.MulC(EVMVector, 100)
                End Select
            End If
            Return ResultVector
        End Function
#End Region

#Region "Convert To"
        ''' <summary>Radiant -> Degree</summary>
        Public Function ConvertToDegree(ByVal Rad As Double) As Double
            ' Example: π/2 rad gives 180·0.5 = 90°.
            Return 180 * (Rad / System.Math.PI)
        End Function

        ''' <summary>Radiant -> Degree</summary>
        Public Function ConvertToDegree(ByVal Rad() As Double) As Double()
            ' An empty input has upper bound -1, which declares an empty result and skips the
            ' loop.
            Dim ResultVector(Rad.GetUpperBound(0)) As Double
            Dim i As Integer
            For i = 0 To Rad.GetUpperBound(0)
                ResultVector(i) = 180 * (Rad(i) / System.Math.PI)
            Next
            Return ResultVector
        End Function

#End Region

    End Module
End Namespace
