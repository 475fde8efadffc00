Imports System.Math
Imports KnowledgePack
Imports VelreFen.BELLERIX.Converter
Imports System.ComponentModel


Namespace Math
Public Class Statistics

    '<summary>Aspects of a value statistic</summary>
    Public Enum eAspects As Integer
        Maximum
        Minimum
        AbsMax
        Mean
        RMS
        Sigma
        ConfidenceMax
        ConfidenceMin
    End Enum

    '<summary>
    '<revision date="16.03.2009">copied from EMCView (EMCVSimpleSpectrumPostProcessor)</revision> 
    '</summary>
    Public Enum eHistogramNormalizationMode As Integer
        <Description("Count per bin (no normalization)")> None
        ''' <summary>
        ''' Divides by Field.Length, which also counts values outside the range, so the bins can sum
        ''' to less than 1.
        ''' </summary>
        <Description("Sum of all bins is 100%")> NormToOne
        ''' <summary>
        ''' Also divides by the distance of the first two bin bases. For example, a count of 100 out
        ''' of 1000 values at width 0.5 gives 0.2.
        ''' </summary>
        <Description("PDF (integration is 1)")> NormToBinWidth
    End Enum

    '<summary>
    '<revision date="16.03.2009">copied from EMCView (EMCVBasicTypes.ValueType)</revision> 
    '</summary>
    Public Enum eValueType As Integer
        Linear
        ''' <summary>
        ''' Log types hold 10*log10 or 20*log10 of a linear value. The statistics are summed in
        ''' linear units and converted back.
        ''' </summary>
        LogBase10
        LogBase20
    End Enum

#Region " CCDF "
    '<summary>Calculates the complementary cumulative distribution of the given values</summary>
    Public Sub CCDF(ByRef Field() As Single, ByVal FMin As Single, ByVal FMax As Single, ByVal Intervals As Integer, ByRef CCDFData() As Double, ByRef CCDFBase() As Double, ByRef Underload As Integer, ByRef Overload As Integer, ByRef RemoveEmptyBins As Boolean)
        ' CCDFData(n) is the fraction of all values above bin n, so counts 2, 3, 5 of 10 values
        ' give 0.8 and 0.5. The last bin is dropped, so the histogram needs at least two bins.
        Dim HistoData() As Double = New Double() {}
        Histogram(Field, FMin, FMax, Intervals, HistoData, CCDFBase, Underload, Overload, RemoveEmptyBins, eHistogramNormalizationMode.None)
        ReDim CCDFData(HistoData.GetUpperBound(0) - 1)
        CCDFData(0) = Field.Length - Underload - HistoData(0)
        Dim FieldLength As Single
        For n As Integer = 1 To HistoData.GetUpperBound(0) - 1
            CCDFData(n) = CCDFData(n - 1) - HistoData(n)
        Next
        FieldLength = Field.Length
        For n As Integer = 0 To CCDFData.GetUpperBound(0)
            CCDFData(n) /= FieldLength
        Next
        ' Keeps CCDFBase the same length as CCDFData.
        ReDim Preserve CCDFBase(CCDFBase.GetUpperBound(0) - 1)
    End Sub
#End Region

