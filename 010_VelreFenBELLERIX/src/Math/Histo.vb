Imports VelreFen.BELLERIX.Converter

Namespace Math

Public Module Histo


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs
  ''' <summary>
  ''' create histogram for a byte array by counting every value in every bin from 0 to 255
  ''' </summary>
  ''' <param name="Field">source data</param>
  ''' <param name="HistoData">calculated occurrence count</param>
  ''' <param name="HistoBase">bin base value from 0 to 255</param>
  ''' <param name="RemoveEmptyBins">Flag to remove empty bins</param>
  Public Sub Histogram(ByRef Field() As Byte, ByRef HistoData() As Integer, ByRef HistoBase() As Byte _
  , ByRef RemoveEmptyBins As Boolean)

    ' prepare not more or less than 256 elements
    ReDim HistoData(0 To 255)
    ReDim HistoBase(0 To 255)

    ' fill base array
    Dim value As Byte = 1
    ' The loop stops exactly at 255, checked after each increment, so the Byte counter never
    ' passes 255. Bin k has base value k.
    Dim i As Byte = 0
    HistoData(0) = 0
    HistoBase(0) = 0

    Do
      i += value
      HistoData(i) = 0
      HistoBase(i) = i
    Loop Until i = 255

    ' count values in time buffer
    For m As Integer = 0 To Field.GetUpperBound(0)
      ' The byte value is used directly as the bin index, so every value 0..255 has a bin.
      HistoData(Field(m)) += 1
    Next

    ' option by property to remove or not empty bins
    If True = RemoveEmptyBins Then
      ' l is the last kept index. Kept bins stay in ascending order, and an empty Field leaves
      ' both arrays empty.
      Dim l As Integer = -1
      For m As Integer = 0 To HistoData.GetUpperBound(0)
        If 0 <> HistoData(m) Then
          l += 1
          HistoBase(l) = HistoBase(m)
          HistoData(l) = HistoData(m)
        End If
      Next
      ' shrink both arrays
      ReDim Preserve HistoBase(0 To l), HistoData(0 To l)
    End If

  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs
  ''' <summary>
  ''' create histogram for a short array by counting every value in every bin from 0 to 511
  ''' </summary>
  ''' <param name="Field">source data</param>
  ''' <param name="HistoData">calculated occurrence count</param>
  ''' <param name="HistoBase">bin base value from -255 to 256</param>
  ''' <param name="RemoveEmptyBins">Flag to remove empty bins</param>
  Public Sub Histogram(ByRef Field() As Short, ByRef HistoData() As Integer, ByRef HistoBase() As Short _
  , ByRef RemoveEmptyBins As Boolean)

    ' prepare not more or less than 512 elements
    ReDim HistoData(0 To 511)
    ReDim HistoBase(0 To 511)

    ' fill base array
    Dim value As Byte = 1
    Dim i As Short = 0
    HistoData(0) = 0
    HistoBase(0) = -255

    Do
      i += value
      HistoData(i) = 0
      ' Bin k stands for value k - 255, so the bins cover -255 to 256.
      HistoBase(i) = CShort(i - 255)
    Loop Until i = 511

    ' count values in time buffer
    For m As Integer = 0 To Field.GetUpperBound(0)
      ' A value v is counted in bin v + 255, e.g. -3 goes to bin 252. Values outside -255 to 256
      ' have no bin and are left out.
      If Field(m) >= -255 AndAlso Field(m) <= 256 Then HistoData(Field(m) + 255) += 1
    Next

    ' option by property to remove or not empty bins
    If True = RemoveEmptyBins Then
      Dim l As Integer = -1
      For m As Integer = 0 To HistoData.GetUpperBound(0)
        If 0 <> HistoData(m) Then
          l += 1
          HistoBase(l) = HistoBase(m)
          HistoData(l) = HistoData(m)
        End If
      Next
      ' shrink both arrays
      ReDim Preserve HistoBase(0 To l), HistoData(0 To l)
    End If

  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs
  ''' <summary>
  ''' Creates Histogram from given data. The real data in the bins are shown as dependency to 
  ''' the count of data normalized to the count of all data.
  ''' Therefore you can see how the data are scattered in the bins.
  ''' </summary>
  ''' <param name="Field">raw data</param>
  ''' <param name="HistoData">data per bin, default count of values for bin</param>
  ''' <param name="HistoBase">mean value for every bin</param>
  ''' <param name="RemoveEmptyBins">Flag to remove empty bins</param>
  Public Sub Histogram(ByRef Field() As Double, ByRef HistoData() As Integer, ByRef HistoBase() As Double _
   , ByRef RemoveEmptyBins As Boolean)
    Dim Max, Min As Single
    Dim Intervals As Integer
    Dim Tmp As Single()

    ' find maximum value in data
    Max = ArrayMath.Max(Field)

    ' find minumum value in data
    Min = ArrayMath.Min(Field)

    ' one interval per 40 values
    Intervals = Field.Length \ 40
    ReDim Tmp(-1)
    ' Literals passed ByRef get temporary copies, so the underload and overload counts are
    ' discarded.
    Histogram(DataTypeConversion.ToSingle(Field), Min, Max, Intervals, HistoData, Tmp, 0, 0, RemoveEmptyBins)
    HistoBase = DataTypeConversion.ToDouble(Tmp)
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs
  ''' <summary>
  ''' create Histogram for float array with given Min and Max value and subdivde in Intervals.
  ''' The default value for each bin is 0.
  ''' The counter in each bin is used to create a histogram of the distribution.
  ''' Values below the min value are counted as underload and above the max value as overload.
  ''' </summary>
  ''' <param name="Field">source data to create histogram</param>
  ''' <param name="FMin">minumum value of histogram = abysmal below limit</param>
  ''' <param name="FMax">maximum value of histogram = abysmal beyond limit</param>
  ''' <param name="Intervals">count off bins limited to array range</param>
  ''' <param name="HistoData">data per bin, default count of values for bin</param>
  ''' <param name="HistoBase">mean value for every bin</param>
  ''' <param name="Underload">Count of values below FMin</param>
  ''' <param name="Overload">Count of values above FMax</param>
  ''' <param name="RemoveEmptyBins">Flag to remove empty bins</param>
  Public Sub Histogram(ByRef Field() As Single, ByVal FMin As Single, ByVal FMax As Single _
 , ByVal Intervals As Integer _
 , ByRef HistoData() As Integer, ByRef HistoBase() As Single _
 , ByRef Underload As Integer, ByRef Overload As Integer, ByRef RemoveEmptyBins As Boolean)

    Dim FVar As Single = FMax - FMin
    Dim HistoStep As Double = FVar / System.Math.Max(Intervals - 1, 1)
    Dim ArrayIdx, ArrayMaxIdx As Integer
    Dim TmpValue As Single

    ' Equal limits put every value into bin 0. Underload and Overload are not reset here, empty
    ' bins are never removed, and Field must not be empty.
    If FVar = 0 Then
      ' field variance = 0 no distribution
      ' create array and fill with default value and first element with count of elements of field
      ReDim HistoData(0 To Intervals - 1)
      HistoData(0) = Field.Length
      ReDim HistoBase(0 To Intervals - 1)
      HistoBase(0) = Field(0)
    Else
      ' init variables
      Underload = 0 : Overload = 0

      ' init histogram array and base points
      ReDim HistoData(0 To Intervals - 1), HistoBase(0 To Intervals - 1)


      For i As Integer = 0 To Intervals - 1
        HistoData(i) = 0
        ' Each base is the value that scales to its bin. With FMin 0, FMax 10 and 5 intervals,
        ' HistoStep is 2.5, and the bases are 0, 2.5, 5, 7.5, 10.
        HistoBase(i) = CSng(FMin + i * HistoStep)
      Next

      ' run over data and count
      ArrayMaxIdx = HistoData.GetUpperBound(0)
      ' Factor maps FMax to the last index. CInt rounds to the nearest integer (ties to even), so
      ' with FMin 0, FMax 10 and 5 intervals, 10 goes to bin 4 and 3.75 goes to bin 2. Values just
      ' under FMin that scale above -0.5 land in bin 0, not Underload.
      Dim Factor As Single = (Intervals - 1) / FVar
      For i As Integer = 0 To Field.GetUpperBound(0)
        ' value of current data point
        ' TmpValue lookes for overload
        TmpValue = (Field(i) - FMin) * Factor
        ' ArrayIdx = high resolution interpolated value
        ArrayIdx = CInt(TmpValue)
        ' look for underload and overload and count only the values fitting the bins
        Select Case ArrayIdx
          Case Is < 0
            Underload += 1
          Case Is > ArrayMaxIdx
            Overload += 1
          Case Else
            HistoData(ArrayIdx) += 1
        End Select
      Next

      ' option by property to remove or not empty bins
      If True = RemoveEmptyBins Then
        ' l is the last kept index. Kept bins stay in order, and both arrays shrink to l + 1
        ' elements.
        Dim l As Integer = -1
        For m As Integer = 0 To HistoData.GetUpperBound(0)
          If 0 <> HistoData(m) Then
            l += 1
            HistoBase(l) = HistoBase(m)
            HistoData(l) = HistoData(m)
          End If
        Next
        ' shrink both arrays
        ReDim Preserve HistoBase(0 To l), HistoData(0 To l)
      End If
    End If
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs
  ''' <summary>
  ''' create Complementary Cumulative Density Function for float array with given Min and Max value 
  ''' and subdivede in Intervals. the default value for every bin is 0.
  ''' The counter in each bin is used to create a complementary cumulative density function of the distribution.
  ''' Values below the min value are counted as underload and above the max value as overload.
  ''' </summary>
  ''' <param name="Field">source data to create histogram</param>
  ''' <param name="FMin">minumum value of histogram = abysmal below limit</param>
  ''' <param name="FMax">maximum value of histogram = abysmal beyond limit</param>
  ''' <param name="Intervals">count off bins limited to array range</param>
  ''' <param name="CCDFData">data per bin, default count of values for bin</param>
  ''' <param name="CCDFBase">mean value for every bin</param>
  ''' <param name="Underload">Count of values below FMin</param>
  ''' <param name="Overload">Count of values above FMax</param>
  ''' <param name="RemoveEmptyBins">Flag to remove empty bins</param>
  Public Sub CCDF(ByRef Field() As Single, ByVal FMin As Single, ByVal FMax As Single _
, ByVal Intervals As Integer _
, ByRef CCDFData() As Single, ByRef CCDFBase() As Single _
    , ByRef Underload As Integer, ByRef Overload As Integer, ByRef RemoveEmptyBins As Boolean)

    Dim OriginData(-1) As Integer
    Dim DataSum As Single

    Histogram(Field, FMin, FMax, Intervals, OriginData, CCDFBase _
     , Underload, Overload, RemoveEmptyBins)
    ' CCDFData has one element fewer than the histogram. At least two bins are needed for the
    ' first element to exist.
    ReDim CCDFData(0 To OriginData.GetUpperBound(0) - 1)
    ' Element i counts all values above bins 0..i: overload counts, underload does not. With 10
    ' values and bins [2,3,5], the result after division is [0.8, 0.5].
    CCDFData(0) = Field.Length - Underload - OriginData(0)

    For i As Integer = 1 To OriginData.GetUpperBound(0) - 1
      CCDFData(i) = CCDFData(i - 1) - OriginData(i)
    Next

    ' The divisor is every value in Field, not only those that fell into bins.
    DataSum = Field.Length

    For i As Integer = 0 To CCDFData.GetUpperBound(0)
      CCDFData(i) /= DataSum
    Next

    ' CCDFBase is trimmed so it has the same length as CCDFData.
    ReDim Preserve CCDFBase(0 To CCDFBase.GetUpperBound(0) - 1)
  End Sub

End Module

End Namespace
