' Shared numeric helpers with no state, so each result depends only on the arguments.
' BinomialCoefficient gives an exact integer binomial coefficient. Interpolation gives a straight
' line through two points, clamped to the end values. The two EVM overloads return a squared-error
' power divided by either the reference power or the measured power.
Namespace Math
    Public Class Functions
        Public Shared Function BinomialCoefficient(ByVal N As Integer, ByVal K As Integer) As Long
            Dim bc As Long = 0

            If K = 0 Then
                Return 1L
            End If
            ' C(N,K) = C(N,N-K) lets the loop run over the smaller K. For example, (5,3) becomes
            ' (5,2): bc starts at 5, then 5·4 = 20, and 20 \ 2 = 10.
            If 2 * K > N Then Return BinomialCoefficient(N, N - K)

            bc = N
            For i As Integer = 2 To K
                ' Multiplying before dividing keeps each step exact. After step i, bc holds
                ' C(N,i), so the integer division never leaves a remainder.
                bc *= (N + 1 - i)
                bc \= i
            Next
            Return bc
        End Function

        Public Shared Function Interpolation(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X As Double) As Double
            Dim m As Double
            Dim a As Double
            Dim h As Double

            'Falls x1 größer als x2, tauschen
            If X1 > X2 Then
                h = X1
                X1 = X2
                X2 = h

                h = Y1
                Y1 = Y2
                Y2 = h
            End If

            ' X outside [X1, X2] returns the nearer end's Y instead of extrapolating. For example,
            ' with points (0,0) and (10,20), X = 12 gives 20, and X = 2.5 gives 5 (m = 2, a = 0).
            If X > X2 Then
                Interpolation = Y2
            ElseIf X < X1 Then
                Interpolation = Y1
            Else
                m = (Y1 - Y2) / (X1 - X2)
                a = Y1 - m * X1
                Interpolation = m * X + a
            End If

        End Function

        Public Shared Function EVM( _
         ByRef IRef() As Double, _
         ByRef QRef() As Double, _
         ByRef IMeas() As Double, _
         ByRef QMeas() As Double, _
         ByVal NormalizeToRef As Boolean) As Double

            Dim Num As Double = 0
            Dim Den As Double = 0
            Dim idx As Integer

            ' The loop runs to IRef's upper bound, so QRef, IMeas and QMeas must each be at least
            ' that long.
            For idx = 0 To IRef.GetUpperBound(0)
                Num += (IMeas(idx) - IRef(idx)) * (IMeas(idx) - IRef(idx)) + _
                       (QMeas(idx) - QRef(idx)) * (QMeas(idx) - QRef(idx))
            Next

            ' The result is a power ratio, not its root. For example, reference (1,0) against
            ' measurement (1.1,0) gives 0.01/1 = 0.01.
            If NormalizeToRef Then
                For idx = 0 To IRef.GetUpperBound(0)
                    Den += IRef(idx) * IRef(idx) + QRef(idx) * QRef(idx)
                Next
                Return Num / Den
            Else
                For idx = 0 To IRef.GetUpperBound(0)
                    Den += IMeas(idx) * IMeas(idx) + QMeas(idx) * QMeas(idx)
                Next
                Return Num / Den
            End If


        End Function

        Public Shared Function EVM( _
         ByRef Ref() As Double, _
         ByRef Meas() As Double, _
         ByVal NormalizeToRef As Boolean) As Double

            Dim Num As Double = 0
            Dim Den As Double = 0
            Dim idx As Integer

            ' Ref sets the length, so Meas must be at least as long.
            For idx = 0 To Ref.GetUpperBound(0)
                Num += (Meas(idx) - Ref(idx)) * (Meas(idx) - Ref(idx))
            Next

            If NormalizeToRef Then
                For idx = 0 To Ref.GetUpperBound(0)
                    Den += Ref(idx) * Ref(idx)
                Next
                Return Num / Den
            Else
                For idx = 0 To Ref.GetUpperBound(0)
                    Den += Meas(idx) * Meas(idx)
                Next
                Return Num / Den
            End If

        End Function


    End Class
End Namespace
