' Supplies Integer arithmetic, conversions and ordering through the generic numeric interfaces;
' square root and division return Double. Members keep no state and never assign their ByRef
' parameters.
Namespace Calculus
Public Structure sInt32Calculus : Implements INumOpBasic(Of Integer), INumOpFloatOp(Of Integer), INumOpFromNumeric(Of Integer), INumOpToNumeric(Of Integer), IComparer(Of Integer)
    Private NoState As Boolean

#Region "INumOpBasic"
    ''' <summary>
    ''' With VB's default integer overflow checking, Add, Subtract, Negate and Sqr throw
    ''' OverflowException past the Integer range. Examples are Negate(Integer.MinValue) and
    ''' Sqr(50000), which would be 2.5e9.
    ''' </summary>
    Public Function Add(ByRef A As Integer, ByRef B As Integer) As Integer Implements INumOpBasic(Of Integer).Add
        Add = A + B
    End Function
    Public Function Negate(ByRef Value As Integer) As Integer Implements INumOpBasic(Of Integer).Negate
        Negate = -Value
    End Function
    Public Function Subtract(ByRef A As Integer, ByRef B As Integer) As Integer Implements INumOpBasic(Of Integer).Subtract
        Subtract = A - B
    End Function
    Public ReadOnly Property MinValue() As Integer
        Get
            MinValue = Integer.MinValue
        End Get
    End Property
    Public ReadOnly Property MaxValue() As Integer
        Get
            MaxValue = Integer.MaxValue
        End Get
    End Property
    Public ReadOnly Property Zero() As Integer Implements INumOpBasic(Of Integer).Zero
        Get
            Zero = 0
        End Get
    End Property
#End Region

#Region "INumOpFloatOp"
    Public Function Sqr(ByRef Value As Integer) As Integer Implements INumOpBasic(Of Integer).Sqr
        Sqr = Value * Value
    End Function
    ''' <summary>
    ''' Math.Sqrt returns NaN for a negative input.
    ''' </summary>
    Public Function Sqrt(ByRef Value As Integer) As Double Implements INumOpFloatOp(Of Integer).Sqrt
        Sqrt = System.Math.Sqrt(Value)
    End Function
    ''' <summary>
    ''' VB's / operator converts both Integers to Double, so Divide(7, 2) is 3.5, not 3. A zero
    ''' divisor gives an infinity or NaN rather than DivideByZeroException.
    ''' </summary>
    Public Function Divide(ByRef A As Integer, ByRef B As Integer) As Double Implements INumOpFloatOp(Of Integer).Divide
        Divide = A / B
    End Function
#End Region   'Floating Point operations.

#Region "INumOpFromNumeric"
    Public Function ConvertFrom(ByRef Value As Byte) As Integer Implements INumOpFromNumeric(Of Integer).ConvertFrom
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Short) As Integer Implements INumOpFromNumeric(Of Integer).ConvertFrom
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Integer) As Integer Implements INumOpFromNumeric(Of Integer).ConvertFrom
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Long) As Integer Implements INumOpFromNumeric(Of Integer).ConvertFrom
        ' Narrowing from Long throws OverflowException outside the Integer range.
        ConvertFrom = Value
    End Function
    Public Function ConvertFrom(ByRef Value As Single) As Integer Implements INumOpFromNumeric(Of Integer).ConvertFrom
        ' CInt rounds halves to the nearest even integer, so 2.5 gives 2, 3.5 gives 4 and -1.5
        ' gives -2.
        ConvertFrom = CInt(Value)
    End Function
    Public Function ConvertFrom(ByRef Value As Double) As Integer Implements INumOpFromNumeric(Of Integer).ConvertFrom
        ConvertFrom = CInt(Value)
    End Function
#End Region

#Region "INumOpToNumeric"
    ''' <summary>
    ''' Narrowing to Byte or Short throws OverflowException when the value does not fit, for example
    ''' 256 to Byte or 40000 to Short.
    ''' </summary>
    Public Function ToByte(ByRef Value As Integer) As Byte Implements INumOpToNumeric(Of Integer).ToByte
        ToByte = Value
    End Function
    Public Function ToShort(ByRef Value As Integer) As Short Implements INumOpToNumeric(Of Integer).ToShort
        ToShort = Value
    End Function
    Public Function ToInteger(ByRef Value As Integer) As Integer Implements INumOpToNumeric(Of Integer).ToInteger
        ToInteger = Value
    End Function
    Public Function ToLong(ByRef Value As Integer) As Long Implements INumOpToNumeric(Of Integer).ToLong
        ToLong = Value
    End Function
    ''' <summary>
    ''' Integers above 2^24 in magnitude may not be exact as Single; 16777217 becomes 16777216.
    ''' </summary>
    Public Function ToSingle(ByRef Value As Integer) As Single Implements INumOpToNumeric(Of Integer).ToSingle
        ToSingle = Value
    End Function
    Public Function ToDouble(ByRef Value As Integer) As Double Implements INumOpToNumeric(Of Integer).ToDouble
        ToDouble = Value
    End Function
#End Region

#Region "Icomparer"
    Public Function Compare(ByVal x As Integer, ByVal y As Integer) As Integer Implements IComparer(Of Integer).Compare
        ' Integer.CompareTo returns only the sign, so comparing extremes such as Integer.MinValue
        ' and 1 cannot overflow.
        Compare = x.CompareTo(y)
    End Function
#End Region
End Structure
End Namespace
