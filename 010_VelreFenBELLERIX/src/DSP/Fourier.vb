Namespace DSP
    ''' <summary>
    ''' Complex forward DFT on split I/Q arrays, in place and unscaled:
    ''' X(k) = Sum over n of x(n)·e^(-j2πkn/N), for any length N (I and Q of equal length).
    ''' The work is handed on to MathNet.Numerics.
    ''' </summary>
    Public Class Fourier
        Public Shared Sub FFT(ByRef I() As Single, ByRef Q() As Single)
            MathNet.Numerics.IntegralTransforms.Fourier.Forward(I, Q, MathNet.Numerics.IntegralTransforms.FourierOptions.NoScaling)
        End Sub

        Public Shared Sub FFT(ByRef I() As Double, ByRef Q() As Double)
            MathNet.Numerics.IntegralTransforms.Fourier.Forward(I, Q, MathNet.Numerics.IntegralTransforms.FourierOptions.NoScaling)
        End Sub
    End Class
End Namespace
