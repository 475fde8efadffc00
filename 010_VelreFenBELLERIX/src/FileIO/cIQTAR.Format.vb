' Builds and parses the TAR container of an IQ-TAR recording: 512-byte entry headers, zero
' padding, the two terminating zero blocks, and the XML descriptor that accompanies the sample
' data. The code is compiled only when BELLERIX_ENVIRONMENT is defined. sTARElement holds one
' entry's header fields; its write methods match TAR's layout in the order header, entry data,
' padding to the next 512-byte boundary, and, after the last entry, WriteFinalTwoZeroBlocks.
' LoadFromFile reads one header, records where the header and its data start, and reports through
' a flag whether another header follows. BuildXMLContent returns the descriptor bytes and fills
' ByRef outputs (data file name, channel numbers, sample count, complex flag) for writing the data
' entry.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.Encoding
Imports VelreFen.BELLERIX.Utility
Imports VelreFen.BELLERIX.Utility.TimeCalc

#If BELLERIX_ENVIRONMENT Then

Namespace FileIO

Partial Public Class cIQTAR

    ''' <summary>
    ''' These are Public Shared fields, not constants, so assigning one changes the layout or names
    ''' for every later call; EndByte ends every header field written and BlockSize drives padding,
    ''' block counts and end-of-archive detection.
    ''' </summary>
    Public Class IQTARConstants

        Public Shared EndByte As Byte = 0
        Public Shared BlockSize As Integer = 512

        ''' <summary>
        ''' BuildXMLContent also writes this stylesheet name as literal text in its XML preamble, so
        ''' the two must be changed together.
        ''' </summary>
        Public Shared XSLTFileName As String = "open_IqTar_xml_file_in_web_browser.xslt"
        ''' <summary>
        ''' These names match the element names that BuildXMLContent writes literally into the
        ''' descriptor.
        ''' </summary>
        Public Shared XMLRootNode As String = "RS_IQ_TAR_FileFormat"
        Public Shared XMLDataFilename As String = "DataFilename"
        Public Shared XMLFormat As String = "Format"
        Public Shared XMLDataType As String = "DataType"
        Public Shared XMLChannels As String = "NumberOfChannels"
        Public Shared XMLClock As String = "Clock"
        Public Shared XMLScalingFactor As String = "ScalingFactor"

    End Class

    'I used the information part of Python tarfile Module Reference
    ' https://docs.python.org/2/library/tarfile.html
    ' and tar definition on wikipedia
    ' https://en.wikipedia.org/wiki/Tar_%28computing%29

    Public Enum eDataType
        Int8
        Int16    '=2 Byte for each channel 
        Int32    '=4 Byte for each channel
        Float32  '=4 Byte for each channel
        Float64  '=8 Byte for each channel
    End Enum

    ''' <summary>
    ''' BuildXMLContent does not use this enum; it writes the lowercase words "complex", "real" or
    ''' "polar" itself.
    ''' </summary>
    Public Enum eDataFormat
        Complex
        Real
        Polar
    End Enum

    'see https://www.ibm.com/support/knowledgecenter/SSLTBW_2.1.0/
    ' com.ibm.zos.v2r1.cbclx01/hdrfrmt.htm
    '
    'struct TarRecord {          /* byte offset */
    'char name[100];        /*   0 */
    'char mode[8];          /* 100 */
    'char uid[8];           /* 108 */
    'char gid[8];           /* 116 */
    'char size[12];         /* 124 */
    'char mtime[12];        /* 136 */
    'char chksum[7];        /* 148 */
    'char linkflag;         /* 155 */
    'char linkname[100];    /* 156 */
    'char pad[255];         /* 256 */
    '};                         /* 512 */
    'TarRecord is 512 bytes in length. 
    'All files begin with TarRecord which specifies the filename, filesize, permissions, 
    'last modification time, and other properties. The file data immediately follows the TarRecord; 
    'the file data is also padded to a multiple of 512-bytes long. 
    'TAR files always end with at least 2 empty TarRecords which have their name fields zero'd out.
    '
    Public Structure sTARElement
        Public Name As String      '	    filename with path
        ''' <summary>
        ''' Mode, UID, GID and Size hold numbers already decoded from octal by LoadFromFile, and
        ''' WriteHeaderToFile encodes them back to octal text; Mode is not used on write, which
        ''' always emits 0100666.
        ''' </summary>
        Public Mode As Long       '	    permission as octal string
        Public UID As Long        '        user ID as octal string
        Public GID As Long        '	    group ID as octal string
        Public Size As Long       '	    file size in bytes as octal string
        ''' <summary>
        ''' Filled by LoadFromFile from seconds since 1970-01-01; WriteHeaderToFile ignores it and
        ''' stamps the current clock instead.
        ''' </summary>
        Public MTime As Date      '	    time of last modification as octal string
        ''' <summary>
        ''' Read from the header but not verified here; WriteHeaderToFile computes a new sum rather
        ''' than using this value.
        ''' </summary>
        Public CheckSum As Long   '	    check sum
        ''' <summary>
        ''' Written as a raw byte, so the constructor's 0 gives a binary zero in the type field, not
        ''' the character '0'.
        ''' </summary>
        Public LinkFlag As Byte  '	'   one character, '0' to '7'
        Public LinkName As String  '	'	name of linked file

        ''' <summary>
        ''' Both positions are set only by LoadFromFile; DataStartPos is always HeaderStartPos plus
        ''' 512 because the header read consumes exactly one block.
        ''' </summary>
        Public HeaderStartPos As Long  'first byte of header
        Public DataStartPos As Long    'first byte behind header

        ''' <summary>
        ''' Mode, UID, GID and LinkName are set to zero or empty so the header written later has
        ''' zero owner fields and no link target.
        ''' </summary>
        Public Sub New(ByVal NewName As String, ByVal NewSize As Long)

            Name = NewName
            Mode = 0
            UID = 0
            GID = 0
            Size = NewSize
            MTime = Now
            CheckSum = 0
            LinkFlag = 0
            LinkName = String.Empty

        End Sub

        Public ReadOnly Property BlocksOf512Byte As Long
            Get
                ' Ceiling of Size/512: Size 1000 gives 1.95, so 2 blocks, and Size 0 gives 0
                ' blocks.
                Return System.Convert.ToInt64(Decimal.Ceiling(CDec(Size / IQTARConstants.BlockSize)))
            End Get
        End Property

        Public ReadOnly Property DateEndPos As Long
            Get
                ' End of the real data, excluding the zero padding that rounds the entry up to
                ' BlocksOf512Byte blocks.
                Return DataStartPos + Size
            End Get
        End Property


        ''' <summary>
        ''' Builds the first 148 bytes, accumulates the checksum over them plus the other fields,
        ''' then writes name through mtime, checksum, type byte, link name and 255 pad bytes, giving
        ''' exactly 512 bytes.
        ''' </summary>
        Public Function WriteHeaderToFile(ByRef Writer As BinaryWriter) As Boolean
            Dim StartTime As Date = New DateTime(1970, 1, 1, 0, 0, 0)
            Dim DiffSeconds As Long
            ' Elapsed time from the epoch to the local clock becomes the mtime field; the struct's
            ' MTime value is not used.
            Dim DiffTime As TimeSpan = Now - StartTime
            Dim TARHeader As New List(Of Byte)
            Dim TARHeader_LinkTarget As New List(Of Byte)

            ' Each field is zero-padded to its width with the final byte always EndByte, so the
            ' name keeps at most 99 characters.
            TARHeader.AddRange(GetTARHeaderElement(Name, 100, IQTARConstants.EndByte))
            ' The octal text 0100666 is decoded and re-encoded to 7 digits, so the mode field is
            ' always "0100666" plus a terminator.
            TARHeader.AddRange(GetTARHeaderElement(ToOct(FromOct("0100666"), 7), 8, IQTARConstants.EndByte))
            TARHeader.AddRange(GetTARHeaderElement(ToOct(UID, 7), 8, IQTARConstants.EndByte))
            TARHeader.AddRange(GetTARHeaderElement(ToOct(GID, 7), 8, IQTARConstants.EndByte))
            TARHeader.AddRange(GetTARHeaderElement(ToOct(Size, 11), 12, IQTARConstants.EndByte))
            ' mtime is 11 octal digits plus terminator; CInt rounds the fractional seconds.
            TARHeader.AddRange(GetTARHeaderElement(ToOct(CInt(DiffTime.TotalSeconds), 11), 12, IQTARConstants.EndByte))

            TARHeader_LinkTarget.AddRange(GetTARHeaderElement(LinkName, 100, IQTARConstants.EndByte))

            ' DiffSeconds is reused as the checksum accumulator, starting with the sum of the
            ' first 148 header bytes.
            DiffSeconds = 0
            For Each Item As Byte In TARHeader
                DiffSeconds += Item
            Next

            ' TAR computes the checksum with its own 8-byte field counted as spaces; these six
            ' plus the two below give those eight.
            For i As Integer = 1 To 6
                DiffSeconds += Asc(" "c)
            Next

            DiffSeconds += Asc(" "c)
            DiffSeconds += Asc(" "c)
            ' The type byte and the link name bytes follow the checksum field and are included;
            ' the 255 pad bytes are zeros and add nothing.
            DiffSeconds += LinkFlag

            For Each Item As Byte In TARHeader_LinkTarget
                DiffSeconds += Item
            Next

            'Now write data to file
            Writer.Write(TARHeader.ToArray)

            ' Writes six octal digits plus a zero byte, the first 7 of the 8 checksum bytes.
            Writer.Write(GetTARHeaderElement(ToOct(DiffSeconds, 6), 7, IQTARConstants.EndByte))
            ' BinaryWriter encodes this char with its own encoding, which gives one byte for a
            ' space under ASCII or UTF-8, completing the 8-byte checksum field.
            Writer.Write(" "C)
            Writer.Write(LinkFlag)

            Writer.Write(TARHeader_LinkTarget.ToArray)

            ' 254 zeros plus EndByte fill the header from offset 257 to 512.
            Writer.Write(GetTARHeaderElement(String.Empty, 255, IQTARConstants.EndByte))

        End Function

        ''' <summary>
        ''' Example: Size 1000 leaves 1000 mod 512 = 488, so Rest is 24 and 24 zero bytes bring the
        ''' entry to 1024.
        ''' </summary>
        Public Function WritePaddingBytes(ByRef Writer As BinaryWriter) As Boolean

            'File size must be a multiple of 512 size. Rest is to be filled with 0
            Dim Rest As Integer = IQTARConstants.BlockSize - CInt(Size Mod IQTARConstants.BlockSize)
            ' When Size is an exact multiple of 512, including 0, Rest equals 512 and nothing is
            ' written, so a whole empty block is never added.
            If Rest < IQTARConstants.BlockSize Then
                Writer.Write(GetTARHeaderElement(String.Empty, Rest, IQTARConstants.EndByte))
            End If

        End Function

        ''' <summary>
        ''' One call writes 1024 zero bytes (1023 zeros plus EndByte), the two empty records that
        ''' end a TAR archive.
        ''' </summary>
        Public Shared Function WriteFinalTwoZeroBlocks(ByRef Writer As BinaryWriter) As Boolean
            Writer.Write(GetTARHeaderElement(String.Empty, 2 * IQTARConstants.BlockSize, IQTARConstants.EndByte))
        End Function

        'Fills an element of the header with the content of Text
        'The text is placed at the beginning of the buffer and the rest is filled with EndByte or zeros
        Private Shared Function GetTARHeaderElement(ByVal Text As String, _
                                                    ByVal Length As Integer, _
                                                    ByVal FinalByte As Byte) As Byte()
            ' Result is always Length bytes: Text "0100666" with Length 8 gives 7 ASCII digits
            ' plus FinalByte; an empty Text gives Length-1 zeros plus FinalByte.
            Dim Res As New List(Of Byte)
            Dim Encoder As Encoding = System.Text.Encoding.ASCII

            ' Reserves the last position for FinalByte, so text longer than Length-1 characters is
            ' cut from the right.
            Length -= 1 'write has 1 char left free

            'Trunctae text if it is too long
            If Text.Length > Length Then
                Text = Text.Substring(0, Length)
            End If

            ' ASCII gives one byte per character; characters outside ASCII are replaced by the
            ' encoder's fallback byte.
            Res.AddRange(Encoder.GetBytes(Text))

            'Fill rest of element field with zeros
            If Text.Length < Length Then
                ' Adds Length minus Text.Length zeros, filling up to the reserved final position.
                For i As Integer = Text.Length + 1 To Length
                    Res.Add(0)
                Next
            End If

            'now add final byte
            Res.Add(FinalByte)

            Return Res.ToArray

        End Function

        ''' <summary>
        ''' Reads one 512-byte header at the current position and returns False only when the name
        ''' is empty; ThereAreMoreHeaders is set to False at the archive end, True when over 1024
        ''' bytes follow the padded data, and left unchanged in the other cases.
        ''' </summary>
        Public Function LoadFromFile(ByRef Reader As BinaryReader, ByRef ThereAreMoreHeaders As Boolean) As Boolean
            Dim StartTime As Date = New DateTime(1970, 1, 1, 0, 0, 0)
            Dim NewChunk As Byte()
            Dim RestLength As Long

            ' Remembered so a caller can return to this header later; the stream position after
            ' this method differs by branch, so DataStartPos and BlocksOf512Byte give the reliable
            ' offsets.
            HeaderStartPos = Reader.BaseStream.Position

            'ASCII text is read as char buffers
            Name = GetTextOnly(Reader.ReadChars(100))

            ' An all-zero name field marks an empty end-of-archive record, so no further fields
            ' are parsed.
            If String.IsNullOrEmpty(Name) Then
                ThereAreMoreHeaders = False
                Return False
            End If

            ' ReadChars uses the reader's encoding, and the fixed widths add up to 512 only if
            ' each character is one byte.
            Mode = FromOct(GetTextOnly(Reader.ReadChars(8)))
            UID = FromOct(GetTextOnly(Reader.ReadChars(8)))
            GID = FromOct(GetTextOnly(Reader.ReadChars(8)))
            Size = FromOct(GetTextOnly(Reader.ReadChars(12)))
            ' The header stores seconds since 1970-01-01, added here to a DateTime of that date.
            MTime = StartTime.AddSeconds(FromOct(GetTextOnly(Reader.ReadChars(12))))
            ' Only the 7 bytes before the space are parsed; the following ReadChars(1) skips that
            ' space.
            CheckSum = FromOct(GetTextOnly(Reader.ReadChars(7)))
            Reader.ReadChars(1)
            LinkFlag = Reader.ReadByte()
            LinkName = GetTextOnly(Reader.ReadChars(100))
            ' Skips the padding up to byte 512, leaving the stream at the start of the entry data.
            Reader.ReadChars(255)

            'data start after Tar-Header which is 512 bytes long
            DataStartPos = Reader.BaseStream.Position
            ' Bytes remaining after this entry's padded data: with a 2560-byte file, Size 1000 and
            ' DataStartPos 512, 2560 - (512 + 2*512) = 1024.
            RestLength = Reader.BaseStream.Length - (DataStartPos + BlocksOf512Byte * IQTARConstants.BlockSize)

            'empty records at end
            'a sequence of at least 2 512-byte blocks must follow
            If RestLength <= IQTARConstants.BlockSize * 2 Then

                ' Fewer than 100 bytes cannot hold a name field, so the method stops without
                ' changing ThereAreMoreHeaders.
                If RestLength < 100 Then
                    'too short, return
                    Return True
                End If

                ' Jumps to the block after this entry's padding, where the next header or the zero
                ' end block starts.
                Reader.BaseStream.Seek(DataStartPos + BlocksOf512Byte * IQTARConstants.BlockSize, SeekOrigin.Begin)

                NewChunk = Reader.ReadBytes(100)

                ' Any non-zero byte in the next name field means a real header follows, so the
                ' method returns with the flag unchanged.
                For i As Integer = 0 To NewChunk.GetUpperBound(0)
                    If NewChunk(i) > 0 Then
                        Return True
                    End If
                Next

                ' An all-zero name field within the last 1024 bytes is taken as the end of the
                ' archive.
                ThereAreMoreHeaders = False

                'There may be trash at end without indicating binary zeroes
                'In this case, do not care; we have 2 empty records somewhere
                Return True

            End If

            ' More than two blocks remain after this entry, so at least one more header is
            ' expected.
            ThereAreMoreHeaders = True

            Return True

        End Function

        Private Function GetTextOnly(ByVal Text As Char()) As String
            ' Only trailing NUL characters are removed; spaces or other padding stay in the text.
            Return (New String(Text)).TrimEnd(ChrW(0))
        End Function

        Private Function FromOct(ByVal Text As String) As Long
            ' Parses base-8 text into a Long, for example "0100666" becomes 33206.
            Return System.Convert.ToInt64(Text, 8)
        End Function

        ''' <summary>
        ''' Left-pads the octal text with zeros to Length but never shortens it; GetTARHeaderElement
        ''' later cuts over-long text to the field width.
        ''' </summary>
        Private Function ToOct(ByVal Value As Long, ByVal Length As Integer) As String
            Dim Result As String

            ' Example: Oct(1000) gives "1750", and with Length 11 the result is "00000001750".
            Result = Oct(Value)

            If Result.Length < Length Then
                Dim TextAdd As New String("0"c, Length - Result.Length)
                Result = TextAdd & Result
            End If

            Return Result

        End Function

    End Structure

