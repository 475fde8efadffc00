' Packs sampled I/Q data for up to four channels into a tar-format file and computes small preview
' summaries of a sample trace. Every SaveIQData overload forwards to the full overload, passing
' Nothing for unused channels. That overload takes an XML description from BuildXMLContent,
' together with the data block name, the channel numbers, the time-step count and the I/Q flag. It
' then writes, in order, an XML entry, an XSLT entry, one binary entry of interleaved floats, and
' the closing zero blocks. StorePreviewData runs three calculations over one I/Q pair: power
' versus time, a min/max spectrum and a 64x64 density histogram. It appends the non-empty results
' as XML lines to a caller's byte list, and the two traces pass through a shared dB helper first.
Imports System.IO
Imports System.Xml
Imports System.Text
Imports VelreFen.BELLERIX.DSP
Imports VelreFen.BELLERIX.CrossProjectDef

Namespace FileIO

Partial Public Class cIQTAR

#Region " other declarations "

#End Region


#Region " preview calculations "

  ''' <summary>
  ''' Encodes one line of output as ASCII bytes followed by the platform newline, so every preview
  ''' line ends the same way; characters outside ASCII are written as '?' by the ASCII encoder.
  ''' </summary>
  Private Shared Function LineAsBytes(ByVal Text As String) As Byte()
    Dim asciiEncoding As Encoding = Encoding.ASCII
    Dim result As New List(Of Byte)
    result.AddRange(asciiEncoding.GetBytes(Text & Environment.NewLine))

    Return result.ToArray
  End Function

  Public Shared Sub StorePreviewData(ByRef XMLContent As List(Of Byte), _
                                     ByRef I() As Single, ByRef Q() As Single, _
                                     ByVal IsPolarData As Boolean) 'Prj 20030055
    Dim PvT_length, Spectrum_length As Integer
    Dim PvT_Min() As Single = {}
    Dim PvT_Max() As Single = {}
    Dim Spectrum_Min() As Single = {}
    Dim Spectrum_Max() As Single = {}
    Dim IQ_width, IQ_Height As Integer
    ' Becomes a string of IQ_width * IQ_Height digits, one per histogram cell.
    Dim IQ_histo As String = "" 'Prj 20030055

    CalcPreview_PvT(I, Q, IsPolarData, PvT_length, PvT_Min, PvT_Max)
    CalcPreview_Spectrum(I, Q, IsPolarData, Spectrum_length, Spectrum_Min, Spectrum_Max)
    CalPreview_IQ(I, Q, IsPolarData, IQ_width, IQ_Height, IQ_histo)

    Dim i1, i2, i3, i4 As Integer

    If PvT_length > 0 Then 'Create entry for PvT if applicable
      XMLContent.AddRange(LineAsBytes("      <PowerVsTime>"))
      XMLContent.AddRange(LineAsBytes("        <Min>"))
      ' The length attribute equals the number of float elements that follow, since the arrays are
      ' sized to that count. After the dB conversion every value is a whole number, so entries
      ' read like "-37".
      XMLContent.AddRange(LineAsBytes("          <ArrayOfFloat length=""" & CType(PvT_length, String) & """>"))
      For i1 = 0 To PvT_Min.GetUpperBound(0)
        XMLContent.AddRange(LineAsBytes("            <float>" & CType(PvT_Min(i1), String) & "</float>"))
      Next
      XMLContent.AddRange(LineAsBytes("          </ArrayOfFloat>"))
      XMLContent.AddRange(LineAsBytes("        </Min>"))
      XMLContent.AddRange(LineAsBytes("        <Max>"))
      XMLContent.AddRange(LineAsBytes("          <ArrayOfFloat length=""" & CType(PvT_length, String) & """>"))
      For i2 = 0 To PvT_Max.GetUpperBound(0)
        XMLContent.AddRange(LineAsBytes("            <float>" & CType(PvT_Max(i2), String) & "</float>"))
      Next
      XMLContent.AddRange(LineAsBytes("          </ArrayOfFloat>"))
      XMLContent.AddRange(LineAsBytes("        </Max>"))
      XMLContent.AddRange(LineAsBytes("      </PowerVsTime>"))
    End If

    ' Only inputs with at least 256 samples produce a spectrum, because the FFT size is fixed at
    ' 256.
    If Spectrum_length > 0 Then 'Create entry for spectrum if applicable
      XMLContent.AddRange(LineAsBytes("      <Spectrum>"))
      XMLContent.AddRange(LineAsBytes("        <Min>"))
      XMLContent.AddRange(LineAsBytes("          <ArrayOfFloat length=""" & CType(Spectrum_length, String) & """>"))
      For i3 = 0 To Spectrum_Min.GetUpperBound(0)
        XMLContent.AddRange(LineAsBytes("            <float>" & CType(Spectrum_Min(i3), String) & "</float>"))
      Next
      XMLContent.AddRange(LineAsBytes("          </ArrayOfFloat>"))
      XMLContent.AddRange(LineAsBytes("        </Min>"))
      XMLContent.AddRange(LineAsBytes("        <Max>"))
      XMLContent.AddRange(LineAsBytes("          <ArrayOfFloat length=""" & CType(Spectrum_length, String) & """>"))
      For i4 = 0 To Spectrum_Max.GetUpperBound(0)
        XMLContent.AddRange(LineAsBytes("            <float>" & CType(Spectrum_Max(i4), String) & "</float>"))
      Next
      XMLContent.AddRange(LineAsBytes("          </ArrayOfFloat>"))
      XMLContent.AddRange(LineAsBytes("        </Max>"))
      XMLContent.AddRange(LineAsBytes("      </Spectrum>"))
    End If

    ' Both dimensions are 64 whenever a histogram was built and 0 otherwise. The histogram needs
    ' at least two samples and a nonzero peak magnitude.
    If (IQ_width * IQ_Height) > 0 Then 'Create entry for IQ if applicable
      XMLContent.AddRange(LineAsBytes("      <IQ>"))
      ' The digits run row after row: cell (hx, hy) is character hy * 64 + hx.
      XMLContent.AddRange(LineAsBytes("        <Histogram width=""" & CType(IQ_width, String) & """ height=""" & CType(IQ_Height, String) & """>" & IQ_histo & "</Histogram>"))
      XMLContent.AddRange(LineAsBytes("      </IQ>"))
    End If

  End Sub

  ''' <summary>
  ''' Builds a power-versus-time trace of at most 256 points, each holding the min and max power of
  ''' a run of samples, then converts both traces to dB.
  ''' </summary>
  Private Shared Sub CalcPreview_PvT(ByRef I() As Single, ByRef Q() As Single, _
                                     ByVal IsPolarData As Boolean, _
                                     ByRef PvT_length As Integer, _
                                     ByRef PvT_Min() As Single, ByRef PvT_Max() As Single)
    Dim i1, i2, i3 As Integer
    Dim value As Single
    Dim MinMax_timestep As Integer
    Dim I_size As Integer
    Dim min_temp As Single
    Dim max_temp As Single
    Dim i_Temp As Integer
    Dim tempMin, tempMax As List(Of Single)
    Dim IQDataAvailable As Boolean = True

    If IsNothing(Q) Then
      IQDataAvailable = False
    ElseIf Q.Length = 0 Then 'Prj 20030055
      IQDataAvailable = False
    ElseIf IsPolarData Then
      IQDataAvailable = False
    End If

    ' Outputs are reset first, so a caller never sees values left over from earlier use of its
    ' variables.
    PvT_length = 0 : PvT_Min = Nothing : PvT_Max = Nothing

    I_size = I.GetUpperBound(0)
    i1 = I_size + 1

    ' Above 256 samples, consecutive samples are grouped into buckets of step = ceiling(n / 256).
    ' For n = 1000 the step is 4, giving 250 buckets; for n = 300 the step is 2, giving 150
    ' buckets.
    If i1 > 256 Then
      MinMax_timestep = CType(System.Math.Ceiling(i1 / 256.0), Integer)
      If MinMax_timestep < 1 Then MinMax_timestep = 1
      tempMax = New List(Of Single) : tempMin = New List(Of Single)

      i_Temp = 0
      ' Extremes are seeded so that the first value of each bucket replaces both.
      max_temp = Single.MinValue : min_temp = Single.MaxValue
      For i2 = 0 To I_size
        If IQDataAvailable Then
          value = I(i2) * I(i2) + Q(i2) * Q(i2) 'Polar: ^2
        Else
          value = I(i2) * I(i2) 'Polar: ^2
        End If
        i_Temp += 1 '1...MinMax_timestep
        If value > max_temp Then max_temp = value
        If value < min_temp Then min_temp = value

        ' A bucket is full after exactly MinMax_timestep samples; its extremes are stored and the
        ' counters restart.
        If i_Temp = MinMax_timestep Then ' store min/max values
          tempMax.Add(max_temp) : tempMin.Add(min_temp)
          i_Temp = 0 '1...MinMax_timestep
          max_temp = Single.MinValue : min_temp = Single.MaxValue
        End If
      Next
      ' Leftover samples that don't fill a bucket are merged into the last stored bucket instead
      ' of adding a point. For n = 257 with step 2, 128 buckets cover 256 samples and the last
      ' sample widens bucket 127.
      If i_Temp > 0 And tempMax.Count > 0 Then
        If tempMax(tempMax.Count - 1) < max_temp Then tempMax(tempMax.Count - 1) = max_temp
        If tempMin(tempMin.Count - 1) > min_temp Then tempMin(tempMin.Count - 1) = min_temp
      End If

      PvT_length = tempMin.Count

      ReDim PvT_Min(tempMin.Count - 1)
      ReDim PvT_Max(tempMax.Count - 1)
      For i3 = 0 To tempMin.Count - 1
        PvT_Min(i3) = tempMin(i3)
        PvT_Max(i3) = tempMax(i3)
      Next
      CalcPreview_helper_my_traces_to_dB(PvT_Min, PvT_Max)
    Else
      ' With 256 samples or fewer, each sample becomes its own point with min equal to max.
      PvT_length = i1 'I_size+1

      ReDim PvT_Min(I_size) : ReDim PvT_Max(I_size)
      For i2 = 0 To I_size
        If IQDataAvailable Then
          value = I(i2) * I(i2) + Q(i2) * Q(i2) 'Polar: ^2
        Else
          value = I(i2) * I(i2) 'Polar: ^2
        End If
        PvT_Max(i2) = value
        PvT_Min(i2) = PvT_Max(i2)
      Next
      CalcPreview_helper_my_traces_to_dB(PvT_Min, PvT_Max)
    End If
  End Sub

  ''' <summary>
  ''' Produces a 256-bin spectrum by windowing and transforming 256-sample segments that overlap by
  ''' half. For each bin it keeps the min and max power across all segments, converts both to dB and
  ''' reorders the bins with FFTFlip. Polar input is converted to I/Q per segment, and missing Q is
  ''' treated as a zero imaginary part.
  ''' </summary>
  Private Shared Sub CalcPreview_Spectrum(ByRef I() As Single, ByRef Q() As Single, _
                                          ByVal IsPolarData As Boolean, _
                                          ByRef Spectrum_length As Integer, _
                                          ByRef Spectrum_Min() As Single, ByRef Spectrum_Max() As Single)
    Dim ii, jj As Integer
    Dim I_size As Integer
    Dim startIndex, stopIndex As Integer
    Dim I_Temp(), Q_Temp() As Single
    Dim value As Single
    Dim IQDataAvailable As Boolean = True

    If IsNothing(Q) Then
      IQDataAvailable = False
    ElseIf Q.Length = 0 Then 'Prj 20030055
      IQDataAvailable = False
    End If

    ' One flat-top window of length 256 is built once and applied to every segment.
    Dim fw As New cWindow(CrossProjectDef.eWindowType.FlatTopImproved, 256)

    Spectrum_length = 0 : Spectrum_Min = Nothing : Spectrum_Max = Nothing

    I_size = I.GetUpperBound(0)
    ii = I_size + 1

    If ii >= 256 Then
      Spectrum_length = 256 'FFT size

      ReDim Spectrum_Min(Spectrum_length - 1)
      ReDim Spectrum_Max(Spectrum_length - 1)

      ' Bins are seeded with extremes so that the first segment sets both min and max.
      For jj = 0 To Spectrum_Min.GetUpperBound(0)
        Spectrum_Min(jj) = Single.MaxValue
        Spectrum_Max(jj) = Single.MinValue
      Next

      ' ii holds the sample count only until stopIndex is computed; afterwards it is reused as the
      ' bin index. stopIndex is the last start at which a full segment fits. For n = 1000 it is
      ' 744, and the loop processes starts 0, 128, ..., 640.
      startIndex = 0 : stopIndex = ii - 256
      While startIndex <= stopIndex
        I_Temp = Generics.GetArrayPart(Of Single)(I, startIndex, 256)
        If IQDataAvailable Then
          Q_Temp = Generics.GetArrayPart(Of Single)(Q, startIndex, 256)
          If IsPolarData Then AmpPhase_to_IQ(I_Temp, Q_Temp)
        Else 'Fill imag. part of FFT input vector with 0s
          Q_Temp = Generics.Build(Of Single)(256, 0.0!)
        End If
        fw.ApplyWindow(I_Temp, Q_Temp)
        Fourier.FFT(I_Temp, Q_Temp)

        'Calc. result
        For ii = 0 To I_Temp.GetUpperBound(0)
          value = I_Temp(ii) * I_Temp(ii) + Q_Temp(ii) * Q_Temp(ii)
          If value < Spectrum_Min(ii) Then Spectrum_Min(ii) = value
          If value > Spectrum_Max(ii) Then Spectrum_Max(ii) = value
        Next
        ' The step is 128, which makes consecutive segments overlap by 50 percent.
        startIndex += 256 \ 2 '50% overlap
      End While

      ' The loop only ends once startIndex passes stopIndex, so this tail segment is always
      ' computed. It is aligned to the end of the data so the final samples are covered; for n =
      ' 1000 it covers samples 744 to 999. For n = 256 it repeats the only segment, which leaves
      ' min and max unchanged.
      If startIndex > stopIndex Then 'calculate the last part of the trace
        startIndex = stopIndex
        I_Temp = Generics.GetArrayPart(Of Single)(I, startIndex, 256)
        If IQDataAvailable Then
          Q_Temp = Generics.GetArrayPart(Of Single)(Q, startIndex, 256)
          If IsPolarData Then AmpPhase_to_IQ(I_Temp, Q_Temp)
        Else 'Fill imag. part of FFT input vector with 0s
          Q_Temp = Generics.Build(Of Single)(256, 0.0!)
        End If
        fw.ApplyWindow(I_Temp, Q_Temp)
        Fourier.FFT(I_Temp, Q_Temp)

        'Calc. result
        For ii = 0 To I_Temp.GetUpperBound(0)
          value = I_Temp(ii) * I_Temp(ii) + Q_Temp(ii) * Q_Temp(ii)
          If value < Spectrum_Min(ii) Then Spectrum_Min(ii) = value
          If value > Spectrum_Max(ii) Then Spectrum_Max(ii) = value
        Next
      End If

      ' The dB conversion happens before reordering, so the helper sees bins in FFT output order;
      ' both traces are flipped the same way and stay aligned.
      CalcPreview_helper_my_traces_to_dB(Spectrum_Min, Spectrum_Max)
      Spectrum_Min = Generics.FFTFlip(Of Single)(Spectrum_Min, Generics.eSourceVectorDCPosition.Middle)
      Spectrum_Max = Generics.FFTFlip(Of Single)(Spectrum_Max, Generics.eSourceVectorDCPosition.Middle)
    End If
  End Sub

  ''' <summary>
  ''' Counts how often the (I, Q) points land in each cell of a 64x64 grid centred on zero, then
  ''' quantizes each count to one digit from 0 to 9. When Q is absent, every point goes into the
  ''' middle row.
  ''' </summary>
  Private Shared Sub CalPreview_IQ(ByRef I() As Single, ByRef Q() As Single, _
                                   ByVal IsPolarData As Boolean, _
                                   ByRef IQ_width As Integer, ByRef IQ_height As Integer, ByRef IQ_histo As String)
    Dim i1, i2 As Integer, hx, hy As Integer
    Dim I_size As Integer
    Dim Max_IQ As Single
    Dim Max_IQ_Temp As Single
    Dim span_I_Q As Single
    Dim factor_I_Q As Double
    Dim max_val, value As Long
    Dim IQDataAvailable As Boolean = True

    Dim Histo() As Long
    Dim histo_index As Integer
    Dim offset As Integer

    Const width As Integer = 64, height As Integer = 64
    Const size_color_scale As Integer = 10 'e.g. color_index...0..9]

    Dim temp As Double
    Dim index_color_scale As Integer

    If IsNothing(Q) Then
      IQDataAvailable = False
    ElseIf Q.Length = 0 Then 'Prj 20030055
      IQDataAvailable = False
    End If

    IQ_width = 0 : IQ_height = 0 : IQ_histo = ""

    I_size = I.GetUpperBound(0)

    ' I_size > 0 requires at least two samples; a single sample leaves the outputs at zero and
    ' empty.
    If I_size > 0 Then
      i2 = I_size + 1

      Max_IQ = 0.0!
      For i1 = 0 To I_size
        Max_IQ_Temp = System.Math.Abs(I(i1))
        If Max_IQ_Temp > Max_IQ Then Max_IQ = Max_IQ_Temp
        If IQDataAvailable Then
          Max_IQ_Temp = System.Math.Abs(Q(i1))
          If Max_IQ_Temp > Max_IQ Then Max_IQ = Max_IQ_Temp
        End If
      Next

      If Max_IQ > 0 Then
        'Calc. factor_I_Q && offset values
        IQ_width = 64 : IQ_height = IQ_width

        ' factor = 32 / (Max * 32 / 30.5) = 30.5 / Max, so the peak value maps to at most about 30
        ' cells from the centre and lands inside the grid. For example, Max = 2 gives factor
        ' 15.25, and I = 1 maps to Round(15.25) + 32 = 47.
        span_I_Q = (Max_IQ * CType(width \ 2, Single)) / (CType(width \ 2, Single) - 1.5!)
        factor_I_Q = CType(width \ 2, Double) / span_I_Q

        'Loop to count the quantization levels
        ReDim Histo(IQ_width * IQ_height - 1)
        For histo_index = 0 To Histo.GetUpperBound(0)
          Histo(histo_index) = 0
        Next
        For i1 = 0 To I.GetUpperBound(0)
          hx = CType(System.Math.Round(factor_I_Q * I(i1)), Integer) + (width \ 2)
          If IQDataAvailable Then
            hy = CType(System.Math.Round(factor_I_Q * Q(i1)), Integer) + (height \ 2)
          Else 'I-only
            hy = (height \ 2)
          End If

          offset = (hy * 64) + hx
          If offset >= 0 And offset < Histo.Length Then
            Histo(offset) += 1
          Else
            Throw New Exception("CalPreview_IQ(): Index problem during histogram construction.")
          End If
        Next

        'Find the pixel with max. hits
        max_val = 0
        For histo_index = 0 To Histo.GetUpperBound(0)
          If Histo(histo_index) > max_val Then max_val = Histo(histo_index)
        Next
        ' The divisor is never below 9, so sparse plots with small counts are not stretched up to
        ' full scale.
        If max_val < size_color_scale - 1 Then max_val = size_color_scale - 1

        'Create the histogram; 0..9, where 9 is the max. in the histogram...
        For histo_index = 0 To Histo.GetUpperBound(0)
          ' level = floor(9 * (count - 1) / max_val + 1). An empty cell gives floor(1 - 9/max_val)
          ' = 0, a single hit gives 1, and the peak cell gives floor(10 - 9/max_val) = 9. For
          ' max_val = 20, a cell with 10 hits gives floor(5.05) = 5.
          temp = System.Math.Floor(CType((size_color_scale - 1) * (Histo(histo_index) - 1), Double) / CType(max_val, Double) + 1.0)
          index_color_scale = CType(temp, Integer)
          If index_color_scale >= 0 And index_color_scale <= size_color_scale - 1 Then
            IQ_histo = IQ_histo & CType(index_color_scale, String)
          Else
            Throw New Exception("CalPreview_IQ(): Index problem during histogram quantization.")
          End If
        Next

      End If
    End If
  End Sub

  ''' <summary>
  ''' Converts amplitude/phase arrays to I/Q in place, element by element. Phase must have at least
  ''' as many elements as Amp.
  ''' </summary>
  Private Shared Sub AmpPhase_to_IQ(ByRef Amp() As Single, ByRef Phase() As Single)
    For ii As Integer = 0 To Amp.GetUpperBound(0)
      AmpPhase_to_IQ(Amp(ii), Phase(ii))
    Next
  End Sub

  Private Shared Sub AmpPhase_to_IQ(ByRef Amp As Single, ByRef Phase As Single)
    Dim a1, a2 As Single
    a1 = Amp : a2 = Phase
    Amp = CType(a1 * System.Math.Cos(a2), Single)
    Phase = CType(a1 * System.Math.Sin(a2), Single)
  End Sub

  ''' <summary>
  ''' Converts two power traces to whole-number dB in place. Non-positive entries are first replaced
  ''' with a floor derived from the positive data, so Log10 is never given zero or a negative
  ''' number.
  ''' </summary>
  Private Shared Sub CalcPreview_helper_my_traces_to_dB(ByRef min_trace() As Single, ByRef max_trace() As Single)
    Dim mi As Integer
    Dim mx_max As Single
    Dim mi_min As Single
    mx_max = Single.MinValue
    mi_min = Single.MaxValue

    ' Both traces must have the same bounds; otherwise the method throws before changing anything.
    If min_trace.GetUpperBound(0) = max_trace.GetUpperBound(0) Then
      For mi = 0 To min_trace.GetUpperBound(0)
        ' The smallest positive min and the largest positive max define the usable range.
        If (min_trace(mi) > 0) And (min_trace(mi) < mi_min) Then mi_min = min_trace(mi)
        If (max_trace(mi) > 0) And (max_trace(mi) > mx_max) Then mx_max = max_trace(mi)
      Next

      ' When one side has no positive value it borrows the other's. When neither has one, both
      ' fall back to 1e-20.
      If mi_min = Single.MaxValue Then
        If mx_max = Single.MinValue Then
          mi_min = 1.0E-20!
          mx_max = 1.0E-20!
        Else
          mi_min = mx_max
        End If
      Else
        If mx_max = Single.MinValue Then
          mx_max = mi_min
        End If
      End If

      ' When the range collapses to a single value, the floor is moved 100 dB below it. For the
      ' all-zero fallback, mi_min becomes 1e-30.
      If mi_min = mx_max Then mi_min = 1.0E-10! * mx_max

      For mi = 0 To min_trace.GetUpperBound(0)
        ' Non-positive min entries take the floor, and non-positive max entries take a tenth of
        ' it, which is 10 dB lower. In the all-zero case, mins end at -301 dB and maxes at -310
        ' dB.
        If min_trace(mi) <= 0 Then min_trace(mi) = mi_min
        If max_trace(mi) <= 0 Then max_trace(mi) = 0.1! * mi_min
      Next

      For mi = 0 To min_trace.GetUpperBound(0)
        ' Min is rounded to whole dB and then lowered by 1, while max is only rounded. A power of
        ' 0.5 is -3.01 dB, which gives min -4 and max -3.
        min_trace(mi) = CType(CType(System.Math.Round(10.0 * System.Math.Log10(CType(min_trace(mi), Double))), Single) - 1, Single)
        max_trace(mi) = CType(System.Math.Round(10.0 * System.Math.Log10(CType(max_trace(mi), Double))), Single)
      Next
    Else
      Throw New Exception("CalcPreview_helper_my_traces_to_dB(): min_trace() and min_trace() have different lengths.") 'Prj 20030055
    End If
  End Sub

#End Region

#Region " store data methods "


  'Prj 20030055: I/Q data (MIO 7)
  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByRef I() As Single, ByRef Q() As Single) As Boolean
    ' Single unnamed channel in Cartesian form; every other channel slot is passed as Nothing.
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      Nothing, I, Q, Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, False)
  End Function

  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByRef I() As Single, ByRef Q() As Single, _
                                    ByVal IsPolarData As Boolean) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      Nothing, I, Q, Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, IsPolarData)
  End Function

  ''' <summary>
  ''' Named single-channel form. The overloads below add channels two, three and four in the same
  ''' pattern, and each has a twin that accepts IsPolarData.
  ''' </summary>
  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      ChannelName_1, I_1, Q_1, Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, False)
  End Function

  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single, _
                                    ByVal IsPolarData As Boolean) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      ChannelName_1, I_1, Q_1, Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, IsPolarData)
  End Function

  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single, _
                                    ByVal ChannelName_2 As String, _
                                    ByRef I_2() As Single, ByRef Q_2() As Single) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      ChannelName_1, I_1, Q_1, ChannelName_2, I_2, Q_2, _
                      Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, False)
  End Function

  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single, _
                                    ByVal ChannelName_2 As String, _
                                    ByRef I_2() As Single, ByRef Q_2() As Single, _
                                    ByVal IsPolarData As Boolean) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      ChannelName_1, I_1, Q_1, ChannelName_2, I_2, Q_2, _
                      Nothing, Nothing, Nothing, _
                      Nothing, Nothing, Nothing, IsPolarData)
  End Function

  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single, _
                                    ByVal ChannelName_2 As String, _
                                    ByRef I_2() As Single, ByRef Q_2() As Single, _
                                    ByVal ChannelName_3 As String, _
                                    ByRef I_3() As Single, ByRef Q_3() As Single) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      ChannelName_1, I_1, Q_1, ChannelName_2, I_2, Q_2, _
                      ChannelName_3, I_3, Q_3, _
                      Nothing, Nothing, Nothing, False)
  End Function

  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single, _
                                    ByVal ChannelName_2 As String, _
                                    ByRef I_2() As Single, ByRef Q_2() As Single, _
                                    ByVal ChannelName_3 As String, _
                                    ByRef I_3() As Single, ByRef Q_3() As Single, _
                                    ByVal IsPolarData As Boolean) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      ChannelName_1, I_1, Q_1, ChannelName_2, I_2, Q_2, _
                      ChannelName_3, I_3, Q_3, _
                      Nothing, Nothing, Nothing, IsPolarData)
  End Function

  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single, _
                                    ByVal ChannelName_2 As String, _
                                    ByRef I_2() As Single, ByRef Q_2() As Single, _
                                    ByVal ChannelName_3 As String, _
                                    ByRef I_3() As Single, ByRef Q_3() As Single, _
                                    ByVal ChannelName_4 As String, _
                                    ByRef I_4() As Single, ByRef Q_4() As Single) As Boolean
    Return SaveIQData(FileName, AppName, ClockRate, Comment, _
                      ChannelName_1, I_1, Q_1, ChannelName_2, I_2, Q_2, _
                      ChannelName_3, I_3, Q_3, ChannelName_4, I_4, Q_4, False)
  End Function

  ''' <summary>
  ''' Writes the whole file and returns True when it finishes. There is no Catch, so any failure
  ''' reaches the caller as an exception. FileMode.Create replaces an existing file, and a failure
  ''' partway through leaves a partly written file behind.
  ''' </summary>
  Public Shared Function SaveIQData(ByVal FileName As String, ByVal AppName As String, _
                                    ByVal ClockRate As Double, ByVal Comment As String, _
                                    ByVal ChannelName_1 As String, _
                                    ByRef I_1() As Single, ByRef Q_1() As Single, _
                                    ByVal ChannelName_2 As String, _
                                    ByRef I_2() As Single, ByRef Q_2() As Single, _
                                    ByVal ChannelName_3 As String, _
                                    ByRef I_3() As Single, ByRef Q_3() As Single, _
                                    ByVal ChannelName_4 As String, _
                                    ByRef I_4() As Single, ByRef Q_4() As Single, _
                                    ByVal IsPolarData As Boolean) As Boolean
    Dim bw As BinaryWriter
    Dim length_tar_element_I As Integer, single_length_bytes As Integer
    Dim isIQ As Boolean, TarStream As FileStream
    Dim currentStateMachineBlockName As String = String.Empty
    Dim Channels As New List(Of Integer)
    Dim TimeSteps As Integer = 0
    Dim Block, XMLBlock, XSLTBlock As sTARElement

    ' The stream is opened before the Try, so the Finally block only runs once there is a writer
    ' to close.
    TarStream = File.Open(FileName, FileMode.Create, FileAccess.Write)
    bw = New BinaryWriter(TarStream)
    Try

    ' The block name, channel list, time-step count and isIQ flag used below are passed to this
    ' call, and nothing else in this method assigns them.
    Dim XMLContent() As Byte = BuildXMLContent(AppName, Comment, _
                                               String.Empty, ChannelName_1, I_1, Q_1, _
                                               ChannelName_2, I_2, Q_2, _
                                               ChannelName_3, I_3, Q_3, ChannelName_4, I_4, Q_4, IsPolarData, _
                                               ClockRate, currentStateMachineBlockName, Channels, TimeSteps, isIQ)

    'create xml blob
    Dim sFileWOExtension As String = System.IO.Path.GetFileNameWithoutExtension(FileName)
    ' A trailing ".iq" is dropped from the name, so "capture.iq.tar" yields an XML entry named
    ' "capture.xml".
    If sFileWOExtension.EndsWith(".iq") = True Then
      sFileWOExtension = sFileWOExtension.Substring(0, sFileWOExtension.Length - 3)
    End If
    ' Each tar entry is a header that records the content size, then the content, then padding up
    ' to the tar block boundary.
    XMLBlock = New sTARElement(sFileWOExtension & ".xml", XMLContent.Length)
    XMLBlock.WriteHeaderToFile(bw)
    bw.Write(XMLContent)
    XMLBlock.WritePaddingBytes(bw)

    'Create a XSLT-Block in the TAR-file
    Dim XSLT() As Byte = GetXSLT()
    XSLTBlock = New sTARElement(IQTARConstants.XSLTFileName, GetXSLT().Length)
    XSLTBlock.WriteHeaderToFile(bw)
    bw.Write(XSLT)
    XSLTBlock.WritePaddingBytes(bw)

    ' The size in the data header must equal exactly what the loops below write. For example, two
    ' channels of 1000 I/Q steps take 2 * 1000 * 4 * 2 = 16000 bytes.
    single_length_bytes = 4 'sizeOf(float)
    If isIQ Then
      length_tar_element_I = Channels.Count * TimeSteps * single_length_bytes * 2
    Else
      length_tar_element_I = Channels.Count * TimeSteps * single_length_bytes
    End If
    Block = New sTARElement(currentStateMachineBlockName, length_tar_element_I)
    Block.WriteHeaderToFile(bw)

    If isIQ Then ' I & Q data
      For i As Integer = 0 To TimeSteps - 1
        If Channels.Contains(1) Then
          bw.Write(I_1(i))
          bw.Write(Q_1(i))
        End If
        If Channels.Contains(2) Then
          bw.Write(I_2(i))
          bw.Write(Q_2(i))
        End If
        If Channels.Contains(3) Then
          bw.Write(I_3(i))
          bw.Write(Q_3(i))
        End If
        If Channels.Contains(4) Then
          bw.Write(I_4(i))
          bw.Write(Q_4(i))
        End If

      Next
    Else 'I-only
      ' Same channel order without Q, at 4 bytes per value; BinaryWriter writes each Single in
      ' little-endian order.
      For i As Integer = 0 To TimeSteps - 1
        If Channels.Contains(1) Then
          bw.Write(I_1(i))
        End If
        If Channels.Contains(2) Then
          bw.Write(I_2(i))
        End If
        If Channels.Contains(3) Then
          bw.Write(I_3(i))
        End If
        If Channels.Contains(4) Then
          bw.Write(I_4(i))
        End If
      Next
    End If

    'write padding
    Block.WritePaddingBytes(bw)

    'finally write two zero-blocks
    sTARElement.WriteFinalTwoZeroBlocks(bw)

    bw.Flush()
    Finally
    ' Closing in Finally releases the file even when a write throws.
    bw.Close()
    TarStream.Close()
    End Try

    Return True
  End Function

#End Region

End Class

End Namespace
