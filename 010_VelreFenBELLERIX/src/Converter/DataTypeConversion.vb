Imports VelreFen.BELLERIX.Generics
Namespace Converter
    Public Class DataTypeConversion
        ' TO SHORT (INT16)
        ' Cast a byte array to a short array
        Public Shared Function ToShort(ByRef Array() As Byte) As Int16()
            ' Sizing by the upper bound gives the same length; an empty input has upper bound -1
            ' and yields an empty output. Byte values 0 to 255 always fit Int16.
            Dim ShortArray(Array.GetUpperBound(0)) As Int16
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                ShortArray(V1) = Array(V1)
            Next
            ToShort = ShortArray
        End Function

        ' TO SINGLE
        ' Ctype does not always perform 64->32-bit conversion in 64-bit systems
        Public Shared Function ToSingle(ByRef Array() As Int16) As Single()
            ' Every Int16 is exactly representable as Single, so this is a lossless widening.
            Dim Out(Array.GetUpperBound(0)) As Single
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        ''' <summary>
        ''' Integers above 2^24 in magnitude lose precision in Single, e.g. 16777217 becomes
        ''' 16777216.
        ''' </summary>
        Public Shared Function ToSingle(ByRef Array() As Integer) As Single()
            Dim Out(Array.GetUpperBound(0)) As Single
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        ''' <summary>
        ''' Each Double is rounded to the nearest Single; magnitudes beyond Single's range become
        ''' infinity rather than throwing.
        ''' </summary>
        Public Shared Function ToSingle(ByRef Array() As Double) As Single()
            Dim Out(Array.GetUpperBound(0)) As Single
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = CType(Array(V1), Single)
            Next
            Return Out
        End Function

        ' TO DOUBLE
        ' Ctype does not always perform 64->32-bit conversion in 64-bit systems
        Public Shared Function ToDouble(ByRef Array() As Byte) As Double()
            ' Byte, Int16, UInt16, Integer, UInt32 and Single all fit a Double exactly, so these
            ' overloads are lossless.
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        Public Shared Function ToDouble(ByRef Array() As Int16) As Double()
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        Public Shared Function ToDouble(ByRef Array() As UInt16) As Double()
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        Public Shared Function ToDouble(ByRef Array() As Integer) As Double()
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        Public Shared Function ToDouble(ByRef Array() As UInt32) As Double()
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        ''' <summary>
        ''' Values beyond 2^53 in magnitude are rounded to the nearest representable Double.
        ''' </summary>
        Public Shared Function ToDouble(ByRef Array() As Long) As Double()
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        ''' <summary>
        ''' UInt64 values above 2^53 are rounded the same way.
        ''' </summary>
        Public Shared Function ToDouble(ByRef Array() As UInt64) As Double()
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        Public Shared Function ToDouble(ByRef Array() As Single) As Double()
            Dim Out(Array.GetUpperBound(0)) As Double
            For V1 As Integer = 0 To Array.GetUpperBound(0)
                Out(V1) = Array(V1)
            Next
            Return Out
        End Function

        ''' <summary>
        ''' Delegates to the generic CreateCopy instead of a conversion loop, since no type change
        ''' is needed.
        ''' </summary>
        Public Shared Function ToDouble(ByRef Array() As Double) As Double()
            Return CreateCopy(Of Double)(Array)
        End Function

        ' FROM IxQx STORAGE
        ' I_Vector and Q_Vector are joined into IQ and returned as one array (Generates new array)
        Public Shared Function ToSingleIQIQ(ByRef I() As Double, ByRef Q() As Double) As Single()
            Dim IQ() As Single
            Dim Pos As Integer

            ' Output is twice the length of I, laid out I0, Q0, I1, Q1...; e.g. I = {1, 2}, Q =
            ' {3, 4} gives {1, 3, 2, 4}. Q must have at least as many elements as I, and any extra
            ' Q elements are ignored.
            ReDim IQ((I.Length * 2) - 1)
            Pos = 0
            For V1 As Integer = 0 To I.GetUpperBound(0)
                IQ(Pos) = I(V1)       ' I
                IQ(Pos + 1) = Q(V1)   ' Q
                Pos = Pos + 2
            Next
            Return IQ
        End Function

        ' TO IxQx STORAGE
        ' The IQIQ array is split into I (CType) and Q (CType) (Generates new target arrays)
        Public Shared Sub FromIQIQ(ByRef IQIQ() As Single, ByRef I() As Double, ByRef Q() As Double)
            Dim Pos As Integer

            ' Both targets get half the source length. IQIQ must have even length: with an odd
            ' length the last step reads past IQIQ and writes past both targets.
            ReDim I((IQIQ.Length \ 2) - 1)
            ReDim Q((IQIQ.Length \ 2) - 1)
            Pos = 0
            For V1 As Integer = 0 To IQIQ.GetUpperBound(0) Step 2
                I(Pos) = IQIQ(V1)       ' I
                Q(Pos) = IQIQ(V1 + 1)   ' Q
                Pos = Pos + 1
            Next
        End Sub

    End Class
End Namespace