#Region " Histogram "
    '<summary>Histogram of byte values, one bin per value</summary>
    Public Shared Sub Histogram(ByRef Field() As Byte, ByRef HistoData() As Integer, ByRef HistoBase() As Byte, ByRef RemoveEmptyBins As Boolean)
        ReDim HistoData(255)
        ReDim HistoBase(255)
        Dim Increment As Byte = 1
        Dim Value As Byte = 0
        HistoData(0) = 0
        HistoBase(0) = 0
        ' The loop stops at 255 before Value += Increment could leave the Byte range.
        Do
            Value += Increment
            HistoData(Value) = 0
            HistoBase(Value) = Value
        Loop Until Value = 255
        Dim LastBin As Integer
        For n As Integer = 0 To Field.GetUpperBound(0)
            HistoData(Field(n)) += 1
        Next
        ' Compacts in place. LastBin never passes n, so no unread bin is overwritten. With no
        ' values, both arrays end up empty.
        If RemoveEmptyBins Then
            LastBin = -1
            For n As Integer = 0 To HistoData.GetUpperBound(0)
                If HistoData(n) <> 0 Then
                    LastBin += 1
                    HistoBase(LastBin) = HistoBase(n)
                    HistoData(LastBin) = HistoData(n)
                End If
            Next
            ReDim Preserve HistoBase(LastBin)
            ReDim Preserve HistoData(LastBin)
        End If
    End Sub

    '<summary>Histogram of short values, one bin per value</summary>
    Public Shared Sub Histogram(ByRef Field() As Short, ByRef HistoData() As Integer, ByRef HistoBase() As Short, ByRef RemoveEmptyBins As Boolean)
        ' 512 bins for values -255..256: value v goes to bin v + 255, and values outside that
        ' range have no bin and are left out.
        ReDim HistoData(511)
        ReDim HistoBase(511)
        Dim Increment As Byte = 1
        Dim Value As Short = 0
        HistoData(0) = 0
        HistoBase(0) = -255
        Do
            Value += Increment
            HistoData(Value) = 0
            HistoBase(Value) = CShort(Value - 255)
        Loop Until Value = 511
        Dim LastBin As Integer
        For n As Integer = 0 To Field.GetUpperBound(0)
            If Field(n) >= -255 AndAlso Field(n) <= 256 Then HistoData(Field(n) + 255) += 1
        Next
        If RemoveEmptyBins Then
            LastBin = -1
            For n As Integer = 0 To HistoData.GetUpperBound(0)
                If HistoData(n) <> 0 Then
                    LastBin += 1
                    HistoBase(LastBin) = HistoBase(n)
                    HistoData(LastBin) = HistoData(n)
                End If
            Next
            ReDim Preserve HistoBase(LastBin)
            ReDim Preserve HistoData(LastBin)
        End If
    End Sub

    '<summary>Histogram of double values, the range is taken from the data</summary>
    Public Shared Sub Histogram(ByRef Field() As Double, ByVal Intervals As Integer, ByRef HistoData() As Double, ByRef HistoBase() As Double, ByRef RemoveEmptyBins As Boolean, ByVal NormalizationMode As eHistogramNormalizationMode)
        Dim UnderloadCount, OverloadCount As Integer
        ' Zero Intervals gives one bin per 40 values, e.g. 4000 values give 100 bins.
        If Intervals = 0 Then Intervals = Field.Length \ 40
        Histogram(DataTypeConversion.ToSingle(Field), Single.NaN, Single.NaN, Intervals, HistoData, HistoBase, UnderloadCount, OverloadCount, RemoveEmptyBins, NormalizationMode)
    End Sub

    '<summary>Histogram of double values, NaN for Min or Max takes the range from the data</summary>
    Public Shared Sub Histogram(ByRef Field() As Double, ByVal Min As Double, ByVal Max As Double, ByVal Intervals As Integer, ByRef HistoData() As Double, ByRef HistoBase() As Double, ByRef RemoveEmptyBins As Boolean, ByVal NormalizationMode As eHistogramNormalizationMode)
        Dim UnderloadCount, OverloadCount As Integer
        Dim FMax, FMin As Single
        If Intervals = 0 Then Intervals = Field.Length \ 40
        FMin = Single.NaN
        ' A NaN bound is passed on as NaN, so only that bound is taken from the data.
        If Not Double.IsNaN(Min) Then FMin = CSng(Min)
        FMax = Single.NaN
        If Not Double.IsNaN(Max) Then FMax = CSng(Max)
        Histogram(DataTypeConversion.ToSingle(Field), FMin, FMax, Intervals, HistoData, HistoBase, UnderloadCount, OverloadCount, RemoveEmptyBins, NormalizationMode)
    End Sub

    '<summary>Normalized histogram of single values, NaN for FMin or FMax takes the range from the data</summary>
    Public Shared Sub Histogram(ByRef Field() As Single, ByVal FMin As Single, ByVal FMax As Single, ByVal Intervals As Integer, ByRef HistoData() As Double, ByRef HistoBase() As Double, ByRef UnderloadCount As Integer, ByRef OverloadCount As Integer, ByRef RemoveEmptyBins As Boolean, ByVal NormalizationMode As eHistogramNormalizationMode)
        If Single.IsNaN(FMin) Then FMin = ArrayMath.Min(Field)
        If Single.IsNaN(FMax) Then FMax = ArrayMath.Max(Field)
        Dim IntHistoData() As Integer = New Integer() {}
        Histogram(Field, FMin, FMax, Intervals, IntHistoData, HistoBase, UnderloadCount, OverloadCount, RemoveEmptyBins)
        Select Case NormalizationMode
            Case eHistogramNormalizationMode.None
                HistoData = DataTypeConversion.ToDouble(IntHistoData)
            Case eHistogramNormalizationMode.NormToOne
                HistoData = Vector.DivC(IntHistoData, CSng(Field.Length))
            Case eHistogramNormalizationMode.NormToBinWidth
                ' Needs at least two bins left after empty ones are removed.
                Dim BinWidth As Double = HistoBase(1) - HistoBase(0)
                HistoData = Vector.DivC(IntHistoData, CSng(Field.Length))
                HistoData = Vector.DivC(HistoData, BinWidth)
        End Select
    End Sub

    '<summary>Counts the values per bin between Data_Min and Data_Max</summary>
    Public Shared Sub Histogram(ByRef Data() As Single, ByVal Data_Min As Single, ByVal Data_Max As Single, ByVal Intervals As Integer, ByRef HistoData() As Integer, ByRef HistoBase() As Double, ByRef UnderloadCount As Integer, ByRef OverloadCount As Integer, ByRef RemoveEmptyBins As Boolean)
        ' UnderloadCount and OverloadCount count values outside the range. Values failing
        ' Generics.IsSingle are counted nowhere.
        Dim Range As Single = Data_Max - Data_Min
        Dim MaxIndex, Index As Integer
        Dim ScaledValue As Single
        Dim BinWidth As Double = Range / Intervals
        ' Equal bounds would make Scale a division by zero. The early return puts every value in
        ' bin 0, reads Data(0), so Data must not be empty, and leaves UnderloadCount and
        ' OverloadCount untouched.
        If Range = 0 Then
            ReDim HistoData(Intervals - 1)
            HistoData(0) = Data.Length
            ReDim HistoBase(Intervals - 1)
            HistoBase(0) = Data(0)
            Return
        End If
        UnderloadCount = 0
        OverloadCount = 0
        ReDim HistoData(Intervals - 1)
        ReDim HistoBase(Intervals - 1)
        Dim Scale As Single
        Dim LastBin As Integer
        For n As Integer = 0 To Intervals - 1
            HistoData(n) = 0
            HistoBase(n) = CSng(Data_Min + (n - 0.5) * BinWidth)
        Next
        MaxIndex = HistoData.GetUpperBound(0)
        ' Data_Min maps to index 0 and Data_Max to Intervals - 1.
        Scale = (Intervals - 1) / Range
        For n As Integer = 0 To Data.GetUpperBound(0)
            If Generics.IsSingle(Data(n)) Then
                ScaledValue = (Data(n) - Data_Min) * Scale
                ' CInt rounds to the nearest index, with halves going to even. With 0..10 and 11
                ' bins, 3.4 goes to bin 3, 3.6 to bin 4, 2.5 to bin 2 and -0.4 to bin 0. Only
                ' values more than half a step outside the range count as under- or overload.
                Index = CInt(ScaledValue)
                Select Case Index
                    Case Is < 0
                        UnderloadCount += 1
                    Case Is > MaxIndex
                        OverloadCount += 1
                    Case Else
                        HistoData(Index) += 1
                End Select
            End If
        Next
        If RemoveEmptyBins Then
            LastBin = -1
            For n As Integer = 0 To HistoData.GetUpperBound(0)
                If HistoData(n) <> 0 Then
                    LastBin += 1
                    HistoBase(LastBin) = HistoBase(n)
                    HistoData(LastBin) = HistoData(n)
                End If
            Next
            ReDim Preserve HistoBase(LastBin)
            ReDim Preserve HistoData(LastBin)
        End If
    End Sub
