#Region " Imports "


#End Region

Public Class Resampler

#Region " Enums "

    Public Enum eDetector As Integer
        Sample
        [Max]
        Mean
        Rms
        MaximumFrequencyOffset = [Max]
    End Enum

#End Region

#Region " Cut symmetric "

    ''' <summary>
    ''' Cut the array for outspan. InData and XStartNew will be changed!
    ''' </summary>
    ''' <param name="InData">Input data vector</param>
    ''' <param name="InSpan">Span of the input vector in Hz</param>
    ''' <param name="OutSpan">Span of the output vector in Hz</param>
    ''' <param name="XStartNew">New starting frequency with the cut vector</param>
    ''' <returns>Cutted vector</returns>
    ''' <remarks></remarks>
    Public Shared Function CutSymmetric(ByRef InData() As Single, ByVal InSpan As Single, ByVal OutSpan As Single, _
                                        ByRef XStartNew As Single) As Single()

        ' Assumes the input spans -InSpan/2 to +InSpan/2 and that OutSpan <= InSpan; a larger
        ' OutSpan gives a negative start index and Array.Copy throws. Example: 1000 points over
        ' 1000 Hz cut to 501 Hz give 501 points from index 250 and XStartNew = -250.
        Dim NewStartIndex As Integer, EndIndex As Integer
        Dim OutLen As Integer
        Dim InResolution As Single
        Dim OutData() As Single = Nothing

        'number of samples for Shrink (Output); According to the out span
        OutLen = CInt(InData.Length * (OutSpan / InSpan))
        'Resolution of the InData
        InResolution = InSpan / InData.Length
        'job symetrical. lower Indexe(side)
        NewStartIndex = (InData.Length - OutLen) \ 2

        ReDim OutData(-1)

        ' With an even input length, an odd output length moves the start
        ' up one sample to stay centred.
        If (OutLen Mod 2) = 1 AndAlso (InData.Length Mod 2) = 0 Then NewStartIndex += 1

        'indexes correct for output data
        EndIndex = OutLen - 1

        ReDim OutData(EndIndex)

        Array.Copy(InData, NewStartIndex, OutData, 0, OutLen)

        'The new start frequency is:
        XStartNew = -InSpan / 2 + NewStartIndex * InResolution

        Return OutData

    End Function

#End Region

#Region " Resample "

    ''' <summary>
    ''' Resample the array with the "Detector". 
    ''' </summary>
    ''' <param name="InData">Input data vector</param>
    ''' <param name="OutPoints">Length of the output vector</param>
    ''' <param name="Detector">Detector = "Sample", "Max" or "Mean"</param>
    ''' <remarks></remarks>
    Public Shared Function Resample(ByRef InData() As Single, _
                                    ByVal OutPoints As Integer, _
                                    ByVal Detector As eDetector, _
                                    ByRef SteppingScaller As Single) As Single()

        Dim Data As List(Of Single)
        Dim DecimationFactor As Double
        Dim Counter As Integer
        Dim Index As Integer
        Dim OutData(OutPoints - 1) As Single

        Data = New List(Of Single)

        Counter = 0

        'Constant relation between InPoints and OutPoints, cast to Double for exact results
        'Constant mapping
        If InData.Length <= OutPoints Then
            ' Input no longer than OutPoints is copied as is; the remaining output stays 0 and
            ' SteppingScaller keeps the caller's value.
            Array.Copy(InData, OutData, InData.Length)
            Return OutData
        End If
        ' The factor is OutPoints / (InLen - 1) and at most 1 here, so the bin index rises by at
        ' most one per sample and no bin is skipped. Example: 9 inputs to 4 outputs give 0.5,
        ' samples 0 to 7 fall in bins 0,0,1,1,2,2,3,3 and SteppingScaller becomes 2.
        DecimationFactor = CDbl(OutData.GetUpperBound(0) + 1) / InData.GetUpperBound(0)

        'Loop over the input data
        For Index = 0 To InData.GetUpperBound(0) - 1

            ' A new bin index flushes the collected samples into the previous bin before the
            ' current sample starts the next one.
            If Not Counter = CInt(Fix(Index * DecimationFactor)) Then
                'Detect the data and write to counter
                OutData(Counter) = Resampler.Detect(Data, Detector)
                'Clear List
                Data.Clear()
                Counter += 1
            End If
            Data.Add(InData(Index))

        Next Index

        'detect last data
        Data.Add(InData(InData.GetUpperBound(0)))
        ' The last sample always joins the final bin, so in the example bin 3 holds samples 6, 7
        ' and 8.
        OutData(Counter) = Resampler.Detect(Data, Detector)

        'just for inf. for the optimizing of softstepping
        SteppingScaller = CSng(1 / DecimationFactor)

        Return OutData

    End Function

    ''' <summary>
    ''' selects the detector type
    ''' </summary>
    ''' <param name="DetectorCollection"></param>
    ''' <param name="Detector"></param>
    Private Shared Function Detect(ByRef DetectorCollection As List(Of Single), _
                                   ByVal Detector As eDetector) As Single

        ' An empty bucket returns -200.
        If DetectorCollection.Count = 0 Then Return -200

        Select Case Detector
            Case eDetector.Sample
                Return DetectorCollection(0)
            Case eDetector.Max
                Return Max(DetectorCollection)
            Case eDetector.Mean
                Return Mean(DetectorCollection)
            Case eDetector.Rms
                Return Rms(DetectorCollection)
        End Select

    End Function

    ''' <summary>
    ''' "Max" Detector
    ''' </summary>
    ''' <param name="Vector"></param>
    Private Shared Function Max(ByRef Vector As List(Of Single)) As Single
        ' Needs at least one element; Detect guarantees it.
        Dim Maximum As Single
        Dim Data As Single

        'set first data as max
        Maximum = Vector(0)

        For Each Data In Vector

            If Data > Maximum Then Maximum = Data

        Next Data

        Return Maximum

    End Function

    ''' <summary>
    ''' "Mean" Detector
    ''' </summary>
    ''' <param name="Vector"></param>
    Private Shared Function Mean(ByRef Vector As List(Of Single)) As Single
        Dim Temp As Single
        Dim Sum As Single

        Sum = 0

        For Each Temp In Vector
            Sum += Temp
        Next Temp

        ' Arithmetic mean of the values as given, summed in Single; Detect prevents a zero count.
        Return Sum / Vector.Count
    End Function

    ''' <summary>
    ''' "Rms" Detector: the power mean of dB values, 10*log10(mean(10^(x/10)))
    ''' </summary>
    ''' <param name="Vector"></param>
    Private Shared Function Rms(ByRef Vector As List(Of Single)) As Single
        Dim Temp As Single
        Dim Sum As Double

        For Each Temp In Vector
            Sum += 10 ^ (Temp / 10)
        Next Temp

        Return CSng(10 * System.Math.Log10(Sum / Vector.Count))
    End Function

#End Region

End Class
