Option Explicit On
Option Infer Off
Option Strict On


Imports System.IO
Imports System.Xml
Imports System.Collections.Generic
Imports System.Runtime.InteropServices


Namespace FileIO
    ''' <summary>
    ''' cIQTAR represents a simple tar file containing an xml file as header (xml content of the recording) and the binary data file of an instrument recording.
    ''' Also usable in stream mode, that is you can pass a stream (opened filestream etc.) instead of providing a file name.
    ''' </summary>
    ''' <remarks>
    ''' Simple tar file means the header contains 512 bytes (splitted file names or links not supported)
    ''' </remarks>
    Partial Public Class cIQTAR
        Private MyFileName As String = String.Empty ' if empty, assume use of stream
        Private MyInputStream As System.IO.Stream = Nothing

        Private XMLContent As XmlDocument = Nothing
        Private MyTARElements As New List(Of sTARElement)

        ''' <summary>
        ''' initialises a new instance.
        ''' </summary>
        ''' <param name="FileName">tar-file to be opened.</param>
        Public Sub New(ByVal FileName As String)
            Me.MyFileName = FileName
            Me.MyInputStream = Nothing
            MyTARElements = LoadTarElementList()
            XMLContent = LoadXMLContentFromIQTAR()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="cIQTAR" /> class
        ''' </summary>
        ''' <param name="InputStream">input stream containing the tar</param>
        Public Sub New(ByVal InputStream As System.IO.Stream)
            MyFileName = String.Empty
            MyInputStream = InputStream
            MyTARElements = LoadTarElementList()
            XMLContent = LoadXMLContentFromIQTAR()
        End Sub

        ''' <summary>
        ''' returns whether the instance works in stream or file mode
        ''' </summary>
        ''' <remarks>returns true, when there is no filename set</remarks>
        Public ReadOnly Property StreamMode() As Boolean
            Get
                Return String.IsNullOrEmpty(MyFileName)
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of the tar elements
        ''' </summary>
        ''' <value>list of the tar elements</value>
        Public ReadOnly Property TARElements() As List(Of sTARElement)
            Get
                Return MyTARElements
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of the IQ Data File that is contained in the .XML file
        ''' </summary>
        Public ReadOnly Property IQFileName() As String
            Get
                Try
                    Return XMLContent.SelectSingleNode(IQTARConstants.XMLRootNode).SelectSingleNode(IQTARConstants.XMLDataFilename).InnerText
                Catch ex As Exception
                    Return String.Empty
                End Try

            End Get
        End Property

        ''' <summary>
        ''' Returns the Channels of the recording to be passed to ExtractIQData
        ''' </summary>
        Public ReadOnly Property Channels() As Integer
            Get
                Try
                    Return CInt(XMLContent.SelectSingleNode(IQTARConstants.XMLRootNode).SelectSingleNode(IQTARConstants.XMLChannels).InnerText)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the Clock of the recording in seconds (e.g. 10e-6)
        ''' </summary>
        Public ReadOnly Property Clock() As Double
            Get
                Try
                    Return Val(XMLContent.SelectSingleNode(IQTARConstants.XMLRootNode).SelectSingleNode(IQTARConstants.XMLClock).InnerText)
                Catch ex As Exception
                    Return Double.NaN
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the DataFormat of the values (Complex/Real/Polar)
        ''' </summary>
        Public ReadOnly Property DataFormat() As eDataFormat
            Get
                Dim DataFormatString As String
                Try
                    DataFormatString = XMLContent.SelectSingleNode(IQTARConstants.XMLRootNode).SelectSingleNode(IQTARConstants.XMLFormat).InnerText
                    Select Case DataFormatString.ToUpper
                        Case "COMPLEX"
                            Return eDataFormat.Complex
                        Case "REAL"
                            Return eDataFormat.Real
                        Case "POLAR"
                            Return eDataFormat.Polar
                        Case Else
                            Return eDataFormat.Complex
                    End Select
                Catch ex As Exception
                    Return eDataFormat.Complex
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the external provided ScalingFactor to normalize the The IQ Values written in other file types
        ''' </summary>
        Public ReadOnly Property ScalingFactor() As Double
            Get
                Try
                    Return Val(XMLContent.SelectSingleNode(IQTARConstants.XMLRootNode).SelectSingleNode(IQTARConstants.XMLScalingFactor).InnerText)
                Catch ex As Exception
                    Return 1
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the DataFormat Of the stored data
        ''' </summary>
        Public ReadOnly Property DataType() As eDataType
            Get
                Dim DataTypeString As String
                Try
                    DataTypeString = XMLContent.SelectSingleNode(IQTARConstants.XMLRootNode).SelectSingleNode(IQTARConstants.XMLDataType).InnerText
                    Select Case DataTypeString.ToUpper
                        Case "INT8"
                            Return eDataType.Int8
                        Case "INT16"
                            Return eDataType.Int16
                        Case "INT32"
                            Return eDataType.Int32
                        Case "FLOAT32"
                            Return eDataType.Float32
                        Case "FLOAT64"
                            Return eDataType.Float64
                        Case Else
                            Return eDataType.Float32
                    End Select
                Catch ex As Exception
                    Return eDataType.Float32
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the Number of Bytes per value (depending on the datatype and dataformat)
        ''' </summary>
        Public ReadOnly Property WordWidth() As Integer
            Get
                Try
                    Select Case DataType
                        Case eDataType.Int8
                            Return 1
                        Case eDataType.Int16
                            Return 2
                        Case eDataType.Int32
                            Return 4
                        Case eDataType.Float32
                            Return 4
                        Case eDataType.Float64
                            Return 8
                    End Select

                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the number of values identifying a complex/polar/... data type
        ''' </summary>
        ''' <value>number of values identifying a complex/polar/... data type</value>
        Public ReadOnly Property ValuesPerSample() As Integer
            Get
                Select Case DataFormat
                    Case eDataFormat.Real
                        Return 1
                    Case eDataFormat.Complex, eDataFormat.Polar
                        Return 2
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Unpacks the Xml Content from the IQ.tar File. All ";;XML;;" Tar Objects will be scanned to fill up the Values
        ''' </summary>
        Private Function LoadXMLContentFromIQTAR() As XmlDocument
            Dim MyXMLContent As New XmlDocument

            If Not IsNothing(Me.MyTARElements) Then
                If MyTARElements.Count > 0 Then
                    For cnt As Integer = 0 To MyTARElements.Count - 1
                        If MyTARElements.Item(cnt).Name.ToUpper.EndsWith(".XML") Then
                            MyXMLContent.LoadXml(ExtractTarContent(Me.MyTARElements(cnt)).Replace("&", String.Empty))
                        End If
                    Next
                End If
            End If
            Return MyXMLContent
        End Function

        ''' <summary>
        ''' Loads the element list of the tar file
        ''' </summary>
        ''' <returns>list of elements found in the tar</returns>
        Public Function LoadTarElementList() As List(Of sTARElement)
            If Not Me.StreamMode AndAlso IsNothing(MyInputStream) Then
                MyInputStream = File.Open(Me.MyFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            End If
            Dim MyBinaryReader As New BinaryReader(MyInputStream)
            Me.MyInputStream.Seek(0, SeekOrigin.Begin)
            Dim ElementList As List(Of sTARElement) = New List(Of sTARElement)
            Dim MoreHeaderbytesExist, HeaderLoadSuccessful As Boolean
            Dim OneTarHeaderElement As sTARElement
            Do
                OneTarHeaderElement = New sTARElement
                HeaderLoadSuccessful = OneTarHeaderElement.LoadFromFile(MyBinaryReader, MoreHeaderbytesExist)
                If HeaderLoadSuccessful Then
                    ElementList.Add(OneTarHeaderElement)
                End If


                If MoreHeaderbytesExist Then
                    ' Lets JUMP
                    ' JumpPoint is the data start position + number of 512 byte blocks * BlockSize
                    MyInputStream.Seek(OneTarHeaderElement.DataStartPos + (OneTarHeaderElement.BlocksOf512Byte * IQTARConstants.BlockSize), SeekOrigin.Begin)
                End If
            Loop While MoreHeaderbytesExist
            Return ElementList
        End Function

        ''' <summary>
        ''' Extracts The content of one TarElement from the currently selected IQTAR.
        ''' </summary>
        ''' <param name="ElementDescription">The element</param>
        ''' <returns>The element</returns>
        Public Function ExtractTarContent(ByVal ElementDescription As sTARElement) As String
            If Not Me.StreamMode AndAlso IsNothing(MyInputStream) Then
                MyInputStream = File.Open(Me.MyFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            End If
            Dim MyBinaryReader As New BinaryReader(MyInputStream)
            Me.MyInputStream.Seek(0, SeekOrigin.Begin)
            Me.MyInputStream.Seek(ElementDescription.DataStartPos, SeekOrigin.Begin)
            ' MyBinaryReader.ReadString does not work here because unicode chars might have NULLs too
            Dim CharsToRead As Integer = CInt(System.Math.Min(AvailableElementSize(ElementDescription), CLng(Integer.MaxValue)))
            Dim strResult As String = New String(MyBinaryReader.ReadChars(CharsToRead))
            Return strResult
        End Function

        ''' <summary>
        ''' Returns the size of an element limited to the bytes actually present in the stream
        ''' </summary>
        ''' <param name="Element">The element</param>
        ''' <returns>number of bytes of the element that can be read</returns>
        Private Function AvailableElementSize(ByVal Element As sTARElement) As Long
            Dim Remaining As Long = Me.MyInputStream.Length - CLng(Element.DataStartPos)
            If Remaining < 0 Then
                Remaining = 0
            End If
            Dim DeclaredSize As Long = CLng(Element.Size)
            If DeclaredSize < 0 Then
                DeclaredSize = 0
            End If
            Return System.Math.Min(DeclaredSize, Remaining)
        End Function


        ''' <summary>
        ''' Takes the given XML File, the XSLT File and the IQ File including BaseBand Data and makes
        ''' a .tar file
        ''' </summary>
        Public Shared Function ReTARData(ByVal FileName As String, ByVal XMLFile As String,
                               ByVal XSLTFile As String, ByVal IQFile As String) As Boolean
            ' Declaration of OutFileStream
            Dim OutFileStream As System.IO.FileStream = File.Open(FileName, FileMode.Create, FileAccess.Write)
            Dim OutBinaryWriter As BinaryWriter = New BinaryWriter(OutFileStream)
            ' First copy the XMLFile to the OutputFilestream
            Dim InContent() As Byte = System.IO.File.ReadAllBytes(XMLFile)
            ' Make the Element with Fullpath removed
            Dim myTarElement As sTARElement = New sTARElement(Path.GetFileName(XMLFile), CLng(InContent.Length))
            myTarElement.WriteHeaderToFile(OutBinaryWriter)
            OutBinaryWriter.Write(InContent)
            myTarElement.WritePaddingBytes(OutBinaryWriter)
            ' next copy the XSLTFile
            Dim xsltContent() As Byte = File.ReadAllBytes(XSLTFile)
            ' Make the Element with Fullpath removed
            Dim myTarElement2nd As sTARElement = New sTARElement(Path.GetFileName(XSLTFile), CLng(xsltContent.Length))
            myTarElement2nd.WriteHeaderToFile(OutBinaryWriter)
            OutBinaryWriter.Write(xsltContent)
            myTarElement2nd.WritePaddingBytes(OutBinaryWriter)
            ' The final file is the The IQFile to include
            Dim IQContent() As Byte = System.IO.File.ReadAllBytes(IQFile)
            Dim myTarElement3rd As sTARElement = New sTARElement(Path.GetFileName(IQFile), CLng(IQContent.Length))
            myTarElement3rd.WriteHeaderToFile(OutBinaryWriter)
            OutBinaryWriter.Write(IQContent)
            myTarElement3rd.WritePaddingBytes(OutBinaryWriter)
            ' Now write final two zero blocks to the tarfile
            sTARElement.WriteFinalTwoZeroBlocks(OutBinaryWriter)
            OutBinaryWriter.Flush()
            OutBinaryWriter.Close()
            OutFileStream.Close()
            Return True
        End Function

#Region "Get the data"

        ''' <summary>
        ''' procedure for getting only the REAL data of all channels of a recording (values real only - amplitude).
        ''' </summary>
        ''' <param name="Channel">No. of requested channel.</param>
        ''' <param name="RealData">amplitude data or I data.</param>
        ''' <returns>true if operation was successful, false if an error occurred.</returns>
        ''' <remarks>RealData is a 0-based one-dimensional scalar array.</remarks>
        Public Function ExtractIQData(ByVal Channel As Integer, ByRef RealData() As Single) As Boolean
            Dim DummyData() As Single = {}
            Return ExtractIQData(Channel, RealData, DummyData, 0, -1)
        End Function

        ''' <summary>
        ''' Method for extracting the REAL and IMAGINARY parts of the data
        ''' </summary>
        ''' <param name="Channel">No. of requested channel.</param>
        ''' <param name="I">real or I data.</param>
        ''' <param name="Q">imaginary or Q data.</param>
        ''' <returns>true if operation was successful, false if an error occurred.</returns>
        ''' <remarks>I() and Q() are 0-based one-dimensional scalar arrays with the same length.</remarks>
        Public Function ExtractIQData(ByVal Channel As Integer, ByRef I() As Single, ByRef Q() As Single) As Boolean
            Return ExtractIQData(Channel, I, Q, 0, -1)
        End Function

        ''' <summary>
        ''' Method for extracting the REAL and IMAGINARY parts of the data
        ''' </summary>
        ''' <param name="Channel">No. of requested channel.</param>
        ''' <param name="I">real or i data.</param>
        ''' <param name="Q">imaginary or Q data.</param>
        ''' <param name="InitialSample">start sample for reading.</param>
        ''' <returns>true if operation was successful, false if an error occurred.</returns>
        ''' <remarks>I() and Q() are 0-based one-dimensional scalar arrays with the same length.</remarks>
        Public Function ExtractIQData(ByVal Channel As Integer, ByRef I() As Single, ByRef Q() As Single, ByVal InitialSample As Integer) As Boolean
            Return ExtractIQData(Channel, I, Q, InitialSample, -1)
        End Function

        ''' <summary>
        ''' Method for extracting the REAL and IMAGINARY parts of the data, Reads all values of the selected channel into two arrays containing I and Q
        ''' </summary>
        ''' <param name="Channel">The selected Channel</param>
        ''' <param name="I">Returns the Real Data</param>
        ''' <param name="Q">Returns the Imaginary Data</param>
        ''' <param name="InitialSample">start sample for reading.</param>
        ''' <param name="SamplesToRead">number of samples to extract.</param>
        ''' <returns>true if operation was successful, false if an error occurred. Fills the values in the Datafields I() and Q()</returns>
        ''' <remarks>I() and Q() are 0-based one-dimensional scalar arrays with the same length.</remarks>
        Public Function ExtractIQData(ByVal Channel As Integer, ByRef I() As Single, ByRef Q() As Single, ByVal InitialSample As Integer, ByVal SamplesToRead As Integer) As Boolean
            ' Requirement Message Eclipse 284347
            If Not Me.StreamMode AndAlso IsNothing(MyInputStream) Then
                MyInputStream = File.Open(Me.MyFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            End If
            Dim MyBinaryReader As New BinaryReader(MyInputStream)
            Me.MyInputStream.Seek(0, SeekOrigin.Begin)
            ' get the filesize of the IQ.bin file and divide that by the datawidth 
            ' to get the number of samples per channel (in a 4 channel scenario one qnd the same sample 
            ' value is repeated 4 times in the stream and next the 5th to 8th value is the sample set for
            ' the next time index)
            Dim MyElement As New sTARElement
            For Each MyElement In Me.MyTARElements
                If MyElement.Name = Me.IQFileName Then
                    Exit For
                End If
            Next
            Dim NumberOfChannels As Integer = Me.Channels
            If Channel <= 0 Then
                Channel = 1
            End If
            ' data in the file is expected as I1 I2 I3 I4 Q1 Q2 Q3 Q4 I1 I2 I3 I4 Q1 ... 
            If Channel > NumberOfChannels Then
                Return False
            End If

            Dim ElementsToRead As Integer = CInt(AvailableElementSize(MyElement) \ (ValuesPerSample * WordWidth * NumberOfChannels))
            Dim StreamLengthToSkipBeforeReading As Long = 0

            ElementsToRead -= InitialSample
            If SamplesToRead <> -1 Then ' we want to read a subset like 20 Samples. Lets set it
                If SamplesToRead > ElementsToRead Then
                    Return False
                Else
                    ElementsToRead = SamplesToRead
                End If
            End If
            If Not ElementsToRead > 0 Then ' Nothing to read 
                Return False
            End If
            ReDim I(ElementsToRead - 1)
            ReDim Q(ElementsToRead - 1)
            StreamLengthToSkipBeforeReading += (Channel - 1) * ValuesPerSample * Me.WordWidth
            StreamLengthToSkipBeforeReading += CLng(InitialSample) * NumberOfChannels * ValuesPerSample * Me.WordWidth
            Dim SeekForward As Integer = ValuesPerSample * Me.WordWidth * (NumberOfChannels - 1)
            Me.MyInputStream.Seek(MyElement.DataStartPos + StreamLengthToSkipBeforeReading, SeekOrigin.Begin)
            Select Case Me.DataType
                Case eDataType.Float32
                    If Me.DataFormat = eDataFormat.Complex Or Me.DataFormat = eDataFormat.Polar Then
                        For count As Integer = 0 To I.GetUpperBound(0)
                            I(count) = MyBinaryReader.ReadSingle
                            Q(count) = MyBinaryReader.ReadSingle
                            MyBinaryReader.ReadBytes(SeekForward)
                        Next
                    Else
                        For count As Integer = 0 To I.GetUpperBound(0)
                            I(count) = MyBinaryReader.ReadSingle
                            MyBinaryReader.ReadBytes(SeekForward)
                        Next
                    End If

                Case eDataType.Float64
                    If Me.DataFormat = eDataFormat.Complex Or Me.DataFormat = eDataFormat.Polar Then
                        For count As Integer = 0 To I.GetUpperBound(0)
                            I(count) = CSng(MyBinaryReader.ReadDouble)
                            Q(count) = CSng(MyBinaryReader.ReadDouble)
                            MyBinaryReader.ReadBytes(SeekForward)
                        Next
                    Else
                        For count As Integer = 0 To I.GetUpperBound(0)
                            I(count) = CSng(MyBinaryReader.ReadDouble)
                            MyBinaryReader.ReadBytes(SeekForward)
                        Next
                    End If

                Case eDataType.Int8, eDataType.Int16, eDataType.Int32
                    ' Integer words, I then Q for complex/polar data (I only for real data).
                    For count As Integer = 0 To I.GetUpperBound(0)
                        For v As Integer = 1 To ValuesPerSample
                            Dim Raw As Single
                            Select Case Me.DataType
                                Case eDataType.Int8 : Raw = MyBinaryReader.ReadSByte
                                Case eDataType.Int16 : Raw = MyBinaryReader.ReadInt16
                                Case Else : Raw = MyBinaryReader.ReadInt32
                            End Select
                            If v = 1 Then I(count) = Raw Else Q(count) = Raw
                        Next
                        MyBinaryReader.ReadBytes(SeekForward)
                    Next
            End Select

            ' Lets Scale the data if necessary
            If Not Me.ScalingFactor = 1 Then
                Dim LocalScaling As Single = CSng(Me.ScalingFactor)
                For count As Integer = 0 To I.GetUpperBound(0)
                    I(count) = I(count) * LocalScaling
                    Q(count) = Q(count) * LocalScaling
                Next
            End If
            Return True

        End Function

        ''' <summary>
        ''' checks whether every given measurement has imaginary values besides its real values.
        ''' </summary>
        ''' <param name="I_1">real values of 1st measurement.</param>
        ''' <param name="Q_1">imaginary values of 1st measurement.</param>
        ''' <param name="I_2">real values of 2nd measurement.</param>
        ''' <param name="Q_2">imaginary values of 2nd measurement.</param>
        ''' <param name="I_3">real values of 3rd measurement.</param>
        ''' <param name="Q_3">imaginary values of 3rd measurement.</param>
        ''' <param name="I_4">real values of 4th measurement.</param>
        ''' <param name="Q_4">imaginary values of 4th measurement.</param>
        ''' <returns>true if all given measurements contain non-empty imaginary values, otherwise false.</returns>
        ''' <remarks>all arrays are one-dimensional scalar arrays.</remarks>
        Private Shared Function IsComplexData(ByRef I_1() As Single, ByRef Q_1() As Single, ByRef I_2() As Single, ByRef Q_2() As Single, ByRef I_3() As Single, ByRef Q_3() As Single, ByRef I_4() As Single, ByRef Q_4() As Single) As Boolean
            Dim ComplexData As Boolean = True
            If Not IsNothing(I_1) Then
                If IsNothing(Q_1) Then
                    ComplexData = False
                Else
                    If Q_1.Length = 0 Then
                        ComplexData = False
                    End If
                End If
            End If
            If Not IsNothing(I_2) Then
                If IsNothing(Q_2) Then
                    ComplexData = False
                Else
                    If Q_2.Length = 0 Then
                        ComplexData = False
                    End If
                End If
            End If
            If Not IsNothing(I_3) Then
                If IsNothing(Q_3) Then
                    ComplexData = False
                Else
                    If Q_3.Length = 0 Then
                        ComplexData = False
                    End If
                End If
            End If
            If Not IsNothing(I_4) Then
                If IsNothing(Q_4) Then
                    ComplexData = False
                Else
                    If Q_4.Length = 0 Then
                        ComplexData = False
                    End If
                End If
            End If
            Return ComplexData
        End Function

#End Region

    End Class

End Namespace
