' Summarises one data set as a row of an HTML report. Both constructors load the values into a new
' cSingleValueStatistics with raw storage on, then call CalcStatistics. CalcStatistics fills a
' 10-bin histogram and the 5 %, median and 95 % values from the sorted raw data. Mean, extremes,
' standard deviation and the ConfidenceMin/Max figures are read from that object whenever a row is
' built. A table is the concatenation of HTMLTableStart, HTMLHeader, one HTMLElement per instance,
' and HTMLTableEnd.
Namespace Math
    Public Class cTVR137Data
        Private BaseStat As Statistics.cSingleValueStatistics
        Private MyP5 As Double
        Private MyP95 As Double
        Private MyMedian As Double
        Private MyDistribution() As Integer
        Private MyHTMLElementName As String = String.Empty
        Public Sub New(ByRef DataContainer As Statistics.cSingleValueStatistics)
            ' CalcStatistics reads BaseStat.RawValues back, so raw storage is switched on before
            ' AddValueRange adds any value.
            BaseStat = New Statistics.cSingleValueStatistics(DataContainer.ValueType)
            BaseStat.StoreRawValues = True
            BaseStat.AddValueRange(DataContainer.RawValues)
            CalcStatistics()
        End Sub
        Public Sub New(ByRef DataVector() As Double, ByVal ValueType As Statistics.eValueType)
            BaseStat = New Statistics.cSingleValueStatistics(ValueType)
            BaseStat.StoreRawValues = True
            BaseStat.AddValueRange(DataVector)
            CalcStatistics()
        End Sub

        Private Sub CalcStatistics()
            Dim HistBin() As Double = New Double() {}
            Dim Sum As Integer
            Dim Dist() As Double
            Dim Idx As Integer
            Dim DataVector() As Single = Converter.DataTypeConversion.ToSingle(BaseStat.RawValues)

            ' The 10 bins between minimum and maximum must match the ten-column Distribution
            ' heading and the 0 To 9 loop in HTMLElement.
            Statistics.Histogram(DataVector, BaseStat.Minimum, BaseStat.Maximum, 10, MyDistribution, HistBin, Idx, Sum, False)
            Dist = BaseStat.RawValues
            Array.Sort(Dist)
            ' Percentiles are picked by index, not interpolated: CInt rounds upper bound ×
            ' fraction to the nearest index, with halves going to even. For 21 values this picks
            ' indices 1, 10 and 19; for 11 values, 0.5 → 0, 5 and 9.5 → 10. With no values,
            ' Dist(0) does not exist and the lookup throws.
            MyP5 = Dist(CInt(Dist.GetUpperBound(0) * 0.05))
            MyMedian = Dist(CInt(Dist.GetUpperBound(0) * 0.5))
            MyP95 = Dist(CInt(Dist.GetUpperBound(0) * 0.95))
        End Sub

        ''' <summary>
        ''' The statistic properties are private and serve only to fill the cells of HTMLElement.
        ''' </summary>
        Private ReadOnly Property P5() As Double
            Get
                Return MyP5
            End Get
        End Property
        Private ReadOnly Property P95() As Double
            Get
                Return MyP95
            End Get
        End Property
        Private ReadOnly Property Median() As Double
            Get
                Return MyMedian
            End Get
        End Property
        Private ReadOnly Property Mean() As Double
            Get
                Return BaseStat.Mean
            End Get
        End Property
        Private ReadOnly Property Minimim() As Double
            Get
                Return BaseStat.Minimum
            End Get
        End Property
        Private ReadOnly Property Maximum() As Double
            Get
                Return BaseStat.Maximum
            End Get
        End Property
        Private ReadOnly Property StandardDeviation() As Double
            Get
                Return BaseStat.Sigma
            End Get
        End Property
        ''' <summary>
        ''' These two appear under the -2 Sigma and +2 Sigma headings.
        ''' </summary>
        Private ReadOnly Property SigmaMinus() As Double
            Get
                Return BaseStat.ConfidenceMin(2)
            End Get
        End Property
        Private ReadOnly Property SigmaPlus() As Double
            Get
                Return BaseStat.ConfidenceMax(2)
            End Get
        End Property
        Private ReadOnly Property Distribution() As Integer()
            Get
                Return MyDistribution
            End Get
        End Property
        ''' <summary>
        ''' An empty name drops the Name column from both HTMLHeader and HTMLElement, so every row
        ''' in one table needs the same choice.
        ''' </summary>
        Public Property HTMLElementName() As String
            Get
                Return MyHTMLElementName
            End Get
            Set(ByVal Value As String)
                MyHTMLElementName = Value
            End Set
        End Property
        Public Function HTMLTableStart() As String
            Dim sb As New System.Text.StringBuilder
            sb.Append("<table ")
            sb.Append(HTMLAttrib("border", "1") & " ")
            sb.Append(HTMLAttrib("cellpadding", "3") & " ")
            sb.Append(HTMLAttrib("width", "100%") & " ")
            sb.Append(HTMLAttrib("cellspacing", "0") & ">")
            Return sb.ToString
        End Function
        Public Function HTMLTableEnd() As String
            Return "</table>"
        End Function
        Public Function HTMLHeader() As String
            Dim sb As New System.Text.StringBuilder
            Dim Q As String = Chr(34)
            sb.Append("<tr>")
            If HTMLElementName.Length > 0 Then
                sb.Append("<th>Name</th>")
            End If
            ' This column order must stay in step with the cells HTMLElement appends.
            sb.Append("<th>Mean</th>")
            sb.Append("<th>Min</th>")
            ' Q is a double quote, giving colspan="10" so the heading spans the ten histogram
            ' cells.
            sb.Append("<th colspan=" & Q & "10" & Q & ">Distribution</th>")
            sb.Append("<th>Max</th>")
            sb.Append("<th>5% Perc.</th>")
            sb.Append("<th>Median</th>")
            sb.Append("<th>95% Perc.</th>")
            sb.Append("<th>StdDev</th>")
            sb.Append("<th>-2 Sigma</th>")
            sb.Append("<th>+2 Sigma</th>")
            sb.Append("</tr>")
            Return sb.ToString
        End Function
        ''' <summary>Format entire Value</summary>
        Public Function HTMLElement() As String
            Dim sb As New System.Text.StringBuilder
            ' The fullest bin sets the grey scale, which relies on CalcStatistics having filled
            ' Distribution.
            Dim MaxDistribution As Integer = ArrayMath.Max(Distribution)
            Dim ColorC As Byte
            Dim Color As String
            Dim FontC As String
            Dim i As Integer

            sb.Append("<tr>")
            If HTMLElementName.Length > 0 Then
                sb.Append("<td>" & HTMLElementName & "</td>")
            End If
            sb.Append("<td>" & FormatValue(Mean) & "</td>")
            sb.Append("<td>" & FormatValue(Minimim) & "</td>")
            For i = 0 To 9
                ' Bins shade from white when empty to black when fullest. For example, 3 of a
                ' maximum of 12 gives 255·0.75 ≈ 191, hex BF, colour #BFBFBF, and since 191 ≥ 128
                ' the count prints in black. The fullest bin is #000000 with white text.
                ColorC = CType(255 * (1 - (Distribution(i) / MaxDistribution)), Byte)
                Color = Hex(ColorC)
                ' Hex drops leading zeros, so values below 16 get padded to two digits before the
                ' byte is repeated for red, green and blue.
                If Color.Length = 1 Then Color = "0" & Color
                Color = Color & Color & Color
                FontC = IIf(ColorC < 128, "FFFFFF", "000000")
                sb.Append("<th " & HTMLAttrib("bgcolor", "#" & Color) & "><font " & HTMLAttrib("color", "#" & FontC) & ">" & Distribution(i).ToString.Trim & "</th>")
            Next
            sb.Append("<td>" & FormatValue(Maximum) & "</td>")
            sb.Append("<td>" & FormatValue(P5) & "</td>")
            sb.Append("<td>" & FormatValue(Median) & "</td>")
            sb.Append("<td>" & FormatValue(P95) & "</td>")
            sb.Append("<td>" & FormatValue(StandardDeviation) & "</td>")
            sb.Append("<td>" & FormatValue(SigmaMinus) & "</td>")
            sb.Append("<td>" & FormatValue(SigmaPlus) & "</td>")
            sb.Append("</tr>")
            Return sb.ToString
        End Function
        Private Function FormatValue(ByVal Val As Double) As String
            ' Any µ in the formatted number is written as u.
            Return StringOp.ValToString.Convert(Val, "", "0.00", True, False, True).Trim.Replace("µ", "u")
        End Function
        Private Function HTMLAttrib(ByVal Name As String, ByVal Value As String) As String
            Dim Q As String = Chr(34)
            ' Example: ("border", "1") gives border="1".
            Return Name & "=" & Q & Value & Q
        End Function
    End Class
End Namespace
