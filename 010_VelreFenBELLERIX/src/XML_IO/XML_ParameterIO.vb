' Loads measurement results from XML into a queryable store and offers helpers to write and read
' XML attributes and elements as text. cResultDB.LoadFromNode takes a parent node whose attributes
' apply to every child "R" result. It builds one cSingleResult per "R" child, which decodes the
' typed value, groups them by ID in MainDB and catalogues every distinct attribute value in
' AttributeList. FilterData narrows one ID's results by attribute conditions and keeps the
' survivors in MatchingResults, which GetMatchingResultDetails reads afterwards, so FilterData
' must run first. The XMLParameterIO module writes numbers through Str and Booleans as "1"/"0",
' and its readers parse the same forms back.
Imports System.Xml
Imports VelreFen.BELLERIX.StringOp
Imports VelreFen.BELLERIX.InstControl
Imports VelreFen.BELLERIX.Converter

Namespace XML_IO

''' <summary>
''' Repeated LoadFromNode calls add to the store; only Clear empties MainDB and AttributeList.
''' Several "R" nodes may share an ID, so each ID maps to a list kept in load order.
''' </summary>
Public Class cResultDB
    Inherits cTypeCodes
    ''' <summary>
    ''' FilterData passes a result only for these three values; any other mode lets nothing through.
    ''' </summary>
    Public Enum eFilterMode
        Disabled = 0
        ValueOnly = 1 'The specific attribute has to be equal to the given value
        ValueExcluded = 2 'The specific attribute has to be differet from the given value
    End Enum
    ''' <summary>
    ''' Written by FilterData and read by GetMatchingResultDetails; it stays Nothing until
    ''' FilterData gets past its Filters-is-Nothing check.
    ''' </summary>
    Private MatchingResults As List(Of cSingleResult)
    Private MainDB As New Dictionary(Of String, List(Of cSingleResult))
    ''' <summary>
    ''' For each attribute name, the distinct values seen across all loaded nodes, both global and
    ''' per-result; Contains compares with Equals, so equal strings are stored once.
    ''' </summary>
    Private AttributeList As New Dictionary(Of String, List(Of Object))
    ''' <summary>
    ''' A Nothing VariableID or FilterValue ends filtering: as the first condition it makes
    ''' FilterData return an empty array, later it drops that condition and every one after it.
    ''' </summary>
    Public Structure sFilterCondition
        Dim VariableID As String
        Dim FilterMode As eFilterMode
        Dim FilterValue As String
        Sub New(ByVal VariableID As String, ByVal FilterMode As eFilterMode, ByVal FilterValue As String)
            Me.VariableID = VariableID
            Me.FilterMode = FilterMode
            Me.FilterValue = FilterValue
        End Sub
    End Structure
    Public Sub New()
        AttributeList = New Dictionary(Of String, List(Of Object))
    End Sub
    Public Sub Clear()
        MainDB = New Dictionary(Of String, List(Of cSingleResult))
        AttributeList = New Dictionary(Of String, List(Of Object))
    End Sub
    ''' <summary>
    ''' Returns the stored list itself, so changes by the caller change the catalogue; an unknown ID
    ''' gives Nothing.
    ''' </summary>
    Public Function Attributes(ByVal ID As String) As List(Of Object)
        If AttributeList.ContainsKey(ID) = True Then
            Return AttributeList(ID)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Keys are copied into a new array, so the caller can keep it after later loads.
    ''' </summary>
    Public ReadOnly Property AvailableAttributes() As String()
        Get
            Dim MySearchResult As New List(Of String)
            For Each S As String In AttributeList.Keys
                MySearchResult.Add(S)
            Next
            Return MySearchResult.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Returns the stored list or Nothing for an unknown ID; FilterData substitutes an empty list
    ''' for the Nothing case.
    ''' </summary>
    Public Function Results(ByVal ID As String) As List(Of cSingleResult)
        If MainDB.ContainsKey(ID) = True Then
            Return MainDB(ID)
        Else
            Return Nothing
        End If
    End Function
    Public ReadOnly Property AvailableResults() As String()
        Get
            Dim MySearchResult As New List(Of String)
            For Each S As String In MainDB.Keys
                MySearchResult.Add(S)
            Next
            Return MySearchResult.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Always returns True; failures surface as exceptions instead, for example an "R" child
    ''' lacking the ItemNameID attribute makes Attributes(ItemNameID) Nothing and .Value throw.
    ''' Children with another local name are skipped.
    ''' </summary>
    Public Function LoadFromNode(ByRef Node As XmlNode) As Boolean
        'Get all Attributes
        Dim GlobalAttributes As New Dictionary(Of String, Object)
        'GetSingleAttributes
        For Each Attribute As Xml.XmlAttribute In Node.Attributes
            AddAttributeToDB(Attribute.Name, Attribute.Value)
            GlobalAttributes.Add(Attribute.Name, Attribute.Value)
        Next
        'Process all Results
        For Each MyChildNode As XmlNode In Node.ChildNodes
            If MyChildNode.LocalName = "R" Then
                Dim ResultID As String = MyChildNode.Attributes(ItemNameID).Value
                If MainDB.ContainsKey(ResultID) = False Then
                    MainDB.Add(ResultID, New List(Of cSingleResult))
                End If

                Dim SingleResultAttributeList As Dictionary(Of String, Object)
                ' A fresh copy per result, so overrides below stay with this result and never
                ' reach GlobalAttributes or sibling results.
                SingleResultAttributeList = New Dictionary(Of String, Object)(GlobalAttributes)
                For Each Attribute As Xml.XmlAttribute In MyChildNode.Attributes
                    ' The ID, type, dimensions and value attributes are consumed by cSingleResult,
                    ' so they are neither catalogued nor stored as result attributes.
                    Select Case Attribute.LocalName
                        Case ItemNameID
                        Case "T"
                        Case TypeDimensionsID
                        Case "V"
                        Case Else
                            AddAttributeToDB(Attribute.Name, Attribute.Value)
                            ' For an unprefixed attribute Name and LocalName are equal, so a child
                            ' value replaces the global one: global Freq="1" with child Freq="2"
                            ' leaves "2" in this result.
                            If SingleResultAttributeList.ContainsKey(Attribute.Name) = True Then
                                SingleResultAttributeList.Remove(Attribute.Name)
                            End If
                            SingleResultAttributeList(Attribute.LocalName) = Attribute.Value
                    End Select
                Next
                ' The constructor discards LoadFromXML's return value, so an unsupported type
                ' still adds a result whose Value is Nothing; FilterData and
                ' GetMatchingResultDetails skip such values.
                MainDB(ResultID).Add(New cSingleResult(MyChildNode, SingleResultAttributeList))
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Filters are combined with AND: the first narrows Results(AspectToAnalyze), each later one
    ''' narrows the previous matches. The output is flattened: a scalar gives one number and a
    ''' Single() or Double() array gives all its elements. For example, matches holding 2.5 and
    ''' {1, 2, 3} give {2.5, 1, 2, 3}. An ID without results gives an empty array.
    ''' </summary>
    Public Function FilterData(ByVal AspectToAnalyze As String, ByVal Filters() As sFilterCondition) As Double()
        Dim SatisfiesFilter As Boolean
        Dim MyFilterID As String
        Dim MyFilterValue As String
        Dim MyFilterMode As eFilterMode
        Dim MySearchResult As New List(Of Double)
        Dim FilterLoop As Integer = 0
        ' Returns before MatchingResults is touched, so the previous matches survive. Callers must
        ' pass at least one condition, because a zero-length array makes Filters(0) throw.
        If IsNothing(Filters) = True Then
            Return (New Double(-1) {})
        End If
        ' Reset before the checks below, so an early return at a Nothing first ID or value leaves
        ' MatchingResults empty.
        MatchingResults = New List(Of cSingleResult)
        MyFilterID = Filters(0).VariableID
        If IsNothing(MyFilterID) = True Then
            Return (New Double(-1) {})
        End If
        MyFilterValue = Filters(0).FilterValue
        If IsNothing(MyFilterValue) = True Then
            Return (New Double(-1) {})
        End If
        MyFilterMode = Filters(0).FilterMode
        For Each MyResult As cSingleResult In If(Results(AspectToAnalyze), New List(Of cSingleResult))
            SatisfiesFilter = False
            Select Case MyFilterMode
                Case eFilterMode.ValueOnly
                    ' A missing attribute gives Nothing, and VB string comparison treats Nothing
                    ' as equal to "", so ValueOnly with FilterValue "" matches results lacking the
                    ' attribute and ValueExcluded with "x" accepts them.
                    If CStr(MyResult.Attribute(MyFilterID)) = MyFilterValue Then
                        SatisfiesFilter = True
                    End If
                Case eFilterMode.ValueExcluded
                    If CStr(MyResult.Attribute(MyFilterID)) <> MyFilterValue Then
                        SatisfiesFilter = True
                    End If
                Case eFilterMode.Disabled
                    SatisfiesFilter = True
            End Select
            If SatisfiesFilter = True Then
                MatchingResults.Add(MyResult)
            End If
        Next
        'Filter other conditions
        Dim MyTempResult As New List(Of cSingleResult)
        If Filters.Length > 1 Then
            ' Each later condition is tested against the survivors of the previous ones; a Nothing
            ' ID or value at a position stops here and keeps the matches found so far.
            For FilterLoop = 1 To CInt(Filters.GetUpperBound(0))
                MyFilterID = Filters(FilterLoop).VariableID
                If IsNothing(MyFilterID) = True Then
                    Exit For
                End If
                MyFilterValue = Filters(FilterLoop).FilterValue
                If IsNothing(MyFilterValue) = True Then
                    Exit For
                End If
                MyFilterMode = Filters(FilterLoop).FilterMode
                For Each MyResult As cSingleResult In MatchingResults
                    Select Case MyFilterMode
                        Case eFilterMode.ValueOnly
                            If CStr(MyResult.Attribute(MyFilterID)) = MyFilterValue Then
                                MyTempResult.Add(MyResult)
                            End If
                        Case eFilterMode.ValueExcluded
                            If CStr(MyResult.Attribute(MyFilterID)) <> MyFilterValue Then
                                MyTempResult.Add(MyResult)
                            End If
                        Case eFilterMode.Disabled
                            MyTempResult.Add(MyResult)
                    End Select
                Next
                ' Copied before Clear, since assigning MyTempResult itself would let the Clear
                ' empty MatchingResults too.
                MatchingResults = New List(Of cSingleResult)(MyTempResult)
                MyTempResult.Clear()
            Next
        End If
        'For all results matching the given filter conditions, get the corresponding value
        Dim MyObject As Object
        ' Values come out in match order. A String value ("S" type) goes through CDbl, so numeric
        ' text converts and other text throws InvalidCastException.
        For Each MyResult As cSingleResult In MatchingResults
            MyObject = MyResult.Value
            If IsNothing(MyObject) = False Then
                If MyObject.GetType.IsArray = False Then
                    MySearchResult.Add(CDbl(MyObject))
                Else
                    For Each Element As Object In CType(MyObject, Array)
                        MySearchResult.Add(CDbl(Element))
                    Next
                End If
            End If
        Next
        Return MySearchResult.ToArray
    End Function

    ''' <summary>
    ''' Walks MatchingResults and adds up value counts (1 for a scalar, the length for an array, 0
    ''' for Nothing) until the running count passes the 0-based Idx. It then returns the result
    ''' holding value Idx.
    ''' </summary>
    Public Function GetMatchingResultDetails(ByVal Idx As Integer) As cSingleResult
        If IsNothing(MatchingResults) = True Then
            Return Nothing
        End If
        If Idx < 0 Then
            Return Nothing
        End If
        ' Example with matches valued 2.5, {1, 2, 3} and 7: Idx 0 stops at the first (count 1),
        ' Idx 2 at the second (count 4), Idx 4 at the third (count 5). Results whose Value is
        ' Nothing add 0 and are never returned. An Idx at or past the total count runs
        ' ResultIterator off the end and MatchingResults(ResultIterator) throws.
        Dim ResultIterator As Integer = -1
        Dim MyIdx As Integer = 0
        Do
            ResultIterator += 1
            With MatchingResults(ResultIterator)
                If IsNothing(.Value) = False Then
                    If .Value.GetType.IsArray = False Then
                        MyIdx += 1
                    Else
                        MyIdx += CType(.Value, Array).Length
                    End If
                End If
            End With
        Loop Until MyIdx > Idx
        Return MatchingResults(ResultIterator)
    End Function
    ''' <summary>
    ''' Registers Value under ID once; a repeated value for the same ID is ignored, so lists hold
    ''' distinct values in first-seen order.
    ''' </summary>
    Private Sub AddAttributeToDB(ByVal ID As String, ByVal Value As Object)
        If AttributeList.ContainsKey(ID) = False Then
            AttributeList.Add(ID, New List(Of Object))
        End If
        If AttributeList(ID).Contains(Value) = False Then
            AttributeList(ID).Add(Value)
        End If
    End Sub
