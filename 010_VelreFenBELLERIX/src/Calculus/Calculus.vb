' Declares generic interfaces that let code work on any numeric type through an implementing
' object: Add, Subtract, Negate and Sqr with a Zero value, Divide and Sqrt, and conversions to and
' from Byte, Short, Integer, Long, Single and Double. Every parameter is ByRef, so an
' implementation may write back into the caller's variables.
Namespace Calculus
Public Interface INumOpBasic(Of NumericType)
    Function Add(ByRef A As NumericType, ByRef B As NumericType) As NumericType
    Function Subtract(ByRef A As NumericType, ByRef B As NumericType) As NumericType
    Function Negate(ByRef Value As NumericType) As NumericType
    Function Sqr(ByRef Value As NumericType) As NumericType
    ReadOnly Property Zero As NumericType

End Interface
Public Interface INumOpFloatOp(Of NumericType)
    ''' <summary>
    ''' Divide and Sqrt return Double whatever NumericType is, so an integral implementation can
    ''' still give fractional results.
    ''' </summary>
    Function Divide(ByRef A As NumericType, ByRef B As NumericType) As Double
    Function Sqrt(ByRef Value As NumericType) As Double
End Interface
Public Interface INumOpToNumeric(Of NumericType)
    'Conversion To Standard Type
    Function ToByte(ByRef Value As NumericType) As Byte
    Function ToShort(ByRef Value As NumericType) As Short
    Function ToInteger(ByRef Value As NumericType) As Integer
    Function ToLong(ByRef Value As NumericType) As Long
    Function ToSingle(ByRef Value As NumericType) As Single
    Function ToDouble(ByRef Value As NumericType) As Double
End Interface
Public Interface INumOpFromNumeric(Of NumericType)
    'Conversion From Standard Type
    Function ConvertFrom(ByRef Value As Byte) As NumericType
    Function ConvertFrom(ByRef Value As Short) As NumericType
    Function ConvertFrom(ByRef Value As Integer) As NumericType
    Function ConvertFrom(ByRef Value As Long) As NumericType
    Function ConvertFrom(ByRef Value As Single) As NumericType
    Function ConvertFrom(ByRef Value As Double) As NumericType
End Interface

End Namespace
