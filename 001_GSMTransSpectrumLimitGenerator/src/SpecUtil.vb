' Helpers for the modulation and transient spectrum results. They build symmetric limit entries,
' interpolate a limit between two power points, and set up the screen result lists: empty arrays
' first, then NaN values with pass flags set to true. Measured levels are then written by matching
' offset frequency, and the overall verdict is taken from the per-offset flags. The usual order is
' ReDimScrnModSpectrumList, then filling OffsetFrequencies, then WriteMeasValue, and
' SetGlobalLimitStatus once the flags are settled. BuildJoinedFrequencyList merges the requested
' positive and negative offsets into unique absolute frequencies.
Option Strict On
Option Explicit On

Imports VelreFen.GSMPlusPlusTypes

''' <summary>
''' Necessary specialised methods
''' </summary>
''' <remarks></remarks>
Public Class SpecUtil

    ''' <summary>
    ''' One absolute offset frequency, with flags for whether it was requested above the carrier,
    ''' below it, or both.
    ''' </summary>
    Public Structure sInputFrequency
        Dim Frequency As Single
        Dim PositivePresent As Boolean
        Dim NegativePresent As Boolean
        Sub New(ByVal Frequency As Single, ByVal PositivePresent As Boolean, ByVal NegativePresent As Boolean)
            Me.Frequency = Frequency
            Me.PositivePresent = PositivePresent
            Me.NegativePresent = NegativePresent
        End Sub
    End Structure

    ''' <summary>
    ''' Appends two atoms with the same RBW, sweep count and limit, first at +Frequency and then at
    ''' -Frequency, with each value narrowed to Single; entries already in MeasList are not checked
    ''' for duplicates.
    ''' </summary>
    Public Shared Sub AddSymLimit(ByRef MeasList As List(Of GSMStructure.SModTransSpectrumAtom), _
                                  ByVal Frequency As Double, _
                                  ByVal RBW As Double, _
                                  ByVal Sweeps As Integer, _
                                  ByVal Limit As Double)

        MeasList.Add(New GSMStructure.SModTransSpectrumAtom(CSng(+Frequency), _
                                                            CSng(RBW), _
                                                            Sweeps, _
                                                            CSng(Limit)))
        MeasList.Add(New GSMStructure.SModTransSpectrumAtom(CSng(-Frequency), _
                                                            CSng(RBW), _
                                                            Sweeps, _
                                                            CSng(Limit)))
    End Sub

    ''' <summary>
    ''' Turns the absolute power into a level relative to the reference and returns the larger of
    ''' that and the dBc floor; e.g. ref 30 dBm, power -36 dBm and floor -70 dBc give Temp = -66, so
    ''' -66 is returned.
    ''' </summary>
    Public Shared Function GetGreatestIndBc(ByVal RefPowerdBm As Double, ByVal PowerdBm As Double, ByVal PowerdBc As Double) As Double
        Dim Temp As Double

        Temp = PowerdBm - RefPowerdBm

        GetGreatestIndBc = If(Temp > PowerdBc, Temp, PowerdBc)

    End Function

    Public Shared Function InterpolPower(ByVal P1 As Double, ByVal I1 As Double, _
                                          ByVal P2 As Double, ByVal I2 As Double, _
                                          ByVal P As Double) As Double

        Dim temp As Double
        Dim Slope As Double
        Dim a As Double

        ' Swapping puts the points in ascending power order, which the clamping tests below rely
        ' on.
        If P1 > P2 Then
            temp = P1 : P1 = P2 : P2 = temp
            temp = I1 : I1 = I2 : I2 = temp
        End If

        If (P > P2) Then
            InterpolPower = I2
        ElseIf (P < P1) Then
            InterpolPower = I1
        Else
            Slope = (I1 - I2) / (P1 - P2)
            a = I1 - Slope * P1
            InterpolPower = Slope * P + a
        End If

    End Function

    ''' <summary>
    ''' Zero-length arrays rather than Nothing let loops to GetUpperBound(0) run zero times, so
    ''' SetGlobalLimitStatus on this fresh list keeps the passed flag.
    ''' </summary>
    Public Shared Sub InitReturnValueScrnModSpectrumList(ByRef ScrnModSpectrumList As GSMStructure.SScrnModAndTransSpectrumList)

        ScrnModSpectrumList.LimitCheckPassed = True

        ScrnModSpectrumList.OffsetFrequencies = New Single() {}

        ScrnModSpectrumList.Lower.Absolute.LimitCheckPasseds = New Boolean() {}
        ScrnModSpectrumList.Lower.Absolute.Values = New Single() {}
        ScrnModSpectrumList.Lower.Relative.LimitCheckPasseds = New Boolean() {}
        ScrnModSpectrumList.Lower.Relative.Values = New Single() {}
        ScrnModSpectrumList.Lower.DeltaToLimts = New Single() {}
        ScrnModSpectrumList.Upper.Absolute.LimitCheckPasseds = New Boolean() {}
        ScrnModSpectrumList.Upper.Absolute.Values = New Single() {}
        ScrnModSpectrumList.Upper.Relative.LimitCheckPasseds = New Boolean() {}
        ScrnModSpectrumList.Upper.Relative.Values = New Single() {}
        ScrnModSpectrumList.Upper.DeltaToLimts = New Single() {}

    End Sub

    ''' <summary>
    ''' Passed flags set, as the screens only ever clear them; empty traces and lines, zero x axis.
    ''' </summary>
    Public Shared Sub InitReturnValueScrnModSpectrumFreqDom(ByRef X As GSMStructure.SScrnModAndTransSpectrumFreqDom)

        X.LimitCheckPassed = True

        X.LimitCheckedAllTraces.Current.LimitCheckPassed = True
        X.LimitCheckedAllTraces.Current.Trace = New Single() {}
        X.LimitCheckedAllTraces.Average.LimitCheckPassed = True
        X.LimitCheckedAllTraces.Average.Trace = New Single() {}
        X.LimitCheckedAllTraces.MaxHold.LimitCheckPassed = True
        X.LimitCheckedAllTraces.MaxHold.Trace = New Single() {}
        X.LimitCheckedAllTraces.xValues = New Single() {}
        X.LimitCheckedAllTraces.xStart = 0
        X.LimitCheckedAllTraces.xStep = 0

        X.UpperLimitLine.xValues = New Single() {}
        X.UpperLimitLine.yValues = New Single() {}

    End Sub

    ''' <summary>
    ''' Resets the verdict to passed, then clears it at the first offset whose lower or upper,
    ''' absolute or relative flag is false. The four flag arrays must be at least as long as
    ''' OffsetFrequencies, as ReDimScrnModSpectrumList ensures; DeltaToLimts is not consulted.
    ''' </summary>
    Public Shared Sub SetGlobalLimitStatus(ByRef List As GSMStructure.SScrnModAndTransSpectrumList)

        Dim i As Integer

        List.LimitCheckPassed = True

        For i = 0 To List.OffsetFrequencies.GetUpperBound(0)
            If Not List.Lower.Absolute.LimitCheckPasseds(i) Then List.LimitCheckPassed = False : Exit For
            If Not List.Lower.Relative.LimitCheckPasseds(i) Then List.LimitCheckPassed = False : Exit For
            If Not List.Upper.Absolute.LimitCheckPasseds(i) Then List.LimitCheckPassed = False : Exit For
            If Not List.Upper.Relative.LimitCheckPasseds(i) Then List.LimitCheckPassed = False : Exit For
        Next i

    End Sub

    ''' <summary>
    ''' UpperBound is the last index, so each array gets UpperBound + 1 elements, and -1 yields
    ''' empty arrays. Earlier arrays are replaced and their contents dropped.
    ''' </summary>
    Public Shared Sub ReDimScrnModSpectrumList(ByRef List As GSMStructure.SScrnModAndTransSpectrumList, ByVal UpperBound As Integer)
        Dim DefaultBoolean As Boolean = True

        'Redimension
        List.OffsetFrequencies = New Single(UpperBound) {}
        ' Offsets start as NaN and never compare equal, so WriteMeasValue finds nothing until the
        ' caller stores real offsets here.
        Call FillWithNaN(List.OffsetFrequencies)

        List.Lower.Absolute.LimitCheckPasseds = New Boolean(UpperBound) {}
        ' Flags start true because later checks only clear them.
        Call FillWithBoolean(List.Lower.Absolute.LimitCheckPasseds, DefaultBoolean)
        List.Lower.Absolute.Values = New Single(UpperBound) {}
        Call FillWithNaN(List.Lower.Absolute.Values)

        List.Lower.Relative.LimitCheckPasseds = New Boolean(UpperBound) {}
        Call FillWithBoolean(List.Lower.Relative.LimitCheckPasseds, DefaultBoolean)
        List.Lower.Relative.Values = New Single(UpperBound) {}
        Call FillWithNaN(List.Lower.Relative.Values)

        List.Lower.DeltaToLimts = New Single(UpperBound) {}
        Call FillWithNaN(List.Lower.DeltaToLimts)

        List.Upper.Absolute.LimitCheckPasseds = New Boolean(UpperBound) {}
        Call FillWithBoolean(List.Upper.Absolute.LimitCheckPasseds, DefaultBoolean)
        List.Upper.Absolute.Values = New Single(UpperBound) {}
        Call FillWithNaN(List.Upper.Absolute.Values)

        List.Upper.Relative.LimitCheckPasseds = New Boolean(UpperBound) {}
        Call FillWithBoolean(List.Upper.Relative.LimitCheckPasseds, DefaultBoolean)
        List.Upper.Relative.Values = New Single(UpperBound) {}
        Call FillWithNaN(List.Upper.Relative.Values)

        List.Upper.DeltaToLimts = New Single(UpperBound) {}
        Call FillWithNaN(List.Upper.DeltaToLimts)

    End Sub

    Private Shared Sub FillWithBoolean(ByRef Vector As Boolean(), ByVal Value As Boolean)
        Dim Index As Integer

        For Index = 0 To Vector.GetUpperBound(0)
            Vector(Index) = Value
        Next Index

    End Sub

    Private Shared Sub FillWithNaN(ByRef Vector As Single())
        Dim Index As Integer

        For Index = 0 To Vector.GetUpperBound(0)
            Vector(Index) = Single.NaN
        Next Index

    End Sub

    ''' <summary>
    ''' Writes the Absolute value to the list, returns true for OK
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WriteMeasValue(ByRef List As GSMStructure.SScrnModAndTransSpectrumList, ByVal Freq As Single, ByVal Level As Single, ByVal AbsLevel As Single) As Boolean

        Dim Index As Integer
        Dim FreqIndex As Integer
        Dim MyT As Single

        ' The lookup uses the absolute frequency and the sign only picks the side; e.g. Freq =
        ' -400000 matches entry 400000 and writes the lower side.
        MyT = Math.Abs(Freq)
        Index = -1
        'Search the freq
        For FreqIndex = 0 To List.OffsetFrequencies.GetUpperBound(0)
            ' Single.Epsilon is the smallest positive Single, so this is in effect an exact match.
            If (Math.Abs(List.OffsetFrequencies(FreqIndex) - MyT) <= Single.Epsilon) Then
                Index = FreqIndex
                Exit For
            End If
        Next FreqIndex
        'Could not find the value?
        If Index = -1 Then
            ' An unknown offset writes nothing and reports False.
            Return False
        End If
        'Abs, rel
        If Freq > 0 Then
            List.Upper.Absolute.Values(Index) = Level
            List.Upper.Relative.Values(Index) = Level - AbsLevel
        Else
            List.Lower.Absolute.Values(Index) = Level
            List.Lower.Relative.Values(Index) = Level - AbsLevel
        End If

        Return True

    End Function

    ''' <summary>
    ''' Positive frequencies are keyed as given, and negative ones by their absolute value. For
    ''' example, {200k, 400k} and {-400k, -600k} yield 200k (+), 400k (+, -) and 600k (-).
    ''' Duplicates collapse into one entry, and no sorting is applied.
    ''' </summary>
    Public Shared Function BuildJoinedFrequencyList(ByRef PositiveFrequencies() As Single, ByRef NegativeFrequencies() As Single) As sInputFrequency()
        Dim Data As New Dictionary(Of Single, sInputFrequency)
        Dim CurrentFreq As Single
        Dim CurrentValue As Single
        Dim Current As sInputFrequency
        Dim List As List(Of sInputFrequency)

        For Each CurrentFreq In PositiveFrequencies
            If Not Data.ContainsKey(CurrentFreq) Then Call Data.Add(CurrentFreq, New sInputFrequency(CurrentFreq, True, False))
        Next CurrentFreq
        For Each CurrentFreq In NegativeFrequencies
            CurrentValue = Math.Abs(CurrentFreq)
            If Data.ContainsKey(CurrentValue) Then
                Current = Data.Item(CurrentValue)
                Current.NegativePresent = True
                ' sInputFrequency is a Structure, so Current is a copy, and the updated flag only
                ' reaches the dictionary through this write-back.
                Data.Item(CurrentValue) = Current
            Else
                Call Data.Add(CurrentValue, New sInputFrequency(CurrentValue, False, True))
            End If
        Next CurrentFreq

        List = New List(Of sInputFrequency)
        For Each Current In Data.Values
            List.Add(Current)
        Next Current

        Return List.ToArray

    End Function

End Class
