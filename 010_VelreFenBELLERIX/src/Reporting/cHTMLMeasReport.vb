' Collects measurement results and renders them as one HTML page holding a styled table, with
' numbered annotations listed after it. Callers build sResults records, which hold either a
' formatted number or plain text, pass them to AddResult, and may set the three column captions
' before calling GetReport. GetReport walks the list once, in insertion order. It prints a group
' heading row only when the group changes and blanks a repeated item name. Each row's limit check
' state becomes a CSS class defined by LoadStyles, so the class names in both places must match.
Imports System.Text

Namespace Reporting
Public Class cHTMLMeasReport
    ''' <summary>
    ''' Each state maps to one CSS class in GetReport: NotChecked to normal, NotCalculated to
    ''' skipped, Passed to passed, Suspicious to suspicious, Failed to failed.
    ''' </summary>
    Public Enum eLimitCheckInfo
        NotChecked = 0
        NotCalculated = 1
        Passed = 2
        Suspicious = 3
        Failed = 4
    End Enum

    ''' <summary>
    ''' One table row, either numeric or text; a Result_Value of NaN marks a text record, so the
    ''' Result property returns Result_String instead of a formatted number.
    ''' </summary>
    Public Structure sResults
        Implements IComparable(Of sResults)
        Public Group As String
        Public Item As String
        Public Result_Value As Double
        Public Result_String As String
        ''' <summary>
        ''' Format passed to StringOp.ValToString.Convert when the numeric value is shown; the text
        ''' constructors set None.
        ''' </summary>
        Public Unit As StringOp.ePredefFormats
        Public LimitCheckInfo As eLimitCheckInfo
        Public Annotations As String
        ''' <summary>
        ''' Create a Result record for a double value
        ''' </summary>
        ''' <param name="Group">The Group text</param>
        ''' <param name="Item">The item text</param>
        ''' <param name="Result">The double result</param>
        ''' <param name="Unit">The Unit</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As Double, ByVal Unit As StringOp.ePredefFormats)
            Me.New(Group, Item, Result, Unit, eLimitCheckInfo.NotChecked, String.Empty) ' initialize with default text message
        End Sub
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As Double, ByVal Unit As StringOp.ePredefFormats, ByVal LimitCheckInfo As eLimitCheckInfo)
            Me.New(Group, Item, Result, Unit, LimitCheckInfo, String.Empty)
        End Sub
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As Double, ByVal Unit As StringOp.ePredefFormats, ByVal Annotations As String)
            Me.New(Group, Item, Result, Unit, eLimitCheckInfo.NotChecked, Annotations)
        End Sub
        ''' <summary>
        ''' Create a Result record for a double value
        ''' </summary>
        ''' <param name="Group">The Group text</param>
        ''' <param name="Item">The item text</param>
        ''' <param name="Result">The double result</param>
        ''' <param name="Unit">The Unit</param>
        ''' <param name="LimitCheckInfo">The Limit Check State</param>
        ''' <param name="Annotations">The Annotations</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As Double, ByVal Unit As StringOp.ePredefFormats, _
                       ByVal LimitCheckInfo As eLimitCheckInfo, ByVal Annotations As String)
            ' Calling the parameterless constructor first zero-initialises every field of the
            ' structure before the assignments below.
            Me.New()
            Me.Group = Group
            Me.Item = Item
            Me.Result_Value = Result
            Me.Result_String = String.Empty
            Me.Unit = Unit

            ' Result_String was just set empty, so this reduces to a NaN test: a NaN result
            ' overrides the supplied state, e.g. New("A", "B", Double.NaN, fmt, Failed) stores
            ' NotCalculated and renders with the skipped style.
            If Double.IsNaN(Me.Result_Value) And String.IsNullOrEmpty(Me.Result_String) Then
                Me.LimitCheckInfo = cHTMLMeasReport.eLimitCheckInfo.NotCalculated
            Else
                Me.LimitCheckInfo = LimitCheckInfo
            End If

            Me.Annotations = Annotations
        End Sub
        ''' <summary>
        ''' Create a Result record for a string value
        ''' </summary>
        ''' <param name="Group">The Group text</param>
        ''' <param name="Item">The item text</param>
        ''' <param name="Result">The result text</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As String)
            Me.New(Group, Item, Result, eLimitCheckInfo.NotChecked, String.Empty)
        End Sub
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As String, ByVal LimitCheckInfo As eLimitCheckInfo)
            Me.New(Group, Item, Result, LimitCheckInfo, String.Empty)
        End Sub
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As String, ByVal Annotations As String)
            Me.New(Group, Item, Result, eLimitCheckInfo.NotChecked, Annotations)
        End Sub
        ''' <summary>
        ''' Create a Result record for a string value
        ''' </summary>
        ''' <param name="Group">The Group text</param>
        ''' <param name="Item">The item text</param>
        ''' <param name="Result">The result text</param>
        ''' <param name="LimitCheckInfo">The Limit Check State</param>
        ''' <param name="Annotations">The Annotations</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Group As String, ByVal Item As String, ByVal Result As String, ByVal LimitCheckInfo As eLimitCheckInfo, ByVal Annotations As String)
            Me.New()
            Me.Group = Group
            Me.Item = Item
            ' NaN marks the record as text so the Result property returns Result_String.
            Me.Result_Value = Double.NaN
            Me.Result_String = Result
            Me.Unit = StringOp.ePredefFormats.None

            ' Result_Value is always NaN here, so only an empty or Nothing text forces
            ' NotCalculated; e.g. Result "" with Passed ends up NotCalculated.
            If Double.IsNaN(Me.Result_Value) And String.IsNullOrEmpty(Me.Result_String) Then
                Me.LimitCheckInfo = cHTMLMeasReport.eLimitCheckInfo.NotCalculated
            Else
                Me.LimitCheckInfo = LimitCheckInfo
            End If

            Me.Annotations = Annotations
        End Sub
        ''' <summary>
        ''' Shown value of the row: a non-NaN number goes through StringOp.ValToString.Convert with
        ''' Unit, otherwise the stored text is returned; GetReport uses this for the value cell.
        ''' </summary>
        Public ReadOnly Property [Result]() As String
            Get
                If Not Double.IsNaN(Me.Result_Value) Then
                    Return StringOp.ValToString.Convert(Result_Value, Unit)
                Else
                    Return Result_String
                End If
            End Get
        End Property
        ''' <summary>
        ''' Orders by Group, then by Item when the groups are equal; VB's &lt;&gt; treats Nothing
        ''' and "" as equal, so such groups fall through to the Item comparison.
        ''' </summary>
        Public Function CompareTo(ByVal other As sResults) As Integer Implements System.IComparable(Of sResults).CompareTo
            If Me.Group <> other.Group Then
                Return Me.Group.CompareTo(other.Group)
            Else
                Return Me.Item.CompareTo(other.Item)
            End If
        End Function
    End Structure

    ''' <summary>
    ''' Rows are rendered in the order they were added; GetReport does not sort them, so the group
    ''' and item merging only joins consecutive records.
    ''' </summary>
    Private ResultList As New List(Of sResults)

    ''' <summary>
    ''' Caption of the first header column, inserted as given into the header cell by HTMLHeader.
    ''' </summary>
    Private MyCategoryName As String = "Group"
    Public Property CategoryName As String
        Get
            Return MyCategoryName
        End Get
        Set(ByVal value As String)
            MyCategoryName = value
        End Set
    End Property

    Private MyItemName As String = "Item"
    Public Property ItemName As String
        Get
            Return MyItemName
        End Get
        Set(ByVal value As String)
            MyItemName = value
        End Set
    End Property

    Private MyValueName As String = "Result"
    Public Property ValueName As String
        Get
            Return MyValueName
        End Get
        Set(ByVal value As String)
            MyValueName = value
        End Set
    End Property

    Public Sub New()
        ResultList = New List(Of sResults)
    End Sub

    ''' <summary>
    ''' sResults is a structure, so the list keeps a copy; changing the caller's variable after
    ''' adding it does not change the report.
    ''' </summary>
    Public Sub AddResult(ByVal Result As sResults)
        ResultList.Add(Result)
    End Sub

    Public Function GetReport() As String
        Dim HTMLText As New StringBuilder
        Dim PrevGroup As String
        Dim PrevItem As String
        Dim GroupText As String
        Dim CurrentStyle As String = String.Empty
        ' Footnote counter: it only advances for rows with annotations, so the markers are
        ' consecutive, starting at 1.
        Dim Annotation As Integer = 1
        Dim AnnotationsList As New List(Of String)

        ' Build HTML String
        HTMLText.Append("<html>")
        HTMLText.Append("<meta http-equiv=""content-type"" content=""text/html; charset=utf-8"">")

        ' Build Style Section
        LoadStyles(HTMLText)

        ' New Line to separate Body Start from Header
        HTMLText.Append(Environment.NewLine + "<body>" + Environment.NewLine)

        ' Start Table
        HTMLText.Append(HTMLTableStart() + Environment.NewLine)

        ' Add Table Header
        HTMLText.Append(HTMLHeader() + Environment.NewLine)

        ' Fill Table 
        PrevGroup = String.Empty
        PrevItem = String.Empty

        For Each Result As sResults In ResultList
            ' A heading row is written only when the group differs from the previous row's;
            ' PrevGroup starts empty, so the first non-empty group always gets a heading and an
            ' empty group never does.
            GroupText = CStr(IIf(Result.Group <> PrevGroup, Result.Group, String.Empty))

            ' A repeated item is blanked with a non-breaking space unless the group changed, e.g.
            ' rows (A,x), (A,x), (B,x) show x, blank, x.
            Dim ItemText As String = CStr(IIf(Result.Item <> PrevItem OrElse Result.Group <> PrevGroup, Result.Item, "&#160;"))
            ' A non-breaking space keeps an empty value cell from being blank in the markup.
            Dim ValueText As String = CStr(IIf(Not String.IsNullOrEmpty(Result.Result), Result.Result, "&#160;"))
            PrevGroup = Result.Group
            PrevItem = Result.Item

            ' CurrentStyle is not reset per row, so a value outside the five enum members keeps
            ' the previous row's style.
            Select Case Result.LimitCheckInfo
                Case eLimitCheckInfo.NotChecked
                    CurrentStyle = "normal"
                Case eLimitCheckInfo.NotCalculated
                    CurrentStyle = "skipped"
                Case eLimitCheckInfo.Passed
                    CurrentStyle = "passed"
                Case eLimitCheckInfo.Suspicious
                    CurrentStyle = "suspicious"
                Case eLimitCheckInfo.Failed
                    CurrentStyle = "failed"
            End Select

            If Not String.IsNullOrEmpty(GroupText) Then
                ' The anchor is named after the group, so a link can jump to the group's heading
                ' row.
                HTMLText.Append("<tr><td class=""header"" colspan=""3""><a class=""an"" name=""" & Result.Group & """>" & GroupText & "</a></td></tr>" & Environment.NewLine)
            End If

            HTMLText.Append("<tr>")
            ' The first column stays blank because the group name is shown only on its heading
            ' row.
            HTMLText.Append("<td class=""info"">&#160;</td>")
            HTMLText.Append("<td class=""info"">" & ItemText & "</td>")
            HTMLText.Append("<td class=""" & CurrentStyle & """>" & ValueText & "</td>")

            ' The row gets a marker like "2)" and a matching "2): text" entry is queued for the
            ' list printed after the table.
            If Not String.IsNullOrEmpty(Result.Annotations) Then
                HTMLText.Append("<td class=""annotation"">" & Annotation.ToString.Trim & ")</td>")
                AnnotationsList.Add(Annotation.ToString.Trim & "): " & Result.Annotations)
                Annotation += 1
            Else
                HTMLText.Append("<td class=""annotation"">&#160;</td>")
            End If

            HTMLText.Append("</tr>" & Environment.NewLine)
        Next

        ' End Table
        HTMLText.Append(HTMLTableEnd() + Environment.NewLine)

        ' List annotations below the measurement table
        For Each Annot As String In AnnotationsList
            ' Each annotation becomes its own paragraph, in the order the rows appeared.
            HTMLText.Append("<p>" + Annot + Environment.NewLine)
        Next

        HTMLText.Append("</body>" + Environment.NewLine)

        ' End HTML document
        HTMLText.Append("</html>")

        Return HTMLText.ToString
    End Function

    ''' <summary>
    ''' Appends the CSS rules to the caller's builder; the td class names here must match the
    ''' CurrentStyle values and cell classes written by GetReport.
    ''' </summary>
    Private Sub LoadStyles(ByRef HTMLText As StringBuilder)
        HTMLText.Append("<style type=""text/css"">")
        HTMLText.Append("table {font-size: 75%;}")
        HTMLText.Append("table {border-style:solid;}")
        HTMLText.Append("table {margin:0px;}")
        HTMLText.Append("th.info { border:1px solid black; background-color:#E0E0E0; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.header { font-weight:bold; border:1px solid black; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.info { border:1px solid black; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.normal { border:1px solid black; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.annotation { vertical-align:super; border:0px solid black; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.skipped { background-color:silver; border:1px solid black; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.passed { background-color:lime; border:1px solid black; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.suspicious { background-color:yellow; border:1px solid black; padding:2px; border-spacing:0px;}")
        HTMLText.Append("td.failed { background-color:red; border:1px solid black; padding:2px; border-spacing:0px;}")

        HTMLText.Append("</style>")
    End Sub

    ''' <summary>
    ''' Builds the opening table tag, spanning the full page width with a border, cell padding and
    ''' spacing.
    ''' </summary>
    Private Function HTMLTableStart() As String
        Dim tblstart As New StringBuilder

        tblstart.Append("<table ")
        tblstart.Append(HTMLAttrib("border", "1") & " ")
        tblstart.Append(HTMLAttrib("cellpadding", "2") & " ")
        tblstart.Append(HTMLAttrib("width", "100%") & " ")
        tblstart.Append(HTMLAttrib("cellspacing", "1") & ">")

        Return tblstart.ToString
    End Function

    Private Function HTMLTableEnd() As String
        Return "</table>"
    End Function

    ''' <summary>
    ''' Four header cells: the three configurable captions, plus an empty one above the annotation
    ''' marker column.
    ''' </summary>
    Private Function HTMLHeader() As String
        Dim hdr As New StringBuilder

        hdr.Append("<tr>")
        hdr.Append("<th class=""info"">" & CategoryName & "</th>") 'Group
        hdr.Append("<th class=""info"">" & ItemName & "</th>") 'Subgroup
        hdr.Append("<th class=""info"">" & ValueName & "</th>") ' Value
        hdr.Append("<th></th>") ' Annotations
        hdr.Append("</tr>")

        Return hdr.ToString
    End Function

    Private Function HTMLElement() As String
        Dim el As New StringBuilder

        el.Append("</tr>")

        Return el.ToString
    End Function

    ''' <summary>
    ''' Formats a number with the "0.00" pattern through StringOp.ValToString.Convert, trims it and
    ''' replaces the micro sign with a plain u.
    ''' </summary>
    Private Shared Function FormatValue(ByVal Val As Double) As String
        Return StringOp.ValToString.Convert(Val, String.Empty, "0.00", True, False, True).Trim.Replace("µ", "u")
    End Function

    ''' <summary>
    ''' Produces Name="Value", e.g. HTMLAttrib("border", "1") gives border="1"; the value is
    ''' inserted as given.
    ''' </summary>
    Private Shared Function HTMLAttrib(ByVal Name As String, ByVal Value As String) As String
        Dim sQUOTE As String = """"
        Return Name & "=" & sQUOTE & Value & sQUOTE
    End Function

End Class
End Namespace
