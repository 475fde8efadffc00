Namespace Calculus
''' <summary>
''' A mutable value type with public fields, so a default instance is 0 + 0i and callers may set Re
''' and Im directly.
''' </summary>
<Serializable()> Public Structure sComplexDbl
    Public Re As Double
    Public Im As Double

#Region "Constructors"
    ''' <summary>
    ''' Im is not assigned here, so it keeps its default of zero and the value is purely real.
    ''' </summary>
    Public Sub New(ByVal Re As Double)
        Me.Re = Re
    End Sub
    Public Sub New(ByVal Re As Double, ByVal Im As Double)
        Me.Re = Re
        Me.Im = Im
    End Sub
#End Region

#Region "Math functions"
    ''' <summary>
    ''' Str always writes a period as the decimal separator and a leading space for non-negative
    ''' numbers, hence Trim. For example, Re 1.5 and Im -2 give "1.5 + 1i * -2".
    ''' </summary>
    Function MATLABString() As String
        ' Only an exact zero imaginary part is dropped, so 3 + 0i prints as "3".
        If Im = 0.0 Then
            MATLABString = Str(Re).Trim
        Else
            MATLABString = Str(Re).Trim & " + 1i * " & Str(Im).Trim
        End If
    End Function
#End Region

    ''' <summary>
    ''' These implicit conversions let real numbers mix with complex ones in the operators below,
    ''' e.g. A + 2.0 gives (A.Re + 2, A.Im).
    ''' </summary>
    Public Shared Widening Operator CType(ByVal Re As Single) As sComplexDbl
        Return New sComplexDbl(Re)
    End Operator
    Public Shared Widening Operator CType(ByVal Re As Double) As sComplexDbl
        Return New sComplexDbl(Re)
    End Operator

    Public Shared Operator +(ByVal A As sComplexDbl, ByVal B As sComplexDbl) As sComplexDbl
        Return New sComplexDbl(A.Re + B.Re, A.Im + B.Im)
    End Operator
    Public Shared Operator -(ByVal A As sComplexDbl, ByVal B As sComplexDbl) As sComplexDbl
        Return New sComplexDbl(A.Re - B.Re, A.Im - B.Im)
    End Operator
    Public Shared Operator -(ByVal A As sComplexDbl) As sComplexDbl
        Return New sComplexDbl(-A.Re, -A.Im)
    End Operator
    ''' <summary>
    ''' (a + bi)(c + di) = (ac - bd) + (ad + bc)i; for example (1 + 2i)(3 + 4i) gives -5 + 10i.
    ''' </summary>
    Public Shared Operator *(ByVal A As sComplexDbl, ByVal B As sComplexDbl) As sComplexDbl
        Return New sComplexDbl(A.Re * B.Re - A.Im * B.Im, A.Re * B.Im + A.Im * B.Re)
    End Operator
    Public Shared Operator /(ByVal A As sComplexDbl, ByVal B As sComplexDbl) As sComplexDbl
        ' Multiplies by the conjugate of B over |B|²: (1 + 2i) / (3 + 4i) gives Den 25 and 0.44 +
        ' 0.08i. A zero B gives Den 0, so Double division yields NaN or infinity, not an
        ' exception.
        Dim Den As Double = B.Re * B.Re + B.Im * B.Im
        Return New sComplexDbl((A.Re * B.Re + A.Im * B.Im) / Den, (A.Im * B.Re - A.Re * B.Im) / Den)
    End Operator
End Structure
End Namespace
