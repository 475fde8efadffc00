Namespace Calculus
''' <summary>
''' Supplies arithmetic on sComplexSng through the two generic numeric interfaces. It holds no
''' state, so any instance, including the default, behaves the same.
''' </summary>
Public Structure sSngComplexCalculus
    Implements INumOpBasic(Of sComplexSng), INumOpFromNumeric(Of sComplexSng)
    ''' <summary>
    ''' A Visual Basic structure must declare at least one instance field. This one holds no state.
    ''' </summary>
    Private NoState As Boolean

#Region "INumOpBasic"
    ''' <summary>
    ''' The ByRef operands are only read, never written, so the caller's values stay unchanged.
    ''' </summary>
    Public Function Add(ByRef A As sComplexSng, ByRef B As sComplexSng) As sComplexSng Implements INumOpBasic(Of sComplexSng).Add
        ' A structure local declared without New starts with both parts zero, and both parts are
        ' set before it is returned.
        Dim VA As sComplexSng
        VA.Re = A.Re + B.Re
        VA.Im = A.Im + B.Im
        Return VA
    End Function
    Public Function Subtract(ByRef A As sComplexSng, ByRef B As sComplexSng) As sComplexSng Implements INumOpBasic(Of sComplexSng).Subtract
        Dim VA As sComplexSng
        VA.Re = A.Re - B.Re
        VA.Im = A.Im - B.Im
        Return VA
    End Function
    Public Function Negate(ByRef Value As sComplexSng) As sComplexSng Implements INumOpBasic(Of sComplexSng).Negate
        Dim VA As sComplexSng
        VA.Re = -Value.Re
        VA.Im = -Value.Im
        Return VA
    End Function
    ''' <summary>
    ''' Uses (a + bi)² = a² - b² + 2abi. For example, 1 + 2i gives -3 + 4i.
    ''' </summary>
    Public Function Sqr(ByRef Value As sComplexSng) As sComplexSng Implements INumOpBasic(Of sComplexSng).Sqr
        Dim VA As sComplexSng
        VA.Re = Value.Re * Value.Re - Value.Im * Value.Im
        ' Squaring can overflow Single, e.g. a real part of 2e19 squares to 4e38, which is beyond
        ' Single.MaxValue and becomes infinity.
        VA.Im = 2 * Value.Re * Value.Im
        Return VA
    End Function
    ''' <summary>
    ''' MinValue is 0 + 0i, the same as Zero. Like MaxValue, it has no Implements clause, so it is
    ''' reachable only through this structure.
    ''' </summary>
    Public ReadOnly Property MinValue() As sComplexSng
        Get
            Dim VA As sComplexSng
            VA.Re = 0.0
            VA.Im = 0.0
            Return VA
        End Get
    End Property
    Public ReadOnly Property MaxValue() As sComplexSng
        Get
            Dim VA As sComplexSng
            ' Both parts take the largest finite Single.
            VA.Re = Single.MaxValue
            VA.Im = Single.MaxValue
            Return VA
        End Get
    End Property
    Public ReadOnly Property Zero() As sComplexSng Implements INumOpBasic(Of sComplexSng).Zero
        Get
            Dim VA As sComplexSng
            VA.Re = 0.0
            VA.Im = 0.0
            Return VA
        End Get
    End Property
#End Region

#Region "INumOpFromNumeric"
    Public Function ConvertFrom(ByRef Value As Byte) As sComplexSng Implements INumOpFromNumeric(Of sComplexSng).ConvertFrom
        ' The constructor takes a Single, so Integer, Long and Double arguments are converted to
        ' Single. Im stays zero.
        Dim VA As sComplexSng = New sComplexSng(Value)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Short) As sComplexSng Implements INumOpFromNumeric(Of sComplexSng).ConvertFrom
        ' Byte and Short values always fit exactly in a Single.
        Dim VA As sComplexSng = New sComplexSng(Value)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Integer) As sComplexSng Implements INumOpFromNumeric(Of sComplexSng).ConvertFrom
        Dim VA As sComplexSng = New sComplexSng(Value)
        Return VA
    End Function
    ''' <summary>
    ''' Integer and Long values above 2^24 can lose precision in Single, e.g. 16777217 becomes
    ''' 16777216.
    ''' </summary>
    Public Function ConvertFrom(ByRef Value As Long) As sComplexSng Implements INumOpFromNumeric(Of sComplexSng).ConvertFrom
        Dim VA As sComplexSng = New sComplexSng(Value)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Single) As sComplexSng Implements INumOpFromNumeric(Of sComplexSng).ConvertFrom
        Dim VA As sComplexSng = New sComplexSng(Value)
        Return VA
    End Function
    Public Function ConvertFrom(ByRef Value As Double) As sComplexSng Implements INumOpFromNumeric(Of sComplexSng).ConvertFrom
        ' Doubles beyond the Single range become infinity.
        Dim VA As sComplexSng = New sComplexSng(Value)
        Return VA
    End Function
#End Region
End Structure
End Namespace