#Region "Write-Function for XML-Header"

    Private Shared Function BuildXMLContent(ByVal Name As String, _
                                            ByVal Comment As String, _
                                            ByVal UserData As String, _
                                            ByVal ChannelName_1 As String, ByRef I_1() As Single, ByRef Q_1() As Single, _
                                            ByVal ChannelName_2 As String, ByRef I_2() As Single, ByRef Q_2() As Single, _
                                            ByVal ChannelName_3 As String, ByRef I_3() As Single, ByRef Q_3() As Single, _
                                            ByVal ChannelName_4 As String, ByRef I_4() As Single, ByRef Q_4() As Single, _
                                            ByVal IsPolarData As Boolean, _
                                            ByVal ClockRate As Double, _
                                            ByRef IQDataFileName As String, _
                                            ByRef Channels As List(Of Integer), _
                                            ByRef MaxSamplesPerChannel As Integer, _
                                            ByRef DataFormatComplex As Boolean) As Byte()

            Dim DataFormat As String
            Dim DataType As String
            Dim BufferOfXMLContent As New List(Of Byte)
            Dim ChannelNo As Integer

            ' The data type is always float32, matching the Single input arrays.
            DataType = "float32"

            DataFormatComplex = IsComplexData(I_1, Q_1, I_2, Q_2, I_3, Q_3, I_4, Q_4)

            'Now scan all given channels, whether they contain data
            ' and their channel name is given

            MaxSamplesPerChannel = -1

            ' Each of channels 1 to 4 is checked in turn, so channel numbers are appended in
            ' ascending order; example: I_1 with 1000 samples, I_2 Nothing and I_3 with 800 give
            ' Channels 1 and 3 and 800 samples.
            If Not IsNothing(I_1) Then
                If I_1.Length > 0 Then

                    Channels.Add(1)

                    If MaxSamplesPerChannel = -1 Then
                        MaxSamplesPerChannel = I_1.Length
                    Else
                        If I_1.Length < MaxSamplesPerChannel Then
                            MaxSamplesPerChannel = I_1.Length
                        End If
                    End If

                End If
            End If

            If Not IsNothing(I_2) Then
                If I_2.Length > 0 Then

                    Channels.Add(2)

                    If MaxSamplesPerChannel = -1 Then
                        MaxSamplesPerChannel = I_2.Length
                    Else
                        If I_2.Length < MaxSamplesPerChannel Then
                            MaxSamplesPerChannel = I_2.Length
                        End If
                    End If

                End If
            End If

            If Not IsNothing(I_3) Then
                If I_3.Length > 0 Then

                    Channels.Add(3)

                    If MaxSamplesPerChannel = -1 Then
                        MaxSamplesPerChannel = I_3.Length
                    Else
                        If I_3.Length < MaxSamplesPerChannel Then
                            MaxSamplesPerChannel = I_3.Length
                        End If
                    End If

                End If
            End If
            If Not IsNothing(I_4) Then
                If I_4.Length > 0 Then

                    Channels.Add(4)

                    If MaxSamplesPerChannel = -1 Then
                        MaxSamplesPerChannel = I_4.Length
                    Else
                        If I_4.Length < MaxSamplesPerChannel Then
                            MaxSamplesPerChannel = I_4.Length
                        End If
                    End If

                End If
            End If


            ' Polar is written only for complex data; non-complex data is always "real", whatever
            ' IsPolarData says.
            DataFormat = CType(IIf(DataFormatComplex, IIf(IsPolarData, "polar", "complex"), "real"), String)
            ' Example: complex data on two channels gives "File.complex.2ch.float32", which is
            ' also written into DataFilename.
            IQDataFileName = "File." & DataFormat & "." & Channels.Count & "ch." & DataType

            BufferOfXMLContent.AddRange(LineAsBytes("<?xml version=""1.0"" encoding=""UTF-8""?>"))
            BufferOfXMLContent.AddRange(LineAsBytes("<!-- Please open this xml file in the web browser. If the stylesheet 'open_IqTar_xml_file_in_web_browser.xslt' is in the same directory the web browser can nicely display the xml file. -->"))
            BufferOfXMLContent.AddRange(LineAsBytes("<?xml-stylesheet type=""text/xsl"" href=""open_IqTar_xml_file_in_web_browser.xslt""?>"))
            ' The root element name matches IQTARConstants.XMLRootNode.
            BufferOfXMLContent.AddRange(LineAsBytes("<RS_IQ_TAR_FileFormat fileFormatVersion=""1"" xsi:noNamespaceSchemaLocation=""http://schemas.example/file/RsIqTar.xsd"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"))
            ' Caller-supplied text is passed through SecurityElement.Escape so characters such as
            ' < and & cannot break the XML.
            BufferOfXMLContent.AddRange(LineAsBytes("  <Name>" & System.Security.SecurityElement.Escape(Name) & "</Name>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <Comment>" & System.Security.SecurityElement.Escape(Comment) & "</Comment>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <DateTime>" & DateAndTimeAsXMLDefined() & "</DateTime>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <Samples>" & MaxSamplesPerChannel & "</Samples>"))
            ' Round-trip format with the invariant culture keeps a dot as decimal separator and
            ' keeps the full precision of the clock rate.
            BufferOfXMLContent.AddRange(LineAsBytes("  <Clock unit=""Hz"">" & ClockRate.ToString("R", System.Globalization.CultureInfo.InvariantCulture) & "</Clock>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <Format>" & DataFormat & "</Format>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <DataType>" & DataType & "</DataType>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <ScalingFactor unit=""V"">1</ScalingFactor>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <NumberOfChannels>" & Channels.Count & "</NumberOfChannels>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  <DataFilename>" & IQDataFileName & "</DataFilename>"))
            ' UserData is written only when non-empty, so the element is otherwise absent.
            If Not String.IsNullOrEmpty(UserData) Then
                BufferOfXMLContent.AddRange(LineAsBytes("  <UserData>" & System.Security.SecurityElement.Escape(UserData) & "</UserData>"))
            End If
            BufferOfXMLContent.AddRange(LineAsBytes("  <PreviewData>"))
            BufferOfXMLContent.AddRange(LineAsBytes("    <ArrayOfChannel length=""" & Channels.Count & """>"))

            ' Channels is iterated as it stands, so entries it already held before this call are
            ' emitted too.
            For Each ChannelNo In Channels

                BufferOfXMLContent.AddRange(LineAsBytes("    <Channel>"))

                Select Case ChannelNo

                    Case 1

                        ' Without a name, a default name and a "Channel n of count" comment are
                        ' written; a given name gets no comment element.
                        If String.IsNullOrEmpty(ChannelName_1) Then
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>Channel " & ChannelNo & "</Name>"))
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Comment>Channel " & ChannelNo & " of " & Channels.Count & "</Comment>"))
                        Else
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>" & System.Security.SecurityElement.Escape(ChannelName_1) & "</Name>"))
                        End If

                        ' Preview samples for this channel go into the same buffer, inside its
                        ' Channel element.
                        StorePreviewData(BufferOfXMLContent, I_1, Q_1, IsPolarData)

                    Case 2

                        If String.IsNullOrEmpty(ChannelName_2) Then
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>Channel " & ChannelNo & "</Name>"))
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Comment>Channel " & ChannelNo & " of " & Channels.Count & "</Comment>"))
                        Else
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>" & System.Security.SecurityElement.Escape(ChannelName_2) & "</Name>"))
                        End If

                        StorePreviewData(BufferOfXMLContent, I_2, Q_2, IsPolarData)

                    Case 3

                        If String.IsNullOrEmpty(ChannelName_3) Then
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>Channel " & ChannelNo & "</Name>"))
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Comment>Channel " & ChannelNo & " of " & Channels.Count & "</Comment>"))
                        Else
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>" & System.Security.SecurityElement.Escape(ChannelName_3) & "</Name>"))
                        End If


                        StorePreviewData(BufferOfXMLContent, I_3, Q_3, IsPolarData)

                    Case 4

                        If String.IsNullOrEmpty(ChannelName_4) Then
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>Channel " & ChannelNo & "</Name>"))
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Comment>Channel " & ChannelNo & " of " & Channels.Count & "</Comment>"))
                        Else
                            BufferOfXMLContent.AddRange(LineAsBytes("      <Name>" & System.Security.SecurityElement.Escape(ChannelName_4) & "</Name>"))
                        End If

                        StorePreviewData(BufferOfXMLContent, I_4, Q_4, IsPolarData)

                End Select

                BufferOfXMLContent.AddRange(LineAsBytes("    </Channel>"))

            Next

            BufferOfXMLContent.AddRange(LineAsBytes("    </ArrayOfChannel>"))
            BufferOfXMLContent.AddRange(LineAsBytes("  </PreviewData>"))
            BufferOfXMLContent.AddRange(LineAsBytes("</RS_IQ_TAR_FileFormat>"))

            ' Returns the finished XML bytes; the other results reach the caller through the ByRef
            ' parameters.
            Return BufferOfXMLContent.ToArray

        End Function

#End Region

End Class

End Namespace

#End If