#End Region

#Region " Median "
    '<summary>Median filter over a window of Width values</summary>
    Public Shared Function Median(ByRef TraceData() As Single, ByVal Width As Integer) As Single()
        ' For an odd Width w, value n is replaced by the median of the w values centred on it; w =
        ' 5 uses n-2..n+2 and takes sorted element 2. The (w-1)\2 values at each end keep their
        ' values from the copy.
        Dim MedianIdx As Integer
        Dim SortBuffer() As Single
        Dim Result() As Single = Generics.CreateCopy(TraceData)
        ReDim SortBuffer(Width - 1)
        Dim StartIdx As Integer = 0
        MedianIdx = (Width - 1) \ 2
        For n As Integer = (Width - 1) \ 2 To TraceData.Length - (Width - 1) \ 2 - 1
            SortBuffer = Generics.GetArrayPart(TraceData, StartIdx, Width)
            Array.Sort(SortBuffer)
            Result(n) = SortBuffer(MedianIdx)
            StartIdx += 1
        Next
        Return Result
    End Function
#End Region

    '<summary>
    '<revision date="16.03.2009">copied from EMCView (cValueStatistics.ValueStatistics)</revision> 
    '</summary>
    Public Class cSingleValueStatistics

#Region " Local variables "
        ''' <summary>
        ''' Maximum and Minimum are in input units, while Sum and SquareSum are in linear units
        ''' after AddValue converts them. ValueCount counts only finite values.
        ''' </summary>
        Private Structure sIntProps
            Dim ValueType As eValueType
            Dim Format As VelreFen.BELLERIX.StringOp.ePredefFormats
            Dim ValueCount As Long
            Dim InvalidValueCount As Long
            Dim Maximum As Double
            Dim Minimum As Double
            Dim Sum As Double
            Dim SquareSum As Double
        End Structure

        Dim IntProps As sIntProps
