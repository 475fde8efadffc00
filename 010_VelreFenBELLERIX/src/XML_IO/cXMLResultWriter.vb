Imports System.Xml
Imports System.IO
Namespace XML_IO

    ''' <summary>
    ''' Builds one result report in memory as a root element holding description extensions and
    ''' atoms ("A"), each atom holding results ("R"). Call AddAtom before AddResult or DescribeAtom,
    ''' and AddResult before DescribeResult, because these write to whatever atom or result was
    ''' created last.
    ''' </summary>
    Public Class cXMLResultWriter : Inherits cTypeCodes

        'Previous versions loaded and saved XMLDocuments using different enodings. this has to be set consitently here
        ''' <summary>
        ''' Used binary conversion style (default FormattingOptions.None)
        ''' </summary>
        ''' <remarks></remarks>
        Const Base64Format As System.Base64FormattingOptions = Base64FormattingOptions.None

#Region " XML base members "
        '  --------------------- Private part -----------------------------
        Private XMLDoc As XmlDocument

        ''' <summary>
        ''' AtomNode and ResultNode point at the most recently added atom and result. Each AddAtom
        ''' or AddResult moves them. Before the first AddAtom, AtomNode is Nothing, so every
        ''' AddResult throws inside its Try and returns False.
        ''' </summary>
        Private RootNode, AtomNode, ResultNode As XmlNode

        '  --------------------- Public part -----------------------------
        ''' <summary>
        ''' Creates a new instance of cXMLResultWriter
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()
            XMLDoc = New XmlDocument

            Try
                ' If this fails, RootNode stays Nothing and every later call fails quietly or
                ' returns False.
                RootNode = XMLDoc.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, RootNodeName, ""))
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Add Tags to the document (e.g. Descriptions)
        ''' </summary>
        ''' <param name="Tag">Tag name (e.g. "Description")</param>
        ''' <param name="Text">Tag content</param>
        ''' <remarks></remarks>
        Public Sub DescribeDocument(ByVal Tag As String, ByVal Text As String)
            Try
                NewAttrib(RootNode, Tag, Text)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Adds a description extension node to the file root
        ''' </summary>
        ''' <param name="DescriptionID">ID to be used as unit description</param>
        ''' <param name="Description">The name (e.g. "Frequency")</param>
        ''' <param name="Unit">Unit Name (e.g. "Hz")</param>
        ''' <remarks></remarks>
        Public Sub ExtendDescription(ByVal DescriptionID As String, _
        ByVal Description As String, ByVal Unit As String)

            Dim newChild As XmlNode

            Try
                ' Extensions are root children mixed in with atoms, in call order.
                newChild = RootNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, DescriptionExtensionID, String.Empty))
                NewAttrib(newChild, ItemNameID, DescriptionID)
                NewAttrib(newChild, "Description", Description)
                NewAttrib(newChild, "Unit", Unit)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Add a new result atom (A) to the document
        ''' </summary>
        ''' <param name="ID">An ID string. This string is used to refer the atom</param>
        ''' <remarks></remarks>
        Public Sub AddAtom(ByVal ID As String)
            Try
                AtomNode = RootNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "A", String.Empty))
                NewAttrib(AtomNode, ItemNameID, ID)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Add Tags to the current result atom (e.g. Descriptions)
        ''' </summary>
        ''' <param name="Tag">Tag name (e.g. "Description")</param>
        ''' <param name="Text">Tag content</param>
        ''' <remarks></remarks>
        Public Sub DescribeAtom(ByVal Tag As String, ByVal Text As String)
            Try
                NewAttrib(AtomNode, Tag, Text)
            Catch ex As Exception

            End Try
        End Sub

        ' ----------------------------- Public part: adding results ------------------------------
        ' supported types ( complex* removed for .net)
        '  *Bool, *Str, *Double, *Long, *Real, *DArr, *RArr, *RArrArr, *CounterList, *Statistics, *CArr, *CArrArr
        ''' <summary>
        ''' Add a new result with type code S (text) to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value As String) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "S")
                ' Text values are stored as plain text, not base64.
                NewAttrib(ResultNode, "V", Value)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code s to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value As Short) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "s")
                NewAttrib(ResultNode, "V", Convert.ToBase64String(BitConverter.GetBytes(Value), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code i to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value As Integer) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "i")
                ' BitConverter uses the machine byte order. On a little-endian machine the value 1
                ' becomes bytes 01 00 00 00, which is stored as "AQAAAA==". A reader must decode
                ' with the same width and byte order.
                NewAttrib(ResultNode, "V", Convert.ToBase64String(BitConverter.GetBytes(Value), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code l to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value As Int64) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "l")
                NewAttrib(ResultNode, "V", Convert.ToBase64String(BitConverter.GetBytes(Value), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code f to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value As Single) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "f")
                NewAttrib(ResultNode, "V", Convert.ToBase64String(BitConverter.GetBytes(Value), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code d to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value As Double) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "d")
                NewAttrib(ResultNode, "V", Convert.ToBase64String(BitConverter.GetBytes(Value), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code f to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value() As Single) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "f")
                ' The element count is stored next to the data so a reader can size the array
                ' without decoding it first, e.g. 3 values give "3". A Nothing array throws here
                ' after the R node was already appended, so a partial node with only ID and T
                ' stays in the document.
                NewAttrib(ResultNode, TypeDimensionsID, Value.Length.ToString.Trim)
                NewAttrib(ResultNode, "V", Convert.ToBase64String(Converter.BitLevelConverter.ArrayToBytes(Value), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code d to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value() As Double) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "d")
                NewAttrib(ResultNode, TypeDimensionsID, Value.Length.ToString.Trim)
                NewAttrib(ResultNode, "V", Convert.ToBase64String(Converter.BitLevelConverter.ArrayToBytes(Value), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code f to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value()() As Single) As Boolean
            Try
                Dim i As Integer
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "f")
                ' Dimensions are written as "rows.cols", with cols taken from row 0 only, e.g. 2
                ' rows of 3 give "2.3". An empty outer array fails on Value(0) and returns False,
                ' leaving a partial R node behind.
                NewAttrib(ResultNode, TypeDimensionsID, (Value.GetUpperBound(0) + 1).ToString.Trim & "." & Value(0).Length.ToString.Trim)
                For i = 0 To Value.GetUpperBound(0)
                    ' Each row goes into its own attribute named with its index and its own
                    ' length, e.g. "V0.3" and "V1.3". That way rows of different length keep their
                    ' size, and each name is still a valid XML name.
                    NewAttrib(ResultNode, "V" & i.ToString.Trim & "." & Value(i).Length.ToString.Trim, Convert.ToBase64String(Converter.BitLevelConverter.ArrayToBytes(Value(i)), Base64Format))
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code d to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value()() As Double) As Boolean
            Try
                Dim i As Integer
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", "d")
                NewAttrib(ResultNode, TypeDimensionsID, (Value.GetUpperBound(0) + 1).ToString.Trim & "." & Value(0).Length.ToString.Trim)
                For i = 0 To Value.GetUpperBound(0)
                    NewAttrib(ResultNode, "V" & i.ToString.Trim & "." & Value(i).Length.ToString.Trim, Convert.ToBase64String(Converter.BitLevelConverter.ArrayToBytes(Value(i)), Base64Format))
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add a new result with type code ST to the current result atom
        ''' </summary>
        ''' <param name="ID">ID to refer the new result</param>
        ''' <param name="Value">Result value of class Statistic</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function AddResult(ByVal ID As String, ByVal Value As Math.Statistics.cSingleValueStatistics) As Boolean
            Try
                ResultNode = AtomNode.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "R", String.Empty))
                NewAttrib(ResultNode, ItemNameID, ID)
                NewAttrib(ResultNode, "T", TypeCodeStatistics)
                ' The statistics are stored as five separate attributes. Each one is decoded with
                ' the type of the matching cSingleValueStatistics member, so changing a member
                ' type changes the stored byte width.
                NewAttrib(ResultNode, "V.Count", Convert.ToBase64String(BitConverter.GetBytes(Value.ValueCount), Base64Format))
                NewAttrib(ResultNode, "V.Max", Convert.ToBase64String(BitConverter.GetBytes(Value.Maximum), Base64Format))
                NewAttrib(ResultNode, "V.Min", Convert.ToBase64String(BitConverter.GetBytes(Value.Minimum), Base64Format))
                NewAttrib(ResultNode, "V.Mean", Convert.ToBase64String(BitConverter.GetBytes(Value.Mean), Base64Format))
                NewAttrib(ResultNode, "V.Sigma", Convert.ToBase64String(BitConverter.GetBytes(Value.Sigma), Base64Format))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Add Tags to the current result (e.g. Unit)
        ''' </summary>
        ''' <param name="Tag">Tag name (e.g. "Unit")</param>
        ''' <param name="Text">Tag context</param>
        ''' <remarks></remarks>
        Public Sub DescribeResult(ByVal Tag As String, ByVal Text As String)
            Try
                NewAttrib(ResultNode, Tag, Text)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Add Tags to the current result (e.g. Unit)
        ''' </summary>
        ''' <param name="Tag">Tag name (e.g. "Unit")</param>
        ''' <param name="Value">Tag context</param>
        ''' <remarks></remarks>
        Public Sub DescribeResult(ByVal Tag As String, ByVal Value As Double)
            Try
                ' The number is stored as formatted text, unlike result values, which are base64.
                NewAttrib(ResultNode, Tag, StringOp.ValToString.SCPINum(Value))
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Create a new Attribute
        ''' </summary>
        ''' <param name="Node"></param>
        ''' <param name="Name">Attribute Name</param>
        ''' <param name="Val">Attribute value</param>
        ''' <remarks></remarks>
        Private Sub NewAttrib(ByRef Node As XmlNode, ByRef Name As String, ByRef Val As String)
            Dim attrib As XmlAttribute

            ' The tag becomes the attribute name, so CreateAttribute throws if it is not a valid
            ' XML name (e.g. it contains a space). The public Describe methods then silently drop
            ' that attribute.
            attrib = XMLDoc.CreateAttribute(Name)
            attrib.Value = Val
            ' SetNamedItem replaces an attribute of the same name, so describing the same tag
            ' twice keeps only the last text.
            Node.Attributes.SetNamedItem(attrib)
        End Sub

        ''' <summary>
        ''' Load an existing XML result document
        ''' </summary>
        ''' <param name="FileName">Complete file name</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function LoadReport(ByVal FileName As String) As Boolean
            ' A missing file returns False and leaves the current document untouched.
            If IO.File.Exists(FileName) Then
                Try
                    XMLDoc.Load(FileName)
                    RootNode = XMLDoc.DocumentElement
                    AtomNode = Nothing
                    ResultNode = Nothing
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Saves a XML resultreport to the given directory
        ''' </summary>
        ''' <param name="Directory">Directory</param>
        ''' <param name="FileName">Target file name</param>
        ''' <param name="OverwriteExisting">True, if existing files should be overwritten</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function SaveReport(ByVal Directory As String, ByVal FileName As String, ByVal OverwriteExisting As Boolean) As Boolean
            ' An empty name produces a generated name ending in ".XMLResults". A Nothing name
            ' throws here, outside the Try, and the exception reaches the caller.
            If FileName.Length = 0 Then
                FileName = Utility.SpecialValues.DateToFileName & ".XMLResults"
            End If
            If IO.File.Exists(Directory & "\" & FileName) Then
                If OverwriteExisting Then
                    ' The delete runs outside the Try, so a locked or read-only file throws to the
                    ' caller instead of returning False.
                    IO.File.Delete(Directory & "\" & FileName)
                Else
                    Return False
                End If
            End If
            Try
                XMLDoc.Save(Directory & "\" & FileName)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Creates a new XML Resultreport in HTML format
        ''' </summary>
        ''' <param name="XSLTFile">Stylesheet file (complete path)</param>
        ''' <param name="TargetFile">Report File (complete path)</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Public Function CreateReport(ByVal XSLTFile As String, ByVal TargetFile As String, Optional ByVal ShowReport As Boolean = True) As Boolean

            Dim xfrm As System.Xml.Xsl.XslCompiledTransform
            Dim reader As TextReader
            xfrm = New System.Xml.Xsl.XslCompiledTransform()

            ' Nothing in this method is inside a Try, so a missing stylesheet or a transform error
            ' throws to the caller.
            reader = New StreamReader(XSLTFile)

            Using reader
                If IO.File.Exists(TargetFile) Then
                    ' The old report is deleted before the transform, so after a failure no stale
                    ' report is left to be shown.
                    IO.File.Delete(TargetFile)
                End If
                Using xslReader As XmlReader = XmlReader.Create(reader)
                    xfrm.Load(xslReader)
                End Using
            End Using
            Using writer As XmlWriter = XmlWriter.Create(TargetFile)
                xfrm.Transform(Me.XMLDoc, writer)
            End Using

            ' Success is judged only by the target file existing after the transform.
            If IO.File.Exists(TargetFile) Then
                'Shows the XML report
                If ShowReport Then
                    ' The path is quoted so names with spaces open correctly. Shell returns at
                    ' once without waiting for the viewer.
                    Shell("explorer.exe """ & TargetFile & """", AppWinStyle.MinimizedFocus)
                End If
            Else
                Return False
            End If
            Return True
        End Function


#End Region

        ' ==================== private part: adding new testresults ======================================================
        ''' <summary>
        ''' Adds a result to a result atom in the XML Report
        ''' </summary>
        ''' <param name="ID">Atom-ID</param>
        ''' <param name="Parameter">Result name</param>
        ''' <param name="Result">Result value</param>
        ''' <param name="Comment">Optional comment</param>
        ''' <returns>True at success</returns>
        ''' <remarks></remarks>
        Private Function AddTestResult(ByVal ID As String, ByVal Parameter As String, ByVal Result As String, Optional ByVal Comment As String = "") As Boolean
            Dim newChild As XmlNode
            Dim attrib As XmlAttribute
            Dim sQuery As String
            Dim TestNodeList As XmlNode
            '           ' find the node with ID string 
            sQuery = "/List/R[@ID=""" & ID & """]"
            TestNodeList = XMLDoc.SelectSingleNode(sQuery)
            ' -------------------------------------------------------
            If Not IsNothing(TestNodeList) Then
                newChild = TestNodeList.AppendChild(XMLDoc.CreateNode(XmlNodeType.Element, "Result", ""))
                attrib = XMLDoc.CreateAttribute("Parameter")
                attrib.Value = Parameter
                newChild.Attributes.SetNamedItem(attrib)
                ' ------------------------------------------------------
                If Comment.Length > 0 Then
                    attrib = XMLDoc.CreateAttribute("Comment")
                    attrib.Value = Comment
                    newChild.Attributes.SetNamedItem(attrib)
                End If
                attrib = XMLDoc.CreateAttribute("Result")
                attrib.Value = Result
                newChild.Attributes.SetNamedItem(attrib)
                Return True
            End If
            Return False
        End Function
    End Class

End Namespace
