Namespace Calculus
<Serializable()> Partial Public Structure sNetMatrix
#Region "Private and Public Variables"
    ''' <summary>
    ''' Entries are indexed (row, column); T reads the forward transmission from (1, 0).
    ''' </summary>
    Private SM(,) As sReIm64

    Private MyPortCount As Integer
#End Region

#Region "Constructors and initializers"
    Public Sub New(ByVal Ports As Integer)
        MyPortCount = Ports
        ' Bounds are PortCount - 1, so N ports give N by N entries. Reset runs after the array is
        ' sized, so it works on the new array.
        ReDim SM(PortCount - 1, PortCount - 1)
        Reset()
    End Sub


    Public Sub New(ByVal SMatrix(,) As sReIm64)
        ' The port count comes from the first dimension only. The caller's array is kept by
        ' reference, so later changes to it show through here.
        MyPortCount = SMatrix.GetUpperBound(0) + 1
        SM = SMatrix
    End Sub
    Public Shared Widening Operator CType(ByVal Value(,) As sReIm64) As sNetMatrix
        Return New sNetMatrix(Value)
    End Operator
    Public Shared Function Through() As sReIm64(,)
        Dim Value(1, 1) As sReIm64
        Value(0, 0) = 0 : Value(0, 1) = 1
        Value(1, 0) = 1 : Value(1, 1) = 0
        Return Value
    End Function

    Public Shared Function Open() As sReIm64(,)
        Dim Value(1, 1) As sReIm64

        Value(0, 0) = 1 : Value(0, 1) = 0
        Value(1, 0) = 0 : Value(1, 1) = 1
        Return Value
    End Function

    Public Shared Function [Short]() As sReIm64(,)
        Dim Value(1, 1) As sReIm64

        Value(0, 0) = -1 : Value(0, 1) = 0
        Value(1, 0) = 0 : Value(1, 1) = -1
        Return Value
    End Function

    Public Shared Function Resistor_Series(ByVal Z_norm As sReIm64) As sReIm64(,)
        Dim Value(1, 1) As sReIm64

        ' Z_norm is the series impedance divided by the reference impedance. For example, Z_norm =
        ' 2 gives S11 = S22 = 0.5 and S12 = S21 = 0.5.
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
    Public Function S() As sReIm64(,)
        Return SM
    End Function

    ''' <summary>
    ''' Only the 2 by 2 corner is read, and SM(1,0) must be nonzero. Through gives the identity
    ''' matrix.
    ''' </summary>
    Public Function T() As sReIm64(,)
        Dim Det As sReIm64
        Dim Value(PortCount - 1, PortCount - 1) As sReIm64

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