#End Region

#Region " New and Purge "
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.New)</revision> 
        Sub New(ByVal ValueType As eValueType)
            IntProps.ValueType = ValueType
            Clear()
        End Sub
#End Region

#Region " Access to private members "
        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Clear)</revision> 
        '</summary>
        '<remarks>The count properties and timestamps are also cleared. The ValueType and the RawValues settings are left unchanged</remarks>
        Public Sub Clear()
            IntProps.Format = VelreFen.BELLERIX.StringOp.ePredefFormats.None
            IntProps.ValueCount = 0
            IntProps.InvalidValueCount = 0
            ' Start markers that the first valid value replaces. Maximum and Minimum return NaN
            ' while ValueCount is 0, so the markers are not returned.
            IntProps.Maximum = Double.MinValue
            IntProps.Minimum = Double.MaxValue
            IntProps.Sum = 0
            IntProps.SquareSum = 0
            ' Raw values are dropped, while StoreRawValues and ConfidenceMultiplier keep their
            ' settings.
            RawValueStorage = New List(Of Double)
            Sorted = Nothing
        End Sub

        Public Property Format() As VelreFen.BELLERIX.StringOp.ePredefFormats
            Get
                Return IntProps.Format
            End Get
            Set(ByVal value As VelreFen.BELLERIX.StringOp.ePredefFormats)
                IntProps.Format = value
            End Set
        End Property

        '<remarks>Use StoreRawValues = True to store the values so that Percentiles can be calculated with the CValueStatistics.Percentile method</remarks>
        '<revision date="20130103">Property Getter and Setter added</revision> 
        Private MyStoreRawValues As Boolean = False
        ''' <summary>
        ''' Affects only values added after it is set.
        ''' </summary>
        Public Property StoreRawValues() As Boolean
            Get
                Return MyStoreRawValues
            End Get
            Set(ByVal value As Boolean)
                MyStoreRawValues = value
            End Set
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (CValueStatistics.ConfidenceMultiplier)</revision> 
        '</summary>
        '<remarks>The multiplier is used for the calculation of the ConfidenceMax and ConfidenceMin values</remarks>
        '<revision date="20130103">Property Getter and Setter added</revision> 
        Private MyConfidenceMultiplier As Double = 2.0
        ''' <summary>
        ''' The default of 2 gives Mean ± 2 Sigma.
        ''' </summary>
        Property ConfidenceMultiplier() As Double
            Get
                Return MyConfidenceMultiplier
            End Get
            Set(ByVal value As Double)
                MyConfidenceMultiplier = value
            End Set
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Type)</revision> 
        '</summary>
        '<remarks>Read-only</remarks>
        ReadOnly Property ValueType() As eValueType
            Get
                Return IntProps.ValueType
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Count)</revision> 
        '</summary>
        '<remarks>Read-only</remarks>
        ReadOnly Property ValueCount() As Long
            Get
                Return IntProps.ValueCount
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.InvalidCount)</revision> 
        '</summary>
        '<remarks>Read-only</remarks>
        ReadOnly Property InvalidValueCount() As Long
            Get
                Return IntProps.InvalidValueCount
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Formatted)</revision> 
        '</summary>
        Public Function FormattedValue(ByVal Aspect As eAspects) As String
            Select Case Aspect
                Case eAspects.AbsMax : Return StringOp.ValToString.Convert(AbsMax, Format)
                Case eAspects.ConfidenceMax : Return StringOp.ValToString.Convert(ConfidenceMax, Format)
                Case eAspects.ConfidenceMin : Return StringOp.ValToString.Convert(ConfidenceMin, Format)
                Case eAspects.Maximum : Return StringOp.ValToString.Convert(Maximum, Format)
                Case eAspects.Mean : Return StringOp.ValToString.Convert(Mean, Format)
                Case eAspects.Minimum : Return StringOp.ValToString.Convert(Minimum, Format)
                Case eAspects.RMS : Return StringOp.ValToString.Convert(RMS, Format)
                Case eAspects.Sigma : Return StringOp.ValToString.Convert(Sigma, Format)
                Case Else : Return String.Empty
            End Select
        End Function

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Maximum)</revision> 
        '</summary>
        '<remarks>Read-only, returns NaN if no values</remarks>
        ReadOnly Property Maximum() As Double
            Get
                If IntProps.ValueCount > 0 Then
                    Return IntProps.Maximum
                Else
                    Return Double.NaN
                End If
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Minimum)</revision> 
        '</summary>
        '<remarks>Read-only, returns NaN if no values</remarks>
        ReadOnly Property Minimum() As Double
            Get
                If IntProps.ValueCount > 0 Then
                    Return IntProps.Minimum
                Else
                    Return Double.NaN
                End If
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.AbsMax)</revision> 
        '</summary>
        '<remarks>Read-only, returns NaN if no values</remarks>
        '<revision date="20130103">Change the if condition. "]" was wrong.</revision> 
        ReadOnly Property AbsMax() As Double
            Get
                If IntProps.ValueCount > 0 Then
                    ' Returns the signed extreme with the larger magnitude, so Minimum -7 and
                    ' Maximum 5 give -7. Equal magnitudes give Maximum.
                    If System.Math.Abs(IntProps.Minimum) > System.Math.Abs(IntProps.Maximum) Then
                        Return IntProps.Minimum
                    Else
                        Return IntProps.Maximum
                    End If
                Else
                    Return Double.NaN
                End If
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Mean)</revision> 
        '</summary>
        '<remarks>Read-only, returns NaN if no values</remarks>
        ReadOnly Property Mean() As Double
            Get
                Dim RetVal As Double
                Dim LinVal As Double
                ' With no values, 0/0 gives NaN. For LogBase10, 0 and 10 become 1 and 10 with a
                ' mean of 5.5, returned as 7.4 rather than 5.
                LinVal = IntProps.Sum / IntProps.ValueCount

                Select Case IntProps.ValueType
                    Case eValueType.Linear : Return LinVal
                    Case eValueType.LogBase10 : Return 10 * Log10(LinVal)
                    Case eValueType.LogBase20 : Return 20 * Log10(LinVal)
                End Select

                Return RetVal
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.RMS)</revision> 
        '</summary>
        '<remarks>Read-only, returns NaN if no values</remarks>
        ReadOnly Property RMS() As Double
            Get
                Dim RetVal As Double
                Dim LinVal As Double
                ' Root of the mean square of the linear values. For LogBase20, 0 and 20 become 1
                ' and 10, with a mean square of 50.5 and an RMS of 7.11, returned as 17.0.
                LinVal = Sqrt(IntProps.SquareSum / IntProps.ValueCount)

                Select Case IntProps.ValueType
                    Case eValueType.Linear : Return LinVal
                    Case eValueType.LogBase10 : Return 10 * Log10(LinVal)
                    Case eValueType.LogBase20 : Return 20 * Log10(LinVal)
                End Select

                Return RetVal
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Sigma)</revision> 
        '</summary>
        '<remarks>Read-only, returns NaN if no values</remarks>
        ReadOnly Property Sigma() As Double
            Get
                Dim RetVal As Double
                Dim LinMean, LinSigma As Double

                ' Sample deviation with N - 1, so a single value gives 0/0 = NaN. For log types
                ' the result is half the span between Mean ± Sigma, taken in linear units and
                ' converted. Once LinSigma reaches LinMean, the result is infinite or NaN.
                LinSigma = Sqrt(LinVariance())
                LinMean = IntProps.Sum / IntProps.ValueCount

                Select Case IntProps.ValueType
                    Case eValueType.Linear : Return LinSigma
                    Case eValueType.LogBase10 : Return ((10 * Log10(LinMean + LinSigma) - 10 * Log10(LinMean - LinSigma)) / 2)
                    Case eValueType.LogBase20 : Return ((20 * Log10(LinMean + LinSigma) - 20 * Log10(LinMean - LinSigma)) / 2)
                End Select

                Return RetVal
            End Get
        End Property


        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.ConfidenceMax)</revision> 
        '</summary>
        '<revision date="20130110">Added Overload</revision> 
        ReadOnly Property ConfidenceMax(ByVal ConfidenceMultiplier As Double) As Double
            Get
                ' Mean and Sigma are both in output units, so for log types the bound is in the
                ' log units.
                Return Me.Mean + Me.Sigma * ConfidenceMultiplier
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.ConfidenceMax)</revision> 
        '</summary>
        ReadOnly Property ConfidenceMax() As Double
            Get
                Return Me.ConfidenceMax(Me.ConfidenceMultiplier)
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.ConfidenceMin)</revision> 
        '</summary>
        ReadOnly Property ConfidenceMin(ByVal ConfidenceMultiplier As Double) As Double
            Get
                Return Me.Mean - Me.Sigma * ConfidenceMultiplier
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.ConfidenceMin)</revision> 
        '</summary>
        ReadOnly Property ConfidenceMin() As Double
            Get
                Return Me.Mean - Me.Sigma * ConfidenceMultiplier
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Perc95)</revision> 
        '</summary>
        ReadOnly Property Perc95() As Double
            Get
                Return Percentile(95)
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Perc5)</revision> 
        '</summary>
        ReadOnly Property Perc5() As Double
            Get
                Return Percentile(5)
            End Get
        End Property

        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.Percentile)</revision> 
        '</summary>
        '<remarks>Only operational, if the RawValues setting is True, otherwise it returns always NaN</remarks>
        ReadOnly Property Percentile(ByVal PercentileValue As Double) As Double
            Get
                Dim HelpPerc As Integer

                ' Storage stays empty while StoreRawValues is False, so NaN is returned.
                If RawValueStorage.Count = 0 Then Return Double.NaN

                If IsNothing(Sorted) Then
                    ' RawValues returns a new array from List.ToArray, so sorting leaves
                    ' RawValueStorage in insertion order. The sorted copy is cached until the next
                    ' AddValue, AddValueRange or Clear.
                    Sorted = RawValues
                    ' Array.Sort places NaN before all numbers, so stored NaNs shift the low
                    ' percentiles.
                    Array.Sort(Sorted)
                End If

                ' Nearest rank without interpolation: the Double is rounded to Integer, with
                ' halves going to even. With 11 values, 95 gives 9.5 and index 10, and 5 gives 0.5
                ' and index 0.
                HelpPerc = Sorted.GetUpperBound(0) * (PercentileValue / 100)

                ' Percentiles below 0 or above 100 clamp to the ends.
                If HelpPerc < 0 Then Return Sorted(0)
                If HelpPerc > Sorted.GetUpperBound(0) Then Return Sorted(Sorted.GetUpperBound(0))
                Return Sorted(HelpPerc)
            End Get
        End Property

        Dim RawValueStorage As New List(Of Double)
        Dim Sorted() As Double = Nothing
        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.RawValues)</revision> 
        '</summary>
        '<remarks>Read-only, populated only, if the RawValues setting is True</remarks>
        ReadOnly Property RawValues() As Double()
            Get
                Dim Retval As Double()
                Retval = RawValueStorage.ToArray
                Return Retval
            End Get
        End Property

