' Holds a square complex matrix for a network with a given port count, builds standard two-port
' matrices and converts a two-port S matrix into a T matrix. The shared builders return plain
' arrays. The array constructor and the widening conversion let those arrays be used as an
' sNetMatrix directly.
Namespace Calculus
<Serializable()> Partial Public Structure sNetMatrix
#Region "Private and Public Variables"
    Private SM(,) As sComplexDbl

    Private MyPortCount As Integer
#End Region

#Region "Constructors and initializers"
    Public Sub New(ByVal Ports As Integer)
        MyPortCount = Ports
        ReDim SM(PortCount - 1, PortCount - 1)
        Reset()
    End Sub

    ''' <summary>
    ''' Sets every entry to zero.
    ''' </summary>
    Public Sub Reset()
        ' The bounds come from SM, so a constructor must have allocated it first.
        For i As Integer = 0 To SM.GetUpperBound(0)
            For j As Integer = 0 To SM.GetUpperBound(1)
                SM(i, j) = 0
            Next
        Next
    End Sub


    Public Sub New(ByVal SMatrix(,) As sComplexDbl)
        ' The port count comes from the first dimension only. The caller's array is kept by
        ' reference, not copied, and S() returns that same array, so edits through either are
        ' shared.
        MyPortCount = SMatrix.GetUpperBound(0) + 1
        SM = SMatrix
    End Sub
    Public Shared Widening Operator CType(ByVal Value(,) As sComplexDbl) As sNetMatrix
        Return New sNetMatrix(Value)
    End Operator
    ''' <summary>
    ''' Through has S21 = S12 = 1 with no reflection, Open reflects +1 at both ports, and Short
    ''' reflects -1.
    ''' </summary>
    Public Shared Function Through() As sComplexDbl(,)
        Dim Value(1, 1) As sComplexDbl
        Value(0, 0) = 0 : Value(0, 1) = 1
        Value(1, 0) = 1 : Value(1, 1) = 0
        Return Value
    End Function

    Public Shared Function Open() As sComplexDbl(,)
        Dim Value(1, 1) As sComplexDbl

        Value(0, 0) = 1 : Value(0, 1) = 0
        Value(1, 0) = 0 : Value(1, 1) = 1
        Return Value
    End Function

    Public Shared Function [Short]() As sComplexDbl(,)
        Dim Value(1, 1) As sComplexDbl

        Value(0, 0) = -1 : Value(0, 1) = 0
        Value(1, 0) = 0 : Value(1, 1) = -1
        Return Value
    End Function

    Public Shared Function Resistor_Series(ByVal Z_norm As sComplexDbl) As sComplexDbl(,)
        Dim Value(1, 1) As sComplexDbl

        ' With normalized impedance z = 2, S11 = S22 = 0.5 and S21 = S12 = 0.5, while z = 0
        ' reduces to the Through matrix.
        Value(0, 0) = Z_norm / (2 + Z_norm) : Value(0, 1) = 2 / (2 + Z_norm)
        Value(1, 0) = 2 / (2 + Z_norm) : Value(1, 1) = Z_norm / (2 + Z_norm)
        Return Value
    End Function
#End Region

#Region "Public Properties"
    Public ReadOnly Property PortCount() As Integer
        Get
            PortCount = MyPortCount
        End Get
    End Property
#End Region

#Region "Network Matrix Coversions"
    Public Function S() As sComplexDbl(,)
        Return SM
    End Function

    Public Function T() As sComplexDbl(,)
        Dim Det As sComplexDbl
        Dim Value(PortCount - 1, PortCount - 1) As sComplexDbl

        ' Only the top-left 2 by 2 entries are read and written, so this assumes a two-port. The
        ' Through matrix gives Det = -1 and a T equal to the identity.
        Det = SM(0, 0) * SM(1, 1) - SM(0, 1) * SM(1, 0)
        Value(0, 0) = -Det / SM(1, 0)
        Value(0, 1) = SM(0, 0) / SM(1, 0)
        Value(1, 0) = -SM(1, 1) / SM(1, 0)
        Value(1, 1) = 1 / SM(1, 0)
        Return Value
    End Function

#End Region
End Structure
End Namespace