End Class
''' <summary>
''' One result decoded from an "R" node: its typed Value plus the merged attribute dictionary that
''' cResultDB built for it.
''' </summary>
Public Class cSingleResult
    Inherits cTypeCodes
    Private MyAttributes As New Dictionary(Of String, Object)
    Private MyValue As Object = Nothing
    Public ReadOnly Property Attributes() As Dictionary(Of String, Object)
        Get
            Return MyAttributes
        End Get
    End Property
    ''' <summary>
    ''' Default property, so r("Freq") works; a missing key gives Nothing instead of throwing, which
    ''' FilterData's comparisons rely on.
    ''' </summary>
    Default Public ReadOnly Property Attribute(ByVal ID As String) As Object
        Get
            If MyAttributes.ContainsKey(ID) Then
                Return MyAttributes(ID)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' A String, a boxed Short, Integer, Long, Single or Double, a Single() or Double() array, or Nothing
    ''' when the type is not supported.
    ''' </summary>
    Public ReadOnly Property Value() As Object
        Get
            Return MyValue
        End Get
    End Property
    Public Sub New(ByRef Node As XmlNode, ByRef Attributes As Dictionary(Of String, Object))
        LoadFromXML(Node, Attributes)
    End Sub
    ''' <summary>
    ''' "T" selects the type: S String (plain text), s Int16, i Int32, l Int64, f Single, d Double. "V" is Base64 of the
    ''' raw bytes in BitConverter's machine byte order. Returns False for an unsupported type or
    ''' dimension count and leaves Value as Nothing. A missing "T" or "V" throws.
    ''' </summary>
    Public Function LoadFromXML(ByRef Node As XmlNode, ByVal Attributes As Dictionary(Of String, Object)) As Boolean
        Dim Base64Value As String
        Dim MyBytes() As Byte
        Dim MyTypeDimsNode As XmlNode
        Dim ItemType As String
        Dim TypeDimensions() As Integer
        ItemType = Node.Attributes("T").InnerText
        TypeDimensions = (New Integer(-1) {})
        ' Cleared and the attributes assigned before the type switch, so a False return keeps the
        ' new attributes with Value Nothing.
        MyValue = Nothing
        MyAttributes = Attributes

        ' The number of entries in TypeDimensions, not their values, picks the case below: none
        ' for a scalar, one for a 1-D array, more is rejected.
        MyTypeDimsNode = Node.Attributes.GetNamedItem(TypeDimensionsID)
        If IsNothing(MyTypeDimsNode) = False Then
            TypeDimensions = StringToVal.SplitToInteger(MyTypeDimsNode.InnerText, ".")
        End If
        Select Case ItemType
            Case "S"
                ' Text is taken as is, without Base64, and the dimensions are not checked.
                MyValue = Node.Attributes("V").InnerText
            Case "s"
                Select Case TypeDimensions.Length
                    Case 0
                        Base64Value = Node.Attributes("V").InnerText
                        MyBytes = Convert.FromBase64String(Base64Value)
                        ' BitConverter reads from offset 0: bytes past the type size are ignored
                        ' and too few bytes throw, so a one-byte payload fails here.
                        MyValue = BitConverter.ToInt16(MyBytes, 0)
                    Case Else
                        Return False
                End Select

            Case "i"
                Select Case TypeDimensions.Length
                    Case 0
                        Base64Value = Node.Attributes("V").InnerText
                        MyBytes = Convert.FromBase64String(Base64Value)
                        MyValue = BitConverter.ToInt32(MyBytes, 0)
                    Case Else
                        Return False
                End Select

            Case "l"
                Select Case TypeDimensions.Length
                    Case 0
                        Base64Value = Node.Attributes("V").InnerText
                        MyBytes = Convert.FromBase64String(Base64Value)
                        MyValue = BitConverter.ToInt64(MyBytes, 0)
                    Case Else
                        Return False
                End Select

            Case "f"
                Select Case TypeDimensions.Length
                    Case 0
                        Base64Value = Node.Attributes("V").InnerText
                        MyBytes = Convert.FromBase64String(Base64Value)
                        MyValue = BitConverter.ToSingle(MyBytes, 0)
                    Case 1
                        Base64Value = Node.Attributes("V").InnerText
                        MyBytes = Convert.FromBase64String(Base64Value)
                        ' Only Single and Double support one dimension; the dimension value itself
                        ' is not passed on, only the decoded bytes.
                        MyValue = BitLevelConverter.BytesToArrayOfSingle(MyBytes)
                    Case Else
                        Return False
                End Select

            Case "d"
                Select Case TypeDimensions.Length
                    Case 0
                        Base64Value = Node.Attributes("V").InnerText
                        MyBytes = Convert.FromBase64String(Base64Value)
                        MyValue = BitConverter.ToDouble(MyBytes, 0)
                    Case 1
                        Base64Value = Node.Attributes("V").InnerText
                        MyBytes = Convert.FromBase64String(Base64Value)
                        MyValue = BitLevelConverter.BytesToArrayOfDouble(MyBytes)
                    Case Else
                        Return False
                End Select

            Case Else
                Return False
        End Select
        Return True
    End Function
End Class
''' <summary>
''' The writers that take a Node create items through Node.OwnerDocument, so Node must already
''' belong to a document.
''' </summary>
Public Module XMLParameterIO
    Public Function CreateRootNode(ByRef Document As XmlDocument, ByVal Name As String) As XmlNode
        ' An XmlDocument accepts one root element, so calling this when a root already exists
        ' throws.
        Return Document.AppendChild(Document.CreateNode(Xml.XmlNodeType.Element, Name, String.Empty))
    End Function
    Public Function GetRootNode(ByRef Document As XmlDocument, ByVal Name As String) As XmlNode
        Try
            ' Name is an XPath expression; no match gives Nothing and an invalid expression is
            ' caught and also gives Nothing.
            Return Document.SelectSingleNode(Name)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function AppendAttribute(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Boolean) As XmlNode
        ' Booleans are stored as "1" or "0", the forms the Boolean readers below expect: just "1"
        ' reads back as True.
        Return AppendAttribute(Node, Name, Str(IIf(Value = True, "1", "0")).Trim)
    End Function
    Public Function AppendAttribute(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Byte) As XmlNode
        ' Str uses a period as decimal separator whatever the culture and pads non-negative
        ' numbers with a leading space, which Trim removes: 5 becomes " 5" and then "5".
        Return AppendAttribute(Node, Name, Str(Value).Trim)
    End Function
    Public Function AppendAttribute(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Short) As XmlNode
        Return AppendAttribute(Node, Name, Str(Value).Trim)
    End Function
    Public Function AppendAttribute(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Integer) As XmlNode
        Return AppendAttribute(Node, Name, Str(Value).Trim)
    End Function
    ''' <summary>
    ''' Returns the attribute, not Node. XmlAttributeCollection.Append replaces an existing
    ''' attribute of the same name, so writing twice keeps the last value.
    ''' </summary>
    Public Function AppendAttribute(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As String) As XmlNode
        Dim MyAttr As Xml.XmlAttribute
        MyAttr = Node.OwnerDocument.CreateAttribute(Name)
        MyAttr.Value = Value
        Node.Attributes.Append(MyAttr)
        Return MyAttr
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Boolean) As XmlNode
        Return AppendNode(Node, Name, Str(IIf(Value = True, "1", "0")).Trim)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Byte) As XmlNode
        Return AppendNode(Node, Name, Str(Value).Trim)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Short) As XmlNode
        Return AppendNode(Node, Name, Str(Value).Trim)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Integer) As XmlNode
        Return AppendNode(Node, Name, Str(Value).Trim)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Single) As XmlNode
        Return AppendNode(Node, Name, Str(Value).Trim)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As Double) As XmlNode
        Return AppendNode(Node, Name, Str(Value).Trim)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As TimeSpan) As XmlNode
        ' Stored as total milliseconds, so 1.5 seconds is written as "1500".
        Return AppendNode(Node, Name, Str(Value.TotalMilliseconds).Trim)
    End Function
    ''' <summary>
    ''' Writes a wrapper element named Name holding one child also named Name per string: Name
    ''' "Item" with {"a", "b"} gives an Item element holding two Item children with texts a and b,
    ''' the layout the String() GetNode reads back.
    ''' </summary>
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value() As String) As XmlNode
        Dim MyNode As XmlNode
        MyNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, Name, String.Empty)
        For Each Str As String In Value
            AppendNode(MyNode, Name, Str)
        Next
        Return Node.AppendChild(MyNode)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As String) As XmlNode
        Return AppendNode(Node, Name, Value, Nothing)
    End Function
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String) As XmlNode
        Dim MyNewNode As XmlNode
        MyNewNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, Name, String.Empty)
        Return Node.AppendChild(MyNewNode)
    End Function
    ''' <summary>
    ''' The comment node is put first inside the new element, ahead of its text; a Nothing or empty
    ''' comment is left out. The new element is returned, not Node.
    ''' </summary>
    Public Function AppendNode(ByRef Node As XmlNode, ByVal Name As String, ByVal Value As String, ByVal Comment As String) As XmlNode
        Dim MyNewNode As XmlNode
        MyNewNode = Node.OwnerDocument.CreateNode(XmlNodeType.Element, Name, String.Empty)
        MyNewNode.InnerText = Value
        If IsNothing(Comment) = False Then
            If Comment.Length > 0 Then
                MyNewNode.PrependChild(Node.OwnerDocument.CreateComment(Comment))
            End If
        End If
        Node.AppendChild(MyNewNode)
        Return MyNewNode
    End Function
    Public Function GetAttribute(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Boolean) As Boolean
        Dim TempVal As String = Nothing
        Try
            If GetAttribute(Node, Name, TempVal) = False Then Return (False)
            ' Only "1" is True; any other text, such as "true", reads as False. On a missing
            ' attribute Value keeps its previous content.
            Value = CBool(IIf(TempVal = "1", True, False))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function GetAttribute(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Byte) As Boolean
        Dim TempVal As String = Nothing
        Try
            If GetAttribute(Node, Name, TempVal) = False Then Return (False)
            ' Non-numeric or out-of-range text makes CByte throw, which is caught: "300" returns
            ' False and leaves Value unchanged.
            Value = CByte(TempVal)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function GetAttribute(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Short) As Boolean
        Dim TempVal As String = Nothing
        Try
            If GetAttribute(Node, Name, TempVal) = False Then Return (False)
            Value = CShort(TempVal)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function GetAttribute(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Integer) As Boolean
        Dim TempVal As String = Nothing
        Try
            If GetAttribute(Node, Name, TempVal) = False Then Return (False)
            Value = CInt(TempVal)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function GetAttribute(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As String) As Boolean
        Try
            ' A missing attribute makes Node.Attributes(Name) Nothing, so .Value throws and the
            ' catch returns False with Value unchanged.
            Value = Node.Attributes(Name).Value
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gives False, 0 or Nothing when the attribute is missing or unparsable, so a stored zero
    ''' cannot be told from a missing one.
    ''' </summary>
    Public Function GetAttributeBoolean(ByRef Node As XmlNode, ByVal Name As String) As Boolean
        Dim MyVal As Boolean
        GetAttribute(Node, Name, MyVal)
        Return MyVal
    End Function
    Public Function GetAttributeByte(ByRef Node As XmlNode, ByVal Name As String) As Byte
        Dim MyVal As Byte
        GetAttribute(Node, Name, MyVal)
        Return MyVal
    End Function
    Public Function GetAttributeShort(ByRef Node As XmlNode, ByVal Name As String) As Short
        Dim MyVal As Short
        GetAttribute(Node, Name, MyVal)
        Return MyVal
    End Function
    Public Function GetAttributeInteger(ByRef Node As XmlNode, ByVal Name As String) As Integer
        Dim MyVal As Integer
        GetAttribute(Node, Name, MyVal)
        Return MyVal
    End Function
    Public Function GetAttributeString(ByRef Node As XmlNode, ByVal Name As String) As String
        Dim MyVal As String = Nothing
        GetAttribute(Node, Name, MyVal)
        Return MyVal
    End Function
    Public Function GetNode(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Boolean) As Boolean
        Dim MyVal As String = String.Empty
        Dim MyReturnVal As Boolean = GetNode(Node, Name, MyVal)
        If MyReturnVal = True Then
            ' Same rule as the attribute reader: only "1" gives True.
            If MyVal = "1" Then
                Value = True
            Else
                Value = False
            End If
        End If
        Return MyReturnVal
    End Function
    Public Function GetNode(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Byte) As Boolean
        Dim MyVal As String = String.Empty
        Dim MyReturnVal As Boolean = GetNode(Node, Name, MyVal)
        If MyReturnVal = True Then
            ' No Try here, so unparsable text throws to the caller, unlike the GetAttribute
            ' overloads; a missing node returns False with Value unchanged.
            Value = CByte(MyVal)
        End If
        Return MyReturnVal
    End Function
    Public Function GetNode(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Short) As Boolean
        Dim MyVal As String = String.Empty
        Dim MyReturnVal As Boolean = GetNode(Node, Name, MyVal)
        If MyReturnVal = True Then
            Value = CShort(MyVal)
        End If
        Return MyReturnVal
    End Function
    Public Function GetNode(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As Integer) As Boolean
        Dim MyVal As String = String.Empty
        Dim MyReturnVal As Boolean = GetNode(Node, Name, MyVal)
        If MyReturnVal = True Then
            Value = CInt(MyVal)
        End If
        Return MyReturnVal
    End Function
    ''' <summary>
    ''' Returns True even when the wrapper element is missing, giving an empty array. Only children
    ''' named Name inside the first wrapper match are read.
    ''' </summary>
    Public Function GetNode(ByRef Node As XmlNode, ByVal Name As String, ByRef Value() As String) As Boolean
        Dim MyNode As XmlNode = Node.SelectSingleNode(Name)
        Dim MyList As New List(Of String)
        If IsNothing(MyNode) = False Then
            For Each SubNode As XmlNode In MyNode.SelectNodes(Name)
                MyList.Add(SubNode.InnerText)
            Next
        End If
        Value = MyList.ToArray
        Return True
    End Function
    Public Function GetNode(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As String) As Boolean
        Try
            ' A missing node makes SelectSingleNode return Nothing and .InnerText throw; unlike
            ' GetAttribute, Value is then overwritten with String.Empty.
            Value = Node.SelectSingleNode(Name).InnerText
            Return True
        Catch ex As Exception
            Value = String.Empty
            Return False
        End Try
    End Function
    Public Function GetNode(ByRef Node As XmlNode, ByVal Name As String, ByRef Value As eVI_DebugMode) As Boolean
        Dim MyVal As String = String.Empty
        Dim MyReturnVal As Boolean = GetNode(Node, Name, MyVal)
        If MyReturnVal = True Then
            ' The text must be a number from 0 to 255, otherwise CByte throws to the caller; it is
            ' cast to eVI_DebugMode without checking that the number is a defined member.
            Value = CType(CByte(MyVal), eVI_DebugMode)
        End If
        Return MyReturnVal
    End Function
    Public Function InsertBefore(ByRef Node As XmlNode, ByVal Name As String) As XmlNode
        Dim MyNewNode As XmlNode
        MyNewNode = Node.OwnerDocument.CreateNode(Xml.XmlNodeType.Element, Name, String.Empty)
        ' Adds the new element as the sibling just before Node, so Node needs a parent.
        Return Node.ParentNode.InsertBefore(MyNewNode, Node)
    End Function
    Public Function GetNodeString(ByRef Node As XmlNode, ByVal Name As String) As String
        Return GetNodeString(Node, Name, String.Empty)
    End Function
    Public Function GetNodeString(ByRef Node As XmlNode, ByVal Name As String, ByVal DefaultValue As String) As String
        Dim MyValue As String = DefaultValue
        ' GetNode empties MyValue on no match, so the default is put back then.
        If Not GetNode(Node, Name, MyValue) Then MyValue = DefaultValue
        Return MyValue
    End Function
End Module
End Namespace