#End Region

#Region " AddValue "
        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.AddValues)</revision> 
        '</summary>
        '<remarks>One or more values can be added to the statistic. Any NaNs and Infinities in the Values array are ignored</remarks>
        Public Sub AddValueRange(ByRef Values() As Double)
            Sorted = Nothing
            For N As Integer = 0 To Values.GetUpperBound(0)
                AddValue(Values(N))
            Next
        End Sub

        '<remarks>A single values can be added to the statistic. NaNs and Infinities are ingored</remarks>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.AddValue)</revision> 
        Public Sub AddValue(ByVal Value As Double)
            Sorted = Nothing
            ' Raw values are stored before the validity check, so RawValues and percentiles
            ' include the NaNs and infinities that ValueCount leaves out.
            If StoreRawValues Then RawValueStorage.Add(Value)
            If Not Double.IsNaN(Value) And Not Double.IsPositiveInfinity(Value) And Not Double.IsNegativeInfinity(Value) Then
                Dim LinVal As Double
                'only add a valid value
                IntProps.ValueCount += 1
                ' Extremes are kept in input units, before conversion to linear.
                If Value > IntProps.Maximum Then IntProps.Maximum = Value
                If Value < IntProps.Minimum Then IntProps.Minimum = Value
                Select Case IntProps.ValueType
                    Case eValueType.Linear : LinVal = Value
                    ' A value of 20 becomes 100 for LogBase10 and 10 for LogBase20.
                    Case eValueType.LogBase10 : LinVal = 10 ^ (Value / 10)
                    Case eValueType.LogBase20 : LinVal = 10 ^ (Value / 20)
                End Select
                IntProps.Sum += LinVal
                IntProps.SquareSum += LinVal * LinVal
            Else
                'just count
                IntProps.InvalidValueCount += 1
            End If

        End Sub
