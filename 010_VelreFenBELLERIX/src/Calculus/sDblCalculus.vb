' Supplies Double arithmetic, conversions and ordering through the generic numeric interfaces, so
' generic code can do Double math through this structure instead of operators. Each member works
' only on its arguments and keeps no state, and the ByRef parameters are read but never assigned.
Namespace Calculus
Public Structure sDblCalculus
    Implements INumOpBasic(Of Double), INumOpFloatOp(Of Double), INumOpFromNumeric(Of Double), INumOpToNumeric(Of Double), IComparer(Of Double)
    Private NoState As Boolean

#Region "INumOpBasic"
    Public Function Add(ByRef A As Double, ByRef B As Double) As Double Implements INumOpBasic(Of Double).Add
        Add = A + B
    End Function

    Public Function Negate(ByRef Value As Double) As Double Implements INumOpBasic(Of Double).Negate
        Negate = -Value
    End Function
    Public Function Subtract(ByRef A As Double, ByRef B As Double) As Double Implements INumOpBasic(Of Double).Subtract
        Subtract = A - B
    End Function
    ''' <summary>
    ''' MinValue and MaxValue implement no interface member. MinValue is the most negative finite
    ''' Double, not the smallest positive one.
    ''' </summary>
    Public ReadOnly Property MinValue() As Double
        Get
            MinValue = Double.MinValue
        End Get
    End Property
    Public ReadOnly Property MaxValue() As Double
        Get
            MaxValue = Double.MaxValue
        End Get
    End Property
    Public ReadOnly Property Zero() As Double Implements INumOpBasic(Of Double).Zero
        Get
            ' 0.0F is a Single literal that widens exactly to Double zero.
            Zero = 0.0F
        End Get
    End Property
#End Region

#Region "INumOpFloatOp"
    ''' <summary>
    ''' Sqr squares its input (3 gives 9) and implements the basic interface, not the floating-point
    ''' one; Sqrt is the root.
    ''' </summary>
    Public Function Sqr(ByRef Value As Double) As Double Implements INumOpBasic(Of Double).Sqr
        Sqr = Value * Value
    End Function
    Public Function Sqrt(ByRef Value As Double) As Double Implements INumOpFloatOp(Of Double).Sqrt
        Sqrt = System.Math.Sqrt(Value)
    End Function
    ''' <summary>
    ''' Division follows IEEE rules, so a zero divisor yields an infinity or NaN rather than an
    ''' exception.
    ''' </summary>
    Public Function Divide(ByRef A As Double, ByRef B As Double) As Double Implements INumOpFloatOp(Of Double).Divide
        Divide = A / B
    End Function
#End Region   'Floating Point operations.

#Region "INumOpFromNumeric"
    Public Function ConvertFrom(ByRef Value As Byte) As Double Implements INumOpFromNumeric(Of Double).ConvertFrom
        ' Routing through CSng is exact for Byte, Short and Single, because all their values fit a
        ' Single.
        ConvertFrom = CSng(Value)
    End Function
    Public Function ConvertFrom(ByRef Value As Short) As Double Implements INumOpFromNumeric(Of Double).ConvertFrom
        ConvertFrom = CSng(Value)
    End Function

    Public Function ConvertFrom(ByRef Value As Integer) As Double Implements INumOpFromNumeric(Of Double).ConvertFrom
        ConvertFrom = Value
    End Function

    Public Function ConvertFrom(ByRef Value As Long) As Double Implements INumOpFromNumeric(Of Double).ConvertFrom
        ' Longs beyond 2^53 in magnitude may round to the nearest representable Double.
        ConvertFrom = Value
    End Function

    Public Function ConvertFrom(ByRef Value As Single) As Double Implements INumOpFromNumeric(Of Double).ConvertFrom
        ConvertFrom = CSng(Value)
    End Function

    Public Function ConvertFrom(ByRef Value As Double) As Double Implements INumOpFromNumeric(Of Double).ConvertFrom
        ConvertFrom = Value
    End Function
#End Region

#Region "INumOpToNumeric"
    Public Function ToByte(ByRef Value As Double) As Byte Implements INumOpToNumeric(Of Double).ToByte
        ' These implicit narrowings round halves to the nearest even integer, so 2.5 gives 2 and
        ' 3.5 gives 4. They throw OverflowException when the result is out of range, for example
        ' 300.0 as a Byte.
        ToByte = Value
    End Function
    Public Function ToShort(ByRef Value As Double) As Short Implements INumOpToNumeric(Of Double).ToShort
        ToShort = Value
    End Function
    Public Function ToInteger(ByRef Value As Double) As Integer Implements INumOpToNumeric(Of Double).ToInteger
        ToInteger = Value
    End Function
    Public Function ToLong(ByRef Value As Double) As Long Implements INumOpToNumeric(Of Double).ToLong
        ToLong = Value
    End Function
    Public Function ToSingle(ByRef Value As Double) As Single Implements INumOpToNumeric(Of Double).ToSingle
        ToSingle = Value
    End Function
    Public Function ToDouble(ByRef Value As Double) As Double Implements INumOpToNumeric(Of Double).ToDouble
        ToDouble = Value
    End Function
#End Region

#Region "IComparer"
    Public Function Compare(ByVal x As Double, ByVal y As Double) As Integer Implements IComparer(Of Double).Compare
        ' Double.CompareTo orders NaN before every other value and treats two NaNs as equal.
        Compare = x.CompareTo(y)
    End Function
#End Region
End Structure
End Namespace
