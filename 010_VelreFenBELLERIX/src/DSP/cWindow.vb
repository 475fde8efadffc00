' Builds tapered weighting windows of a chosen type and length and multiplies them in place into
' real or I/Q sample arrays. CalculateWindow calls one private generator for the type. The
' generator fills WindowSng and WindowDbl with the same window in single and double precision.
' CalculateWindow then scales both arrays so their mean square is one and stores the type and
' length. The ApplyWindow family first checks through WindowMatchesIQ or WindowMatchesVector that
' the data length equals the stored length, and can regenerate the window at the data's length
' when AutoCalcWindow is set. A Rectangle window never touches the data.
Imports System.Math
Imports VelreFen.BELLERIX.CrossProjectDef
Imports VelreFen.BELLERIX.Math

Namespace DSP

    ' *******************************************************************************
    ''' <summary>
    ''' A class to generate different windows and apply them to data
    ''' </summary>
    ''' *******************************************************************************
    Public Class cWindow
        ''' <summary>
        ''' Type of the last window that was calculated; CalculateWindow(Length) and the automatic
        ''' recalculation reuse it.
        ''' </summary>
        Private WindowType As eWindowType
        ''' <summary>
        ''' Length of the current window. It stays -1 after the default constructor, so no data
        ''' array matches it until a window of real length is calculated.
        ''' </summary>
        Private WindowLength As Integer = -1
        ''' <summary>
        ''' Single-precision coefficients, read only by the Single I/Q overload of ApplyWindow;
        ''' WindowDbl holds the same window for the Double overloads and ApplyWindowDbl.
        ''' </summary>
        Private WindowSng() As Single
        Private WindowDbl() As Double
        ''' <summary>
        ''' When True, a length mismatch at apply time regenerates the window at the data length
        ''' instead of making the apply call return False.
        ''' </summary>
        Private MyAutoCalcWindow As Boolean = False

        Public Property AutoCalcWindow() As Boolean
            Get
                Return MyAutoCalcWindow
            End Get
            Set(ByVal value As Boolean)
                MyAutoCalcWindow = value
            End Set
        End Property

        Public Sub New()
            ' Starts as a Rectangle window, which needs no coefficients, with length -1.
            CalculateWindow(eWindowType.Rectangle, -1)
        End Sub

        Public Sub New(ByVal Type As eWindowType, ByVal Length As Integer)
            CalculateWindow(Type, Length)
        End Sub

        ''' <summary>
        ''' Factor is read only when Type is BlackmanVariable.
        ''' </summary>
        Public Sub New(ByVal Type As eWindowType, ByVal Length As Integer, ByVal Factor As Double)
            CalculateWindow(Type, Length, Factor)
        End Sub

        ''' <summary>
        ''' Regenerates the stored window type at a new length; the automatic recalculation in
        ''' WindowMatchesIQ and WindowMatchesVector goes through this overload.
        ''' </summary>
        Public Sub CalculateWindow(ByVal Length As Integer)
            CalculateWindow(WindowType, Length)
        End Sub

        ' *******************************************************************************
        ''' <summary>
        ''' Calculate a window to defined length
        ''' </summary>
        ''' <param name="Type">Type of window</param>
        ''' <param name="Length">Length of needed window</param>
        ''' *******************************************************************************
        Public Sub CalculateWindow(ByVal Type As eWindowType, ByVal Length As Integer)
            ' Passes Factor 1, which only the BlackmanVariable case reads.
            CalculateWindow(Type, Length, 1)
        End Sub

        ' *******************************************************************************
        ''' <summary>
        ''' Calculate a window to defined length
        ''' </summary>
        ''' <param name="Type">Type of window</param>
        ''' <param name="Length">Length of needed window</param>
        ''' <param name="Factor">Parameter specifically for the different windows</param>
        ''' *******************************************************************************
        Public Sub CalculateWindow(ByVal Type As eWindowType, ByVal Length As Integer, ByVal Factor As Double)
            ' Rectangle allocates nothing, so earlier coefficient arrays stay as they were; the
            ' apply methods skip Rectangle, so those arrays are not read for it.
            Select Case Type
                Case eWindowType.Rectangle
                Case eWindowType.Triangular
                    Triangle(Length)
                Case eWindowType.Bartlett
                    Bartlett(Length)
                Case eWindowType.Hamming
                    Hamming(Length)
                Case eWindowType.Blackman
                    ' Factor 0.16 makes BlackmanVariable use the coefficients 0.42, 0.5 and 0.08.
                    BlackmanVariable(Length, 0.16)
                Case eWindowType.BlackmanExact
                    BlackmanExact(Length)
                Case eWindowType.BlackmanVariable
                    BlackmanVariable(Length, Factor)
                Case eWindowType.FlatTop
                    Flattop(Length)
                Case eWindowType.FlatTopImproved
                    FlattopRS(Length)
                Case Else
                    ' Types with no generator here, such as Hanning, throw before the type and
                    ' length are stored, so the previous window stays in effect.
                    Throw New Exception("Window type " & System.Enum.GetName(GetType(eWindowType), Type) & " is not implemented!")
            End Select
            Dim Energy As Double
            ' Dividing by the root mean square makes the mean of the squared coefficients one.
            ' Example: Hamming with Length 2 gives 0.08 and 0.08, so Energy is 0.0128,
            ' Energy/Length is 0.0064 and its root is 0.08, which turns both coefficients into 1.
            If Type <> eWindowType.Rectangle Then
                'Normalize windows to unity power
                For x As Integer = 0 To WindowSng.GetUpperBound(0)
                    Energy += WindowDbl(x) * WindowDbl(x)
                Next
                Vector.DivC_I(WindowSng, CSng(Sqrt(Energy / Length)))
                Vector.DivC_I(WindowDbl, CSng(Sqrt(Energy / Length)))
            End If
            ' Type and length are stored only after the generator and the normalization have
            ' finished.
            Me.WindowType = Type
            WindowLength = Length
        End Sub

        ' *******************************************************************************
        ''' <summary>
        ''' Apply the window to the data
        ''' </summary>
        ''' <param name="Values">Data array to be multiplied by window</param>
        ''' <remarks>
        ''' Window will be recalculated if AutoCalcWindow is set and the lengths don't match
        ''' </remarks>
        ''' *******************************************************************************
        Public Function ApplyWindow(ByRef Values() As Double) As Boolean
            ' A Rectangle window leaves Values unchanged and returns True whatever the array
            ' length.
            If WindowType <> eWindowType.Rectangle Then
                ' Returns False without changing Values if the array is Nothing, or if its length
                ' differs from the window while AutoCalcWindow is off.
                If WindowMatchesVector(Values) Then
                    For x As Integer = 0 To Values.GetUpperBound(0)
                        Values(x) *= WindowDbl(x)
                    Next
                Else
                    Return False
                End If
            End If
            Return True
        End Function

        ' *******************************************************************************
        ''' <summary>
        ''' Apply the window to the data
        ''' </summary>
        ''' <param name="I">I data to be multiplied by window</param>
        ''' <param name="Q">Q data to be multiplied by window</param>
        ''' <remarks>
        ''' Window will be recalculated if AutoCalcWindow is set and the lengths don't match
        ''' </remarks>
        ''' *******************************************************************************
        Public Function ApplyWindow(ByRef I() As Single, ByRef Q() As Single) As Boolean
            If WindowType <> eWindowType.Rectangle Then
                If WindowMatchesIQ(I, Q) Then
                    For x As Integer = 0 To I.GetUpperBound(0)
                        I(x) *= WindowSng(x)
                        Q(x) *= WindowSng(x)
                    Next
                Else
                    Return False
                End If
            End If
            Return True
        End Function

        ' *******************************************************************************
        ''' <summary>
        ''' Apply the window to the data
        ''' </summary>
        ''' <param name="I">I data to be multiplied by window</param>
        ''' <param name="Q">Q data to be multiplied by window</param>
        ''' <remarks>
        ''' Window will be recalculated if AutoCalcWindow is set and the lengths don't match
        ''' </remarks>
        ''' *******************************************************************************
        Public Function ApplyWindowDbl(ByRef I() As Single, ByRef Q() As Single) As Boolean
            ' Same as the Single overload of ApplyWindow but multiplies by the double-precision
            ' coefficients, rounding each product back to Single.
            If WindowType <> eWindowType.Rectangle Then
                If WindowMatchesIQ(I, Q) Then
                    For x As Integer = 0 To I.GetUpperBound(0)
                        I(x) = CSng(I(x) * WindowDbl(x))
                        Q(x) = CSng(Q(x) * WindowDbl(x))
                    Next
                Else
                    Return False
                End If
            End If
            Return True
        End Function

        ' *******************************************************************************
        ''' <summary>
        ''' Apply the window to the data
        ''' </summary>
        ''' <param name="I">I data to be multiplied by window</param>
        ''' <param name="Q">Q data to be multiplied by window</param>
        ''' <remarks>
        ''' Window will be recalculated if AutoCalcWindow is set and the lengths don't match
        ''' </remarks>
        ''' *******************************************************************************
        Public Function ApplyWindow(ByRef I() As Double, ByRef Q() As Double) As Boolean
            ' Double I/Q overload using WindowDbl, with the same length and recalculation rules as
            ' the Single overload.
            If WindowType <> eWindowType.Rectangle Then
                If WindowMatchesIQ(I, Q) Then
                    For x As Integer = 0 To I.GetUpperBound(0)
                        I(x) *= WindowDbl(x)
                        Q(x) *= WindowDbl(x)
                    Next
                Else
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Triangle whose end points are not zero. Each value is (2/N)*(N/2 - |n - (N-1)/2|); for N
        ''' = 4 this gives 0.25, 0.75, 0.75, 0.25 before normalization.
        ''' </summary>
        Private Sub Triangle(ByRef N As Integer)
            ReDim WindowSng(0 To N - 1)
            ReDim WindowDbl(0 To N - 1)
            Dim n2 As Integer = WindowDbl.GetUpperBound(0)
            Dim n2full As Integer = 0
            Dim scale As Double = 2.0 / N
            Dim center As Double = N - 1
            Dim WinPoint As Double
            ' The loop fills the first half plus the middle and mirrors each value to index n2 -
            ' n1. For even N the last pass rewrites a middle pair, which the symmetric formula
            ' keeps equal; the same scheme is used by every generator below.
            For n1 As Integer = 0 To (n2 + 1) \ 2
                n2full = n2 - n1
                WinPoint = scale * (N / 2 - Abs(n1 - center / 2))
                WindowSng(n1) = CSng(WinPoint)
                WindowSng(n2full) = WindowSng(n1)
                WindowDbl(n1) = WinPoint
                WindowDbl(n2full) = WindowDbl(n1)
            Next
        End Sub

        ''' <summary>
        ''' Triangle that reaches zero at both ends. Each value is scale*(center - |n - center|)
        ''' with center (N-1)/2 and scale 2/(N-1); for N = 5 this gives 0, 0.5, 1, 0.5, 0 before
        ''' normalization.
        ''' </summary>
        Private Sub Bartlett(ByRef N As Integer)
            ReDim WindowSng(0 To N - 1)
            ReDim WindowDbl(0 To N - 1)
            Dim n2 As Integer = WindowDbl.GetUpperBound(0)
            Dim n2full As Integer = 0
            Dim scale As Double = 2.0 / (N - 1)
            Dim center As Double = (N - 1) / 2.0
            Dim WinPoint As Double
            For n1 As Integer = 0 To (n2 + 1) \ 2
                n2full = n2 - n1
                WinPoint = scale * (center - Abs(n1 - center))
                WindowSng(n1) = CSng(WinPoint)
                WindowSng(n2full) = WindowSng(n1)
                WindowDbl(n1) = WinPoint
                WindowDbl(n2full) = WindowDbl(n1)
            Next
        End Sub

        ''' <summary>
        ''' Each value is 0.54 - 0.46*cos(2*pi*n/(N-1)), so both ends are 0.08 and the middle sample
        ''' of an odd-length window is 1.
        ''' </summary>
        Private Sub Hamming(ByRef N As Integer)
            'Window coefficients according FSQ/K10, Fourier Transformations
            Dim wc1 As Double = 0.54
            Dim wc2 As Double = 0.46
            'Calculate coefficients
            ReDim WindowSng(0 To N - 1)
            ReDim WindowDbl(0 To N - 1)
            Dim n2 As Integer = WindowDbl.GetUpperBound(0)
            Dim n2full As Integer = 0
            Dim scale As Double = WindowDbl.Length - 1
            scale = (2.0 * PI) / scale
            Dim Winpoint As Double
            For n1 As Integer = 0 To (n2 + 1) \ 2
                n2full = n2 - n1
                Winpoint = wc1
                Winpoint -= wc2 * Cos(scale * n1)
                WindowSng(n1) = CSng(Winpoint)
                WindowSng(n2full) = WindowSng(n1)
                WindowDbl(n1) = Winpoint
                WindowDbl(n2full) = WindowDbl(n1)
            Next
        End Sub

        ''' <summary>
        ''' Three-term cosine sum wc1 - wc2*cos(2*pi*n/(N-1)) + wc3*cos(4*pi*n/(N-1)) with fixed
        ''' coefficients.
        ''' </summary>
        Private Sub BlackmanExact(ByRef N As Integer)
            Dim wc1 As Double = 0.4265907136715391
            Dim wc2 As Double = 0.4965606190885641
            Dim wc3 As Double = 0.07684866723989682

            ReDim WindowSng(0 To N - 1)
            ReDim WindowDbl(0 To N - 1)
            Dim n2 As Integer = WindowDbl.GetUpperBound(0)
            Dim n2full As Integer = 0
            Dim scale As Double = WindowDbl.Length - 1
            Dim scale2 As Double = (4.0 * PI) / scale
            scale = (2.0 * PI) / scale
            Dim Winpoint As Double
            For n1 As Integer = 0 To (n2 + 1) \ 2
                n2full = n2 - n1
                Winpoint = wc1
                Winpoint -= wc2 * Cos(scale * n1)
                Winpoint += wc3 * Cos(scale2 * n1)
                WindowSng(n1) = CSng(Winpoint)
                WindowSng(n2full) = WindowSng(n1)
                WindowDbl(n1) = Winpoint
                WindowDbl(n2full) = WindowDbl(n1)
            Next
        End Sub

        ''' <summary>
        ''' The coefficients (1-Factor)/2, 1/2 and Factor/2 make both ends exactly 0 and the middle
        ''' of an odd-length window exactly 1 for any Factor, because the cosines there are 1, 1 and
        ''' -1, 1.
        ''' </summary>
        Private Sub BlackmanVariable(ByRef N As Integer, ByVal Factor As Double)
            Dim wc1 As Double = (1.0 - Factor) / 2.0
            Dim wc2 As Double = 1.0 / 2.0
            Dim wc3 As Double = Factor / 2.0
            ReDim WindowSng(0 To N - 1)
            ReDim WindowDbl(0 To N - 1)
            Dim n2 As Integer = WindowDbl.GetUpperBound(0)
            Dim n2full As Integer = 0
            Dim scale As Double = WindowDbl.Length - 1
            Dim scale2 As Double = (4.0 * PI) / scale
            scale = (2.0 * PI) / scale
            Dim Winpoint As Double
            For n1 As Integer = 0 To (n2 + 1) \ 2
                n2full = n2 - n1
                Winpoint = wc1
                Winpoint -= wc2 * Cos(scale * n1)
                Winpoint += wc3 * Cos(scale2 * n1)
                WindowSng(n1) = CSng(Winpoint)
                WindowSng(n2full) = WindowSng(n1)
                WindowDbl(n1) = Winpoint
                WindowDbl(n2full) = WindowDbl(n1)
            Next
        End Sub

        ''' <summary>
        ''' Five-term cosine sum with alternating signs; before normalization the ends are 1 - 1.93
        ''' + 1.29 - 0.388 + 0.032 = 0.004 and the middle of an odd-length window is 4.64. The
        ''' overall scale is later removed by the unity-power normalization.
        ''' </summary>
        Private Sub Flattop(ByRef N As Integer)
            Dim wc1 As Double = 1.0
            Dim wc2 As Double = 1.93
            Dim wc3 As Double = 1.29
            Dim wc4 As Double = 0.388
            Dim wc5 As Double = 0.032

            ReDim WindowSng(0 To N - 1)
            ReDim WindowDbl(0 To N - 1)
            Dim n2 As Integer = WindowDbl.GetUpperBound(0)
            Dim n2full As Integer = 0
            Dim scale As Double = WindowDbl.Length - 1
            Dim scale2 As Double = (4.0 * PI) / scale
            Dim scale3 As Double = (6.0 * PI) / scale
            Dim scale4 As Double = (8.0 * PI) / scale
            scale = (2.0 * PI) / scale
            Dim Winpoint As Double
            For n1 As Integer = 0 To (n2 + 1) \ 2
                n2full = n2 - n1
                Winpoint = wc1
                Winpoint -= wc2 * Cos(scale * n1)
                Winpoint += wc3 * Cos(scale2 * n1)
                Winpoint -= wc4 * Cos(scale3 * n1)
                Winpoint += wc5 * Cos(scale4 * n1)
                WindowSng(n1) = CSng(Winpoint)
                WindowSng(n2full) = WindowSng(n1)
                WindowDbl(n1) = Winpoint
                WindowDbl(n2full) = WindowDbl(n1)
            Next
        End Sub

        ''' <summary>
        ''' Same five-term form as Flattop with other coefficients; the ends come out at 0.209671 -
        ''' 0.407331 + 0.2812255 - 0.092669 + 0.009104 = 0.0000005 before normalization.
        ''' </summary>
        Private Sub FlattopRS(ByVal N As Integer)
            Dim wc1 As Double = 0.209671
            Dim wc2 As Double = 0.407331
            Dim wc3 As Double = 0.2812255
            Dim wc4 As Double = 0.092669
            Dim wc5 As Double = 0.009104

            ReDim WindowSng(0 To N - 1)
            ReDim WindowDbl(0 To N - 1)
            Dim n2 As Integer = WindowSng.GetUpperBound(0)
            Dim n2full As Integer = 0
            Dim scale As Double = WindowDbl.Length - 1
            Dim scale2 As Double = (4.0 * PI) / scale
            Dim scale3 As Double = (6.0 * PI) / scale
            Dim scale4 As Double = (8.0 * PI) / scale
            scale = (2.0 * PI) / scale
            Dim Winpoint As Double
            For n1 As Integer = 0 To (n2 + 1) \ 2
                n2full = n2 - n1
                Winpoint = wc1
                Winpoint -= wc2 * Cos(scale * n1)
                Winpoint += wc3 * Cos(scale2 * n1)
                Winpoint -= wc4 * Cos(scale3 * n1)
                Winpoint += wc5 * Cos(scale4 * n1)
                WindowSng(n1) = CSng(Winpoint)
                WindowSng(n2full) = WindowSng(n1)
                WindowDbl(n1) = Winpoint
                WindowDbl(n2full) = WindowDbl(n1)
            Next
        End Sub

        ''' <summary>
        ''' Passes Parameter 0; the overload it calls does not read Parameter.
        ''' </summary>
        Private Function SignalWindowCoher(ByVal Window As eWindowType) As Double
            Return SignalWindowCoher(Window, 0)
        End Function

        ''' <summary>
        ''' Returns the window's coherent gain as a positive attenuation in dB,
        ''' -20*log10(ScaleFactor). For example, 0.5 gives about 6.02 dB and Rectangle gives 0. A
        ''' type not listed leaves ScaleFactor at 0, and Log(0) then makes the result positive
        ''' infinity.
        ''' </summary>
        Private Function SignalWindowCoher(ByVal Window As eWindowType, ByVal Parameter As Double) As Double
            Dim ScaleFactor As Single
            Select Case Window
                Case eWindowType.Rectangle
                    ScaleFactor = 1
                Case eWindowType.Bartlett
                    ScaleFactor = 0.5
                Case eWindowType.Triangular
                    ScaleFactor = 0.5
                Case eWindowType.Hanning
                    ScaleFactor = 0.5
                Case eWindowType.Hamming
                    ScaleFactor = 0.54
                Case eWindowType.BlackmanVariable
                    ScaleFactor = 0.42
                Case eWindowType.BlackmanExact
                    ScaleFactor = 0.4265907
                Case eWindowType.FlatTop
                    ScaleFactor = 0.2155789
            End Select
            Dim WindowScaleFactor As Double = -20.0 * (Log(ScaleFactor) / Log(10.0))
            Return WindowScaleFactor

        End Function

        ''' <summary>
        ''' Generic so that one check serves both Single and Double arrays. A recalculation keeps
        ''' the stored WindowType, and afterwards WindowLength equals I.Length.
        ''' </summary>
        Private Function WindowMatchesIQ(Of T)(ByRef I() As T, ByRef Q() As T) As Boolean
            Dim ReCalc As Boolean = False
            If IsNothing(I) Then Return False
            If IsNothing(Q) Then Return False
            If I.Length <> Q.Length Then Return False
            If I.Length <> WindowLength Then ReCalc = True
            If Q.Length <> WindowLength Then ReCalc = True
            If Not ReCalc Then Return True
            If AutoCalcWindow Then
                CalculateWindow(I.Length)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Single-array form of WindowMatchesIQ with the same null, length and recalculation rules.
        ''' </summary>
        Private Function WindowMatchesVector(Of T)(ByRef Vector() As T) As Boolean
            Dim ReCalc As Boolean = False
            If IsNothing(Vector) Then Return False
            If Vector.Length <> WindowLength Then ReCalc = True
            If Not ReCalc Then Return True
            If AutoCalcWindow Then
                CalculateWindow(Vector.Length)
                Return True
            Else
                Return False
            End If
        End Function
    End Class
End Namespace
