' Supplies complex arithmetic on sComplexDbl through the basic and from-numeric interfaces only,
' so it offers no ordering, floating-point or to-numeric operations. Each result is built in a
' fresh local component by component, so the ByRef inputs are never changed.
Namespace Calculus
Public Structure sDblComplexCalculus
    Implements INumOpBasic(Of sComplexDbl), INumOpFromNumeric(Of sComplexDbl)
    Private NoState As Boolean
#Region "INumOpBasic"
    ''' <summary>
    ''' Re and Im are combined separately, so (1 + 2i) + (3 - i) gives 4 + i.
    ''' </summary>
    Public Function Add(ByRef A As sComplexDbl, ByRef B As sComplexDbl) As sComplexDbl Implements INumOpBasic(Of sComplexDbl).Add
        Dim VA As sComplexDbl
        VA.Re = A.Re + B.Re
        VA.Im = A.Im + B.Im
        Return VA
    End Function
    Public Function Subtract(ByRef A As sComplexDbl, ByRef B As sComplexDbl) As sComplexDbl Implements INumOpBasic(Of sComplexDbl).Subtract
        Dim VA As sComplexDbl
        VA.Re = A.Re - B.Re
        VA.Im = A.Im - B.Im
        Return VA
    End Function
    ''' <summary>
    ''' Negation flips both parts, so 1 - 2i becomes -1 + 2i.
    ''' </summary>
    Public Function Negate(ByRef Value As sComplexDbl) As sComplexDbl Implements INumOpBasic(Of sComplexDbl).Negate
        Dim VA As sComplexDbl
        VA.Re = -Value.Re
        VA.Im = -Value.Im
        Return VA
    End Function
    ''' <summary>
    ''' Squares using (a + bi)^2 = a^2 - b^2 + 2abi; for example, 1 + 2i gives -3 + 4i.
    ''' </summary>
    Public Function Sqr(ByRef Value As sComplexDbl) As sComplexDbl Implements INumOpBasic(Of sComplexDbl).Sqr
        Dim VA As sComplexDbl
        VA.Re = Value.Re * Value.Re - Value.Im * Value.Im
        VA.Im = 2 * Value.Re * Value.Im
        Return VA
    End Function
    ''' <summary>
    ''' MinValue and MaxValue implement no interface member. MinValue equals Zero, and MaxValue puts
    ''' Single.MaxValue, widened to Double, in both parts.
    ''' </summary>
    Public ReadOnly Property MinValue() As sComplexDbl
        Get
            Dim VA As sComplexDbl
            VA.Re = 0.0
            VA.Im = 0.0
            Return VA
        End Get
    End Property
    Public ReadOnly Property MaxValue() As sComplexDbl
        Get
            Dim VA As sComplexDbl
            VA.Re = Single.MaxValue
            VA.Im = Single.MaxValue
            Return VA
        End Get
    End Property
    Public ReadOnly Property Zero() As sComplexDbl Implements INumOpBasic(Of sComplexDbl).Zero
        Get
            Dim VA As sComplexDbl
            VA.Re = 0.0
            VA.Im = 0.0
            Return VA
        End Get
    End Property
#End Region

#Region "INumOpFromNumeric"
    ''' <summary>
    ''' Each conversion fills only Re and leaves Im at its default zero, so 3 becomes 3 + 0i.
    ''' </summary>
    Public Function ConvertFrom(ByRef Value As Byte) As sComplexDbl Implements INumOpFromNumeric(Of sComplexDbl).ConvertFrom
        Dim VA As sComplexDbl
        VA.Re = CType(Value, Double)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Short) As sComplexDbl Implements INumOpFromNumeric(Of sComplexDbl).ConvertFrom
        Dim VA As sComplexDbl
        VA.Re = CType(Value, Double)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Integer) As sComplexDbl Implements INumOpFromNumeric(Of sComplexDbl).ConvertFrom
        Dim VA As sComplexDbl
        VA.Re = Value
        Return VA
    End Function
    ''' <summary>
    ''' Longs beyond 2^53 in magnitude may round when widened to Double.
    ''' </summary>
    Public Function ConvertFrom(ByRef Value As Long) As sComplexDbl Implements INumOpFromNumeric(Of sComplexDbl).ConvertFrom
        Dim VA As sComplexDbl
        VA.Re = CType(Value, Double)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Single) As sComplexDbl Implements INumOpFromNumeric(Of sComplexDbl).ConvertFrom
        Dim VA As sComplexDbl
        VA.Re = CType(Value, Double)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Double) As sComplexDbl Implements INumOpFromNumeric(Of sComplexDbl).ConvertFrom
        Dim VA As sComplexDbl
        VA.Re = Value
        Return VA
    End Function
#End Region
End Structure
End Namespace
