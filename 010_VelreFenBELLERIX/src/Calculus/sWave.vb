' Holds a wave as one complex value per port and lets it be built, cleared, multiplied by a
' network matrix and printed. The array passed to the array constructor or the implicit conversion
' is stored as is, and S hands back that same array, so values pass in and out without copies.
' Forward and NormForward build two-port arrays that convert into a wave.
Option Explicit On
Option Strict On


Namespace Calculus
    <Serializable()> Partial Public Structure sWave

#Region "Construction"

        ''' <summary>
        ''' New Signal
        ''' </summary>
        ''' <param name="Ports">Sets the number of Ports</param>
        ''' <remarks>Inits the Wave at Zero</remarks>
        Sub New(ByVal Ports As Integer)
            ' Ports sets the length, since ReDim takes the upper bound; Ports of zero leaves an
            ' empty array.
            MyPortCount = Ports
            ReDim Wave(PortCount - 1)
            Reset()
        End Sub

        ''' <summary>
        ''' Sets every port of the wave to zero.
        ''' </summary>
        Sub Reset()
            For i As Integer = 0 To Wave.GetUpperBound(0)
                Wave(i) = 0
            Next
        End Sub

        Sub New(ByVal SWave As sComplexDbl())
            ' The port count follows the array length, and the array is kept rather than copied.
            MyPortCount = SWave.GetUpperBound(0) + 1
            Wave = SWave
        End Sub

        Public Shared Widening Operator CType(ByVal Value As sComplexDbl()) As sWave
            Return New sWave(Value)
        End Operator

#End Region

        Public Shared Operator *(ByVal InWave As sWave, ByVal SMatrix As sNetMatrix) As sWave
            Dim NewWave(0 To InWave.PortCount - 1) As sComplexDbl
            ' Treats the wave as a row vector times T: port j becomes S(0)*T(0,j) + S(1)*T(1,j).
            ' Only ports 0 and 1 are used, so at least two are needed.
            NewWave(0) = (InWave.S(0) * SMatrix.T(0, 0) + InWave.S(1) * SMatrix.T(1, 0))
            NewWave(1) = (InWave.S(0) * SMatrix.T(0, 1) + InWave.S(1) * SMatrix.T(1, 1))
            Return New sWave(NewWave)
        End Operator

        ''' <summary>
        ''' Creates a wave with value one
        ''' </summary>
        Public Shared Function NormForward() As sComplexDbl()
            NormForward = Forward(New sComplexDbl(1, 0))
        End Function

        ''' <summary>
        ''' Creates a forward wave 
        ''' </summary>
        Public Shared Function Forward(ByVal Value As sComplexDbl) As sComplexDbl()
            Dim Result(1) As sComplexDbl
            ' Port 0 carries the value and port 1 is zero.
            Result(0) = Value
            Result(1) = 0
            Forward = Result
        End Function

#Region "Container"

        Private Wave() As sComplexDbl
        Private MyPortCount As Integer

        Public ReadOnly Property PortCount As Integer
            Get
                Return MyPortCount
            End Get
        End Property

        ''' <summary>
        ''' Returns the Scatter Parameters of all Ports
        ''' </summary>
        Public Function S() As sComplexDbl()
            S = Wave
        End Function

#End Region

        Public Overrides Function ToString() As String
            Dim Parts As New List(Of String)
            For i As Integer = 0 To Wave.GetUpperBound(0)
                ' The imaginary sign is written apart from its magnitude, so 3-2i gives "3 - 2 i";
                ' ports are joined with "|".
                Parts.Add(Wave(i).Re.ToString.Trim & CStr(IIf(Wave(i).Im < 0, " - ", " + ")) & System.Math.Abs(Wave(i).Im).ToString.Trim & " i")
            Next
            Return Join(Parts.ToArray, "|")
        End Function

    End Structure

End Namespace
