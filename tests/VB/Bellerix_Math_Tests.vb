' Tests of the 010 math and utility area: array math, unit conversion, limits, statistics,
' calculus, windows and FFT, signal generation, array helpers, strings, converters, patterns,
' attributes and property converters.
Imports Xunit
Imports VelreFen.BELLERIX.Math
Imports VelreFen.BELLERIX.Calculus
Imports VelreFen.BELLERIX.DSP
Imports VelreFen.BELLERIX.SignalGen
Imports VelreFen.BELLERIX.StringOp
Imports VelreFen.BELLERIX.Converter
Imports VelreFen.BELLERIX.Pattern
Imports VelreFen.BELLERIX.CrossProjectDef
Imports BX = VelreFen.BELLERIX
Imports Generics = VelreFen.BELLERIX.Generics
Imports CM = VelreFen.BELLERIX.ComponentModel
Imports SCM = System.ComponentModel

Public Class Bellerix_Math_Tests

    ''' <summary>
    ''' xUnit creates a new instance of this class for every test, so the culture is set on the test
    ''' thread before each test method runs. Expected strings such as "30.00 kHz", "2.0 dBm" and
    ''' "1.5" depend on it.
    ''' </summary>
    Public Sub New()
        ' ValToString and StringToVal format with the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
    End Sub

    ''' <summary>
    ''' Parses comma-separated literals with the invariant culture, so "3.75" reads the same
    ''' whatever the thread culture is. Empty text returns an empty array instead of reaching
    ''' Double.Parse("").
    ''' </summary>
    Private Shared Function D(ByVal Text As String) As Double()
        If Text = "" Then Return New Double() {}
        Return Text.Split(","c).Select(Function(x) Double.Parse(x, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function
    ''' <summary>
    ''' Builds the Single inputs by parsing through D and narrowing each value with CSng. Literals
    ''' such as 0.1 therefore carry Single rounding.
    ''' </summary>
    Private Shared Function S(ByVal Text As String) As Single()
        Return D(Text).Select(Function(x) CSng(x)).ToArray()
    End Function
    ''' <summary>
    ''' Compares any array (Single, Double, Integer) against Double expectations by boxing each
    ''' element and converting it with CDbl. A length mismatch fails before the index loop runs. Tol
    ''' is an absolute difference, not a relative one.
    ''' </summary>
    Private Shared Sub Near(ByVal Expected() As Double, ByVal Actual As IEnumerable, Optional ByVal Tol As Double = 0.001)
        Dim A() As Double = Actual.Cast(Of Object).Select(Function(o) CDbl(o)).ToArray()
        Assert.True(Expected.Length = A.Length, "length " & A.Length & " <> " & Expected.Length)
        For i As Integer = 0 To A.Length - 1
            Assert.True(System.Math.Abs(Expected(i) - A(i)) <= Tol, "[" & i & "] " & A(i) & " <> " & Expected(i))
        Next
    End Sub

    ' ---------- reduce traces and arrays ----------
    <Theory>
    <InlineData("1,5,2,8,3,3,9,0,4,4", eDetector.Max, 4, "8,9,4")>
    <InlineData("1,5,2,8,3,3,9,0,4,4", eDetector.Min, 4, "1,0,4")>
    <InlineData("1,5,2,8,3,3,9,0,4,4", eDetector.Average, 4, "4,3.75,4")>
    <InlineData("1,5,2,8,3,3,9,0,4,4", eDetector.Sample, 4, "1,3,4")>
    <InlineData("3,4", eDetector.RMS, 2, "3.535534")>
    <InlineData("4,1,3,2", eDetector.Median, 4, "3")>
    <InlineData("1,5,2", eDetector.Max, 0, "5")>
    <InlineData("", eDetector.Max, 4, "")>
    Public Sub Detector_ReducesBlocks(ByVal Input As String, ByVal Mode As eDetector, ByVal Width As Integer, ByVal Expected As String)
        ' Width 4 cuts the ten values into blocks [1,5,2,8], [3,3,9,0] and [4,4]. The last block
        ' is partial and still yields a value. Average gives 15/4 = 3.75 for the middle block.
        ' Sample takes each block's first value. RMS of 3,4 is √(25/2) = 3.5355. Median of 4,1,3,2
        ' sorts to 1,2,3,4 and returns 3. Width 0 reduces the whole array to one value.
        Dim F() As Single = S(Input)
        Near(D(Expected), ArrayMath.Detector(F, Mode, Width))
        Dim FD() As Double = D(Input)
        ' The result is shorter than the input, so after this call FD holds the reduced array. The
        ' same expectations then apply to the Double in-place path.
        ArrayMath.DetectorInPlace(FD, Mode, Width)
        Near(D(Expected), FD)
    End Sub

    <Fact>
    Public Sub ArrayMath_Reductions()
        Dim Pos As Integer
        Dim V() As Single = S("1,5,2")
        ' Max and Min report the index of the extreme value through Pos. Here 5 is at index 1 and
        ' 1 is at index 0.
        Assert.Equal(5.0F, ArrayMath.Max(V, Pos)) : Assert.Equal(1, Pos)
        Assert.Equal(1.0F, ArrayMath.Min(V, Pos)) : Assert.Equal(0, Pos)
        Assert.Equal(2.5, ArrayMath.Mean(D("1,2,3,4")))
        Assert.Equal(8.0F, ArrayMath.Sum(V))
        ' NaN and +Infinity are skipped. The maximum is 3 at index 3, not the infinity at index 2,
        ' and the minimum is 1.
        Dim WithNaN() As Single = {1, Single.NaN, Single.PositiveInfinity, 3}
        Assert.Equal(3.0F, ArrayMath.MaxIgnoreInvalidNumbers(WithNaN, Pos)) : Assert.Equal(3, Pos)
        Assert.Equal(1.0F, ArrayMath.MinIgnoreInvalidNumbers(WithNaN))
        Dim Mn, Mx As Single
        ' MaxMin returns both extremes through ByRef arguments, in the order min then max.
        ArrayMath.MaxMin(V, Mn, Mx) : Assert.Equal(1.0F, Mn) : Assert.Equal(5.0F, Mx)
        Assert.Equal(6.0F, ArrayMath.Max2D(New Single(,) {{1, 6}, {3, 2}}))
        ' running max / min over traces
        Dim Hold() As Single = S("1,5"), Nw() As Single = S("3,2")
        ' Two-array Max and Min update Hold element by element. Max gives (max(1,3), max(5,2)) =
        ' (3,5). Min then gives (min(3,3), min(5,2)) = (3,2). This is how a max-hold or min-hold
        ' trace accumulates.
        ArrayMath.Max(Hold, Nw) : Near(D("3,5"), Hold)
        ArrayMath.Min(Hold, Nw) : Near(D("3,2"), Hold)
        Assert.Equal(7.0F, BX.Statistics.SimpleStat.Max(S("1,7,3")))
        Assert.Equal(1.0F, BX.Statistics.SimpleStat.Min(S("1,7,3")))
    End Sub

    <Fact>
    Public Sub ArrayMath_EmptyAndNothingArrays()
        Dim Pos As Integer
        Dim E() As Single = {}, ED() As Double = {}, N() As Double = Nothing
        ' The empty cases differ by overload. An empty Single array gives Single.MinValue. A
        ' Nothing Double array with a position argument gives NaN and Pos = -1.
        Assert.Equal(Single.MinValue, ArrayMath.Max(E))
        Assert.True(Double.IsNaN(ArrayMath.Max(N, Pos))) : Assert.Equal(-1, Pos)
        ' An empty mean and an empty RMS both come back as 0 rather than NaN.
        Assert.Equal(0.0, ArrayMath.Mean(ED))
        Assert.Equal(0.0, ArrayMath.RMS(E))
        ' I/Q of different lengths
        Assert.True(Double.IsNaN(ArrayMath.RMS(S("1,2"), S("1"))))
    End Sub

    <Fact>
    Public Sub ArrayMath_IQPowerAndCrest()
        ' With one I/Q pair, RMS is the magnitude: √(3² + 4²) = 5. Both the Single and Double
        ' overloads agree.
        Assert.Equal(5.0, ArrayMath.RMS(S("3"), S("4")), 6)
        Assert.Equal(5.0, ArrayMath.RMS(D("3"), D("4")), 6)
        ' Crest factor is in dB. The peak power is 1 and the mean power is 1/4, a ratio of 4, and
        ' 10·log10(4) = 6.0206.
        Assert.Equal(6.0206, ArrayMath.CrestFactor(S("1,0,0,0"), S("0,0,0,0")), 3)
        Assert.Equal(6.0206, ArrayMath.CrestFactor(D("1,0,0,0"), D("0,0,0,0")), 3)
        Dim Mx, Mn As Double
        ' MaxMinIQ works on magnitudes: √(9+16) = 5 is the maximum and √(1+0) = 1 is the minimum.
        ' Note the output order here is max then min.
        ArrayMath.MaxMinIQ(S("3,1"), S("4,0"), Mx, Mn)
        Assert.Equal(5.0, Mx, 5) : Assert.Equal(1.0, Mn, 5)
        Assert.Equal(5.0F, ArrayMath.MaxAmp(S("3,1"), S("4,0")))
    End Sub

    <Fact>
    Public Sub CVector_GenericCalculators()
        Dim Pos As Integer
        ' Sigma divides by N, the population form. For 2,4,4,4,5,5,7,9 the mean is 5 and the
        ' squared deviations sum to 32. 32/8 = 4, and √4 = 2.
        Assert.Equal(2.0, cVector(Of Double, sDblCalculus).Sigma(D("2,4,4,4,5,5,7,9")), 9)
        Assert.Equal(5.0, cVector(Of Integer, sInt32Calculus).Mean(New Integer() {2, 4, 9}), 9)
        ' With integers 1 and 2 the mean is 1.5, giving sigma √((0.25+0.25)/2) = 0.5. If the mean
        ' were truncated to the Integer 1, sigma would be √0.5 instead.
        Assert.Equal(0.5, cVector(Of Integer, sInt32Calculus).Sigma(New Integer() {1, 2}), 9)
        ' For equal maxima the reported position is the first one, index 1.
        Assert.Equal(5.0F, cVector(Of Single, sSngCalculus).Max(S("1,5,5,2"), Pos)) : Assert.Equal(1, Pos)
        Assert.Equal(1.0F, cVector(Of Single, sSngCalculus).Min(S("1,5,5,2")))
        Assert.Equal(13.0, cVector(Of Double, sDblCalculus).Sum(D("1,5,5,2")))
        ' the mean stays a Double (slip S5)
        Assert.Equal(1.0, cVector(Of Double, sDblCalculus).Sigma(New Double() {1000000000.0, 1000000002.0}), 9)
        Dim Calc As New sDblComplexCalculus
        ' Sqr squares a complex value: (1+2i)² = 1 − 4 + 4i = −3 + 4i.
        Dim Sq As sComplexDbl = Calc.Sqr(New sComplexDbl(1, 2))
        Assert.Equal(-3.0, Sq.Re, 12) : Assert.Equal(4.0, Sq.Im, 12)
        ' Converting a Double into the complex type keeps 0.1 exactly, with no Single rounding.
        Assert.Equal(0.1, Calc.ConvertFrom(0.1).Re)
        ' 16777217 is 2^24 + 1, which a Single cannot hold. Exact equality shows the Double
        ' calculator converts without passing through Single.
        Assert.Equal(16777217.0, New sDblCalculus().ConvertFrom(16777217))
    End Sub

    ' ---------- transform traces and I/Q ----------
    <Fact>
    Public Sub ArrayMath_DiffIntegrateLimit()
        ' Diff returns n−1 successive differences: 4−1 = 3 and 9−4 = 5.
        Near(D("3,5"), ArrayMath.Diff(S("1,4,9")))
        ' Integrate returns n+1 running sums that start at 0: 0, 1, 1+2 = 3, 3+3 = 6. Diff of that
        ' result gives back the input.
        Dim Integ() As Single = ArrayMath.Integrate(S("1,2,3"))
        Near(D("0,1,3,6"), Integ)
        Near(D("1,2,3"), ArrayMath.Diff(Integ))
        Dim F() As Single = S("-5,0,5")
        ' With upper limit 2 and lower limit −1, −5 is raised to −1 and 5 is cut to 2.
        ArrayMath.LimitSignal(F, 2, -1) ' Upper before Lower
        Near(D("-1,0,2"), F)
        ' The scalar overload takes the lower limit before the upper: 7 is clamped to 5 and −7 to
        ' 0 within [0,5]. This is the reverse of the array overload's order.
        Assert.Equal(5, ArrayMath.LimitSignal(7, 0, 5))
        Assert.Equal(0, ArrayMath.LimitSignal(-7, 0, 5))
    End Sub

    <Fact>
    Public Sub ArrayMath_WeightingNormalizePolynomial()
        Dim W() As Single = S("1,1,1")
        ' With exponent 1 the weights come out as (x − min)/(max − min) of the second array: 2→0,
        ' 4→0.5, 6→1. W started as ones, so it shows the weights directly.
        ArrayMath.PowerWeighting(W, S("2,4,6"), 1)
        Near(D("0,0.5,1"), W)
        Dim I() As Single = S("3,0"), Q() As Single = S("4,1")
        ' The largest I/Q magnitude, √(3²+4²) = 5, is scaled to 1. The first pair becomes (0.6,
        ' 0.8) and the magnitude-1 pair becomes (0, 0.2).
        ArrayMath.Normalize(I, Q, 1)
        Near(D("0.6,0"), I) : Near(D("0.8,0.2"), Q)
        Dim P() As Single = S("2")
        ' Coefficients are in ascending power, so at x = 2 the result is 1 + 2·2 + 3·2² = 17. The
        ' scalar overload rewrites X the same way.
        ArrayMath.ApplyPolyEquationInplace(P, S("1,2,3"))
        Near(D("17"), P)
        Dim X As Double = 2
        ArrayMath.ApplyPolyEquationInplace(X, D("1,2,3"))
        Assert.Equal(17.0, X, 9)
        ' Each exponent is applied to base 10: 10² = 100 and 10⁻¹ = 0.1.
        Near(D("100,0.1"), ArrayMath.Power(10, D("2,-1")))
        Near(D("-1,2"), ArrayMath.Negate(S("1,-2")))
        Near(D("1,2"), ArrayMath.Abs(S("-1,2")))
        Near(D("5"), ArrayMath.Abs(D("3"), D("-4")))
    End Sub

    <Fact>
    Public Sub ArrayMath_IQRotationAndPhase()
        Dim I() As Single = S("4,2"), Q() As Single = S("5,3")
        Assert.Equal(5.0, ArrayMath.RemoveDC(I, Q), 5)
        Near(D("1,-1"), I) : Near(D("1,-1"), Q)
        Dim RI() As Double = D("1"), RQ() As Double = D("0")
        ' Rotating 1 + 0j by π/2 gives 0 + 1j.
        ArrayMath.Rotate(RI, RQ, System.Math.PI / 2)
        Near(D("0"), RI, 0.000000001) : Near(D("1"), RQ, 0.000000001)
        Dim Amp() As Double = Nothing, Ph() As Double = Nothing, BI() As Double = Nothing, BQ() As Double = Nothing
        ArrayMath.IQ_to_RPhi(D("0,-2"), D("1,0"), Amp, Ph)
        Near(D("1,2"), Amp) : Near({System.Math.PI / 2, System.Math.PI}, Ph)
        ArrayMath.RPhi_to_IQ(Amp, Ph, BI, BQ)
        Near(D("0,-2"), BI, 0.000000001) : Near(D("1,0"), BQ, 0.000000001)
        Assert.Equal(System.Math.PI / 4, ArrayMath.Phase(1.0, 1.0), 9)
        ' 7 rad lies outside −π..π and folds by one turn: 7 − 2π = 0.7168147.
        Assert.Equal(0.7168147, ArrayMath.PhaseDeRotate(7), 6)
        ' Unwrap turns phases folded into -PI..PI (Atan2) back into a steady rise, past a second fold too.
        Dim Folded() As Double = Enumerable.Range(0, 9).Select(Function(k) System.Math.Atan2(System.Math.Sin(1.2 * k), System.Math.Cos(1.2 * k))).ToArray()
        ' A Single copy is taken before unwrapping, so both overloads start from the same folded
        ' phases.
        Dim FoldedSingle() As Single = DataTypeConversion.ToSingle(Folded)
        ' Steps of 1.2 rad fold first at k = 3, where 3.6 becomes 3.6 − 2π ≈ −2.68. They fold
        ' again later, where 7.2 becomes ≈ 0.92. Unwrap adds 2π wherever a jump exceeds π,
        ' restoring 1.2·k.
        ArrayMath.Unwrap(Folded) : ArrayMath.Unwrap(FoldedSingle)
        Near(D("0,1.2,2.4,3.6,4.8,6,7.2,8.4,9.6"), Folded) : Near(D("0,1.2,2.4,3.6,4.8,6,7.2,8.4,9.6"), FoldedSingle)
    End Sub

    <Fact>
    Public Sub Vector_ElementOps()
        ' The second array is longer, and the result has only the first array's two elements: 5−1
        ' and 3−1. The extra 9 is dropped.
        Near(D("4,2"), Vector.Sub(S("5,3"), S("1,1,9")))
        ' Integer input is divided as floating point, so 7/2 yields 3.5.
        Near(D("3.5"), Vector.DivC(New Integer() {7}, 2))
        Near(D("2"), Vector.Log(D("100"), 10))
        Near(D("2,4"), Vector.MulC(D("1,2"), 2))
        Near(D("3,8"), Vector.Mul(D("1,2"), D("3,4")))
        Near(D("3,2"), Vector.Div(D("6,8"), D("2,4")))
        Near(D("9,4"), Vector.Power(D("3,2"), 2))
        Near(D("3,2"), Vector.Sqrt(D("9,4")))
        Dim V() As Double = D("1,2")
        ' The _I variants modify V in place: (1,2) +1 → (2,3), ×2 → (4,6), ÷4 → (1,1.5), negated →
        ' (−1,−1.5).
        Vector.AddC_I(V, 1) : Vector.MulC_I(V, 2) : Vector.DivC_I(V, 4) : Vector.Negate_I(V)
        Near(D("-1,-1.5"), V)
        ' Element-wise in place: ×(2,2) gives (−2,−3), then ÷(−1,−3) gives (2,1).
        Vector.Mul_I(V, D("2,2")) : Vector.Div_I(V, D("-1,-3"))
        Near(D("2,1"), V)
    End Sub

    <Fact>
    Public Sub Statistics_MedianFilterAndTraceAveraging()
        ' Width 3 takes the median of each neighbourhood. Index 1 uses 1,9,2 → 2, index 2 uses
        ' 9,2,8 → 8 and index 3 uses 2,8,3 → 3. The end values come out as 1 and 3.
        Near(D("1,2,8,3,3"), Statistics.Median(S("1,9,2,8,3"), 3))
        ' The average is empty until a trace is added. Each bin is the mean over added traces,
        ' (1+3)/2 = 2 and (2+6)/2 = 4.
        Dim Avg As New cTraceAveragingSingle
        Assert.Empty(Avg.AVGTrace())
        Avg.AddTrace(S("1,2")) : Avg.AddTrace(S("3,6")) : Avg.AddTrace(S("1")) ' wrong length is ignored
        Near(D("2,4"), Avg.AVGTrace())
    End Sub

    ' ---------- units and formulas ----------
    <Theory>
    <InlineData(0.0, UnitConversion.ePower.dBm, UnitConversion.ePower.Volt, 0.2236068)>
    <InlineData(0.0, UnitConversion.ePower.dBm, UnitConversion.ePower.dBuV, 106.9897)>
    <InlineData(-2.0, UnitConversion.ePower.Watt, UnitConversion.ePower.dBm, 33.0103)>
    <InlineData(1.0, UnitConversion.ePower.Volt, UnitConversion.ePower.dBV, 0.0)>
    <InlineData(30.0, UnitConversion.ePower.dBm, UnitConversion.ePower.Watt, 1.0)>
    <InlineData(1.0, UnitConversion.ePower.Watt, UnitConversion.ePower.mW, 1000.0)>
    <InlineData(0.0, UnitConversion.ePower.dBW, UnitConversion.ePower.dBm, 30.0)>
    <InlineData(1.0, UnitConversion.ePower.VoltSquare, UnitConversion.ePower.dBm, 13.0103)>
    Public Sub UnitConversion_ConvertPower(ByVal Value As Double, ByVal FromU As UnitConversion.ePower, ByVal ToU As UnitConversion.ePower, ByVal Expected As Double)
        ' Both the scalar and array overloads must give the same value. For example, 0.2236068 V
        ' is √(0.001·50), and 20·log10 of 223607 µV is 106.99. For −2 W the magnitude is used:
        ' 10·log10(2000 mW) = 33.01. A value of 1 V² over 50 is 20 mW, which is 13.01 dBm.
        Assert.Equal(Expected, UnitConversion.ConvertPower(Value, FromU, ToU), 3)
        Near({Expected}, UnitConversion.ConvertPower(New Double() {Value}, FromU, ToU))
    End Sub

    <Fact>
    Public Sub UnitConversion_Ratios()
        ' dBm values are averaged as power. 0 and 10 dBm are 1 and 10 mW, with a mean of 5.5 mW,
        ' which is 7.4036 dBm.
        Assert.Equal(7.4036, UnitConversion.RMSOfdBm(S("0,10")), 3)
        ' Percent behaves as an amplitude ratio. 3 dB is a power ratio of 1.9953, and √1.9953·100
        ' = 141.25. In the other direction, 10 % gives 20·log10(0.1) = −20 dB.
        Assert.Equal(141.2538, UnitConversion.ConvertPowerRatio(3.0, UnitConversion.eLinear.dB, UnitConversion.eLinear.Percent), 3)
        Assert.Equal(-20.0, UnitConversion.ConvertPowerRatio(10.0, UnitConversion.eLinear.Percent, UnitConversion.eLinear.dB), 6)
        ' A power ratio of 2 uses 10·log10, while the voltage ratio of 0.1 below uses 20·log10.
        Assert.Equal(3.0102999566398121, UnitConversion.ConvertFromPowerRatio(2.0, UnitConversion.eLinear.dB), 12)
        Assert.Equal(-20.0, UnitConversion.ConvertFromVoltageRatio(0.1, UnitConversion.eLinear.dB), 6)
        Assert.Equal(180.0, UnitConversion.ConvertToDegree(System.Math.PI), 9)
    End Sub

    <Fact>
    Public Sub UnitConversion_ePowerNames()
        Assert.Equal("dBm", UnitConversion.ePower.dBm.ToString())
        ' dBm is the member with value 0, so a default ePower reads as dBm.
        Assert.Equal("dBm", [Enum].GetName(GetType(UnitConversion.ePower), 0))
    End Sub

    <Fact>
    Public Sub Functions_BinomialInterpolationEVM()
        ' Binomial coefficients: C(5,2) = 10 and C(10,3) = 120.
        Assert.Equal(10L, Functions.BinomialCoefficient(5, 2))
        Assert.Equal(120L, Functions.BinomialCoefficient(10, 3))
        ' Linear interpolation between (0,0) and (10,20): at x = 2.5 the result is 2.5·2 = 5.
        Assert.Equal(5.0, Functions.Interpolation(0, 0, 10, 20, 2.5), 9)
        Assert.Equal(20.0, Functions.Interpolation(0, 0, 10, 20, 15), 9) ' clamped
        ' The squared error (1.1 − 1)² = 0.01 is divided by the first vector's power, 1. Using the
        ' second vector's power, 1.21, would give about 0.0083. Both overloads agree.
        Assert.Equal(0.01, Functions.EVM(D("1"), D("0"), D("1.1"), D("0"), True), 9)
        Assert.Equal(0.01, Functions.EVM(D("1"), D("1.1"), True), 9)
    End Sub

    ' ---------- histograms and statistics ----------
    <Fact>
    Public Sub Histo_HistogramAndCCDF()
        Dim Data() As Integer = Nothing, Base() As Single = Nothing, Under, Over As Integer
        ' The 5 bin centres span 0..10 inclusive, so they are 2.5 apart and each bin covers its
        ' centre ±1.25. The value 0 and 1 fall in bin 0, 2.4 in bin 1, 3.75 in bin 2, and 10 and
        ' 11 in bin 4. Only −2 is counted as under range.
        Histo.Histogram(S("0,1,2.4,3.75,10,11,-2"), 0, 10, 5, Data, Base, Under, Over, False)
        Assert.Equal(New Integer() {2, 1, 1, 0, 2}, Data)
        Near(D("0,2.5,5,7.5,10"), Base) : Assert.Equal(1, Under) : Assert.Equal(0, Over)
        Dim Field() As Single = S("0,0,5,5,5,10,10,10,10,10")
        Dim C() As Single = Nothing, CB() As Single = Nothing
        ' Three centres 0, 5 and 10 give two CCDF points, each the fraction of values strictly
        ' above its base. 8 of 10 values exceed 0 and 5 of 10 exceed 5.
        Histo.CCDF(Field, 0, 10, 3, C, CB, Under, Over, False)
        Near(D("0.8,0.5"), C) : Near(D("0,5"), CB)
        Dim CD() As Double = Nothing, CBD() As Double = Nothing
        ' The instance method on Statistics must give the same probabilities as Histo.CCDF, in
        ' Double form.
        Call New Statistics().CCDF(Field, 0, 10, 3, CD, CBD, Under, Over, False)
        Near(D("0.8,0.5"), CD)
        Field(0) = -5     ' under the range: above no bin
        Histo.CCDF(Field, 0, 10, 3, C, CB, Under, Over, False)
        Near(D("0.8,0.5"), C) : Assert.Equal(1, Under)
        Call New Statistics().CCDF(Field, 0, 10, 3, CD, CBD, Under, Over, False)
        Near(D("0.8,0.5"), CD)
        Dim HD() As Double = Nothing, HB() As Double = Nothing
        ' NormToOne divides the bin counts 2, 3 and 5 by the 10 values.
        Statistics.Histogram(D("0,0,5,5,5,10,10,10,10,10"), 0, 10, 3, HD, HB, False, Statistics.eHistogramNormalizationMode.NormToOne)
        Near(D("0.2,0.3,0.5"), HD)
        ' range taken from the data, one bin per 40 values
        Dim AD() As Integer = Nothing, AB() As Double = Nothing
        Histo.Histogram(Enumerable.Range(0, 80).Select(Function(x) CDbl(x)).ToArray(), AD, AB, False)
        ' Without an explicit range, the bases come from the data minimum and maximum, 0 and 79.
        Assert.Equal(New Integer() {40, 40}, AD) : Near(D("0,79"), AB)
    End Sub

    <Fact>
    Public Sub Histogram_ByteShortAndConstantData()
        Dim Data() As Integer = Nothing, BB() As Byte = Nothing, SB() As Short = Nothing
        ' With True, only distinct values get a bin, in ascending order: 1 occurs twice and 200
        ' once.
        Statistics.Histogram(New Byte() {1, 1, 200}, Data, BB, True)
        Assert.Equal(New Integer() {2, 1}, Data) : Assert.Equal(New Byte() {1, 200}, BB)
        Statistics.Histogram(New Short() {-255, 0, 0, 3}, Data, SB, True)
        Assert.Equal(New Integer() {1, 2, 1}, Data) : Assert.Equal(New Short() {-255, 0, 3}, SB)
        ' The Short overloads in Histo and Statistics must return the same bases.
        Histo.Histogram(New Short() {-255, 0, 0, 3}, Data, SB, True)
        Assert.Equal(New Short() {-255, 0, 3}, SB) ' slip S1
        ' values without a bin (above 256, below -255) are left out
        Statistics.Histogram(New Short() {-300, 0, 300}, Data, SB, True)
        Assert.Equal(New Integer() {1}, Data) : Assert.Equal(New Short() {0}, SB)
        Histo.Histogram(New Short() {-300, 0, 300}, Data, SB, True)
        Assert.Equal(New Short() {0}, SB)
        ' all values equal: every value lands in bin 0 (slip S2)
        Dim HD() As Double = Nothing, HB() As Double = Nothing
        Statistics.Histogram(D("3,3,3"), Double.NaN, Double.NaN, 4, HD, HB, False, Statistics.eHistogramNormalizationMode.NormToOne)
        Near(D("1,0,0,0"), HD)
    End Sub

    <Fact>
    Public Sub SingleValueStatistics_LinearAndLog()
        ' StoreRawValues keeps the samples for the percentile queries below. The NaN is tallied in
        ' InvalidValueCount but not in ValueCount.
        Dim St As New Statistics.cSingleValueStatistics(Statistics.eValueType.Linear)
        St.StoreRawValues = True
        St.AddValueRange(D("1,2,3")) : St.AddValue(Double.NaN)
        Assert.Equal(3L, St.ValueCount) : Assert.Equal(1L, St.InvalidValueCount)
        ' RMS is √((1+4+9)/3) = 2.1602. Sigma divides by n−1: (1+0+1)/2 = 1. This differs from the
        ' population sigma of cVector. ConfidenceMax equals Mean + 2·Sigma = 4 here.
        Assert.Equal(2.0, St.Mean, 9) : Assert.Equal(2.1602, St.RMS, 3) : Assert.Equal(1.0, St.Sigma, 9)
        Assert.Equal(3.0, St.AbsMax) : Assert.Equal(4.0, St.ConfidenceMax, 9)
        Assert.Equal(3.0, St.Perc95) : Assert.True(Double.IsNaN(St.Perc5)) ' the NaN sorts first
        ' The dBm format shows one decimal and the unit.
        St.Format = ePredefFormats.dBm
        Assert.Equal("2.0 dBm", St.FormattedValue(Statistics.eAspects.Mean))
        ' After Clear, no values remain and Maximum reads NaN.
        St.Clear()
        Assert.True(Double.IsNaN(St.Maximum))
        Dim Lg As New Statistics.cSingleValueStatistics(Statistics.eValueType.LogBase10)
        ' LogBase10 values are averaged in linear power, so 0 and 10 give 7.4036, as RMSOfdBm
        ' does. Maximum stays in the input's dB scale.
        Lg.AddValueRange(D("0,10"))
        Assert.Equal(7.4036, Lg.Mean, 3) : Assert.Equal(10.0, Lg.Maximum)
        Assert.True(Double.IsNaN(Lg.Perc95)) ' no raw values stored
    End Sub

    <Fact>
    Public Sub CCDFHighResolution_KeepsTopValues()
        ' The object keeps only the highest 3 values seen across pushes, returned ascending. The
        ' second push adds 9.5, which drops 7, while 0.5 is too small to enter.
        Dim H As New Statistics.cCCDFHighResolution(3, 0, 10)
        Near(D("7,8,9"), H.PushValues(S("1,2,3,4,5,6,7,8,9")))
        Near(D("8,9,9.5"), H.PushValues(S("9.5,0.5")))
    End Sub

    <Fact>
    Public Sub TVR137Data_HtmlRow()
        ' For 1..10 the cells are mean 5.5, min 1, max 10 and median 5. Sigma is √(82.5/9) ≈ 3.03.
        ' The confidence bounds are 5.5 ± 2·3.0277, which gives 11.56 and −0.5553, shown as
        ' "−555.30 m".
        Dim T As New cTVR137Data(D("1,2,3,4,5,6,7,8,9,10"), Statistics.eValueType.Linear)
        T.HTMLElementName = "t"
        Dim Row As String = T.HTMLElement()
        Assert.StartsWith("<tr><td>t</td>", Row)
        For Each Cell As String In {"5.50", "1.00", "10.00", "5.00", "3.03", "-555.30 m", "11.56"}
            Assert.Contains(">" & Cell & "<", Row)
        Next
        ' Occurrences are counted by how much the row shrinks when the colour attribute is
        ' removed, divided by the attribute's length. Ten cells carry it.
        Assert.Equal(10, (Row.Length - Row.Replace("bgcolor=""#000000""", "").Length) \ "bgcolor=""#000000""".Length)
        Dim Head As String = T.HTMLHeader()
        ' "<th" is 3 characters, so the same length trick counts 11 header cells.
        Assert.Equal(11, (Head.Length - Head.Replace("<th", "").Length) \ 3)
        Assert.Contains("colspan=""10""", Head)
        Assert.Contains("<table", T.HTMLTableStart()) : Assert.Contains("</table>", T.HTMLTableEnd())
    End Sub

    ' ---------- limit margin ----------
    <Theory>
    <InlineData("1,5,2,3", 1.0F, 2.0F, 4.0F, 4.0F, True, -1.0F, 1)>
    <InlineData("1,5,2,3", 0.0F, 3.0F, 2.0F, 2.0F, False, -1.0F, 0)>
    <InlineData("1,5,2,3", 2.3F, 2.8F, 4.0F, 4.0F, True, Single.NaN, -1)>
    <InlineData("0,0,0,0,0,0", 2.5F, 5.8F, 10.0F, 23.2F, True, 12.0F, 3)>
    Public Sub LimitChecking_DistanceToLimit(ByVal Trace As String, ByVal X0 As Single, ByVal X1 As Single, ByVal Y0 As Single, ByVal Y1 As Single, ByVal Upper As Boolean, ByVal Expected As Single, ByVal ExpectedIdx As Integer)
        Dim Idx As Integer
        ' Samples sit at x = 0, 1, 2, … (start 0, step 1), and only those inside X0..X1 are
        ' checked. For an upper limit the result is the smallest limit − value; for a lower limit,
        ' the smallest value − limit, with its index. On the sloped segment the limit rises
        ' 13.2/3.3 = 4 per unit, so x = 3 gives 12. No sample in 2.3..2.8 yields NaN and index −1.
        Dim R As Single = LimitChecking.DistanceToLimit(S(Trace), 0, 1, New LimitChecking.sLimitSegment(X0, X1, Y0, Y1), Upper, Idx)
        If Single.IsNaN(Expected) Then Assert.True(Single.IsNaN(R)) Else Assert.Equal(Expected, R, 4)
        Assert.Equal(ExpectedIdx, Idx)
    End Sub

    ' ---------- complex numbers and 2-ports ----------
    <Fact>
    Public Sub Complex_NetMatrixAndWave()
        Assert.Equal("1.5 + 1i * -2", New sComplexDbl(1.5, -2).MATLABString())
        ' The widening conversion puts 0.1 in Re exactly.
        Dim W As sComplexDbl = CType(0.1, sComplexDbl)
        Assert.Equal(0.1, W.Re)
        ' (1+2i)(3−i) = 5 + 5i, and dividing by i multiplies by −i, giving 5 − 5i.
        Dim Prod As sComplexDbl = New sComplexDbl(1, 2) * New sComplexDbl(3, -1) / New sComplexDbl(0, 1)
        Assert.Equal(5.0, Prod.Re, 12) : Assert.Equal(-5.0, Prod.Im, 12)
        Dim C As New sComplexSng(1, 0)
        ' A π/2 rotation turns 1 + 0i into 0 + 1i, within Single precision.
        C.Rotate(System.Math.PI / 2)
        Assert.Equal(0.0F, C.Re, 6) : Assert.Equal(1.0F, C.Im, 6)
        ' The resistance is relative to the reference impedance. With r = 2, S11 = r/(r+2) = 0.5
        ' and S21 = 2/(r+2) = 0.5.
        Dim R As sNetMatrix = sNetMatrix.Resistor_Series(2)
        Assert.Equal(0.5, R.S()(0, 0).Re, 12) : Assert.Equal(0.5, R.S()(1, 0).Re, 12)
        ' A through connection has the identity T matrix.
        Dim T(,) As sComplexDbl = CType(sNetMatrix.Through(), sNetMatrix).T()
        Assert.Equal(1.0, T(0, 0).Re, 12) : Assert.Equal(0.0, T(0, 1).Re, 12) : Assert.Equal(1.0, T(1, 1).Re, 12)
        ' ToString writes the two wave components separated by "|".
        Assert.Equal("1 + 0 i|0 + 0 i", (CType(sWave.NormForward(), sWave) * sNetMatrix.Through()).ToString())
        Assert.Equal("0 + 0 i|1 + 0 i", (CType(sWave.NormForward(), sWave) * sNetMatrix.Resistor_Series(2)).ToString())
        Assert.Equal("0 + 0 i|0 + 0 i", New sWave(2).ToString())
    End Sub

    ' ---------- windows and FFT ----------
    <Fact>
    Public Sub Window_ApplyAndLengthRules()
        ' The Bartlett window for length 4 is zero at both ends. The two middle values are scaled
        ' so the mean square is 1: 2a²/4 = 1, so a = √2.
        Dim Ones() As Double = D("1,1,1,1")
        Assert.True(New cWindow(eWindowType.Bartlett, 4).ApplyWindow(Ones))
        Near(D("0,1.41421356,1.41421356,0"), Ones, 0.000001)
        Dim H() As Double = D("1,1,1,1,1")
        ' The Hamming raw values 0.08, 0.54, 1, 0.54, 0.08 have a mean square of 0.3192. Dividing
        ' by √0.3192 = 0.565 gives the expected 0.1416, 0.9558 and 1.7700.
        Dim Wn As New cWindow(eWindowType.Hamming, 5)
        Assert.True(Wn.ApplyWindow(H))
        Near(D("0.14160,0.95579,1.76998,0.95579,0.14160"), H, 0.00001)
        ' data of another length: False and unchanged, unless AutoCalcWindow
        Dim I() As Single = S("1,1,1"), Q() As Single = S("1,1,1")
        ' The window was built for 5 samples, and these arrays hold 3.
        Assert.False(Wn.ApplyWindow(I, Q))
        Near(D("1,1,1"), I)
        Assert.False(Wn.ApplyWindow(CType(Nothing, Double())))
        Wn.AutoCalcWindow = True
        Assert.True(Wn.ApplyWindow(I, Q))
        Near(D("0.13769,1.72107,0.13769"), I, 0.00001) : Near(D("0.13769,1.72107,0.13769"), Q, 0.00001)
        ' the default window is a Rectangle that leaves anything unchanged
        Dim R() As Double = D("2,3")
        Assert.True(New cWindow().ApplyWindow(R)) : Near(D("2,3"), R)
        ' Hanning is rejected in the constructor with this exact message, not when the window is
        ' applied.
        Dim Ex As Exception = Assert.ThrowsAny(Of Exception)(Function() New cWindow(eWindowType.Hanning, 4))
        Assert.Equal("Window type Hanning is not implemented!", Ex.Message)
    End Sub

    <Theory>
    <InlineData(eWindowType.Triangular)>
    <InlineData(eWindowType.Blackman)>
    <InlineData(eWindowType.BlackmanExact)>
    <InlineData(eWindowType.BlackmanVariable)>
    <InlineData(eWindowType.FlatTop)>
    <InlineData(eWindowType.FlatTopImproved)>
    Public Sub Window_ScaledToMeanSquareOne(ByVal Type As eWindowType)
        Dim I() As Double = Enumerable.Repeat(1.0, 16).ToArray(), Q() As Double = Enumerable.Repeat(0.0, 16).ToArray()
        Assert.True(New cWindow(Type, 16).ApplyWindow(I, Q))
        Assert.Equal(1.0, I.Select(Function(x) x * x).Average(), 5)
        Dim SI() As Single = Enumerable.Repeat(1.0F, 16).ToArray(), SQ() As Single = Enumerable.Repeat(1.0F, 16).ToArray()
        ' The Double path on Single arrays must match the Double result within 1e-4. Only SI is
        ' compared.
        Assert.True(New cWindow(Type, 16).ApplyWindowDbl(SI, SQ))
        Near(I, SI, 0.0001)
    End Sub

    <Theory>
    <InlineData(8)>
    <InlineData(5)>
    Public Sub Fourier_ForwardUnscaledAnyLength(ByVal N As Integer)
        ' impulse at n = 1 gives e^(-j 2 pi k / N), for even and odd lengths
        Dim I(N - 1) As Double, Q(N - 1) As Double
        ' An impulse at n = 1 shows the sign convention, e^(−j2πk/N). Length 5 shows that the
        ' length need not be a power of two.
        I(1) = 1
        Fourier.FFT(I, Q)
        Near(Enumerable.Range(0, N).Select(Function(k) System.Math.Cos(2 * System.Math.PI * k / N)).ToArray(), I, 0.000000001)
        Near(Enumerable.Range(0, N).Select(Function(k) -System.Math.Sin(2 * System.Math.PI * k / N)).ToArray(), Q, 0.000000001)
        Dim SI(N - 1) As Single, SQ(N - 1) As Single
        ' An impulse of 2 at n = 0 gives a flat 2 in every bin, so the forward transform applies
        ' no 1/N scaling.
        SI(0) = 2
        Fourier.FFT(SI, SQ)
        Near(Enumerable.Repeat(2.0, N).ToArray(), SI, 0.00001)
    End Sub

    ' ---------- test signals ----------
    <Fact>
    Public Sub MultiTone_DirectAndFFTTones()
        ' Eight samples, so tone index 1 completes one turn over the trace.
        Dim MT As New cMultiTone(8)
        Dim I() As Double = Nothing, Q() As Double = Nothing
        MT.GenTones(New Integer() {1}, D("4"), D("0"), I, Q)
        Near(D("0,1.414,2,1.414,0,-1.414,-2,-1.414"), I) : Near(D("-2,-1.414,0,1.414,2,1.414,0,-1.414"), Q)
        ' With argument 1 the peak is √1 = 1, and the FFT form starts at I = 1, Q = 0, one quarter
        ' turn away from the direct form.
        MT.GenTonesFFT(New Integer() {1}, D("1"), D("0"), I, Q)
        Near(D("1,0.707,0,-0.707,-1,-0.707,0,0.707"), I) : Near(D("0,-0.707,-1,-0.707,0,0.707,1,0.707"), Q)
        Dim SI() As Single = Nothing, SQ() As Single = Nothing
        ' The Single overload must match the Double output sample for sample.
        MT.GenTonesFFT(New Integer() {1}, D("1"), D("0"), SI, SQ)
        Near(I, SI, 0.00001) : Near(Q, SQ, 0.00001)
        Assert.Equal(2, MT.Gen2Tone(0.5, I, Q))
    End Sub

    <Fact>
    Public Sub MultiTone_NoiseWithCrestFactor()
        Dim MT As New cMultiTone(64)
        ' The fixed seed makes the random noise repeatable. CrestOptRuns limits the attempts and
        ' CrestOptMaxError is the accepted distance from the 6 dB target.
        MT.Seed = 7 : MT.CrestOptRuns = 50 : MT.CrestOptMaxError = 0.1
        Dim I() As Double = Nothing, Q() As Double = Nothing, Final As Double, Runs As Integer
        MT.GenTones(0.5, True, I, Q)
        ' The final crest factor and the run count come back through ByRef arguments. The
        ' recomputed CrestFactor of the output must equal Final.
        Assert.True(MT.NoiseWithCrestFactor(0.5, 6, True, I, Q, Final, Runs))
        Assert.Equal(64, I.Length) : Assert.Equal(64, Q.Length)
        Assert.InRange(Final, 5.9, 6.1)
        Assert.Equal(Final, ArrayMath.CrestFactor(I, Q), 6)
    End Sub

    <Fact>
    Public Sub UrnModel_DrawsWithoutReplacement()
        ' Each GetFromUrn removes the item it returns, so after three draws Count is 0. The draw
        ' order is fixed for this urn.
        Dim U As New cUrnModel(Of Integer)(5)
        U.AddToUrn(1) : U.AddToUrn(2) : U.AddToUrn(3)
        Assert.True(U.Contains(2))
        Dim Drawn As New List(Of Integer) From {U.GetFromUrn(), U.GetFromUrn(), U.GetFromUrn()}
        Assert.Equal(New Integer() {2, 1, 3}, Drawn.ToArray())
        Assert.Equal(0, U.Count)
    End Sub

    <Fact>
    Public Sub SimpleSignal_Generators()
        ' Linear includes both end points, 3..6.
        Assert.Equal(New Integer() {3, 4, 5, 6}, SimpleSignal.Linear(3, 6))
        ' The count from −30 to 30 in steps of 5 is 60/5 + 1 = 13.
        Dim L() As Integer = SimpleSignal.Linear_StartIncrementStop_Int(-30, 5, 30)
        Assert.Equal(13, L.Length) : Assert.Equal(-30, L(0)) : Assert.Equal(30, L(12))
        ' StartSteppingStop goes on to 1.2, past the stop value of 1. StartIncrementStop with 0.25
        ' lands exactly on 1.
        Near(D("0,0.3,0.6,0.9,1.2"), SimpleSignal.Linear_StartSteppingStop(0, 0.3, 1))
        Near(D("0,0.25,0.5,0.75,1"), SimpleSignal.Linear_StartIncrementStop(0, 0.25, 1))
        ' Four samples of one period: sin gives 0, 1, 0, −1 and cos gives 1, 0, −1, 0.
        Near(D("0,1,0,-1"), SimpleSignal.Sin(4, 1), 0.000000001)
        Near(D("1,0,-1,0"), SimpleSignal.Cos(4, 1), 0.000000001)
        Near(D("2,2"), SimpleSignal.ConstantSingle(2, 2))
        Near(D("2.087,0,5.391,10,8.274"), SimpleSignal.Random(5, 1, 0, 10, True))
        ' A Random seeded with 1 makes the normal-distribution sample repeatable.
        Assert.Equal(-0.29934664737, SimpleSignal.NormalDistribution(New Random(1)), 9)
    End Sub

    ' ---------- array utilities ----------
    <Theory>
    <InlineData(5, Generics.eSourceVectorDCPosition.AtZero, "3,4,0,1,2")>
    <InlineData(5, Generics.eSourceVectorDCPosition.Middle, "2,3,4,0,1")>
    <InlineData(6, Generics.eSourceVectorDCPosition.AtZero, "3,4,5,0,1,2")>
    Public Sub Generics_FFTFlip(ByVal N As Integer, ByVal Pos As Generics.eSourceVectorDCPosition, ByVal Expected As String)
        ' For N = 5 with DC at zero, element 0 moves to index 2. With DC in the middle, element 2
        ' moves to index 0. For N = 6, element 0 moves to index 3 = N/2.
        Near(D(Expected), Generics.FFTFlip(Enumerable.Range(0, N).ToArray(), Pos))
    End Sub

    <Fact>
    Public Sub Generics_ArrayHelpers()
        ' Rotating by 1 moves each element one place toward the front, and the first element wraps
        ' to the end.
        Assert.Equal({"b", "c", "d", "a"}, Generics.Rotate({"a", "b", "c", "d"}, 1))
        Dim R() As String = {"a", "b"}
        ' Repeat replaces R with three back-to-back copies.
        Generics.Repeat(R, 3) : Assert.Equal({"a", "b", "a", "b", "a", "b"}, R)
        ' Width 3 joins the last 3 elements with the first 3, across the wrap point.
        Assert.Equal({7, 8, 9, 0, 1, 2}, Generics.GetWrapArea(Enumerable.Range(0, 10).ToArray(), 3))
        Dim I() As Integer = Nothing, Q() As Integer = Nothing
        Generics.InterleaveIQ({1, 2, 3, 4, 5, 6}, I, Q)
        Assert.Equal({1, 3, 5}, I) : Assert.Equal({2, 4, 6}, Q)
        Dim A() As String = {"c", "d"}
        Generics.AppendBefore(A, {"a", "b"}) : Assert.Equal({"a", "b", "c", "d"}, A)
        Dim B() As String = {"a", "b", "c", "d", "e"}
        Generics.RemoveStart(B, 2) : Assert.Equal({"c", "d", "e"}, B)
        Dim H() As Integer = {1, 2, 3, 4, 5, 6}
        Generics.SwapHalfs(H) : Assert.Equal({4, 5, 6, 1, 2, 3}, H)
        Dim Sw() As Integer = {1, 2, 3}
        Generics.Swap(Sw) : Assert.Equal({3, 2, 1}, Sw)
        ' Elements 1..3 (2, 3, 4) are returned reversed because the flag is True.
        Assert.Equal({4, 3, 2}, Generics.GetArrayPart({1, 2, 3, 4, 5}, 1, 3, True))
        ' Seed 1 fixes the shuffle order.
        Assert.Equal({2, 1, 4, 5, 3}, Generics.Randomize(New List(Of Integer) From {1, 2, 3, 4, 5}, 1).ToArray())
        Dim L1 As New List(Of Integer) From {1, 2, 3, 2}, L2 As New List(Of Integer) From {2, 5}
        ' A value present in both lists is removed from both, including every occurrence. Both 2s
        ' leave L1, and the 2 leaves L2.
        Generics.DeleteIdenticalElements(L1, L2)
        Assert.Equal({1, 3}, L1.ToArray()) : Assert.Equal({5}, L2.ToArray())
        ' Removing row 1 keeps rows 0 and 2.
        Assert.Equal(New Integer(,) {{1, 2}, {5, 6}}, Generics.RemoveRow(New Integer(,) {{1, 2}, {3, 4}, {5, 6}}, 1))
        Assert.False(Generics.IsSingle(Single.NaN)) : Assert.True(Generics.IsSingle(1.5F))
        Assert.Null(Generics.CreateCopy(CType(Nothing, Integer())))
    End Sub

    ' ---------- numbers <-> text ----------
    <Theory>
    <InlineData(30000.0, ePredefFormats.Hz, "30.00 kHz")>
    <InlineData(0.0025, ePredefFormats.s, "2.50 ms")>
    <InlineData(-3.14159, ePredefFormats.dBm, "-3.1 dBm")>
    <InlineData(0.5, ePredefFormats.Hz, "0.50 Hz")>
    <InlineData(0.0, ePredefFormats.Volt, "0.00 V")>
    Public Sub ValToString_PredefFormats(ByVal Value As Double, ByVal Fmt As ePredefFormats, ByVal Expected As String)
        ' Hz, s and V show two decimals with an engineering prefix, such as 30 kHz and 2.50 ms,
        ' while dBm shows one. 0.5 Hz stays in Hz.
        Assert.Equal(Expected, ValToString.Convert(Value, Fmt))
    End Sub

    <Fact>
    Public Sub ValToString_UnitsAndLists()
        ' The prefix n turns 4.7e-9 into 4.7, and the output carries an explicit plus sign.
        Assert.Equal("+4.7 nF", ValToString.Convert(0.0000000047, "F", "0.0", True, True, True))
        Assert.Equal("1.5,2", ValToString.SCPINum(D("1.5,2"), ","))
        Assert.Equal("1234.50", ValToString.SCPINum(1234.5, "0.00"))
        ' MatlabNum writes the separator after each value, including the last, unlike SCPINum.
        Assert.Equal("1;2;", ValToString.MatlabNum(D("1,2"), ";"))
        ' Join without a separator runs the digits together, so {1, 23} and {12, 3} would give the
        ' same text.
        Assert.Equal("123", ValToString.Join(New Integer() {1, 23}))
        Assert.Equal("1,23", ValToString.Join(New Integer() {1, 23}, ","))
    End Sub

    <Theory>
    <InlineData("4.7k", "", 4700.0)>
    <InlineData("3 mV", "V", 0.003)>
    <InlineData("2 kHz", "Hz", 2000.0)>
    Public Sub StringToVal_ToDoubleWithPrefixes(ByVal Text As String, ByVal Unit As String, ByVal Expected As Double)
        ' The prefixes k and m scale the number, and a given unit is stripped from the text before
        ' parsing.
        Assert.Equal(Expected, StringToVal.ToDouble(Text, Unit), 9)
    End Sub

    <Fact>
    Public Sub StringToVal_UnitsSplitsAndBadText()
        Assert.Equal(0.003, StringToVal.ToDouble("3 mV", ePredefFormats.Volt), 9)
        ' ToInteger applies the prefix before conversion, so 1.5k becomes 1500.
        Assert.Equal(1500, StringToVal.ToInteger("1.5k"))
        Assert.Equal(2000, StringToVal.ToInteger("2 kHz", ePredefFormats.Hz))
        Assert.Equal(1500, StringToVal.ToInteger("1.5 kHz", ePredefFormats.Hz))
        ' Text that is not a number gives NaN instead of throwing.
        Assert.True(Single.IsNaN(StringToVal.ToSingle("abc")))
        Assert.True(Double.IsNaN(StringToVal.ToDouble("")))
        ' A dot is read as grouping and a comma as the decimal separator here, giving 1234.5.
        Assert.Equal("1234.5", StringToVal.StdNumFormat("1.234,5"))
        Assert.Equal("1234.50", StringToVal.FormatRegIndep(1234.5, "0.00"))
        Assert.Equal(D("1.5,2"), StringToVal.SplitToDouble("1.5;2", ";"))
        Assert.Equal({1, 2}, StringToVal.SplitToInteger("1;2", ";"))
        Assert.True(StringToVal.IsNumericEx("-.5")) : Assert.False(StringToVal.IsNumericEx("x1"))
        Dim Expr As String = "-12 dBm", Unit As ePredefFormats, Mul, Div As Long
        ' Expr is rewritten to its numeric part, and the unit comes back separately. Mul and Div
        ' are both 1 when no prefix is present.
        StringToVal.ParseUnitExpression(Expr, Unit, Mul, Div)
        Assert.Equal("-12", Expr) : Assert.Equal(ePredefFormats.dBm, Unit) : Assert.Equal(1L, Mul) : Assert.Equal(1L, Div)
    End Sub

    ' ---------- text utilities ----------
    <Fact>
    Public Sub Manipulation_TextHelpers()
        Dim Buf As String = "x[ab]y"
        ' With True the returned part keeps its delimiters, and the part is cut out of Buf.
        Assert.Equal("[ab]", Manipulation.StringDelimitedBy(Buf, "[", "]", True)) : Assert.Equal("xy", Buf)
        Dim KV As String = "k=v=x"
        ' GetLeftPart cuts at the first "=", and KV keeps the rest. GetRightPart below cuts at the
        ' last ".", and P keeps what precedes it.
        Assert.Equal("k", Manipulation.GetLeftPart(KV, "=")) : Assert.Equal("v=x", KV)
        Dim P As String = "a.b.c"
        Assert.Equal("c", Manipulation.GetRightPart(P, ".")) : Assert.Equal("a.b", P)
        ' Each "|"-separated line is prefixed with two spaces.
        Assert.Equal("  a|  b", Manipulation.TabInAllLines("a|b", "|", " ", 2))
        Assert.Equal("a", Manipulation.TrimCrLf(" a" & vbCrLf))
        ' Replacements run in sequence: "a"→"b" gives "bb", and then "bb"→"b" gives "b".
        Assert.Equal("b", Manipulation.Replace("ab", {"a", "bb"}, "b"))
        Assert.Equal({"a", "b", "c"}, Manipulation.SplitFast("a,b,c", ","))
        Assert.Equal("ababab", Init.Repeat("ab", 3))
        ' The lines come back in reverse order, each deeper one with more indent and an arrow.
        Assert.Equal({"c", "|-> b", "    |-> a"}, CallStackFormating.FormatCallStack("a" & vbLf & "b" & vbLf & "c"))
    End Sub

    ' ---------- bits, symbols, array types ----------
    <Theory>
    <InlineData(5S, 4, "F,T,F,T")>
    <InlineData(&H1234S, 16, "F,F,F,T,F,F,T,F,F,F,T,T,F,T,F,F")>
    Public Sub SymbolsToString_ToBitsMsbFirst(ByVal Value As Short, ByVal Order As Integer, ByVal Expected As String)
        ' ToBits writes MSB first with Order bits per value: 5 in 4 bits is 0101, and &H1234 is
        ' 0001 0010 0011 0100.
        Dim Bits() As Boolean = SymbolsToString.ToBits(New Short() {Value}, Order)
        Assert.Equal(Expected.Split(","c).Select(Function(x) x = "T").ToArray(), Bits)
        ' ToSymbols reads MSB-first symbols (of at most one byte), so the bits come back as the value
        If Order <= 8 Then Assert.Equal(Hex(Value And ((1 << Order) - 1)), SymbolsToString.ToSymbols(Bits, Order, 1, ""))
    End Sub

    <Fact>
    Public Sub SymbolsAndConverters()
        ' An 8-bit symbol of 00001010 is &H0A, padded to two hex digits.
        Assert.Equal("0A", SymbolsToString.ToSymbols({False, False, False, False, True, False, True, False}, 8, 2, ""))
        ' Two 4-bit symbols, 1010 and 0001, give A and 1, joined by ",".
        Assert.Equal("A,1", SymbolsToString.ToSymbols({True, False, True, False, False, False, False, True}, 4, 1, ","))
        ' GetBits is LSB first, unlike ToBits: 5 gives T,F,T followed by five F. GetByte reads
        ' {T,F,T} the same way back into 5.
        Assert.Equal(New Boolean() {True, False, True, False, False, False, False, False}, BitLevelConverter.GetBits(CByte(5)))
        Assert.Equal(16, BitLevelConverter.GetBits(CUShort(1)).Length)
        Assert.Equal(CByte(5), BitLevelConverter.GetByte({True, False, True}))
        ' Converting to bytes and back must keep Single and Double values exact.
        Assert.Equal(New Single() {1.5F, -2}, BitLevelConverter.BytesToArrayOfSingle(BitLevelConverter.ArrayToBytes(New Single() {1.5F, -2})))
        Assert.Equal(D("0.1"), BitLevelConverter.BytesToArrayOfDouble(BitLevelConverter.ArrayToBytes(D("0.1"))))
        Assert.Equal(New Single() {1, 3, 2, 4}, DataTypeConversion.ToSingleIQIQ(D("1,2"), D("3,4")))
        Dim I() As Double = Nothing, Q() As Double = Nothing
        DataTypeConversion.FromIQIQ(New Single() {1, 3, 2, 4}, I, Q)
        Assert.Equal(D("1,2"), I) : Assert.Equal(D("3,4"), Q)
        ' Bytes convert as unsigned values, so 255 stays 255 instead of −1.
        Assert.Equal(New Short() {255, 1}, DataTypeConversion.ToShort(New Byte() {255, 1}))
        Assert.Equal(D("-1,2"), DataTypeConversion.ToDouble(New Short() {-1, 2}))
        Assert.Equal(New Single() {1, 2}, DataTypeConversion.ToSingle(D("1,2")))
    End Sub

    ' ---------- validated values and enum metadata ----------
    <Fact>
    Public Sub ValueEx_RangeAndDiscreteModes()
        ' Maximum 10 and minimum 0. Setting 11 is rejected and Val keeps 5.
        Dim V As New cValueEx(Of Integer)(10, 0)
        V.Val = 5 : V.Val = 11
        Assert.Equal(5, V.Val)
        Assert.Equal(cValueEx(Of Integer).eValidResult.MaxFailed, V.IsValid(11))
        Assert.Equal(cValueEx(Of Integer).eValidResult.OK, V.IsValid(0))
        Assert.Equal("-1 falls below lower limit 0", V.VerboseValid(-1))
        ' The allowed set is {1, 2, 5, 10}. The 3 given is not in it, and Val reads 0.
        Dim Dv As New cValueEx(Of Integer)(New Integer() {1, 2, 5, 10}, 3)
        Assert.Equal(0, Dv.Val)
        ' NextUpper returns the next allowed value above the argument, or the largest one, 10,
        ' when nothing is above 12.
        Assert.Equal(5, Dv.NextUpper(3)) : Assert.Equal(10, Dv.NextUpper(12))
        Assert.Equal(cValueEx(Of Integer).eValidResult.NotAllowed, Dv.IsValid(3))
        Dv.Val = 5 : Assert.Equal(5, Dv.Val)
    End Sub

    <Fact>
    Public Sub EnumMetadata_AttributesAndConverters()
        ' EnumEx pairs each enum value with its representation by position.
        Dim E As New EnumEx(Of eDetector, String)({eDetector.Max, eDetector.Min}, {"MAX", "MIN"})
        Assert.Equal({eDetector.Max, eDetector.Min}, E.EnumList())
        Assert.Equal({"MAX", "MIN"}, E.RepresentationList())
        Assert.Equal("AVG", BX.Attributes.EnumSCPI.GetSCPI(eDetector.Average))
        ' Members without a help attribute give "", and members without a colour give Transparent.
        Assert.Equal("", BX.Attributes.HelpAttribute.GetHelpText(eDetector.Max))
        Assert.Equal(Drawing.Color.Transparent, BX.Attributes.EnumColor.GetColor(eDetector.Max))
        Assert.Equal(eDetector.Average, CM.EnumSCPIConverter.GetEnumFromSCPI(GetType(eDetector), "AVG"))
        Assert.Equal({"RRC", "RC"}, CM.EnumSCPIConverter.AllSCPIValues(GetType(eFilterType)))
        Assert.Equal("MAX", CM.EnumSCPIConverter.GetSCPIFromEnum(eDetector.Max))
        Assert.Equal("Average", CM.EnumDesciptionConverter.GetEnumDescription(eDetector.Average))
        ' ConvertFrom accepts both the description ("Maximum") and the member name ("Min").
        Dim DC As New CM.EnumDesciptionConverter(GetType(eDetector))
        Assert.Equal(eDetector.Max, DC.ConvertFrom("Maximum"))
        Assert.Equal(eDetector.Min, DC.ConvertFrom("Min"))
        Assert.Equal("Median", DC.ConvertTo(eDetector.Median, GetType(String)))
    End Sub

    ' ---------- property grid support ----------
    <Theory>
    <InlineData(GetType(CM.DoublePropertyConverter_Hz), 30000.0, "30 kHz", "2 kHz", 2000.0)>
    <InlineData(GetType(CM.IntegerPropertyConverter_Samples), 1024, "1024 Samples", "2k Samples", 2000)>
    <InlineData(GetType(CM.BooleanPropertyConverter_YesNo), True, "Yes", "yes", True)>
    Public Sub PropertyConverters_RoundTrip(ByVal ConvType As Type, ByVal Value As Object, ByVal Text As String, ByVal Input As String, ByVal Parsed As Object)
        ' Each converter is created with the value's type as its constructor argument. Hz output
        ' drops the decimals that ValToString shows: "30 kHz". Parsing accepts prefixes such as
        ' 2k, and "yes" in lower case.
        Dim C As SCM.TypeConverter = CType(Activator.CreateInstance(ConvType, Value.GetType()), SCM.TypeConverter)
        Assert.Equal(Text, C.ConvertTo(Value, GetType(String)))
        Assert.Equal(Parsed, C.ConvertFrom(Input))
    End Sub

    ''' <summary>
    ''' One property with category, display name and description attributes, read by both
    ''' ListProperties and the PropertyGrid test.
    ''' </summary>
    Public Class Sample
        <SCM.Category("Cat A"), SCM.DisplayName("Level"), SCM.Description("the level")>
        Public Property Level As Double = 1.5
    End Class

    <Fact>
    Public Sub ListObjectProperties_ReadsAttributes()
        ' The value is rendered as text, "1.5", under the culture set in the constructor.
        Dim L = CM.ListObjectProperties.ListProperties("o", New Sample())
        Assert.Single(L)
        Assert.Equal({"o", "Cat A", "Level", "the level", "1.5"}, {L(0).ObjectName, L(0).Category, L(0).DisplayedName, L(0).Description, L(0).Value})
    End Sub

    <Fact>
    Public Sub PropertyGrid_Select1stItemMovesToCategory()
        Using F As New Windows.Forms.Form(), G As New Windows.Forms.PropertyGrid()
            ' The form must be shown so the grid creates its items.
            F.Controls.Add(G)
            F.Show()
            G.SelectedObject = New Sample()
            Dim Item As Windows.Forms.GridItem = G.SelectedGridItem
            ' The grid may first select the category row. In that case the first property under a
            ' category with children is selected, so the move made by Select1stItem can be seen.
            If Item.GridItemType <> Windows.Forms.GridItemType.Property Then
                For Each Cat As Windows.Forms.GridItem In G.SelectedGridItem.Parent.GridItems
                    If Cat.GridItems.Count > 0 Then G.SelectedGridItem = Cat.GridItems(0)
                Next
            End If
            Assert.Equal("Level", G.SelectedGridItem.Label)
            ' Select1stItem moves the selection from the property to the "Cat A" category row.
            CM.PropertyGridUtils.Select1stItem(G)
            Assert.Equal(Windows.Forms.GridItemType.Category, G.SelectedGridItem.GridItemType)
            Assert.Equal("Cat A", G.SelectedGridItem.Label)
        End Using
    End Sub

End Class