#End Region

#Region " Private methods "
        '<summary>
        '<revision date="16.03.2009">copied from EMCView (cValueStatistics.LinVariance)</revision> 
        '</summary>
        Private Function LinVariance() As Double
            ' Shortcut formula (SquareSum - Sum²/N) / (N - 1). For example, values 1, 2, 3 give
            ' (14 - 12) / 2 = 1.
            Return (IntProps.SquareSum - IntProps.Sum * IntProps.Sum / IntProps.ValueCount) / (IntProps.ValueCount - 1)
        End Function

#End Region

    End Class

    '<summary>
    '<revision date="30.11.2011">IDS-17</revision> 
    '<history>
    ' 25.07.11   Initial. Added to the KnowledgePack (Analysis Software)
    '</history>
    '</summary>
    Public Class cCCDFHighResolution
        'Calculates the cumulative complementary distribution function of measurements while tracking.

#Region " Constructors "
        '<param name="CCDFTopSize">Defines the Top n percent part of the distribution to be calculated in high resolution</param>
        '<param name="ExpectedMinValue">Expected minimum value of the data to be evaluated.</param>
        '<param name="ExpectedMaxValue">Expected maximum value of the data to be evaluated, needs to be lower than expected</param> 
        '<revision date="11.06.2012">Created. Based on IDS-10 task.</revision> 
        Sub New(ByVal CCDFTopSize As Integer, ByVal ExpectedMinValue As Single, ByVal ExpectedMaxValue As Single)
            ' CCDFTopSize is used as a count: HighResArea holds that many values.
            Me.MyCCDFTopSize = CCDFTopSize
            Me.MyExpectedMinValue = ExpectedMinValue
            Me.MyExpectedMaxValue = ExpectedMaxValue
            Clear()
        End Sub

        '<summary>The default constructor.
        '</summary>
        '<remarks>Does the same as CCDFhighreso (10000,-100, 20), but allows a parameterless declaration at the cTraceAccumulation.
        '</remarks>
        '<history>11.06.2012, Created
        '</history>
        Sub New()
            Me.New(10000, -100.0, 20.0)
        End Sub


