' Supplies Single arithmetic, conversions and ordering through the generic numeric interfaces;
' square root and division return Double. Members keep no state and never assign their ByRef
' parameters.
Namespace Calculus
Public Structure sSngCalculus
    Implements INumOpBasic(Of Single), INumOpFloatOp(Of Single), INumOpFromNumeric(Of Single), INumOpToNumeric(Of Single), IComparer(Of Single)
    Private NoState As Boolean

#Region "INumOpBasic"
    Public Function Add(ByRef A As Single, ByRef B As Single) As Single Implements INumOpBasic(Of Single).Add
        Add = A + B
    End Function

    Public Function Negate(ByRef Value As Single) As Single Implements INumOpBasic(Of Single).Negate
        Negate = -Value
    End Function
    Public Function Subtract(ByRef A As Single, ByRef B As Single) As Single Implements INumOpBasic(Of Single).Subtract
        Subtract = A - B
    End Function
    ''' <summary>
    ''' MinValue and MaxValue implement no interface member. MinValue is the most negative finite
    ''' Single, not the smallest positive one.
    ''' </summary>
    Public ReadOnly Property MinValue() As Single
        Get
            MinValue = Single.MinValue
        End Get
    End Property
    Public ReadOnly Property MaxValue() As Single
        Get
            MaxValue = Single.MaxValue
        End Get
    End Property
    Public ReadOnly Property Zero() As Single Implements INumOpBasic(Of Single).Zero
        Get
            Zero = 0.0F
        End Get
    End Property
#End Region

#Region "INumOpFloatOp"
    ''' <summary>
    ''' Sqr squares its input (4 gives 16); Sqrt, the root, widens to Double before Math.Sqrt and
    ''' returns NaN for negatives.
    ''' </summary>
    Public Function Sqr(ByRef Value As Single) As Single Implements INumOpBasic(Of Single).Sqr
        Sqr = Value * Value
    End Function
    Public Function Sqrt(ByRef Value As Single) As Double Implements INumOpFloatOp(Of Single).Sqrt
        Sqrt = System.Math.Sqrt(Value)
    End Function
    Public Function Divide(ByRef A As Single, ByRef B As Single) As Double Implements INumOpFloatOp(Of Single).Divide
        ' Both operands widen to Double first, so the quotient keeps Double precision; 1 / 3 gives
        ' 0.333… to about 16 digits. A zero divisor gives an infinity or NaN.
        Divide = CDbl(A) / CDbl(B)
    End Function
#End Region   'Floating Point operations.

#Region "INumOpFromNumeric"
    Public Function ConvertFrom(ByRef Value As Byte) As Single Implements INumOpFromNumeric(Of Single).ConvertFrom
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Short) As Single Implements INumOpFromNumeric(Of Single).ConvertFrom
        ConvertFrom = Value
    End Function
    ''' <summary>
    ''' Integer and Long values above 2^24 in magnitude may round, so 16777217 becomes 16777216.
    ''' </summary>
    Public Function ConvertFrom(ByRef Value As Integer) As Single Implements INumOpFromNumeric(Of Single).ConvertFrom
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Long) As Single Implements INumOpFromNumeric(Of Single).ConvertFrom
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Single) As Single Implements INumOpFromNumeric(Of Single).ConvertFrom
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Double) As Single Implements INumOpFromNumeric(Of Single).ConvertFrom
        ' Narrowing from Double rounds to the nearest Single and keeps only about 7 significant
        ' digits.
        ConvertFrom = Value
    End Function
#End Region

#Region "INumOpToNumeric"
    ''' <summary>
    ''' Implicit narrowing rounds halves to the nearest even integer (2.5 gives 2). It throws
    ''' OverflowException out of range, for example 300 to Byte or NaN to any integer type.
    ''' </summary>
    Public Function ToByte(ByRef Value As Single) As Byte Implements INumOpToNumeric(Of Single).ToByte
        ToByte = Value
    End Function
    Public Function ToShort(ByRef Value As Single) As Short Implements INumOpToNumeric(Of Single).ToShort
        ToShort = Value
    End Function
    Public Function ToInteger(ByRef Value As Single) As Integer Implements INumOpToNumeric(Of Single).ToInteger
        ToInteger = Value
    End Function
    Public Function ToLong(ByRef Value As Single) As Long Implements INumOpToNumeric(Of Single).ToLong
        ToLong = Value
    End Function
    Public Function ToSingle(ByRef Value As Single) As Single Implements INumOpToNumeric(Of Single).ToSingle
        ToSingle = Value
    End Function
    Public Function ToDouble(ByRef Value As Single) As Double Implements INumOpToNumeric(Of Single).ToDouble
        ToDouble = Value
    End Function
#End Region

#Region "IComparer"
    Public Function Compare(ByVal x As Single, ByVal y As Single) As Integer Implements System.Collections.Generic.IComparer(Of Single).Compare
        ' Single.CompareTo orders NaN before every other value and treats two NaNs as equal.
        Compare = x.CompareTo(y)
    End Function
#End Region
End Structure
End Namespace
