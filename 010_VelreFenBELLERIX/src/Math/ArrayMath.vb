Namespace Math
Public Module ArrayMath
    'detector functionality as known from analyzer with reducing the array to half size (sent to spectrum display)
    Function Detector(ByRef Field() As Single, ByVal DetectorMode As VelreFen.BELLERIX.CrossProjectDef.eDetector, ByVal Width As Integer) As Single()
        ' Groups consecutive samples into buckets of Width and reduces each bucket through Detect
        ' to one value, so the result has ceiling(Length / Width) entries. For example, 10 samples
        ' with Width 4 give buckets 0-3, 4-7 and 8-9, and a 3-element result. A Width of 0 or less
        ' never equals the bucket count, so the whole field becomes one trailing bucket. Field
        ' itself is only read.
        Dim DetField(-1) As Single
        Dim WorkBuf As New Collection
        Dim DetPos As Integer

        ' The output starts at the input length, the largest count possible (Width 1), and is
        ' trimmed at the end.
        ReDim DetField(Field.Length - 1)
        WorkBuf.Clear()
        DetPos = 0
        For i As Integer = 0 To Field.Length - 1
            WorkBuf.Add(Field(i))
            If WorkBuf.Count = Width Then
                DetField(DetPos) = Detect(WorkBuf, DetectorMode)
                WorkBuf.Clear()
                DetPos += 1
            End If
        Next
        ' A partial last bucket is still detected from its fewer samples. Otherwise DetPos already
        ' equals the number of results and the array is cut to that; an empty Field ends at ReDim
        ' to -1, an empty array.
        If WorkBuf.Count > 0 Then
            DetField(DetPos) = Detect(WorkBuf, DetectorMode)
            ReDim Preserve DetField(DetPos)
        Else
            ReDim Preserve DetField(DetPos - 1)
        End If

        Return DetField
    End Function

    'detector functionality in place without reducing the array length
    Sub DetectorInPlace(ByRef Field() As Single, ByVal DetectorMode As VelreFen.BELLERIX.CrossProjectDef.eDetector, ByVal Width As Integer)
        ' Uses the same bucketing as Detector but writes results into the front of Field. Writing
        ' in place works because DetPos never passes the index of the samples already copied into
        ' WorkBuf, so no unread sample is overwritten. Because Field is ByRef, the final ReDim
        ' Preserve hands the caller the shortened array.
        Dim WorkBuf As New Collection
        Dim DetPos As Integer

        WorkBuf.Clear()
        DetPos = 0
        For i As Integer = 0 To Field.Length - 1
            WorkBuf.Add(Field(i))
            If WorkBuf.Count = Width Then
                Field(DetPos) = Detect(WorkBuf, DetectorMode)
                WorkBuf.Clear()
                DetPos += 1
            End If
        Next
        If WorkBuf.Count > 0 Then
            Field(DetPos) = Detect(WorkBuf, DetectorMode)
            ReDim Preserve Field(DetPos)
        Else
            ReDim Preserve Field(DetPos - 1)
        End If

    End Sub

    ''' <summary>
    ''' Double twin of the in-place detector with identical logic; 10 samples with Width 4 again
    ''' leave a 3-element array.
    ''' </summary>
    Sub DetectorInPlace(ByRef Field() As Double, ByVal DetectorMode As VelreFen.BELLERIX.CrossProjectDef.eDetector, ByVal Width As Integer)
        Dim WorkBuf As New Collection
        Dim DetPos As Integer

        WorkBuf.Clear()
        DetPos = 0
        For i As Integer = 0 To Field.Length - 1
            WorkBuf.Add(Field(i))
            If WorkBuf.Count = Width Then
                Field(DetPos) = Detect(WorkBuf, DetectorMode)
                WorkBuf.Clear()
                DetPos += 1
            End If
        Next
        If WorkBuf.Count > 0 Then
            Field(DetPos) = Detect(WorkBuf, DetectorMode)
            ReDim Preserve Field(DetPos)
        Else
            ReDim Preserve Field(DetPos - 1)
        End If

    End Sub

    ''' <summary>
    ''' Reduces one bucket of boxed samples to a single value, and For Each converts each item to
    ''' Double. Callers pass only non-empty buckets, so Average and RMS never divide by zero. A Mode
    ''' not listed falls through without a Return and yields the Double default 0.
    ''' </summary>
    Private Function Detect(ByRef Field As Collection, ByVal Mode As VelreFen.BELLERIX.CrossProjectDef.eDetector) As Double
        Dim Acc As Double
        Dim dval As Double

        Acc = 0
        Select Case Mode
            Case VelreFen.BELLERIX.CrossProjectDef.eDetector.Max
                ' Seeding with the opposite extreme makes the first sample always replace it.
                Acc = Double.MinValue
                For Each dval In Field
                    If dval > Acc Then Acc = dval
                Next
                Return Acc
            Case VelreFen.BELLERIX.CrossProjectDef.eDetector.Min
                Acc = Double.MaxValue
                For Each dval In Field
                    If dval < Acc Then Acc = dval
                Next
                Return Acc
            Case VelreFen.BELLERIX.CrossProjectDef.eDetector.Average
                For Each dval In Field
                    Acc += dval
                Next
                Return Acc / Field.Count
            Case VelreFen.BELLERIX.CrossProjectDef.eDetector.RMS
                For Each dval In Field
                    Acc += dval * dval
                Next
                Return System.Math.Sqrt(Acc / Field.Count)
            Case VelreFen.BELLERIX.CrossProjectDef.eDetector.Sample
                ' Sample keeps only the first value of the bucket.
                For Each dval In Field
                    Return dval
                Next
            Case VelreFen.BELLERIX.CrossProjectDef.eDetector.Median
                Dim list As New System.Collections.Generic.List(Of Double)
                For Each dval In Field
                    list.Add(dval)
                Next
                ' After sorting, index Count \ 2 picks the middle for odd counts and the upper of
                ' the two middle values for even counts. For 1, 2, 3, 4 it is index 2, value 3.
                list.Sort()
                Return list(list.Count \ 2)
        End Select
    End Function

    ''' <summary>
    ''' These Pos-less overloads forward to the positional versions and drop the index.
    ''' </summary>
    Function Max(ByRef Vector() As Integer) As Integer
        Dim dummy As Integer
        Return Max(Vector, dummy)
    End Function
    Function Max(ByRef Vector() As Single) As Single
        Dim dummy As Integer
        Return Max(Vector, dummy)
    End Function
    Function Max(ByRef Vector() As Double) As Double
        Dim dummy As Integer
        Return Max(Vector, dummy)
    End Function

    ''' <summary>
    ''' Linear scan where strict greater-than keeps the first index among equal maxima. An empty
    ''' array returns Integer.MinValue with Pos 0.
    ''' </summary>
    Function Max(ByRef Vector() As Integer, ByRef Pos As Integer) As Integer
        Dim MaxVal As Integer

        MaxVal = Integer.MinValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(i) > MaxVal Then
                MaxVal = Vector(i)
                Pos = i
            End If
        Next
        Return MaxVal
    End Function

    Function Max(ByRef Vector() As Single, ByRef Pos As Integer) As Single
        Dim MaxVal As Single

        MaxVal = Single.MinValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(i) > MaxVal Then
                MaxVal = Vector(i)
                Pos = i
            End If
        Next
        Return MaxVal
    End Function

    Function MaxIgnoreInvalidNumbers(ByRef Vector() As Single) As Single
        Dim dummy As Integer
        Return MaxIgnoreInvalidNumbers(Vector, dummy)
    End Function
    ''' <summary>
    ''' Skips NaN and infinite samples, so 1, +Inf, 3 gives 3 at Pos 2. If every element is skipped,
    ''' the result is Single.MinValue with Pos 0.
    ''' </summary>
    Function MaxIgnoreInvalidNumbers(ByRef Vector() As Single, ByRef Pos As Integer) As Single
        Dim MaxVal As Single

        MaxVal = Single.MinValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Not Single.IsNaN(Vector(i)) And Not Single.IsInfinity(Vector(i)) Then
                If Vector(i) > MaxVal Then
                    MaxVal = Vector(i)
                    Pos = i
                End If
            End If
        Next
        Return MaxVal
    End Function

    Function Max(ByRef Vector() As Double, ByRef Pos As Integer) As Double
        Dim MaxVal As Double

        ' Among the Max overloads only this one checks for Nothing, reporting NaN with Pos -1. NaN
        ' elements compare false and are never chosen.
        If IsNothing(Vector) Then
            Pos = -1
            Return Double.NaN
        End If

        MaxVal = Double.MinValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(i) > MaxVal Then
                MaxVal = Vector(i)
                Pos = i
            End If
        Next
        Return MaxVal
    End Function

    ''' <summary>
    ''' Keeps a running element-wise maximum, where each MaxHolder slot ends as the larger of itself
    ''' and the matching NewVector slot. The loop follows MaxHolder's bounds, so NewVector must be
    ''' at least as long.
    ''' </summary>
    Sub Max(ByRef MaxHolder() As Single, ByRef NewVector() As Single)
        For i As Integer = 0 To MaxHolder.GetUpperBound(0)
            If NewVector(i) > MaxHolder(i) Then MaxHolder(i) = NewVector(i)
        Next
    End Sub

    Function MaxAmp(ByRef I() As Single, ByRef Q() As Single) As Single
        Dim dummy As Integer
        Return MaxAmp(I, Q, dummy)
    End Function

    ''' <summary>
    ''' Compares squared magnitudes I²+Q² and takes a single square root at the end. Points (3,4)
    ''' and (1,1) give 25 and 2, so the result is 5 at Pos 0. Empty input leaves Double.MinValue,
    ''' whose square root is NaN.
    ''' </summary>
    Function MaxAmp(ByRef I() As Single, ByRef Q() As Single, ByRef Pos As Integer) As Single
        Dim MaxVal As Double
        Dim tmp As Double

        MaxVal = Double.MinValue
        tmp = Double.MinValue
        Pos = 0
        For n As Integer = 0 To I.GetUpperBound(0)
            tmp = I(n) * I(n) + Q(n) * Q(n)
            If tmp > MaxVal Then
                MaxVal = tmp
                Pos = n
            End If
        Next
        Return System.Math.Sqrt(MaxVal)
    End Function
    Function MaxAmp(ByRef I() As Double, ByRef Q() As Double) As Double
        Dim dummy As Integer
        Return MaxAmp(I, Q, dummy)
    End Function

    ''' <summary>
    ''' Double twin: squared magnitudes are compared and one square root is taken at the end.
    ''' </summary>
    Function MaxAmp(ByRef I() As Double, ByRef Q() As Double, ByRef Pos As Integer) As Double
        Dim MaxVal As Double
        Dim tmp As Double

        MaxVal = Double.MinValue
        tmp = Double.MinValue
        Pos = 0
        For n As Integer = 0 To I.GetUpperBound(0)
            tmp = I(n) * I(n) + Q(n) * Q(n)
            If tmp > MaxVal Then
                MaxVal = tmp
                Pos = n
            End If
        Next
        Return System.Math.Sqrt(MaxVal)
    End Function

    Function Min(ByRef Vector() As Single) As Single
        Dim dummy As Integer
        Return Min(Vector, dummy)
    End Function

    ''' <summary>
    ''' Mirrors Max: strict less-than keeps the first index of equal minima, and empty input returns
    ''' Single.MaxValue with Pos 0.
    ''' </summary>
    Function Min(ByRef Vector() As Single, ByRef Pos As Integer) As Single
        Dim MinVal As Single

        MinVal = Single.MaxValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(i) < MinVal Then
                MinVal = Vector(i)
                Pos = i
            End If
        Next
        Return MinVal
    End Function

    Function Min(ByRef Vector() As Integer) As Integer
        Dim dummy As Integer
        Return Min(Vector, dummy)
    End Function

    Function Min(ByRef Vector() As Integer, ByRef Pos As Integer) As Integer
        Dim MinVal As Integer

        MinVal = Integer.MaxValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(i) < MinVal Then
                MinVal = Vector(i)
                Pos = i
            End If
        Next
        Return MinVal
    End Function

    Function Min(ByRef Vector() As Double) As Double
        Dim dummy As Integer
        Return Min(Vector, dummy)
    End Function

    Function MinIgnoreInvalidNumbers(ByRef Vector() As Single) As Single
        Dim dummy As Integer
        Return MinIgnoreInvalidNumbers(Vector, dummy)
    End Function

    ''' <summary>
    ''' Ignores NaN and infinite samples like MaxIgnoreInvalidNumbers, and returns Single.MaxValue
    ''' with Pos 0 if none remain.
    ''' </summary>
    Function MinIgnoreInvalidNumbers(ByRef Vector() As Single, ByRef Pos As Integer) As Single
        Dim MinVal As Single

        MinVal = Single.MaxValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Not Single.IsNaN(Vector(i)) And Not Single.IsInfinity(Vector(i)) Then
                If Vector(i) < MinVal Then
                    MinVal = Vector(i)
                    Pos = i
                End If
            End If
        Next
        Return MinVal
    End Function

    Function Min(ByRef Vector() As Double, ByRef Pos As Integer) As Double
        Dim MinVal As Double

        MinVal = Double.MaxValue
        Pos = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            If Vector(i) < MinVal Then
                MinVal = Vector(i)
                Pos = i
            End If
        Next
        Return MinVal
    End Function

    ''' <summary>
    ''' Keeps a running element-wise minimum in the array passed as MaxHolder; NewVector must cover
    ''' MaxHolder's bounds.
    ''' </summary>
    Sub Min(ByRef MaxHolder() As Single, ByRef NewVector() As Single)
        For i As Integer = 0 To MaxHolder.GetUpperBound(0)
            If NewVector(i) < MaxHolder(i) Then MaxHolder(i) = NewVector(i)
        Next
    End Sub

    ''' <summary>
    ''' Finds both extremes in one pass; empty Data leaves Min at Single.MaxValue and Max at
    ''' Single.MinValue.
    ''' </summary>
    Sub MaxMin(ByRef Data() As Single, ByRef Min As Single, ByRef Max As Single)
        Min = Single.MaxValue
        Max = Single.MinValue
        For i As Integer = 0 To Data.GetUpperBound(0)
            If Data(i) > Max Then Max = Data(i)
            If Data(i) < Min Then Min = Data(i)
        Next
    End Sub

    ''' <summary>
    ''' Widens the caller's existing bounds instead of resetting them, so the limits accumulate
    ''' across calls. The caller seeds OldMin and OldMax first, for example with Double.MaxValue and
    ''' Double.MinValue.
    ''' </summary>
    Sub MaxMinStoring(ByRef Data() As Integer, ByRef OldMin As Double, ByRef OldMax As Double)
        For i As Integer = 0 To Data.GetUpperBound(0)
            If Data(i) > OldMax Then OldMax = Data(i)
            If Data(i) < OldMin Then OldMin = Data(i)
        Next
    End Sub

    Sub MaxMinStoring(ByRef Data() As Double, ByRef OldMin As Double, ByRef OldMax As Double)
        For i As Integer = 0 To Data.GetUpperBound(0)
            If Data(i) > OldMax Then OldMax = Data(i)
            If Data(i) < OldMin Then OldMin = Data(i)
        Next
    End Sub

    ''' <summary>
    ''' Empty input returns 0 rather than dividing by zero, and the Single overload sums in Single
    ''' through Sum before dividing.
    ''' </summary>
    Function Mean(ByRef Vector() As Single) As Double
        If Vector.Length = 0 Then Return 0
        Return Sum(Vector) / Vector.Length
    End Function

    Function Mean(ByRef Vector() As Double) As Double
        If Vector.Length = 0 Then Return 0
        Return Sum(Vector) / Vector.Length
    End Function

    ''' <summary>
    ''' Accumulates squares in Double; samples 3 and 4 give sqrt(25 / 2) ≈ 3.54.
    ''' </summary>
    Function RMS(ByRef Vector() As Single) As Double
        Dim acc As Double

        If Vector.Length = 0 Then Return 0
        acc = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            acc += Vector(i) * Vector(i)
        Next
        Return System.Math.Sqrt(acc / Vector.Length)
    End Function

    Function RMS(ByRef Vector() As Double) As Double
        Dim acc As Double

        If Vector.Length = 0 Then Return 0
        acc = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            acc += Vector(i) * Vector(i)
        Next
        Return System.Math.Sqrt(acc / Vector.Length)
    End Function

    ''' <summary>
    ''' Computes the RMS magnitude of a complex signal as the square root of the mean of I²+Q²; one
    ''' sample (3,4) gives 5. Either array empty returns 0, and a length mismatch returns NaN.
    ''' </summary>
    Function RMS(ByRef I() As Single, ByRef Q() As Single) As Double
        Dim acc As Double

        If I.Length = 0 Then Return 0
        If Q.Length = 0 Then Return 0
        If I.Length <> Q.Length Then Return Double.NaN
        acc = 0
        For n As Integer = 0 To I.Length - 1
            acc += I(n) * I(n) + Q(n) * Q(n)
        Next
        Return System.Math.Sqrt(acc / I.Length)
    End Function

    Function RMS(ByRef I() As Double, ByRef Q() As Double) As Double
        Dim acc As Double
        If I.Length = 0 Then Return 0
        If Q.Length = 0 Then Return 0
        If I.Length <> Q.Length Then Return Double.NaN
        acc = 0
        For n As Integer = 0 To I.Length - 1
            acc += I(n) * I(n) + Q(n) * Q(n)
        Next
        Return System.Math.Sqrt(acc / I.Length)
    End Function

    Function CrestFactor(ByRef I() As Single, ByRef Q() As Single) As Double
        Dim tmp As Double
        Dim PeakPower As Double
        Dim AvgPower As Double

        AvgPower = 0
        ' PeakPower can start at 0 because squared magnitudes are never negative.
        PeakPower = 0
        For n As Integer = 0 To I.GetUpperBound(0)
            tmp = I(n) * I(n) + Q(n) * Q(n)
            If tmp > PeakPower Then PeakPower = tmp
            AvgPower += tmp
        Next
        PeakPower = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(System.Math.Sqrt(PeakPower), VelreFen.BELLERIX.Math.UnitConversion.ePower.Volt, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm)
        AvgPower = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(System.Math.Sqrt(AvgPower / I.Length), VelreFen.BELLERIX.Math.UnitConversion.ePower.Volt, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm)
        Return PeakPower - AvgPower
    End Function

    Function CrestFactor(ByRef I() As Double, ByRef Q() As Double) As Double
        Dim tmp As Double
        Dim PeakPower As Double
        Dim AvgPower As Double

        AvgPower = 0
        PeakPower = 0
        For n As Integer = 0 To I.GetUpperBound(0)
            tmp = I(n) * I(n) + Q(n) * Q(n)
            If tmp > PeakPower Then PeakPower = tmp
            AvgPower += tmp
        Next
        PeakPower = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(System.Math.Sqrt(PeakPower), VelreFen.BELLERIX.Math.UnitConversion.ePower.Volt, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm)
        AvgPower = VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(System.Math.Sqrt(AvgPower / I.Length), VelreFen.BELLERIX.Math.UnitConversion.ePower.Volt, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm)
        Return PeakPower - AvgPower
    End Function

    ''' <summary>
    ''' The function name acts as the accumulator, and the result type follows the element type, so
    ''' Single input sums in Single precision. Empty input gives 0.
    ''' </summary>
    Function Sum(ByRef Vector() As Integer) As Integer
        Sum = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            Sum += Vector(i)
        Next
    End Function

    Function Sum(ByRef Vector() As Single) As Single
        Sum = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            Sum += Vector(i)
        Next
    End Function

    Function Sum(ByRef Vector() As Double) As Double
        Sum = 0
        For i As Integer = 0 To Vector.GetUpperBound(0)
            Sum += Vector(i)
        Next
    End Function

    ''' <summary>
    ''' Returns forward differences, one element shorter than the input; 1, 4, 9 gives 3, 5. A
    ''' one-element input gives an empty array.
    ''' </summary>
    Function Diff(ByRef Vector() As Single) As Single()
        Dim Result(-1) As Single

        ReDim Result(Vector.Length - 2)
        For i As Integer = 0 To Vector.GetUpperBound(0) - 1
            Result(i) = Vector(i + 1) - Vector(i)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Returns a running sum with a leading 0, one element longer than the input; 1, 2, 3 gives 0,
    ''' 1, 3, 6. Result(i) is the sum of the first i samples, so applying Diff to the result gives
    ''' back the input.
    ''' </summary>
    Function Integrate(ByRef Vector() As Single) As Single()
        Dim Result(-1) As Single

        ReDim Result(Vector.Length)
        Result(0) = 0
        For i As Integer = 1 To Vector.Length
            Result(i) = Result(i - 1) + Vector(i - 1)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Returns a new array of absolute values and leaves the input unchanged.
    ''' </summary>
    Function Abs(ByRef Vector() As Single) As Single()
        Dim Result(Vector.GetUpperBound(0)) As Single

        For i As Integer = 0 To Vector.GetUpperBound(0)
            Result(i) = System.Math.Abs(Vector(i))
        Next
        Return Result
    End Function

    Function Abs(ByRef Vector() As Double) As Double()
        Dim Result(Vector.GetUpperBound(0)) As Double

        For i As Integer = 0 To Vector.GetUpperBound(0)
            Result(i) = System.Math.Abs(Vector(i))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Short samples are copied into Double before squaring, so the squares and their sum are not
    ''' computed in Short.
    ''' </summary>
    Function Abs(ByRef I() As Short, ByRef Q() As Short) As Double()
        Dim Result(I.GetUpperBound(0)) As Double
        Dim a As Double
        Dim b As Double

        For n As Integer = 0 To I.GetUpperBound(0)
            a = I(n)
            b = Q(n)
            Result(n) = System.Math.Sqrt(a * a + b * b)
        Next
        Return Result
    End Function

    Function Abs(ByRef I() As Single, ByRef Q() As Single) As Single()
        Dim Result(I.GetUpperBound(0)) As Single

        For n As Integer = 0 To I.GetUpperBound(0)
            Result(n) = Abs(I(n), Q(n))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Scalar magnitude helper used by the Single array overload.
    ''' </summary>
    Function Abs(ByRef I As Single, ByRef Q As Single) As Double
        Return System.Math.Sqrt(I * I + Q * Q)
    End Function

    ''' <summary>
    ''' Nothing for either input returns Nothing instead of an array.
    ''' </summary>
    Function Abs(ByRef I() As Double, ByRef Q() As Double) As Double()
        If IsNothing(I) Then Return Nothing
        If IsNothing(Q) Then Return Nothing
        Dim Result(I.GetUpperBound(0)) As Double

        For n As Integer = 0 To I.GetUpperBound(0)
            Result(n) = Abs(I(n), Q(n))
        Next
        Return Result
    End Function

    Function Abs(ByRef I As Double, ByRef Q As Double) As Double
        Return System.Math.Sqrt(I * I + Q * Q)
    End Function


    ''' <summary>
    ''' Raises Base to each exponent element-wise; Base 10 with 0, 1, 2 gives 1, 10, 100.
    ''' </summary>
    Function Power(ByVal Base As Double, ByRef Powers() As Single) As Single()
        Dim Result(Powers.GetUpperBound(0)) As Single

        For i As Integer = 0 To Powers.GetUpperBound(0)
            Result(i) = System.Math.Pow(Base, Powers(i))
        Next
        Return Result
    End Function

    Function Power(ByVal Base As Double, ByRef Powers() As Double) As Double()
        Dim Result(Powers.GetUpperBound(0)) As Double

        For i As Integer = 0 To Powers.GetUpperBound(0)
            Result(i) = System.Math.Pow(Base, Powers(i))
        Next
        Return Result
    End Function


    ''' <summary>
    ''' Returns a new negated array and leaves Field unchanged.
    ''' </summary>
    Function Negate(ByRef Field() As Single) As Single()
        Dim Result(Field.GetUpperBound(0)) As Single

        For i As Integer = 0 To Field.GetUpperBound(0)
            Result(i) = -Field(i)
        Next
        Return Result
    End Function

    Function Negate(ByRef Field() As Double) As Double()
        Dim Result(Field.GetUpperBound(0)) As Double

        For i As Integer = 0 To Field.GetUpperBound(0)
            Result(i) = -Field(i)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Clamps one comparable value, testing the upper limit first; if LowerLimit exceeds
    ''' UpperLimit, values above UpperLimit still return UpperLimit. This overload takes the lower
    ''' limit before the upper.
    ''' </summary>
    Function LimitSignal(Of T As IComparable)(ByVal Value As T, ByVal LowerLimit As T, ByVal UpperLimit As T) As T

        If Value.CompareTo(UpperLimit) > 0 Then
            Return UpperLimit
        ElseIf Value.CompareTo(LowerLimit) < 0 Then
            Return LowerLimit
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Clamps in place, with the parameters in Upper-then-Lower order, the reverse of the generic
    ''' function. With upper 1 and lower -1, the values 2, 0.5, -3 become 1, 0.5, -1.
    ''' </summary>
    Public Sub LimitSignal(ByRef Field() As Single, ByVal UpperLimit As Single, ByVal LowerLimit As Single)
        For i As Integer = 0 To Field.GetUpperBound(0)
            If Field(i) > UpperLimit Then
                Field(i) = UpperLimit
            ElseIf Field(i) < LowerLimit Then
                Field(i) = LowerLimit
            End If
        Next
    End Sub

    Public Sub LimitSignal(ByRef Field() As Double, ByVal UpperLimit As Double, ByVal LowerLimit As Double)
        For i As Integer = 0 To Field.GetUpperBound(0)
            If Field(i) > UpperLimit Then
                Field(i) = UpperLimit
            ElseIf Field(i) < LowerLimit Then
                Field(i) = LowerLimit
            End If
        Next
    End Sub


    ''' <summary>
    ''' Scales each element by its matching weight, normalised to 0..1 between WeightVector's min
    ''' and max and raised to Power. Weights 2, 4, 6 with Power 2 give w of 0, 0.5, 1 and factors of
    ''' 0, 0.25, 1. If all weights are equal, the divisor Ref - RefMin is zero. WeightVector must be
    ''' at least as long as VectorToWeight.
    ''' </summary>
    Sub PowerWeighting(ByRef VectorToWeight() As Single, ByRef WeightVector() As Single, ByVal Power As Double)
        Dim Ref As Single
        Dim RefMin As Single
        Dim WorkList As ArrayList
        Dim w As Single

        Ref = Max(WeightVector)
        RefMin = Min(WeightVector)

        WorkList = New ArrayList(VectorToWeight)
        For i As Integer = 0 To VectorToWeight.GetUpperBound(0)
            w = (WeightVector(i) - RefMin) / (Ref - RefMin)
            VectorToWeight(i) *= w ^ Power
        Next
    End Sub

    ''' <summary>
    ''' Returns the largest value over both dimensions; an empty array returns Single.MinValue.
    ''' </summary>
    Function Max2D(ByRef Values(,) As Single) As Single
        Dim MaxOuter As Single = Single.MinValue

        For x As Integer = 0 To Values.GetUpperBound(0)
            For y As Integer = 0 To Values.GetUpperBound(1)
                If Values(x, y) > MaxOuter Then MaxOuter = Values(x, y)
            Next
        Next
        Return MaxOuter
    End Function

    Sub MaxMinIQ(ByRef I() As Single, ByRef Q() As Single, ByRef Max As Double, ByRef Min As Double)
        Dim dummy1 As Integer
        Dim dummy2 As Integer
        MaxMinIQ(I, Q, Max, dummy1, Min, dummy2)
    End Sub

    ''' <summary>
    ''' Tracks the extremes of squared magnitude and takes square roots only at the end. Both
    ''' positions start at -1, so empty input leaves -1 in each, with Max NaN (the root of
    ''' Double.MinValue).
    ''' </summary>
    Sub MaxMinIQ(ByRef I() As Single, ByRef Q() As Single, ByRef Max As Double, ByRef MaxPos As Integer, ByRef Min As Double, ByRef MinPos As Integer)
        Dim tmp As Double = 0

        Max = Double.MinValue
        Min = Double.MaxValue
        MaxPos = -1
        MinPos = -1
        For n As Integer = 0 To I.GetUpperBound(0)
            tmp = I(n) * I(n) + Q(n) * Q(n)
            If tmp > Max Then
                Max = tmp
                MaxPos = n
            End If
            If tmp < Min Then
                Min = tmp
                MinPos = n
            End If
        Next
        Max = System.Math.Sqrt(Max)
        Min = System.Math.Sqrt(Min)
    End Sub

    Sub Normalize(ByRef I() As Single, ByRef Q() As Single, ByVal MaxAmplitude As Double)
        Dim Factor As Single
        Dim Max As Single

        Max = MaxAmp(I, Q)
        Factor = MaxAmplitude / Max
        For n As Integer = 0 To I.GetUpperBound(0)
            I(n) *= Factor
            Q(n) *= Factor
        Next
    End Sub

    Sub Normalize(ByRef I() As Double, ByRef Q() As Double, ByVal MaxAmplitude As Double)
        Dim Factor As Double
        Dim Max As Double

        Max = MaxAmp(I, Q)
        Factor = MaxAmplitude / Max
        For n As Integer = 0 To I.GetUpperBound(0)
            I(n) *= Factor
            Q(n) *= Factor
        Next
    End Sub

    ''' <summary>
    ''' Takes the largest value from Max2D, not the largest absolute value, so the biggest positive
    ''' entry maps to MaxAmp.
    ''' </summary>
    Sub Normalize(ByRef Data(,) As Single, ByVal MaxAmp As Single)
        Dim Max As Double
        Dim Factor As Double
        Max = Max2D(Data)


        Factor = MaxAmp / Max
        For x As Integer = 0 To Data.GetUpperBound(0)
            For y As Integer = 0 To Data.GetUpperBound(1)
                Data(x, y) *= Factor
            Next
        Next
    End Sub

    ' Returns DC offset
    Function RemoveDC(ByRef I() As Single, ByRef Q() As Single) As Double
        ' Computes the means before the arrays change and passes them negated to Vector.AddC_I for
        ' each component. The result is the magnitude of the mean vector, so means 3 and 4 give 5.
        ' This overload narrows the means with CSng to match the Single arrays.
        Dim MeanI As Double
        Dim MeanQ As Double

        MeanI = Mean(I)
        MeanQ = Mean(Q)
        Vector.AddC_I(I, -CSng(MeanI))
        Vector.AddC_I(Q, -CSng(MeanQ))
        Return Abs(MeanI, MeanQ)
    End Function

    Function RemoveDC(ByRef I() As Double, ByRef Q() As Double) As Double
        Dim MeanI As Double
        Dim MeanQ As Double

        MeanI = Mean(I)
        MeanQ = Mean(Q)
        Vector.AddC_I(I, -MeanI)
        Vector.AddC_I(Q, -MeanQ)
        Return Abs(MeanI, MeanQ)
    End Function

    ''' <summary>
    ''' Amp and Phase are replaced by the arrays returned from Abs and Phase, so after the call they
    ''' are new arrays sized to I.
    ''' </summary>
    Sub IQ_to_RPhi(ByRef I() As Double, ByRef Q() As Double, ByRef Amp() As Double, ByRef Phase() As Double)
        ReDim Amp(I.GetUpperBound(0))
        ReDim Phase(I.GetUpperBound(0))
        Amp = Abs(I, Q)
        Phase = ArrayMath.Phase(I, Q)
    End Sub

    ''' <summary>
    ''' Inverts IQ_to_RPhi with the phase in radians; Amp 2 at π/2 gives I ≈ 0 and Q = 2. Phase must
    ''' cover Amp's bounds.
    ''' </summary>
    Sub RPhi_to_IQ(ByRef Amp() As Double, ByRef Phase() As Double, ByRef I() As Double, ByRef Q() As Double)
        ReDim I(Amp.GetUpperBound(0))
        ReDim Q(Amp.GetUpperBound(0))
        For n As Integer = 0 To Amp.GetUpperBound(0)
            I(n) = Amp(n) * System.Math.Cos(Phase(n))
            Q(n) = Amp(n) * System.Math.Sin(Phase(n))
        Next
    End Sub

    ''' <summary>
    ''' Multiplies the point by cos(Angle) + j·sin(Angle), so positive angles turn counterclockwise
    ''' and (1, 0) rotated by π/2 becomes about (0, 1).
    ''' </summary>
    Sub Rotate(ByRef I As Double, ByRef Q As Double, ByVal Angle As Double)
        Dim C As Double = System.Math.Cos(Angle)
        Dim S As Double = System.Math.Sin(Angle)

        Dim Inew As Double = I * C - Q * S
        Dim Qnew As Double = Q * C + I * S
        I = Inew
        Q = Qnew
    End Sub

    Sub Rotate(ByRef I() As Double, ByRef Q() As Double, ByVal Angle As Double)
        Dim C As Double = System.Math.Cos(Angle)
        Dim S As Double = System.Math.Sin(Angle)
        Dim Inew As Double
        Dim Qnew As Double
        For n As Integer = 0 To I.GetUpperBound(0)
            Inew = I(n) * C - Q(n) * S
            Qnew = Q(n) * C + I(n) * S
            I(n) = Inew
            Q(n) = Qnew
        Next
    End Sub

    ''' <summary>
    ''' Atan2(Q, I) returns radians in -π..π, and the case I = 0 needs no separate handling.
    ''' </summary>
    Function Phase(ByRef I As Single, ByRef Q As Single) As Double
        Return System.Math.Atan2(Q, I)
    End Function

    Function Phase(ByRef I As Double, ByRef Q As Double) As Double
        Return System.Math.Atan2(Q, I)
    End Function

    Function Phase(ByRef I() As Single, ByRef Q() As Single) As Single()
        Dim result(-1) As Single

        ReDim result(I.Length - 1)
        For n As Integer = 0 To I.GetUpperBound(0)
            result(n) = System.Math.Atan2(Q(n), I(n))
        Next
        Return result
    End Function

    Function Phase(ByRef I() As Double, ByRef Q() As Double) As Double()
        Dim result(-1) As Double

        If IsNothing(I) Then Return Nothing
        If IsNothing(Q) Then Return Nothing
        ReDim result(I.Length - 1)
        For n As Integer = 0 To I.GetUpperBound(0)
            result(n) = System.Math.Atan2(Q(n), I(n))
        Next
        Return result
    End Function


    ''' <summary>
    ''' Value Mod Circ keeps the sign of Value, so Rounded counts whole turns toward zero and the
    ''' result is the remainder in (-2π, 2π) with Value's sign. For example, 7 gives 7 - 2π ≈ 0.717,
    ''' and -7 gives about -0.717.
    ''' </summary>
    Function PhaseDeRotate(ByVal Value As Double) As Double
        Dim Circ As Double = 2 * System.Math.PI
        Dim Rounded As Integer

        If Value > 0 Then
            Rounded = CInt((Value - (Value Mod Circ)) / Circ)
            Return Value - (Rounded * 2 * System.Math.PI)
        Else
            Rounded = CInt((Value - (Value Mod Circ)) / Circ)
            Return Value - (Rounded * 2 * System.Math.PI)
        End If
    End Function

    ''' <summary>
    ''' Adds the accumulated offset to each sample; a jump of more than π/2 from the previous
    ''' corrected value counts as a wrap and shifts this and every later sample by 2π. For 3.0
    ''' followed by -3.0, the delta of -6 adds 2π and gives about 3.283. Phase(0) is read before the
    ''' loop, so the array needs at least one element.
    ''' </summary>
    Sub Unwrap(ByRef Phase() As Single)
        Dim Offset As Single = 0
        Dim LastValue As Double = Phase(0)
        Dim Delta As Double
        Dim TwoPi As Single

        TwoPi = 2 * System.Math.PI
        For i As Integer = 1 To Phase.GetUpperBound(0)
            Phase(i) += Offset
            Delta = Phase(i) - LastValue
            If Delta > System.Math.PI / 2 Then
                Offset -= TwoPi
                Phase(i) -= TwoPi
            ElseIf Delta < -(System.Math.PI / 2) Then
                Offset += TwoPi
                Phase(i) += TwoPi
            End If
            LastValue = Phase(i)
        Next
    End Sub

    Sub Unwrap(ByRef Phase() As Double)
        Dim Offset As Double = 0
        Dim LastValue As Double
        Dim Delta As Double

        ' The Double overload returns on Nothing before reading Phase(0).
        If IsNothing(Phase) Then Return

        LastValue = Phase(0)
        For i As Integer = 1 To Phase.GetUpperBound(0)
            Phase(i) += Offset
            Delta = Phase(i) - LastValue
            If Delta > System.Math.PI / 2 Then
                Offset -= 2 * System.Math.PI
                Phase(i) -= 2 * System.Math.PI
            ElseIf Delta < -(System.Math.PI / 2) Then
                Offset += 2 * System.Math.PI
                Phase(i) += 2 * System.Math.PI
            End If
            LastValue = Phase(i)
        Next
    End Sub


    ''' <summary>
    ''' Evaluates Factors(0) + Factors(1)·x + Factors(2)·x² and so on for each element, building the
    ''' powers of x step by step; Factors 1, 2, 3 at x = 2 give 1 + 4 + 12 = 17. Factors(0) is read
    ''' directly, so Factors needs at least one element.
    ''' </summary>
    Sub ApplyPolyEquationInplace(ByRef Vector() As Single, ByRef Factors() As Single)
        Dim Result As Single
        Dim x As Single

        For i As Integer = 0 To Vector.GetUpperBound(0)
            Result = Factors(0)
            x = Vector(i)
            For f As Integer = 1 To Factors.GetUpperBound(0)
                Result += Factors(f) * x
                x *= Vector(i)
            Next
            Vector(i) = Result
        Next
    End Sub

    Sub ApplyPolyEquationInplace(ByRef Value As Double, ByRef Factors() As Double)
        Dim Result As Double
        Dim x As Double

        ' Empty Factors leaves Value unchanged; otherwise x starts at 1 so that Factors(0) is the
        ' constant term.
        If Factors.Length = 0 Then Return
        Result = 0
        x = 1
        For f As Integer = 0 To Factors.GetUpperBound(0)
            Result += Factors(f) * x
            x *= Value
        Next
        Value = Result
    End Sub

    ''' <summary>
    ''' Each array element is passed ByRef, which in VB refers to the element itself, so the scalar
    ''' overload updates the array in place.
    ''' </summary>
    Sub ApplyPolyEquationInplace(ByRef Vector() As Double, ByRef Factors() As Double)
        For i As Integer = 0 To Vector.GetUpperBound(0)
            ApplyPolyEquationInplace(Vector(i), Factors)
        Next
    End Sub

End Module
End Namespace