#End Region

#Region " Methods and Properties "
        '<revision date="11.06.2012">Created. Based on IDS-10 task.</revision> 
        Public Sub Clear()
            ' An empty area makes the next PushValues create a zero-filled one of CCDFTopSize
            ' values.
            HighResArea = New Single() {}
        End Sub


        ''' <summary>
        ''' Kept ascending. Each merge keeps the CCDFTopSize largest of its own entries and the new
        ''' top values, and it starts as zeros.
        ''' </summary>
        Dim HighResArea() As Single
        '<revision date="11.06.2012">Created. Based on IDS-10 task.</revision> 
        Public Function PushValues(ByRef CurMeas() As Single) As Single()
            'Calculates the minimum Value in this measurement for which more than 
            'MyCCDFTopSize values rise above it.
            'Since we expect the top values to be in the first bins, since the 
            'histogram "counts downwards" in its preparation, we "count upwards" 
            Dim MyCCDFLimit As Double
            Dim MyCCDFNWCSTopLevels() As Single

            Const BinCount As Integer = 200 + 1
            Dim IntHistoData() As Integer = New Int32() {}
            Dim IntHistoBase() As Double = New Double() {}
            Dim IntOverloadCount As Integer
            Dim IntUnderloadCount As Integer

            Dim IntExpectedSize As Long

            ' With empty bins removed, FindLimit walks populated bins only. Overload values are in
            ' no bin, so FindLimit does not count them, yet GetTopLevels still collects them
            ' because they exceed the limit.
            Statistics.Histogram(CurMeas, Me.MyExpectedMinValue, Me.MyExpectedMaxValue, BinCount, IntHistoData,
                IntHistoBase, IntUnderloadCount, IntOverloadCount, True)
            ' IntExpectedSize receives the count actually gathered and sizes the buffer in
            ' GetTopLevels.
            MyCCDFLimit = FindLimit(IntHistoBase, IntHistoData, Me.MyCCDFTopSize, IntExpectedSize)
            MyCCDFNWCSTopLevels = GetTopLevels(CurMeas, MyCCDFLimit, IntExpectedSize)
            ' JoinBuffers needs both inputs in ascending order.
            Array.Sort(MyCCDFNWCSTopLevels)

            If Me.HighResArea.Length = 0 Then
                ReDim Me.HighResArea(Me.MyCCDFTopSize - 1)
            End If

            JoinBuffers(Me.HighResArea, MyCCDFNWCSTopLevels)

            ' The internal array itself is returned. A later merge replaces it with a new array
            ' and leaves this one unchanged.
            Return Me.HighResArea

        End Function
        '<revision date="11.06.2012">Created. Based on IDS-10 task.</revision> 
        Private Function FindLimit(ByRef HistBase() As Double, ByRef HistVal() As Integer, ByRef PointCount As Integer, Optional ByRef RealPointCount As Long = Nothing) As Double
            ' Needs at least one bin. Walks from the highest bin down: counts 3000, 5000, 4000
            ' with PointCount 10000 stop at 12000 and return the base of the third bin from the
            ' top. If all bins together stay below PointCount, HistBase(0) is returned.
            Dim i As Integer
            i = HistBase.GetUpperBound(0)
            Do
                RealPointCount += HistVal(i)
                i -= 1
            Loop Until (RealPointCount >= PointCount) Or (i = -1)
            Return HistBase(i + 1)
        End Function

        '<param name="Field"></param>
        '<param name="Limit"></param>
        '<revision date="11.06.2012">Created. Based on KP Math - IDS-10 task.</revision> 
        Private Function GetTopLevels(ByRef Field() As Single, ByRef Limit As Double, Optional ByVal ExpectedSize As Integer = 0) As Single()
            Dim k As Integer = -1
            Dim my As Integer = 1000
            Dim MyTopLevelData() As Single

            ' Preallocates ExpectedSize slots, otherwise 1000, and grows by 1000 when full.
            If ExpectedSize > 0 Then
                ReDim MyTopLevelData(ExpectedSize - 1)
            Else
                ReDim MyTopLevelData(my - 1)
            End If
            For myIndex As Integer = 0 To Field.GetUpperBound(0)
                ' Strictly greater, so values equal to the limit are left out.
                If Field(myIndex) > Limit Then
                    k += 1
                    MyTopLevelData(k) = Field(myIndex)
                    ' Grows once the last slot is used, so the next k always fits.
                    If k = MyTopLevelData.GetUpperBound(0) Then ReDim Preserve MyTopLevelData(k + my)
                End If
            Next

            If k > -1 Then
                ReDim Preserve MyTopLevelData(k)
                Return MyTopLevelData
            End If
            Return New Single() {}
        End Function
        '<revision date="11.06.2012">Created. Based on KP Math - IDS-10 task.</revision> 
        Private Sub JoinBuffers(ByRef Target() As Single, ByRef ToJoin() As Single)
            ' Merges two ascending arrays from their top ends into a new array of Target's length,
            ' filled from the highest slot down, so the smallest values drop out. ToJoin must hold
            ' at least one value.
            Dim i, j As Integer
            Dim tmp(Target.GetUpperBound(0)) As Single
            Dim k As Integer = Target.GetUpperBound(0)

            j = Target.GetUpperBound(0)
            i = ToJoin.GetUpperBound(0)
            Do
                If (ToJoin(i) > Target(k)) Then
                    tmp(j) = ToJoin(i)
                    i -= 1
                Else
                    tmp(j) = Target(k)
                    k -= 1
                End If
                j -= 1
            Loop Until (j = -1) Or (i = -1)

            ' Once ToJoin is used up, the rest is filled with the next lower Target values.
            If (i = -1) And (j > -1) Then
                Do
                    tmp(j) = Target(k)
                    k -= 1
                    j -= 1
                Loop Until (j = -1)
            End If

            ' Target is passed ByRef, so the caller's variable now points to the new array.
            Target = tmp

        End Sub

#End Region

#Region " Local variables "
        Dim MyCCDFTopSize As Integer
        Dim MyExpectedMinValue As Single
        Dim MyExpectedMaxValue As Single
#End Region
    End Class

End Class



End Namespace
