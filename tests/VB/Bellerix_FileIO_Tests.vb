' Tests of the 010 file-format area: every job writes and reads real files in a temporary folder
' that is deleted afterwards; hand-made files are written by the tests themselves.
Imports Xunit
Imports System.IO
Imports VelreFen.BELLERIX.FileIO
Imports VelreFen.BELLERIX.XML_IO
Imports BX = VelreFen.BELLERIX

''' <summary>
''' xUnit creates a new instance for each test, so every test gets its own folder from the
''' constructor, and Dispose deletes that folder afterwards even when an assertion failed.
''' </summary>
Public Class Bellerix_FileIO_Tests
    Implements IDisposable

    ''' <summary>
    ''' The "N" format writes the Guid as 32 hex digits without dashes, which gives each instance a
    ''' folder name that no other run shares.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "bx_fileio_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' Fixing the thread culture to en-US keeps culture-dependent number formatting and parsing
        ' in the tested code from changing the expected texts. It only affects the thread that
        ' runs the test.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes every file and subfolder the test wrote, including the
        ' folders created for tar.
        Directory.Delete(Dir, True)
    End Sub

    Private Function P(ByVal Name As String) As String
        Return Path.Combine(Dir, Name)
    End Function
    ''' <summary>
    ''' Parsing with the invariant culture makes "2.5" mean 2.5 under any culture. Because the comma
    ''' separates values, D cannot take decimal commas: D("1.5,2,3") gives {1.5, 2, 3}.
    ''' </summary>
    Private Shared Function D(ByVal Text As String) As Double()
        Return Text.Split(","c).Select(Function(x) Double.Parse(x, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function
    ''' <summary>
    ''' Each parsed Double is narrowed to Single, giving the expected arrays for the Single
    ''' overloads. The test values are exactly representable, so nothing is lost.
    ''' </summary>
    Private Shared Function S(ByVal Text As String) As Single()
        Return D(Text).Select(Function(x) CSng(x)).ToArray()
    End Function
    ''' <summary>
    ''' BitConverter.ToString writes bytes as "00-00-80-3F"; swapping the dashes for spaces matches
    ''' the expected strings in the tests.
    ''' </summary>
    Private Shared Function Hex(ByVal Bytes As IEnumerable(Of Byte)) As String
        Return BitConverter.ToString(Bytes.ToArray()).Replace("-", " ")
    End Function
    ''' <summary>
    ''' BitConverter.GetBytes uses the machine's byte order, so on a little-endian machine
    ''' Int16File(1, 2) yields the bytes 01 00 02 00. The Intel-order reads below depend on that.
    ''' </summary>
    Private Shared Function Int16File(ByVal ParamArray V() As Short) As Byte()
        Return V.SelectMany(Function(x) BitConverter.GetBytes(x)).ToArray()
    End Function

    ' ---- ASCII I/Q layouts, written and read back ("|" stands for CrLf) ----
    <Theory>
    <InlineData(0, 2, False, "1;2.5;3|4;-5;6")>
    <InlineData(0, 0, False, "1;4;2.5;-5;3;6")>
    <InlineData(0, 1, False, "1;2.5;3;4;-5;6")>
    <InlineData(1, 2, False, "1;4|2.5;-5|3;6")>
    <InlineData(1, 2, True, "4;1|-5;2.5|6;3")>
    <InlineData(1, 0, False, "1|4|2.5|-5|3|6")>
    <InlineData(1, 1, False, "1|2.5|3|4|-5|6")>
    Public Sub ASCII_SaveLoadLayouts(ByVal Direction As Integer, ByVal Order As Integer, ByVal QFirst As Boolean, ByVal Expected As String)
        Dim fd As New cFormatDescription With {.FileName = P("iq.txt"), .IQFileType = eIQFileTypes.ASCII_1File,
            .ASCIIDataDirection = CType(Direction, eASCIIDataDirection), .ASCIIIQDataOrder = CType(Order, eASCIIIQDataOrder),
            .ASCIIIQ1stValue = If(QFirst, eASCIIIQ1stValue.Q, eASCIIIQ1stValue.I),
            .ASCIIDecimalSeparator = eASCIISeparator.Dot}
        ' The values include a fraction and a negative number, so the decimal point and the sign
        ' are both checked in the written text.
        Dim I() As Double = {1, 2.5, 3}, Q() As Double = {4, -5, 6}
        Assert.True(ASCII_IO.SaveASCII(Of Double)(fd, I, Q))
        ' Each "|" in the expected text stands for CrLf, and no line break is expected after the
        ' last value.
        Assert.Equal(Expected.Replace("|", vbCrLf), File.ReadAllText(fd.FileName))
        Dim I2() As Double = Nothing, Q2() As Double = Nothing
        ' Reading back with the same description must return 3 samples equal to those written, so
        ' each layout is checked as a round trip.
        Assert.Equal(3, ASCII_IO.LoadASCII(fd, I2, Q2))
        Assert.Equal(I, I2)
        Assert.Equal(Q, Q2)
    End Sub

    ' ---- hand-made ASCII, vector files, separator detection, two files ----
    <Fact>
    Public Sub ASCII_HandMadeVectorsAndTwoFiles()
        ' The hand-made file uses a decimal comma inside semicolon columns, so "1,5;4" has to be
        ' read as I = 1.5 and Q = 4.
        File.WriteAllText(P("h.txt"), "1,5;4" & vbCrLf & "2;-5,25" & vbCrLf & "3;6")
        Dim fd As New cFormatDescription With {.FileName = P("h.txt"), .ASCIIDataDirection = eASCIIDataDirection.SampleIndexInTopToDown,
            .ASCIIDecimalSeparator = eASCIISeparator.Comma}
        Dim I() As Double = Nothing, Q() As Double = Nothing
        Assert.Equal(3, ASCII_IO.LoadASCII(fd, I, Q))
        Assert.Equal(D("1.5,2,3"), I)
        Assert.Equal(D("4,-5.25,6"), Q)
        ' IgnoreStart = 1 skips the first sample line and ValuesToRead = 1 reads one line, which
        ' leaves only "2;-5,25".
        fd.IgnoreStart = 1 : fd.ValuesToRead = 1
        Assert.Equal(1, ASCII_IO.LoadASCII(fd, I, Q))
        Assert.Equal({2.0}, I)
        Assert.Equal({-5.25}, Q)

        File.WriteAllText(P("v.txt"), "1.5;2;3")
        Dim V() As Double = Nothing
        ' This vector overload takes the separator as an enum, while the calls below pass it as a
        ' string together with an offset and a length, where -1 means no length set.
        Assert.True(ASCII_IO.LoadASCII(P("v.txt"), V, eASCIISeparator.SemiColon))
        Assert.Equal(D("1.5,2,3"), V)
        Assert.False(ASCII_IO.LoadASCII(P("v.txt"), V, 3, -1, ";"))      ' offset past the file's values
        Assert.False(ASCII_IO.LoadASCII(P("v.txt"), V, 1, 3, ";"))       ' file too short for the length
        ' The file now ends with a separator. The next two loads show that a trailing ";" adds no
        ' extra value to skip or to count.
        File.WriteAllText(P("v.txt"), "1.5;2;3;")
        Assert.True(ASCII_IO.LoadASCII(P("v.txt"), V, 1, -1, ";"))       ' the first value skipped
        Assert.Equal(D("2,3"), V)
        Assert.True(ASCII_IO.LoadASCII(P("v.txt"), V, 0, 2, ";"))        ' a set length, before the trailing separator
        Assert.Equal(D("1.5,2"), V)

        Dim Col As String = Nothing, Dec As String = Nothing
        ' In "1,5;2,5;3,5" the comma sits between digits inside each field, so it is expected as
        ' the decimal separator and ";" as the column separator.
        ASCII_IO.DetectColumnSeparator("1,5;2,5;3,5", Col, Dec)
        Assert.Equal(";", Col)
        Assert.Equal(",", Dec)

        ' two-file save: I in FileName, Q in FileNameSecondary
        Dim fd2 As New cFormatDescription With {.IQFileType = eIQFileTypes.ASCII_2Files, .FileName = P("i.txt"), .FileNameSecondary = P("q.txt")}
        ' In the two-file layout each file holds one row of values separated by ";", with no line
        ' break at the end.
        Assert.True(ASCII_IO.SaveASCII(Of Double)(fd2, D("1,2"), D("3,4")))
        Assert.Equal("1;2", File.ReadAllText(P("i.txt")))
        Assert.Equal("3;4", File.ReadAllText(P("q.txt")))
    End Sub

    ' ---- binary I/Q words, byte orders, scaling; written, compared and read back ----
    <Theory>
    <InlineData(eBinaryDataType.Float_32Bit, eIQDataOrder.DataOrderIQIQIQ, eByteOrder.IntelOrder, 1, 0, "1,2", "3,4", "00 00 80 3F 00 00 40 40 00 00 00 40 00 00 80 40")>
    <InlineData(eBinaryDataType.Fixed_16Bit_Signed, eIQDataOrder.DataOrderIQIQIQ, eByteOrder.MotorolaOrder, 1000, 0, "1,2", "3,4", "03 E8 0B B8 07 D0 0F A0")>
    <InlineData(eBinaryDataType.Fixed_16Bit_Signed, eIQDataOrder.DataOrderIIIQQQ, eByteOrder.IntelOrder, 1000, 0, "1,2", "3,4", "E8 03 D0 07 B8 0B A0 0F")>
    <InlineData(eBinaryDataType.Fixed_16Bit_Signed, eIQDataOrder.DataOrderIIIQQQ, eByteOrder.MotorolaOrder, 1000, 0, "1,2", "3,4", "03 E8 07 D0 0B B8 0F A0")>
    <InlineData(eBinaryDataType.Fixed_8Bit_UnSigned, eIQDataOrder.DataOrderIQIQIQ, eByteOrder.IntelOrder, 64, 128, "1,-1", "0.5,0", "C0 A0 40 80")>
    Public Sub Binary_SaveLoadFormats(ByVal Type As eBinaryDataType, ByVal Order As eIQDataOrder, ByVal ByteOrder As eByteOrder, ByVal Scaling As Double, ByVal Offset As Double, ByVal Ic As String, ByVal Qc As String, ByVal Expected As String)
        ' Only the fields set in the next lines change. The rest keep the defaults of
        ' GetDefaultFormat_IQ, which elsewhere describe as Binary_1File.
        Dim fd As cFormatDescription = cFormatDescription.GetDefaultFormat_IQ()
        fd.FileName = P("iq.bin") : fd.BinaryDataType = Type : fd.IQDataOrder = Order : fd.ByteOrder = ByteOrder
        fd.FixedPointScaling = Scaling : fd.FixedPointOffset = Offset
        Assert.True(Binary_IO.SaveBinaryData(fd, D(Ic), D(Qc)))
        Assert.Equal(Expected, Hex(File.ReadAllBytes(fd.FileName)))
        Dim I() As Double = Nothing, Q() As Double = Nothing, Is1() As Single = Nothing, Qs() As Single = Nothing
        ' The same file is read twice, through the Double and the Single overloads. Every test
        ' value is exactly representable after the fixed-point or float round trip, so exact
        ' equality holds.
        Assert.Equal(2, Binary_IO.LoadBinaryData(fd, I, Q))
        Assert.Equal(D(Ic), I)
        Assert.Equal(D(Qc), Q)
        Assert.Equal(2, Binary_IO.LoadBinaryData(fd, Is1, Qs))
        Assert.Equal(S(Ic), Is1)
        Assert.Equal(S(Qc), Qs)
    End Sub

    ' ---- hand-made int16 files, IgnoreStart/ValuesToRead, typed vectors, short files, two files ----
    <Fact>
    Public Sub Binary_HandMadeFilesAndVectors()
        File.WriteAllBytes(P("b.bin"), Int16File(1, 2, 3, 4, 5, 6, 7, 8))
        Dim fd As cFormatDescription = cFormatDescription.GetDefaultFormat_IQ()
        fd.FileName = P("b.bin") : fd.BinaryDataType = eBinaryDataType.Fixed_16Bit_Signed : fd.IQDataOrder = eIQDataOrder.DataOrderIIIQQQ
        Dim I() As Double = Nothing, Q() As Double = Nothing
        Assert.Equal(4, Binary_IO.LoadBinaryData(fd, I, Q))
        Assert.Equal(D("1,2,3,4"), I) : Assert.Equal(D("5,6,7,8"), Q)
        ' IgnoreStart counts samples, not words: one skipped sample drops both 1 and 5, leaving I
        ' 2,3,4 and Q 6,7,8.
        fd.IgnoreStart = 1
        Assert.Equal(3, Binary_IO.LoadBinaryData(fd, I, Q))
        Assert.Equal(D("2,3,4"), I) : Assert.Equal(D("6,7,8"), Q)
        fd.IQDataOrder = eIQDataOrder.DataOrderIQIQIQ : fd.ValuesToRead = 2
        Assert.Equal(2, Binary_IO.LoadBinaryData(fd, I, Q))
        Assert.Equal(D("3,5"), I) : Assert.Equal(D("4,6"), Q)

        ' typed vectors: all, IgnoreStart, OnlyRead, Motorola order; as Double through a description
        File.WriteAllBytes(P("v.bin"), Int16File(1, 2, 3, 4, 5))
        Dim V() As Short = Nothing
        Assert.Equal(5, Binary_IO.LoadBinaryData(P("v.bin"), V)) : Assert.Equal(New Short() {1, 2, 3, 4, 5}, V)
        ' The third argument skips that many values, and the fourth limits the count, with -1
        ' meaning not set; so (-1, 2) reads the first two values.
        Assert.Equal(4, Binary_IO.LoadBinaryData(P("v.bin"), V, 1)) : Assert.Equal(New Short() {2, 3, 4, 5}, V)
        Assert.Equal(2, Binary_IO.LoadBinaryData(P("v.bin"), V, -1, 2)) : Assert.Equal(New Short() {1, 2}, V)
        ' Read in Motorola order, the little-endian bytes are swapped. Each small value moves into
        ' the high byte, so 1 becomes 256 and 5 becomes 1280.
        Assert.Equal(5, Binary_IO.LoadBinaryData(P("v.bin"), V, -1, -1, eByteOrder.MotorolaOrder))
        Assert.Equal(New Short() {256, 512, 768, 1024, 1280}, V)
        Dim Vd() As Double = Nothing
        Dim fv As cFormatDescription = cFormatDescription.GetDefaultFormat_Trace32Bit()
        fv.FileName = P("b.bin") : fv.BinaryDataType = eBinaryDataType.Fixed_16Bit_Signed
        Assert.Equal(8, Binary_IO.LoadBinaryDataAsDouble(fv, Vd))
        Assert.Equal(D("1,2,3,4,5,6,7,8"), Vd)

        ' short files: nothing to read gives 0 and Nothing
        File.WriteAllBytes(P("short.bin"), {1, 2})
        ' IgnoreStart and ValuesToRead are reset because they still hold 1 and 2 from above. Two
        ' bytes are less than one 32-bit float, so nothing can be read.
        fd.FileName = P("short.bin") : fd.BinaryDataType = eBinaryDataType.Float_32Bit : fd.IgnoreStart = 0 : fd.ValuesToRead = -1
        Assert.Equal(0, Binary_IO.LoadBinaryData(fd, I, Q))
        Dim Vi() As Integer = Nothing
        ' A 32-bit Integer vector also needs four bytes. The test expects a count of 0 and the
        ' array left as Nothing.
        Assert.Equal(0, Binary_IO.LoadBinaryData(P("short.bin"), Vi))
        Assert.Null(Vi)

        ' two-file save: I in FileName, Q in FileNameSecondary
        Dim f2 As cFormatDescription = cFormatDescription.GetDefaultFormat_IQ()
        f2.IQFileType = eIQFileTypes.Binary_2Files : f2.FileName = P("i.bin") : f2.FileNameSecondary = P("q.bin")
        Assert.True(Binary_IO.SaveBinaryData(f2, D("1,2"), D("3,4")))
        Assert.Equal("00 00 80 3F 00 00 00 40", Hex(File.ReadAllBytes(P("i.bin"))))
        Assert.Equal("00 00 40 40 00 00 80 40", Hex(File.ReadAllBytes(P("q.bin"))))
    End Sub

    ' ---- IQ-TAR written, listed by GNU tar, read back ----
    <Fact>
    Public Sub IQTAR_WriteAndReadBack()
        Dim fn As String = P("meas.iq.tar")
        ' The archive is saved with a clock of 1 MHz, the comment "cmt" and three complex samples.
        Assert.True(cIQTAR.SaveIQData(fn, "App", 1000000.0, "cmt", S("1,2,3"), S("-1,-2,-3")))
        ' GNU tar must list three members in this order: the description, named after the archive
        ' (meas.iq.tar gives meas.xml), then the stylesheet, then the data file for one complex
        ' float32 channel.
        Assert.Equal({"meas.xml", cIQTAR.IQTARConstants.XSLTFileName, "File.complex.1ch.float32"}, Tar("-tf", fn))
        Dim R As New cIQTAR(fn)
        ' The reader's own member list must match what GNU tar lists, names and order alike.
        Assert.Equal({"meas.xml", cIQTAR.IQTARConstants.XSLTFileName, "File.complex.1ch.float32"}, R.TARElements.Select(Function(e) e.Name).ToArray())
        Dim Data As cIQTAR.sTARElement = R.TARElements(2)
        ' 3 samples x 2 parts x 4 bytes gives 24 bytes of data.
        Assert.Equal(24L, Data.Size)
        Assert.Equal("00 00 80 3F 00 00 80 BF 00 00 00 40 00 00 00 C0 00 00 40 40 00 00 40 C0", Hex(File.ReadAllBytes(fn).Skip(CInt(Data.DataStartPos)).Take(24)))
        Dim X As New Xml.XmlDocument
        X.LoadXml(R.ExtractTarContent(R.TARElements(0)).Replace("&", ""))
        Dim Root As Xml.XmlNode = X.SelectSingleNode(cIQTAR.IQTARConstants.XMLRootNode)
        ' The description has to state 3 samples and the float32 type, and it must contain a
        ' PreviewData node.
        Assert.Equal("3", Root.SelectSingleNode("Samples").InnerText)
        Assert.Equal("float32", Root.SelectSingleNode("DataType").InnerText)
        Assert.NotNull(Root.SelectSingleNode("PreviewData"))
        Assert.Equal(1, R.Channels) : Assert.Equal(1000000.0, R.Clock)
        Dim I() As Single = Nothing, Q() As Single = Nothing
        Assert.True(R.ExtractIQData(1, I, Q))
        Assert.Equal(S("1,2,3"), I) : Assert.Equal(S("-1,-2,-3"), Q)
        ' Start 1 and count 2 return the last two samples of each part.
        Assert.True(R.ExtractIQData(1, I, Q, 1, 2))
        Assert.Equal(S("2,3"), I) : Assert.Equal(S("-2,-3"), Q)
        Assert.False(R.ExtractIQData(2, I, Q))            ' no such channel
        Assert.False(R.ExtractIQData(1, I, Q, 0, 4))      ' more samples than recorded
        Assert.False(R.ExtractIQData(1, I, Q, 3, -1))     ' nothing left after the start

        ' two channels, and ReTARData packs three existing files the same way
        Dim fn2 As String = P("two.iq.tar")
        ' Two named channels, A and B, go into one archive. Reading channel 2 must return B's
        ' data, so channel numbers follow the order of the arguments.
        Assert.True(cIQTAR.SaveIQData(fn2, "App", 1000.0, "", "A", S("1,2"), S("3,4"), "B", S("5,6"), S("7,8"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False))
        Dim R2 As New cIQTAR(fn2)
        Assert.Equal(2, R2.Channels)
        Assert.True(R2.ExtractIQData(2, I, Q))
        Assert.Equal(S("5,6"), I) : Assert.Equal(S("7,8"), Q)
        ' a comment with markup characters leaves a description that any XML reader parses
        Dim fn3 As String = P("marks.iq.tar")
        ' The comment contains "&" and "<b>", which must be escaped in the description. The
        ' XmlDocument below parses it unchanged and must give the text back exactly.
        Assert.True(cIQTAR.SaveIQData(fn3, "App", 1000.0, "I & Q <b>", S("1"), S("2")))
        Dim R3 As New cIQTAR(fn3), X3 As New Xml.XmlDocument
        X3.LoadXml(R3.ExtractTarContent(R3.TARElements(0)))
        Assert.Equal("I & Q <b>", X3.SelectSingleNode(cIQTAR.IQTARConstants.XMLRootNode).SelectSingleNode("Comment").InnerText)
        Directory.CreateDirectory(P("x"))
        ' GNU tar unpacks the first archive into x. ReTARData packs the three files again, and
        ' reading channel 1 back shows the data survived the repack.
        Tar("-xf", fn, "-C", P("x"))
        Assert.True(cIQTAR.ReTARData(P("re.iq.tar"), P("x/meas.xml"), P("x/" & cIQTAR.IQTARConstants.XSLTFileName), P("x/File.complex.1ch.float32")))
        Assert.True(New cIQTAR(P("re.iq.tar")).ExtractIQData(1, I, Q))
        Assert.Equal(S("1,2,3"), I)
    End Sub

    ' ---- hand-made recordings packed by GNU tar (float32 and int16 with scaling) ----
    <Theory>
    <InlineData("float32", "1", "0.5,-0.5,0.25,0.75,1,0", "0.5,0.25,1", "-0.5,0.75,0")>
    <InlineData("int16", "0.5", "2,-4,6,8", "1,3", "-2,4")>
    Public Sub IQTAR_ReadsGnuTar(ByVal Type As String, ByVal Scale As String, ByVal Raw As String, ByVal Ic As String, ByVal Qc As String)
        Dim Src As String = P("src") : Directory.CreateDirectory(Src)
        Dim DataName As String = "File.complex.1ch." & Type
        ' The description is written by hand with only the tags the reader needs. For int16 the
        ' ScalingFactor is 0.5, so the raw pairs (2,-4) and (6,8) become I 1,3 and Q -2,4. The
        ' float32 case uses scale 1, and its raw pairs come out unchanged.
        File.WriteAllText(Path.Combine(Src, "rec.xml"), "<?xml version=""1.0"" encoding=""UTF-8""?><" & cIQTAR.IQTARConstants.XMLRootNode & " fileFormatVersion=""1"">" &
            "<Clock unit=""Hz"">1000000</Clock><Format>complex</Format><DataType>" & Type & "</DataType><ScalingFactor unit=""V"">" & Scale & "</ScalingFactor>" &
            "<NumberOfChannels>1</NumberOfChannels><DataFilename>" & DataName & "</DataFilename></" & cIQTAR.IQTARConstants.XMLRootNode & ">")
        ' Both data files are written in the machine's byte order through BitConverter.
        File.WriteAllBytes(Path.Combine(Src, DataName), If(Type = "int16", Int16File(D(Raw).Select(Function(x) CShort(x)).ToArray()),
            S(Raw).SelectMany(Function(x) BitConverter.GetBytes(x)).ToArray()))
        ' GNU tar packs only the description and the data, without a stylesheet, so the reader has
        ' to cope with an archive made by another packer and with a missing member.
        Tar("-cf", P("gnu.iq.tar"), "-C", Src, "rec.xml", DataName)
        Dim R As New cIQTAR(P("gnu.iq.tar"))
        ' IQFileName must come from the DataFilename tag of the description.
        Assert.Equal(1, R.Channels) : Assert.Equal(1000000.0, R.Clock) : Assert.Equal(DataName, R.IQFileName)
        Assert.Equal(cIQTAR.eDataFormat.Complex, R.DataFormat)
        Assert.Equal(If(Type = "int16", cIQTAR.eDataType.Int16, cIQTAR.eDataType.Float32), R.DataType)
        Dim I() As Single = Nothing, Q() As Single = Nothing
        Assert.True(R.ExtractIQData(1, I, Q))
        Assert.Equal(S(Ic), I) : Assert.Equal(S(Qc), Q)
    End Sub

    Private Function Tar(ByVal ParamArray Args() As String) As String()
        ' Each argument is put in quotes so that paths containing spaces reach tar as one
        ' argument.
        Dim psi As New Diagnostics.ProcessStartInfo("tar", String.Join(" ", Args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using pr As Diagnostics.Process = Diagnostics.Process.Start(psi)
            ' Standard output is read asynchronously before waiting, so tar cannot block on a full
            ' pipe while the test waits for it to exit.
            Dim Out As Task(Of String) = pr.StandardOutput.ReadToEndAsync()
            ' After 60 s the process is killed and the test fails. Otherwise it must have ended
            ' with exit code 0.
            If Not pr.WaitForExit(60000) Then pr.Kill() : Assert.True(False, "tar did not finish within 60 s")
            Assert.Equal(0, pr.ExitCode)
            ' The output is split on LF with empty entries dropped, so a tar -tf listing becomes
            ' one member name per element.
            Return Out.Result.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ' ---- WV waveform written (SMU and SMIQ), opened and read back; bad files ----
    <Fact>
    Public Sub WV_WriteOpenLoad()
        ' A fixed date makes the DATE tag predictable for the comparison of the header.
        Dim W As New cWV_IO With {.DateTime = New Date(2020, 1, 2, 3, 4, 5)}
        Assert.True(W.SaveWV(P("a.wv"), D("0.5,-0.5"), D("0,1")))
        ' These are the defaults of a fresh writer: an SMU-WV type, the default comment, a 10 MHz
        ' clock, level offsets and a marker list. WAVEFORM-9 counts the "#" plus 2 samples x 4
        ' bytes.
        Dim Head As String = "{TYPE: SMU-WV,0}{COMMENT: generated via .NET}{DATE: 2020-01-02;03-04-05}{CLOCK: 10000000}{SAMPLES: 2}" &
            "{LEVEL OFFS: 1.25,-0.97}{MARKER LIST 1: 0:1;10:0;1:0}{WAVEFORM-9: #"
        Dim B() As Byte = File.ReadAllBytes(P("a.wv"))
        Assert.Equal(Head, Text.Encoding.ASCII.GetString(B, 0, Head.Length))
        ' After the header come 8 bytes of I/Q words and then the closing character, which makes
        ' up the 9 that the tag announces.
        Assert.Equal("00 40 00 00 01 C0 FF 7F 7D", Hex(B.Skip(Head.Length)))

        Dim R As New cWV_IO
        Assert.True(R.OpenWV(P("a.wv")))
        Assert.Equal(2L, R.Samples) : Assert.Equal(10000000.0, R.Clock) : Assert.Equal("generated via .NET", R.Comment)
        Assert.Equal(New Date(2020, 1, 2, 3, 4, 5), R.DateTime)
        ' OpenWV must give back the level offsets written in the header tag, RMS first and then
        ' peak.
        Assert.Equal(1.25, R.RMSOffset) : Assert.Equal(-0.97, R.PeakOffset)
        Assert.Equal(Head.Length, R.WaveformStartPos) : Assert.False(R.Crypted)
        Dim I() As Short = Nothing, Q() As Short = Nothing
        Assert.Equal(2, R.LoadWVData(I, Q))
        Assert.Equal(New Short() {16384, -16383}, I) : Assert.Equal(New Short() {0, 32767}, Q)
        ' a comment with characters of two bytes each in the file
        W.Comment = "Rauschen µ ä"
        W.SaveWV(P("u.wv"), D("0.5,-0.5"), D("0,1"))
        Assert.True(R.OpenWV(P("u.wv"))) : Assert.Equal("Rauschen µ ä", R.Comment)
        Assert.Equal(2, R.LoadWVData(I, Q)) : Assert.Equal(New Short() {16384, -16383}, I)

        ' markers; the SMIQ target writes ": 0,#" and offset-binary words, no level tags or markers
        W.MarkerList = {New cWV_IO.sMarkerControl(1, 100, 200)}
        W.SaveWV(P("m.wv"), New Double(999) {}, New Double(999) {}, 1, 1)
        Assert.Contains("{MARKER LIST 1: 0:0;100:1;200:0;999:0}", File.ReadAllText(P("m.wv")))
        ' The SMIQ target writes the type "WV", no LEVEL OFFS tag, and "WAVEFORM-7: 0,#", where 7
        ' is the three characters "0,#" plus one sample of 4 bytes.
        W.TargetARB = cWV_IO.eARBGenerator.SMIQB60
        Assert.True(W.SaveWV(P("s.wv"), D("0"), D("0")))
        Dim T As String = File.ReadAllText(P("s.wv"), Text.Encoding.ASCII)
        Assert.StartsWith("{TYPE: WV,0}", T) : Assert.DoesNotContain("LEVEL OFFS", T) : Assert.Contains("{WAVEFORM-7: 0,#", T)
        Assert.True(R.OpenWV(P("s.wv")))
        ' WaveformStartPos points just past the "#", where the first data byte begins.
        Assert.Equal(T.IndexOf("#") + 1, R.WaveformStartPos)
        Assert.Equal(1, R.LoadWVData(I, Q))
        Assert.Equal(CShort(-32768), I(0))                 ' 32768 offset-binary, read raw

        ' a missing file and a file without WAVEFORM tag throw; an encrypted tag sets Crypted
        Assert.ThrowsAny(Of Exception)(Function() R.OpenWV(P("none.wv")))
        Assert.Equal("", R.FileName)
        File.WriteAllText(P("bad.wv"), "{TYPE: SMU-WV,0}{COMMENT: x}")
        Assert.ThrowsAny(Of Exception)(Function() R.OpenWV(P("bad.wv")))
        ' A WWAVEFORM tag does not make opening fail; instead it sets Crypted.
        File.WriteAllText(P("c.wv"), "{TYPE: SMU-WV,0}{WWAVEFORM-5: #abcd}")
        Assert.True(R.OpenWV(P("c.wv")))
        Assert.True(R.Crypted)
    End Sub

    ' ---- Touchstone files (2-port MA, 1-port RI, v2 keywords) and broken files ----
    <Fact>
    Public Sub TouchStone_Load()
        ' Each data line holds a frequency and four magnitude/angle pairs in the order 11, 21, 12,
        ' 22. ParameterMatrix(row, column) then picks S(row)(column): (1,2) is the third pair and
        ' (2,1) the second.
        File.WriteAllLines(P("t.s2p"), {"! test", "# GHz S ma R 50", "1.0 0.5 -30 0.9 10 0.8 11 0.4 -20", "2.0 0.4 -40 0.7 5 0.6 6 0.3 -25"})
        Dim T As New cTouchStone
        Assert.True(T.LoadFile(P("t.s2p")))
        Assert.Equal(2, T.ParameterMatrixOrder)
        ' The frequency axis keeps the unit of the file, so GHz values stay 1 and 2, and the unit
        ' text is kept as written.
        Assert.Equal(D("1,2"), T.FrequencyAxis)
        Assert.Equal("GHz", T.FrequencyUnit) : Assert.Equal(50.0, T.Resistance) : Assert.Equal({"test"}, T.Header)
        Assert.Equal(D("0.5,0.4"), T.ParameterMatrix(1, 1, cTouchStone.eFormatAspect.Magnitude))
        Assert.Equal(D("0.8,0.6"), T.ParameterMatrix(1, 2, cTouchStone.eFormatAspect.Magnitude))   ' pairs 11, 21, 12, 22
        Assert.Equal(D("10,5"), T.ParameterMatrix(2, 1, cTouchStone.eFormatAspect.Angle))
        Assert.Equal({cTouchStone.eFormatAspect.Magnitude, cTouchStone.eFormatAspect.Angle}, T.ParameterMatrixAspects)

        ' The option line uses mixed case and a blank line comes before the data, and both must be
        ' accepted. With RI, the values are read as real and imaginary parts.
        File.WriteAllLines(P("t.s1p"), {"# MHZ S RI R 50", "", "100 0.1 0.2", "200 0.3 0.4"})
        Assert.True(T.LoadFile(P("t.s1p")))
        Assert.Equal(D("0.1,0.3"), T.ParameterMatrix(1, 1, cTouchStone.eFormatAspect.Real))
        Assert.Equal(D("0.2,0.4"), T.ParameterMatrix(1, 1, cTouchStone.eFormatAspect.Imaginary))

        ' A version 2 file with bracketed keywords must still give the same parameter data, and it
        ' must also fill V2Parameters.
        File.WriteAllLines(P("v2.s1p"), {"[Version] 2.0", "# GHZ S MA R 50", "[Number of Ports] 1", "[Network Data]", "1 0.5 10", "2 0.6 20", "[End]"})
        Assert.True(T.LoadFile(P("v2.s1p")))
        Assert.Equal(D("0.5,0.6"), T.ParameterMatrix(1, 1, cTouchStone.eFormatAspect.Magnitude))
        Assert.True(T.V2Parameters.Count > 0)

        Assert.False(T.LoadFile(P("none.s2p")))                            ' missing file
        File.WriteAllLines(P("one.s1p"), {"# GHZ S MA R 50", "1 0.5 10"})  ' one data line: order unknown
        Assert.False(T.LoadFile(P("one.s1p")))
        Assert.NotEmpty(T.ParsingProblems)
        File.WriteAllLines(P("head.s1p"), {"! no data", "# GHZ S MA R 50"})  ' header only, and an empty file
        Assert.False(T.LoadFile(P("head.s1p")))
        File.WriteAllText(P("empty.s1p"), "")
        Assert.False(T.LoadFile(P("empty.s1p")))
    End Sub

    ' ---- IBN files (plain and extended header), header-only file ----
    <Fact>
    Public Sub IBN_SaveLoad()
        ' Only the sample rate and the oversampling rate are set. On loading, SymbolRate comes
        ' back as 1000000 / 4 = 250000, with Symbols 0.
        Dim Info As New cIBNFormat.sIBNHeader With {.SampleRate = 1000000.0, .OSRate = 4}
        cIBNFormat.SaveIBNFile(P("a.ibn"), S("1,2"), S("3,4"), Info, False, True, False)
        ' The file is a 40-byte header followed by four 32-bit floats, 16 bytes, for the two
        ' samples.
        Assert.Equal("28 00 00 00 02 00 00 00 52 26 53 00 00 00 00 00 80 84 0E 41 04 00 00 00 00 00 00 00 00 00 00 00 80 84 2E 41 00 00 00 00 " &
                     "00 00 80 3F 00 00 00 40 00 00 40 40 00 00 80 40", Hex(File.ReadAllBytes(P("a.ibn"))))
        Dim I() As Single = Nothing, Q() As Single = Nothing, R As New cIBNFormat.sIBNHeader
        Assert.Equal(2, cIBNFormat.LoadIBNFile(P("a.ibn"), I, Q, R))
        Assert.Equal(S("1,2"), I) : Assert.Equal(S("3,4"), Q)
        Assert.Equal(250000.0, R.SymbolRate) : Assert.Equal(4, R.OSRate) : Assert.Equal(0UI, R.Symbols)

        ' With the other three options set, the file grows to 80 bytes, which leaves 64 bytes of
        ' header before the same 16 data bytes.
        cIBNFormat.SaveIBNFile(P("x.ibn"), S("1,2"), S("3,4"), Info, True, True, True)
        Assert.Equal(80L, New FileInfo(P("x.ibn")).Length)
        Assert.Equal(2, cIBNFormat.LoadIBNFile(P("x.ibn"), I, Q, R))
        Assert.Equal(S("3,4"), Q)

        File.WriteAllBytes(P("h.ibn"), File.ReadAllBytes(P("a.ibn")).Take(40).ToArray())   ' header only
        Assert.Equal(0, cIBNFormat.LoadIBNFile(P("h.ibn"), I, Q, R))
        Assert.Null(I)
    End Sub

    ' ---- MATLAB FIR coefficient file; a file without the Numerator tag ----
    <Fact>
    Public Sub FCF_Load()
        ' The lines after "Numerator:" may be real, as in " 0.25", or complex, as in "a+bi" or
        ' "a-bi", also with exponents. Real lines get an imaginary part of 0.
        File.WriteAllLines(P("f.fcf"), {"% Generated by MATLAB", "Numerator:", " 0.25", " 0.5", "-0.25-0.5i", "0.125+0.25i", "1.5e-03+2.0e-04i"})
        Dim Re() As Double = Nothing, Im() As Double = Nothing
        ' Nothing is returned when loading succeeds. A file without the Numerator tag returns
        ' something else and leaves Re empty.
        Assert.Null(FilterFile_IO.LoadFCF_FIR(P("f.fcf"), Re, Im))
        Assert.Equal(D("0.25,0.5,-0.25,0.125,0.0015"), Re)
        Assert.Equal(D("0,0,-0.5,0.25,0.0002"), Im)
        File.WriteAllLines(P("n.fcf"), {"% x", "0.5"})
        Assert.NotNull(FilterFile_IO.LoadFCF_FIR(P("n.fcf"), Re, Im))
        Assert.Empty(Re)
    End Sub

    ' ---- 89600 VSA CSV written and read; hand-made comma file; missing and short files ----
    <Fact>
    Public Sub VSA_CSV_WriteRead()
        Assert.True(Agilent_89604_CSV.WriteData(P("a.csv"), D("0.5,1.25"), D("-0.25,0")))
        ' A fixed eight-line header ends with "Y", followed by one "I;Q" line per sample. The
        ' expected lines show the leading zero dropped from 0.5. XDelta 9.765625e-08 s equals 1 /
        ' 10,240,000.
        Assert.Equal({"InputZoom;TRUE", "InputCenter;1000000000.0", "InputRange;0.562341325190349", "XStart;0.0", "XDelta;9.765625e-08",
                      "XUnit;Sec", "YUnit;V", "Y", ".5;-.25", "1.25;0"}, File.ReadAllLines(P("a.csv")))
        Dim I() As Double = Nothing, Q() As Double = Nothing
        Assert.True(Agilent_89604_CSV.ReadData(P("a.csv"), I, Q))
        Assert.Equal(D("0.5,1.25"), I) : Assert.Equal(D("-0.25,0"), Q)
        ' The first eight lines are kept as the header, and the data lines use decimal commas,
        ' which the reader must accept as well.
        File.WriteAllLines(P("c.csv"), File.ReadAllLines(P("a.csv")).Take(8).Concat({"0,5;-0,25", "1,25;0,75"}))
        Assert.True(Agilent_89604_CSV.ReadData(P("c.csv"), I, Q))
        Assert.Equal(D("0.5,1.25"), I) : Assert.Equal(D("-0.25,0.75"), Q)
        Assert.False(Agilent_89604_CSV.ReadData(P("none.csv"), I, Q))
        ' A file with the header but no data lines is expected to fail.
        File.WriteAllLines(P("s.csv"), File.ReadAllLines(P("a.csv")).Take(8))
        Assert.False(Agilent_89604_CSV.ReadData(P("s.csv"), I, Q))
    End Sub

    ' ---- plain CSV table ----
    <Fact>
    Public Sub CSVWriter_WriteAll()
        Dim W As New cCSVWriter
        W.Append({"a", "b"}) : W.Append({"1", "2.5"})
        Assert.True(W.WriteAll(P("t.csv")))
        ' Each appended row becomes one line, with its cells joined by ";" and ended by
        ' Environment.NewLine, the last row included.
        Assert.Equal("a;b" & Environment.NewLine & "1;2.5" & Environment.NewLine, File.ReadAllText(P("t.csv")))
    End Sub

    ' ---- format description text, value ranges, file types, default name, editor ----
    <Fact>
    Public Sub FormatDescription_Services()
        Dim fd As cFormatDescription = cFormatDescription.GetDefaultFormat_IQ()
        Dim G As Func(Of [Enum], String) = AddressOf BX.ComponentModel.EnumDesciptionConverter.GetEnumDescription
        ' Converting the description to String joins the texts of file type, data type, I/Q order
        ' and byte order with " ; ".
        Assert.Equal(String.Join(" ; ", G(eIQFileTypes.Binary_1File), G(eBinaryDataType.Float_32Bit), G(eIQDataOrder.DataOrderIQIQIQ), G(eByteOrder.IntelOrder)), CType(fd, String))
        fd.IQFileType = eIQFileTypes.ASCII_1File
        ' For an ASCII file type the text has seven parts.
        Assert.Equal(7, fd.DescribeAsString().Split({" ; "}, StringSplitOptions.None).Length)
        ' The default trace description is just the description text of its Scalar data format.
        Assert.Equal(G(eDataFormat.Scalar), cFormatDescription.GetDefaultFormat_Trace32Bit().DescribeAsString())

        Assert.Equal("--- (floating point format)", fd.ResultingValueRange)
        fd.BinaryDataType = eBinaryDataType.Fixed_16Bit_Signed : fd.FixedPointScaling = 32768
        ' 16-bit signed words span -32768 to 32767. Divided by 32768, that gives -1 to 32767/32768
        ' = 0.999969482421875.
        Assert.Equal("-1 ... .999969482421875", fd.ResultingValueRange)
        fd.BinaryDataType = eBinaryDataType.Fixed_8Bit_UnSigned : fd.FixedPointScaling = 64 : fd.FixedPointOffset = 128
        ' 8-bit unsigned words span 0 to 255. (0 - 128) / 64 = -2 and (255 - 128) / 64 = 1.984375.
        Assert.Equal("-2 ... 1.984375", fd.ResultingValueRange)

        Assert.Equal("BIN files (*.bin)|*.bin|All files (*.*)|*.*", IQFileTypeServices.GetFileFilter(eIQFileTypes.Binary_1File))
        Assert.Equal("exported", IQFileTypeServices.GetExtension(eIQFileTypes.FSxExported))

        ' the default name lands in the folder of the current name, and a save writes it there
        Dim f2 As cFormatDescription = cFormatDescription.GetDefaultFormat_IQ()
        f2.FileName = P("x.bin") : f2.Matlab_SignalName = "Signal"
        ' The new name comes from Matlab_SignalName plus the binary extension, in the folder of
        ' x.bin, so the save must create Signal.bin next to it.
        f2.SetDefaultFileNameInSamePath()
        Assert.True(Binary_IO.SaveBinaryData(f2, D("1"), D("2")))
        Assert.True(File.Exists(P("Signal.bin")))

        ' the editor returns the dialog's copy on OK and the value passed in on Cancel
        Dim Ed As New FormatDescriptionEditor
        ' When the dialog returns OK, the editor hands back a different object that carries the
        ' same description. On Cancel, it returns the very object passed in.
        Dim NewV As Object = Ed.EditValue(Nothing, New EditorHost(Windows.Forms.DialogResult.OK), fd)
        Assert.NotSame(fd, NewV)
        Assert.Equal(fd.DescribeAsString(), CType(NewV, cFormatDescription).DescribeAsString())
        Assert.Same(fd, Ed.EditValue(Nothing, New EditorHost(Windows.Forms.DialogResult.Cancel), fd))
    End Sub

    ' Answers the editor's service request and closes its dialog with a fixed result.
    Private Class EditorHost
        Implements IServiceProvider, Windows.Forms.Design.IWindowsFormsEditorService
        Private ReadOnly Result As Windows.Forms.DialogResult
        Sub New(ByVal Result As Windows.Forms.DialogResult)
            Me.Result = Result
        End Sub
        ''' <summary>
        ''' Any service request is answered with this object, so the editor gets it as its
        ''' IWindowsFormsEditorService.
        ''' </summary>
        Function GetService(ByVal t As Type) As Object Implements IServiceProvider.GetService
            Return Me
        End Function
        ''' <summary>
        ''' The fixed result is returned without showing the form, so the editor test runs without a
        ''' display.
        ''' </summary>
        Function ShowDialog(ByVal f As Windows.Forms.Form) As Windows.Forms.DialogResult Implements Windows.Forms.Design.IWindowsFormsEditorService.ShowDialog
            Return Result
        End Function
        Sub CloseDropDown() Implements Windows.Forms.Design.IWindowsFormsEditorService.CloseDropDown
        End Sub
        Sub DropDownControl(ByVal c As Windows.Forms.Control) Implements Windows.Forms.Design.IWindowsFormsEditorService.DropDownControl
        End Sub
    End Class

    ' ---- XML result file written, saved, loaded, transformed and filtered ----
    <Fact>
    Public Sub XMLResults_WriteSaveFilter()
        Dim W As New cXMLResultWriter
        W.DescribeDocument("Description", "test")
        W.ExtendDescription("F", "Frequency", "Hz")
        W.AddAtom("A1") : W.DescribeAtom("Channel", "1")
        W.AddResult("Power", 1.5) : W.DescribeResult("Unit", "dBm")
        W.AddResult("Power", {1.0, 2.0, 3.0}) : W.DescribeResult("Unit", "W")
        W.AddResult("Count", CShort(7))
        Assert.True(W.SaveReport(Dir, "r.xml", False))
        ' Values are stored as Base64 text in V, with T naming the type: d for the Double results
        ' and s for the Short. D gives the element count, 3, only for the array. Description
        ' attributes such as Unit sit on the R element.
        Dim Expected As String = "<Results Description=""test""><X ID=""F"" Description=""Frequency"" Unit=""Hz"" /><A ID=""A1"" Channel=""1"">" &
            "<R ID=""Power"" T=""d"" V=""AAAAAAAA+D8="" Unit=""dBm"" /><R ID=""Power"" T=""d"" D=""3"" V=""AAAAAAAA8D8AAAAAAAAAQAAAAAAAAAhA"" Unit=""W"" />" &
            "<R ID=""Count"" T=""s"" V=""BwA="" /></A></Results>"
        Dim X As New Xml.XmlDocument
        X.Load(P("r.xml"))
        Assert.Equal(Expected, X.DocumentElement.OuterXml)
        Assert.False(W.SaveReport(Dir, "r.xml", False))       ' exists, no overwrite
        Assert.True(W.SaveReport(Dir, "r.xml", True))
        Assert.True(W.LoadReport(P("r.xml")))
        Assert.False(W.LoadReport(P("none.xml")))

        File.WriteAllText(P("s.xslt"), "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:output method=""xml"" omit-xml-declaration=""yes""/>" &
            "<xsl:template match=""/""><html><body><p><xsl:value-of select=""//R/@ID""/></p></body></html></xsl:template></xsl:stylesheet>")
        ' The stylesheet takes the ID of the first R element, so the report must end with
        ' "<p>Power</p>". The test expects an XML declaration in front of it.
        Assert.True(W.CreateReport(P("s.xslt"), P("r.html"), False))
        Assert.EndsWith("?><html><body><p>Power</p></body></html>", File.ReadAllText(P("r.html")))

        Dim DB As New cResultDB
        ' Loading the atom node gives the result IDs once each, in their first order, and the
        ' attribute names in the order they first appear.
        Assert.True(DB.LoadFromNode(X.SelectSingleNode("/Results/A")))
        Assert.Equal({"Power", "Count"}, DB.AvailableResults)
        Assert.Equal({"ID", "Channel", "Unit"}, DB.AvailableAttributes)
        ' ValueOnly keeps the Power results whose Unit is W, ValueExcluded drops them, and
        ' Disabled returns the values of every Power result in file order: 1.5, then 1, 2, 3.
        Assert.Equal(D("1,2,3"), DB.FilterData("Power", {New cResultDB.sFilterCondition("Unit", cResultDB.eFilterMode.ValueOnly, "W")}))
        Assert.Equal(D("1.5"), DB.FilterData("Power", {New cResultDB.sFilterCondition("Unit", cResultDB.eFilterMode.ValueExcluded, "W")}))
        Assert.Equal(D("1.5,1,2,3"), DB.FilterData("Power", {New cResultDB.sFilterCondition("Unit", cResultDB.eFilterMode.Disabled, "")}))
        ' The test expects entry 1 to carry Unit W, which fits the second of the two Power results
        ' matched by the Disabled filter just before.
        Assert.Equal("W", DB.GetMatchingResultDetails(1).Attribute("Unit"))
        ' The Channel condition uses the atom's attribute, which Count carries even though it has
        ' no Unit.
        Assert.Equal(D("7"), DB.FilterData("Count", {New cResultDB.sFilterCondition("Channel", cResultDB.eFilterMode.ValueOnly, "1")}))

        ' a text result keeps its text through file and reader
        W = New cXMLResultWriter
        W.AddAtom("A2") : W.AddResult("Txt", "hello")
        W.AddResult("Trace", New Single() {0.5F, 1.5F}) : W.DescribeResult("Unit", "V")
        Assert.True(W.SaveReport(Dir, "t.xml", True))
        X.Load(P("t.xml"))
        Dim DB2 As New cResultDB
        DB2.LoadFromNode(X.SelectSingleNode("/Results/A"))
        ' Results groups the entries by ID, and the text result keeps "hello" as its Value after
        ' going through the file.
        Assert.Equal("hello", DB2.Results("Txt")(0).Value)
        ' a Single array result, and a result ID that was never stored
        Assert.Equal(D("0.5,1.5"), DB2.FilterData("Trace", {New cResultDB.sFilterCondition("Unit", cResultDB.eFilterMode.ValueOnly, "V")}))
        ' The Single array comes back as Double values, and after this filter entry 1 is expected
        ' to carry Unit V.
        Assert.Equal("V", DB2.GetMatchingResultDetails(1).Attribute("Unit"))
        ' An ID that was never stored yields an empty result.
        Assert.Empty(DB2.FilterData("None", {New cResultDB.sFilterCondition("Unit", cResultDB.eFilterMode.Disabled, "")}))
    End Sub

    ' ---- XML settings written to a file and read back ----
    <Fact>
    Public Sub XMLParameters_WriteRead()
        Dim Doc As New Xml.XmlDocument
        Dim Root As Xml.XmlNode = XMLParameterIO.CreateRootNode(Doc, "Cfg")
        XMLParameterIO.AppendAttribute(Root, "ver", 3)
        XMLParameterIO.AppendNode(Root, "Freq", 1.5)
        ' The node returned for On is kept only as the anchor for the InsertBefore call below.
        Dim OnNode As Xml.XmlNode = XMLParameterIO.AppendNode(Root, "On", True)
        ' The Byte 2 is read back below into the debug-mode enum and must give its Full member.
        XMLParameterIO.AppendNode(Root, "Dbg", CByte(2))
        ' A string array becomes one child element per item, each with the same name as the
        ' parent.
        XMLParameterIO.AppendNode(Root, "List", {"a", "b"})
        XMLParameterIO.AppendNode(Root, "Unit", "Hz", "frequency unit")
        ' InsertBefore adds an empty X element just in front of On.
        XMLParameterIO.InsertBefore(OnNode, "X")
        Doc.Save(P("cfg.xml"))

        Dim Doc2 As New Xml.XmlDocument
        Doc2.Load(P("cfg.xml"))
        Dim R As Xml.XmlNode = XMLParameterIO.GetRootNode(Doc2, "Cfg")
        ' True is expected in the file as 1, and the description text is expected as an XML
        ' comment in front of the value.
        Assert.Equal("<Cfg ver=""3""><Freq>1.5</Freq><X /><On>1</On><Dbg>2</Dbg><List><List>a</List><List>b</List></List><Unit><!--frequency unit-->Hz</Unit></Cfg>", R.OuterXml)
        Assert.Equal("Hz", XMLParameterIO.GetNodeString(R, "Unit"))
        Assert.Equal(3, XMLParameterIO.GetAttributeInteger(R, "ver"))
        Assert.Equal("1.5", XMLParameterIO.GetNodeString(R, "Freq"))
        Dim OnV As Boolean, Dbg As BX.InstControl.eVI_DebugMode, L() As String = Nothing, Missing As String = Nothing
        Assert.True(XMLParameterIO.GetNode(R, "On", OnV)) : Assert.True(OnV)
        Assert.True(XMLParameterIO.GetNode(R, "Dbg", Dbg)) : Assert.Equal(BX.InstControl.eVI_DebugMode.Full, Dbg)
        Assert.True(XMLParameterIO.GetNode(R, "List", L)) : Assert.Equal({"a", "b"}, L)
        ' A missing node returns False, and GetNodeString then supplies the default that is passed
        ' in.
        Assert.False(XMLParameterIO.GetNode(R, "Nope", Missing))
        Assert.Equal("dflt", XMLParameterIO.GetNodeString(R, "Nope", "dflt"))
        Assert.Null(XMLParameterIO.GetRootNode(Doc2, "Other"))
    End Sub

    ' ---- HTML measurement report saved as frmAbout does ----
    <Fact>
    Public Sub HTMLReport_Rows()
        Dim Rep As New BX.Reporting.cHTMLMeasReport
        ' Both results go under the heading "Power". The first is marked passed and has a note,
        ' which gives it the annotation mark "1)".
        Rep.AddResult(New BX.Reporting.cHTMLMeasReport.sResults("Power", "Carrier", "ok", BX.Reporting.cHTMLMeasReport.eLimitCheckInfo.Passed, "note1"))
        ' The second result has an empty value and no limit information, so each of its cells is
        ' expected to hold &#160; and its check cell the "skipped" class.
        Rep.AddResult(New BX.Reporting.cHTMLMeasReport.sResults("Power", "Carrier", ""))
        File.WriteAllText(P("r.html"), Rep.GetReport())
        Dim H As String = File.ReadAllText(P("r.html"))
        ' Splitting on the heading's anchor and counting the splits shows that the heading appears
        ' exactly once for both rows.
        Assert.Equal(1, H.Split({"<a class=""an"" name=""Power"">Power</a>"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("<td class=""passed"">ok</td><td class=""annotation"">1)</td>", H)
        Assert.Contains("<td class=""info"">&#160;</td><td class=""skipped"">&#160;</td><td class=""annotation"">&#160;</td>", H)
        Assert.Contains("<p>1): note1", H)
    End Sub

    ' ---- MATLAB plot script ----
    <Fact>
    Public Sub MatlabPlot_Script()
        Dim M As New BX.Matlab.cMatlabPlotGen
        Dim St As New BX.Matlab.cMatlabPlotGen.sLineStyle("a", Drawing.Color.Red, BX.Matlab.cMatlabPlotGen.sLineStyle.eMarkerStyle.None, BX.Matlab.cMatlabPlotGen.sLineStyle.eLineStyle.SolidLine)
        ' One plot in cell (0,0) needs no subplot call, so the script is just hold on, the plot
        ' line and hold off.
        M.PlotX(0, 0, New Single() {1, 2, 3}, St)
        M.Annotations(0, 0, "T", "x", "y", "")
        M.AxisConfig(0, 0, 0, 10)
        ' The axis limits cover x only, so y is written as -Inf to Inf.
        Assert.Equal("figure('Name','F','NumberTitle','off');hold on;plot ([1 2 3],'Color',[ 1  0  0],'LineStyle','-','Marker','none','DisplayName','a');" &
                     "hold off;title('T');xlabel('x');ylabel('y');axis([ 0, 10,-Inf,Inf,]);", M.CreateFigure("F") & M.CompleteCommand())
        Dim M3 As New BX.Matlab.cMatlabPlotGen
        For c As Integer = 0 To 2
            M3.PlotX(0, c, New Single() {1}, St)
        Next
        Dim Cmd As String = M3.CompleteCommand()
        ' Three plots in row 0 give a 1 x 3 grid, with subplots numbered from 1 row by row.
        Assert.Contains("subplot(1,3,1);", Cmd) : Assert.Contains("subplot(1,3,3);", Cmd)
        ' cell (0,0) without a plot, and a cell with annotations only
        Dim M2 As New BX.Matlab.cMatlabPlotGen
        M2.PlotX(0, 1, New Single() {1}, St)
        M2.Annotations(1, 0, "T", "", "", "")
        ' A plot at (0,1) and annotations at (1,0) give a 2 x 2 grid. Cells 1 to 3 are written in
        ' row order, the empty cell 1 gets only hold on and hold off, and cell 4 is left out.
        Assert.Equal("subplot(2,2,1);hold on;hold off;subplot(2,2,2);hold on;plot ([1],'Color',[ 1  0  0],'LineStyle','-','Marker','none','DisplayName','a');hold off;" &
                     "subplot(2,2,3);hold on;hold off;title('T');", M2.CompleteCommand())
    End Sub

    ' ---- file helpers ----
    <Fact>
    Public Sub FileFunctions_HashCopyDelete()
        File.WriteAllText(P("abc.txt"), "abc")
        ' FileHash gives the file's digest as upper-case hex with dashes. FileHashCompact gives
        ' the digest of the same bytes as lower-case hex without dashes.
        Assert.Equal("90-01-50-98-3C-D2-4F-B0-D6-96-3F-7D-28-E1-7F-72", BX.Utility.FileFunctions.FileHash(P("abc.txt")))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", BX.Utility.FileFunctions.FileHashCompact(Text.Encoding.ASCII.GetBytes("abc")))
        ' A missing file gives "" and no exception.
        Assert.Equal("", BX.Utility.FileFunctions.FileHash(P("none.txt")))
        Dim E() As String = BX.Utility.FileFunctions.PathElements("/a/b/c.txt")
        ' Splitting "/a/b/c.txt" gives an empty first element for the root, and JoinElements puts
        ' the same path back together.
        Assert.Equal({"", "a", "b", "c.txt"}, E)
        Assert.Equal("/a/b/c.txt", BX.Utility.FileFunctions.JoinElements(E))
        File.WriteAllText(P("old.txt"), "old")
        ' The target is made read-only so ForceCopy has to overwrite a read-only file.
        File.SetAttributes(P("old.txt"), FileAttributes.ReadOnly)
        Assert.True(BX.Utility.FileFunctions.ForceCopy(P("abc.txt"), P("old.txt")))
        Assert.Equal("abc", File.ReadAllText(P("old.txt")))
        ' The file is made read-only again for ForceDelete. A second delete returns False because
        ' the file is already gone.
        File.SetAttributes(P("old.txt"), FileAttributes.ReadOnly)
        Assert.True(BX.Utility.FileFunctions.ForceDelete(P("old.txt")))
        Assert.False(File.Exists(P("old.txt")))
        Assert.False(BX.Utility.FileFunctions.ForceDelete(P("old.txt")))
    End Sub

End Class
