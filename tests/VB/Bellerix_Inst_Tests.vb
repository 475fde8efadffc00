Imports System.IO
Imports System.Threading.Tasks
Imports Xunit
Imports VelreFen.BELLERIX.InstControl
Imports VelreFen.BELLERIX.InstCommand

' Instrument control through cVIF and the InstControl / InstCommand classes, against the VISA
' stand-in (stubs/visa, beside the test assemblies as libVISA32.DLL.so). Each test opens its own
' resource name, so each gets its own simulated unit.
Public Class Bellerix_Inst_Tests

    ''' <summary>
    ''' Builds a TCPIP instrument resource from the host part and fails the test at once if it does
    ''' not open, so every caller gets an open session that it then owns and must end with
    ''' CloseDevice.
    ''' </summary>
    Private Shared Function Open(ByVal Address As String) As cVIF
        Dim vif As New cVIF
        Assert.True(vif.OpenDevice("TCPIP::" & Address & "::INSTR", True, True))
        Return vif
    End Function

    ' ---- connection, probe, installation ----

    <Fact> Public Sub OpenSetUpClearClose()
        Dim vif As New cVIF
        vif.TimeOut = 3000
        Assert.True(vif.OpenDevice("TCPIP::analyzer.openclose::INSTR", True, True))
        Assert.True(vif.IsOpen)
        Assert.Equal("TCPIP::analyzer.openclose::INSTR", vif.VISAAddress)
        Assert.True(vif.WriteString("FREQ:CENT 2GHz"))
        ' Clear is sent after the write, and the centre frequency still reads back 2 GHz, so Clear
        ' leaves instrument settings in place.
        Assert.True(vif.Clear())
        Assert.Equal(2000000000.0, vif.ReadDouble("FREQ:CENT?"))
        Assert.True(vif.CloseDevice())
        Assert.False(vif.IsOpen)
        Dim internal As String = Nothing
        ' The handler is attached only after the close, so it sees just the error from the write
        ' below; the message is the first element of the event's second argument.
        AddHandler vif.VIFInternalError, Sub(c, e) internal = e(0)
        ' A write on a closed session returns False rather than throwing, and it reports the
        ' reason through VIFInternalError.
        Assert.False(vif.WriteString("*CLS"))
        Assert.Contains("CLOSED", internal)
        ' A reopen with reset restores the defaults
        Assert.True(vif.OpenDevice("TCPIP::analyzer.openclose::INSTR", True, True))
        ' Before the close the centre was set to 2 GHz, so reading 1 GHz shows that the reopen
        ' with reset reached the same simulated unit and restored its defaults.
        Assert.Equal(1000000000.0, vif.ReadDouble("FREQ:CENT?"))
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub ResourceThatDoesNotOpen_LeavesTheConnectionClosed()
        Dim vif As New cVIF
        ' OpenDevice is called with the resource name alone, and when it fails it records no
        ' address, so IsOpen and VISAAddress both show the session as never opened.
        Assert.False(vif.OpenDevice("TCPIP::nosuch.example::INSTR"))
        Assert.False(vif.IsOpen)
        Assert.Equal("", vif.VISAAddress)
    End Sub

    <Theory, InlineData("TCPIP::analyzer.probe::INSTR", True), InlineData("TCPIP::nosuch.example::INSTR", False)>
    Public Sub ProbeConnection(res As String, opens As Boolean)
        ' ProbeConnection is Shared and needs no cVIF instance, which makes it usable before any
        ' session exists.
        Assert.Equal(opens, cVIF.ProbeConnection(res, 1000))
    End Sub

    <Fact> Public Sub VISAInstalled_WhenTheLibraryLoads()
        Assert.True(cVIF.VISAInstalled)
    End Sub

    ' ---- writes with each synchronisation, typed queries, status registers ----

    <Theory, InlineData(cVIF.eVIFSyncMethod.None), InlineData(cVIF.eVIFSyncMethod.WAI),
        InlineData(cVIF.eVIFSyncMethod.QueryOPC), InlineData(cVIF.eVIFSyncMethod.STBPoll),
        InlineData(cVIF.eVIFSyncMethod.CallBack)>
    Public Sub WriteString_WithEachSyncMethod(sync As cVIF.eVIFSyncMethod)
        Dim vif As cVIF = Open("analyzer.sync")
        vif.STBPollTimeOut = 2000
        ' Enabling OperationComplete in the ESR and ESB in the status byte lets a completed
        ' operation raise a service request, which the STBPoll and CallBack methods wait for.
        Assert.True(vif.ESRConfig(cVIF.eESR.OperationComplete))
        Assert.True(vif.STBConfig(cVIF.eStatusRegister.ESB))
        Dim started, finished As Integer
        AddHandler vif.VIFSyncStart, Sub() started += 1
        AddHandler vif.VIFSyncFinished, Sub() finished += 1
        ' CallBack waits without a time limit for the service request: guard the test
        Dim t = Task.Run(Function() vif.WriteString("FREQ:CENT 1.5GHz", sync))
        Assert.True(t.Wait(5000))
        Assert.True(t.Result)
        ' None raises no sync events, and every other method raises VIFSyncStart and
        ' VIFSyncFinished once each for one write.
        Dim expected As Integer = If(sync = cVIF.eVIFSyncMethod.None, 0, 1)
        Assert.Equal(expected, started)
        Assert.Equal(expected, finished)
        Assert.Equal(1500000000.0, vif.ReadDouble("FREQ:CENT?"))
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub TypedQueries()
        Dim vif As cVIF = Open("analyzer.queries")
        ' In SCPI the second command in a ';' list keeps the FREQ node, so SPAN here means
        ' FREQ:SPAN, and the optional SENS root in the query below still reads the same setting.
        Assert.True(vif.WriteString("FREQ:CENT 1GHz;SPAN 2MHz"))
        Assert.Equal(1000000000.0, vif.ReadDouble("FREQ:CENT?"))
        Assert.Equal(2000000.0, vif.ReadDouble("SENS:FREQ:SPAN?"))
        Assert.StartsWith("Rohde&Schwarz,FSQ26,", vif.ReadString("*IDN?"))
        Dim att As Integer, cont As Boolean, rlev As Single
        ' Read is overloaded on the type of its ByRef argument, so one call form covers Integer,
        ' Boolean and Single answers.
        Assert.True(vif.Read("INP:ATT?", att))
        Assert.Equal(10, att)
        Assert.True(vif.Read("INIT:CONT?", cont))
        Assert.True(cont)
        Assert.True(vif.WriteString("DISP:TRAC:Y:RLEV -23.5dBm"))
        Assert.True(vif.Read("DISP:TRAC:Y:RLEV?", rlev))
        Assert.Equal(-23.5F, rlev)
        Dim trace() As Single = Nothing
        ' The ASCII trace is split on the "," separator into Singles, and its length is checked
        ' against the 691 points that the binary read below also returns.
        Assert.True(vif.ReadStringArray("TRAC? TRACE1", trace, 1000, ","))
        Assert.Equal(691, trace.Length)
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub StatusRegistersAndServiceRequest()
        Dim vif As cVIF = Open("analyzer.status")
        Assert.True(vif.ESRConfig(cVIF.eESR.OperationComplete Or cVIF.eESR.CommandError))
        Assert.True(vif.STBConfig(cVIF.eStatusRegister.ESB))
        ' 33 = 1 (operation complete) + 32 (command error), the two ESR bits just enabled; the SRE
        ' value of 32 is the ESB bit alone.
        Assert.Equal(33, vif.ReadInteger("*ESE?"))
        Assert.Equal(32, vif.ReadInteger("*SRE?"))
        Assert.True(vif.WriteString("*OPC"))
        Dim stb As Short
        Assert.True(vif.ReadSTB(stb))
        ' The *OPC sets the ESR's operation-complete bit, which is enabled, so ESB (32) is set,
        ' and because ESB is enabled in the SRE the summary bit MSS (64) is set too: 96 in all.
        Assert.Equal(cVIF.eStatusRegister.ESB Or cVIF.eStatusRegister.MSS, CType(stb, cVIF.eStatusRegister))
        Assert.Equal(cVIF.eESR.OperationComplete, vif.ESRQuery())
        ' Reading the ESR clears it, so the second query returns 0 right after the first returned
        ' OperationComplete.
        Assert.Equal(0, CInt(vif.ESRQuery()))
        ' a service request calls the handler
        vif.EnableSTBEvent()
        Assert.False(vif.ServiceRequestReceived)
        ' FOO is an undefined header, so it sets the enabled command-error bit, which leads
        ' through ESB to a service request; the write call still returns True.
        Assert.True(vif.WriteString("FOO"))
        Assert.True(vif.ServiceRequestReceived)
        Assert.True(vif.DisableSTBEvent())
        ' The command error from FOO is still in the ESR after the event is disabled, since
        ' nothing read the ESR in the meantime.
        Assert.Equal(cVIF.eESR.CommandError, vif.ESRQuery())
        vif.CloseDevice()
    End Sub

    ' ---- binary blocks and I/Q data ----

    <Fact> Public Sub BinaryBlocks_Real32AndReal64()
        Dim vif As cVIF = Open("analyzer.blocks")
        Dim info As String = Nothing
        AddHandler vif.VIFInformation, Sub(m) info = m
        ' FORM and FORM:DATA are both accepted below, and each switch changes the block's value
        ' width from 32-bit to 64-bit.
        Assert.True(vif.WriteString("FORM REAL,32"))
        Dim v() As Single = Nothing
        Assert.True(vif.ReadFloatArray("TRAC? TRACE1", v))
        Assert.Equal(691, v.Length)
        Assert.Equal("691 32-bit float values transfered", info)
        ' the tone (-20 dBm) decodes to its level
        Assert.InRange(v.Max, -21.0F, -19.0F)
        Assert.True(vif.WriteString("FORM:DATA REAL,64"))
        Dim d() As Double = vif.ReadDoubleArray("TRAC? TRACE1")
        Assert.Equal(691, d.Length)
        ' Index 345 lies in the middle of the 691 points, and the 64-bit value has to match the
        ' 32-bit one to three decimal places.
        Assert.Equal(CDbl(v(345)), d(345), 3)
        ' the session stays usable after the block (the LF was taken)
        Assert.Equal(1000000000.0, vif.ReadDouble("FREQ:CENT?"))
        vif.CloseDevice()
    End Sub

    ' An answer that is no block, and the indefinite-length form the code rejects
    <Theory, InlineData("FREQ:CENT?", "does not start with #"), InlineData("DISP:TRAC:Y:RLEV?", "0 byte length")>
    Public Sub MalformedBlock_IsReported(query As String, message As String)
        Dim vif As cVIF = Open("analyzer.badblock")
        ' Setting the reference level to "#0" makes the RLEV query answer with text that starts
        ' with the indefinite-length header, which drives the second case of the theory.
        vif.WriteString("DISP:TRAC:Y:RLEV #0")
        Dim internal As String = Nothing
        AddHandler vif.VIFInternalError, Sub(c, e) internal = e(0)
        Dim v() As Single = Nothing
        Assert.False(vif.ReadFloatArray(query, v))
        Assert.Contains(message, internal)
        ' All three block readers, for Singles, I/Q pairs and files, must reject the same
        ' malformed answer.
        Dim i() As Single = {}, q() As Single = {}
        Assert.False(vif.ReadIQ(query, i, q))
        ' A fresh GUID name means File.Exists tests only what this ReadToFile call did, and a
        ' failed read must leave no file behind.
        Dim f As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Assert.False(vif.ReadToFile(query, f))
        Assert.False(File.Exists(f))
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub ReadIQ_InHalfBlocks()
        ' generator 1 MHz above the centre: I = a cos, Q = a sin at 1/32 of the sample rate
        Dim gen As cVIF = Open("gen.iq")
        ' The generator is set up before the analyser captures, because the tone at 1 MHz above
        ' the centre is what the I/Q samples are checked against.
        gen.WriteString("FREQ 1001MHz;POW -20dBm;:OUTP ON")
        Dim vif As cVIF = Open("analyzer.iq")
        ' The capture setup is written with QueryOPC so that it has completed before the data
        ' query, here 600000 samples at 32 MHz.
        Assert.True(vif.WriteString("FORM REAL,32;:TRAC:IQ:SET NORM,10MHz,32MHz,IMM,POS,0,600000", cVIF.eVIFSyncMethod.QueryOPC))
        Dim progress As New List(Of Single)
        AddHandler vif.VIFProgress, Sub(p) progress.Add(p)
        Dim i() As Single = {}, q() As Single = {}
        Assert.True(vif.ReadIQ("TRAC:IQ:DATA?", i, q))
        ' Closing the generator session removes its tone, so the second capture below sees only
        ' the tone at the centre.
        gen.CloseDevice()
        Assert.Equal(600000, i.Length)
        Assert.Equal(600000, q.Length)
        Assert.Equal(100.0F, progress.Last)
        ' a is the amplitude whose square is 50 × 10^-5, the -20 dBm set on the generator; a is
        ' about 0.0224.
        Dim a As Double = System.Math.Sqrt(50 * 10 ^ (-5))
        ' A 1 MHz offset at a 32 MHz sample rate turns 1/32 of a cycle per sample; indices on both
        ' sides of 2^19 = 524288 and the last one check that the phase carries through the whole
        ' 600000 samples.
        For Each k As Integer In {0, 5, 524287, 524290, 599999}
            Assert.Equal(a * System.Math.Cos(2 * System.Math.PI * k / 32), i(k), 5)
            Assert.Equal(a * System.Math.Sin(2 * System.Math.PI * k / 32), q(k), 5)
        Next
        Dim di() As Double = {}, dq() As Double = {}
        ' The Double arrays choose the 64-bit overload, and the empty arrays passed in are
        ' replaced with 100-sample ones.
        Assert.True(vif.WriteString("FORM REAL,64;:TRAC:IQ:SET NORM,10MHz,32MHz,IMM,POS,0,100"))
        Assert.True(vif.ReadIQ("TRAC:IQ:DATA?", di, dq))
        Assert.Equal(100, dq.Length)
        Assert.Equal(0.0, dq(7), 9) ' no generator any more: the tone at the centre
        vif.CloseDevice()
    End Sub

    ' ---- files ----

    <Fact> Public Sub FilesToAndFromTheInstrument()
        ' A unique directory keeps runs apart, and the Finally block deletes it even when an
        ' assertion fails.
        Dim dir As String = Path.Combine(Path.GetTempPath, "inst_files_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim a As String = Path.Combine(dir, "a.bin"), b As String = Path.Combine(dir, "b.bin")
            ' The 1500 bytes repeat k mod 256, so every byte value appears, and the content must
            ' come back unchanged through the block transfer.
            Dim data(1499) As Byte
            For k As Integer = 0 To data.Length - 1 : data(k) = CByte(k Mod 256) : Next
            File.WriteAllBytes(a, data)
            ' Each pass uses a new session on the same unit and writes the file again, first in
            ' segments and then in one write.
            For Each segmented As Boolean In {True, False}
                Dim vif As cVIF = Open("analyzer.files")
                vif.SupportsSegmentedWrite = segmented
                Assert.True(vif.WriteFromFile(a, "MMEM:DATA 'C:\a.bin',"))
                Assert.True(vif.ReadToFile("MMEM:DATA? 'C:\a.bin'", b))
                Assert.Equal(data, File.ReadAllBytes(b))
                ' The hash of the local copy must equal the one the macro gets from the instrument
                ' for the same path.
                Assert.Equal(VelreFen.BELLERIX.Utility.FileFunctions.FileHash(b), InstrumentMacros.InstrumentFileMD5(vif, "C:\a.bin"))
                ' the session is in step: the next answer is the right one
                Assert.Equal(1000000000.0, vif.ReadDouble("FREQ:CENT?"))
                vif.CloseDevice()
            Next
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ' ---- instrument errors ----

    <Theory, InlineData(cVIF.eErrorQueryMode.PollSystError, False), InlineData(cVIF.eErrorQueryMode.UseSTB, False),
        InlineData(cVIF.eErrorQueryMode.PollSystError, True)>
    Public Sub InstrumentErrorInTheQueue(mode As cVIF.eErrorQueryMode, invalidates As Boolean)
        Dim vif As cVIF = Open("analyzer.errors")
        vif.ErrorQueryMode = mode
        vif.InstrumentErrorInvalidatesCommand = invalidates
        Dim cmd As String = Nothing, errs() As String = Nothing
        ' The handler keeps the failing command and all queued error strings, which are compared
        ' after each write below.
        AddHandler vif.VIFSCPIError, Sub(c, e)
                                         cmd = c
                                         errs = e
                                     End Sub
        ' With InstrumentErrorInvalidatesCommand set, an instrument error turns the write's result
        ' into False; without it the write still succeeds.
        Assert.Equal(Not invalidates, vif.WriteString("FOO:BAR 1"))
        Assert.Equal("FOO:BAR 1", cmd)
        Assert.Equal({"-113,""Undefined header"""}, errs)
        ' two errors: one entry each; a good command raises nothing
        Assert.Equal(Not invalidates, vif.WriteString("FOO 1;:FREQ:CENT 99GHz"))
        Assert.Equal({"-113,""Undefined header""", "-222,""Data out of range"""}, errs)
        ' errs is reset so that the following assertion proves a good command raises no
        ' VIFSCPIError at all.
        errs = Nothing
        Assert.True(vif.WriteString("FREQ:CENT 2GHz"))
        Assert.Null(errs)
        ' the file command names the error
        Dim f As String = Path.GetTempFileName
        Try
            ' MMEN is an unknown header, so the file write fails on the instrument, and the
            ' reported command is the prefix without the file data.
            Assert.Equal(Not invalidates, vif.WriteFromFile(f, "MMEN:DATA 'x',", "", True))
            Assert.Equal("MMEN:DATA 'x',", cmd)
        Finally
            File.Delete(f)
        End Try
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub Timeout_ReadFailsAndTheSessionGoesOn()
        Dim vif As New cVIF
        vif.TimeOut = 50
        ' The resource opens, but its reads time out, so the steps below run into timeouts on an
        ' open session.
        Assert.True(vif.OpenDevice("TCPIP::tmo.example::INSTR", False, False))
        Dim s As String = Nothing
        Assert.False(vif.Read("*IDN?", s))
        Assert.Equal("", s)
        ' QueryOPC has to read the *OPC? answer and times out, while the plain write that follows
        ' needs no answer and succeeds on the same session.
        Assert.False(vif.WriteString("*CLS", cVIF.eVIFSyncMethod.QueryOPC))
        Assert.True(vif.WriteString("*CLS"))
        vif.CloseDevice()
    End Sub

    ' ---- VISA call trace ----

    <Fact> Public Sub VISACallTraceAndComments()
        Dim vif As cVIF = Open("analyzer.trace")
        Dim calls As New List(Of sVISADebugElement), comments As New List(Of String)
        AddHandler vif.VISACall, Sub(e) calls.Add(e)
        AddHandler vif.Comment, Sub(c) comments.Add(c)
        vif.VISADebugMode = eVI_DebugMode.Short
        vif.WriteString("*CLS")
        vif.ReadString("*IDN?")
        ' Calls without a ShortMessage are dropped, so the entries line up as write, write, read:
        ' "->" marks data sent and "<-" data received.
        Dim shorts = calls.Select(Function(e) e.ShortMessage).Where(Function(m) m IsNot Nothing).ToList
        Assert.Equal("-> *CLS", shorts(0))
        Assert.Equal("-> *IDN?", shorts(1))
        Assert.StartsWith("<- Rohde&Schwarz,FSQ26", shorts(2))
        Assert.Equal("TCPIP::analyzer.trace::INSTR", calls(0).InstrumentID)
        Assert.Contains("Write(", calls(0).VerboseMessage)
        ' With the debug mode Off, VISACall raises nothing, as the empty list after the next write
        ' shows.
        vif.VISADebugMode = eVI_DebugMode.Off
        calls.Clear()
        vif.WriteString("*CLS")
        Assert.Empty(calls)
        ' The title is framed by lines of the fill character as long as the title: "Setup" has 5
        ' characters, so each line is "=====".
        vif.PushComment("Setup", "=")
        Assert.Equal({"=====", "Setup", "====="}, comments)
        vif.CloseDevice()
    End Sub

    ' ---- answers, capability tables, command strings (no I/O) ----

    <Fact> Public Sub IdentifyFromAnswers()
        Dim t As String = Nothing, m As String = Nothing
        ' The model field "FSU26" is split into the type "FSU" and the model "26", returned
        ' through the two ByRef arguments.
        Assert.Equal(eInstrument.FSU, InstrumentID.InstrumentFromIDN("Rohde&Schwarz,FSU26,123,1.0", t, m))
        Assert.Equal("FSU", t)
        Assert.Equal("26", m)
        ' Another maker in the first field gives Unknown even with a known model, while a
        ' different case of the name and a dashed model such as "FSV-7" are still recognised.
        Assert.Equal(eInstrument.Unknown, InstrumentID.InstrumentFromIDN("Other,FSU26,123,1.0"))
        Assert.Equal(eInstrument.FSV, InstrumentID.InstrumentFromIDN("ROHDE&SCHWARZ,FSV-7,1,2"))
        Assert.Equal(26, InstrumentID.ModelIDFromIDN("Rohde&Schwarz,FSU26,123,1.0"))
        Assert.True(InstrumentID.IsAnalyzer(eInstrument.FSQ))
        Assert.True(InstrumentID.IsGenerator(eInstrument.SMU))
        Assert.False(InstrumentID.IsGenerator(eInstrument.FSQ))
        Assert.Equal("FSU26,123,1.0", InstrumentID.RemoveRS("Rohde&Schwarz,FSU26,123,1.0"))
        ' Spaces are trimmed and "0" entries dropped, so " K40, 0, K9" becomes "K40,K9"; the two
        ' calls below keep only K or only B options.
        Assert.Equal("K40,K9", AnswerParser.FSx_OPT_Query(" K40, 0, K9"))
        Assert.Equal("K40,K9", AnswerParser.FSx_Get_K_Options("B4, K40, K9"))
        Assert.Equal("B4", AnswerParser.FSx_Get_B_Options("B4, K40"))
        ' The "SMU-" prefix is removed from each option.
        Assert.Equal("B9,K186", AnswerParser.SMx_OPT_Query("SMU-B9,SMU-K186"))
        Assert.Equal(30, AnswerParser.FSx_ModelIDFromIDN("x,FSP-30,1"))
        Assert.Equal(eInstrument.SMU, AnswerParser.SMx_InstTypeFromIDNQuery("Rohde&Schwarz,SMU200A,1,2"))
        ' The type comes from the first quoted "name|...|..." entry of the option answer.
        Assert.Equal(eInstrument.FSQ, AnswerParser.FSx_InstTypeFromOPTQuery("""FSQ|1|2"",""RF|3|4"""))
        ' The serial is the part after "/" in the third field, and the firmware is the fourth
        ' field.
        Assert.Equal("123456", AnswerParser.FSx_GetSerialNumber("R&S,FSQ26,0000.0000k00/123456,4.75"))
        Assert.Equal("4.75", AnswerParser.FSx_GetFwVersion("R&S,FSQ26,0000.0000k00/123456,4.75"))
        ' The trailing comma adds no empty entry, so two "name|serial" items give two records.
        Dim hw() As sHWInfo = AnswerParser.FSx_DIAG_SERV_HWIN("""A|1"",""B|2"",")
        Assert.Equal(2, hw.Length)
        Assert.Equal({"A", "B"}, hw.Select(Function(h) h.Name).ToArray)
        Assert.Equal({"1", "2"}, hw.Select(Function(h) h.Serial).ToArray)
        ' The fields are name, serial, order number and model, as VerboseInfo shows; ToString
        ' gives the name, the order number and the instrument type.
        Dim fsv As New sHWInfo("FSV|100|1307.9002|1", eInstType.FSx)
        Assert.Equal("FSV - 1307.9002 (FSV)", fsv.ToString)
        Assert.Equal("FSV, OrderNumber 1307.9002, Serial 100, Model 1", fsv.VerboseInfo)
    End Sub

    <Fact> Public Sub AnalyserCapabilityTables()
        Dim fsv As New cAnalyzerProperties(eInstrument.FSV, "B70")
        ' With B70 the list has three entries after the first 29, the 29 it has without that
        ' option.
        Assert.Equal({20000000, 28000000, 40000000}, fsv.ZeroSpanBWList.Skip(29).ToArray)
        Assert.Equal(29, New cAnalyzerProperties(eInstrument.FSV, "").ZeroSpanBWList.Length)
        Assert.True(New cAnalyzerProperties(eInstrument.FSQ, "B72").WBPathAvailable)
        Assert.False(New cAnalyzerProperties(eInstrument.FSQ, "B4").WBPathAvailable)
        ' an *OPT? answer with the model prefix and the instrument ID
        Dim fsu As New cAnalyzerProperties("Rohde&Schwarz,FSU26,1,1", "FSU,""0,FSU-B25, K9""")
        Assert.Equal(eInstrument.FSU, fsu.InstrumentType)
        Assert.Equal(20, fsu.PreampGain)
        Assert.Equal({0, 20}, fsu.PreampGains)
        Assert.Equal(0, fsu.PreampGain(VelreFen.BELLERIX.Types.eOnOffNA.OFF))
        Assert.True(fsu.ElecAttAvailable)
        Assert.Equal({0, 5, 10, 15, 20, 25, 30}, fsu.ElecAtts)
        Assert.False(New cAnalyzerProperties(eInstrument.FSU, "").PreampAvailable)
        Assert.Equal(16, New cAnalyzerProperties(eInstrument.FSQ, "").MechAtts.Length)
        Assert.Equal(8, New cAnalyzerProperties(eInstrument.FSU, "B73").TraceIQBWList.Length)
        Assert.Equal(50000000L, FSxSpecific.GetMaxZeroSpanRbw(eInstrument.FSQ))
        Assert.Equal(0L, FSxSpecific.GetMaxZeroSpanRbw(eInstrument.FSU))
    End Sub

    <Fact> Public Sub CommandBuilders()
        Assert.Equal("TRAC:IQ:STAT ON", FSx.IQSystem(True))
        Assert.Equal("BWID? MAXimum", FSx.RBW(eSCPIKeyword.MAXimum))
        Assert.Equal("ROSC:SOUR EXT", FSx.RefFreq(True))
        ' Source B is addressed as SOUR2, while SMIQ uses plain SOUR.
        Assert.Equal("SOUR2", SMx.BBSource(eBBSource.B))
        Assert.Equal("SOUR", SMx.BBSource(eBBSource.SMIQ))
        Assert.Equal("SOUR2:BB:ARB:WAV:SEL 'D:\a.wv'", SMx.ARBSelectFile(eBBSource.B, "D:\a.wv"))
        Assert.Equal("CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL RIS", FSx_K5.MeasMode(FSx_K5.eMeasMode.PvT_Rising))
        ' Spec_Mod_List builds no command and returns an empty string.
        Assert.Equal("", FSx_K5.MeasMode(FSx_K5.eMeasMode.Spec_Mod_List))
        ' The argument "7" is placed into the self-test name, giving SELFTEST7.
        Assert.Equal("DIAG:SERV:SFUN? ""2.0.22.0.SIRIUS_FRONTEND.SELFTEST7.ADC""",
                     FSx_ServiceFunctions.BuildFunction(FSx_ServiceFunctions.eServiceFunction.ReadFSWSelftestADC, "7"))
        Assert.Equal(System.Math.PI / 4, FSx_K10.ScpirToAlpha(0), 12)
        ' AlphaToScpir inverts ScpirToAlpha, so 20 comes back to 9 decimal places.
        Assert.Equal(20.0, FSx_K10.AlphaToScpir(FSx_K10.ScpirToAlpha(20)), 9)
        Assert.Equal("D:\", InstrumentSpecific.UserRoot(eInstrument.SMU))
        Dim cfg As New FSx.sIQConfigElement With {.FilterType = FSx.eFilterType.Normal, .RBW = 10000000,
            .SampleRate = 32000000.0, .TriggerSource = FSx.eTriggerSource.Immediate, .Samples = 1000}
        ' IQConfig builds the same "TRAC:IQ:SET" form written by hand above, ending in the trigger
        ' slope, the offset and the Samples count of 1000.
        Assert.StartsWith("TRAC:IQ:SET NORM,", FSx.IQConfig(eInstrument.FSQ, "", cfg))
        Assert.EndsWith(",POS,0,1000", FSx.IQConfig(eInstrument.FSQ, "", cfg))
    End Sub

    ' ---- macros and measurement classes against the simulated units ----

    <Fact> Public Sub BasicAnalyserSetup()
        Dim vif As cVIF = Open("analyzer.setup")
        FSxMacros.BasicConfigurations(vif, True)
        ' 61 = 32 + 16 + 8 + 4 + 1, the ESR bits that BasicConfigurations enables; the queries
        ' below check each remaining setting, and the empty error queue shows that no setup
        ' command failed.
        Assert.Equal(61, vif.ReadInteger("*ESE?"))
        Assert.Equal("EOI", vif.ReadString("SYST:COMM:GPIB:RTER?"))
        Assert.Equal(0, vif.ReadInteger("INIT:CONT?"))
        Assert.Equal("REAL", vif.ReadString("FORM?"))
        Assert.Equal("EXT", vif.ReadString("ROSC:SOUR?"))
        Assert.Equal(0, vif.ReadInteger("SYST:DISP:UPD?"))
        Assert.Equal("0,""No error""", vif.ReadString("SYST:ERR?"))
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub GeneratorMacros()
        Dim gen As cVIF = Open("smu.macros")
        gen.STBPollTimeOut = 2000
        Dim std As New SMxMacros.sDigStandard
        Dim local As String = Path.GetTempFileName
        Try
            ' With no standard active, GetActiveStandard returns False, and the store macro
            ' returns an Exception instead of throwing it.
            Assert.False(SMxMacros.GetActiveStandard(gen, eBBSource.A, std))
            Dim ex As Exception = SMxMacros.StoreRunningStandardAsWV(gen, eInstrument.SMU, eBBSource.A, local)
            Assert.StartsWith("No digital standard is active", ex.Message)
            ' The session timeout reads 5000 after the store macro returned its error.
            Assert.Equal(5000, gen.TimeOut)
            ' a standard that makes its waveform on the instrument (STBPoll needs *ESE 1)
            gen.WriteString("SOUR:BB:W3GP:STAT ON;CLOC 3.84MHz")
            gen.ESRConfig(cVIF.eESR.OperationComplete)
            Assert.True(SMxMacros.GetActiveStandard(gen, eBBSource.A, std))
            Assert.Equal("3GPP", std.LongName)
            ' Nothing means success; the stored header carries the 3.84 MHz clock as 3840000.
            Assert.Null(SMxMacros.StoreRunningStandardAsWV(gen, eInstrument.SMU, eBBSource.A, local))
            Assert.StartsWith("{TYPE: SMU-WV,0}{COMMENT: BB:W3GP}{CLOCK: 3840000}", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(local)))
            ' ARB: the selected waveform comes back as it was stored
            Dim wv() As Byte = {1, 2, 3, 10, 59, 35, 255}
            File.WriteAllBytes(local, wv)
            Assert.True(gen.WriteFromFile(local, "MMEM:DATA 'D:\mine.wv',"))
            gen.WriteString("SOUR:BB:W3GP:STAT OFF;:SOUR:BB:ARB:STAT ON;WAV:SEL 'D:\mine.wv'")
            Assert.True(SMxMacros.GetActiveStandard(gen, eBBSource.A, std))
            Assert.Equal("ARB", std.SubSystemName)
            ' The local file is deleted first, so the store must create it again rather than leave
            ' an old copy.
            File.Delete(local)
            Assert.Null(SMxMacros.StoreRunningStandardAsWV(gen, eInstrument.SMU, eBBSource.A, local))
            Assert.Equal(wv, File.ReadAllBytes(local))
            ' board list
            Dim boards = SMxMacros.BGInfoList(gen)
            ' The keys come back in the unit's board order.
            Assert.Equal({"MAINBOARD1", "ATTENUATOR1", "DAC1", "SYNTH1"}, boards.Keys.ToArray)
            Assert.StartsWith("""MAINBOARD1|", boards("MAINBOARD1"))
        Finally
            File.Delete(local)
            gen.CloseDevice()
        End Try
        ' data list of 4 bits: the last partial byte is MSB first like the full ones
        Dim dl() As Byte = SMxMacros.GetDataListContent({True, False, False, False}, "c")
        Dim text As String = System.Text.Encoding.ASCII.GetString(dl)
        Assert.StartsWith("{TYPE: SMU-DL,0}{COMMENT: c}", text)
        Assert.EndsWith("{DATA BITLENGTH: 4}{DATA LIST-2: #?}", text)
        Assert.Equal(&H80, dl(dl.Length - 2))
        ' Ten bits give 01000001 = 0x41, then 11 padded to 11000000 = 0xC0, the two bytes just
        ' before the final brace.
        Dim dl2() As Byte = SMxMacros.GetDataListContent({False, True, False, False, False, False, False, True, True, True}, "c")
        Assert.Equal({CByte(&H41), CByte(&HC0)}, dl2.Skip(dl2.Length - 3).Take(2).ToArray)
    End Sub

    <Fact> Public Sub FrequencyResponseSweep()
        ' The cVIF objects are not opened here; Sweep opens them from the addresses held in the
        ' sweep control.
        Dim gen As New cVIF, ana As New cVIF, ctl As New cSweepControl
        Dim fre As New cFreRes, data As New List(Of Double), messages As New List(Of String)
        AddHandler fre.NewData, Sub(f, a) data.Add(a)
        AddHandler fre.Message, Sub(m) messages.Add(m)
        Try
            Assert.True(fre.Sweep(gen, ana, ctl))
            Assert.Equal(91, fre.MeasFrequencies.Count)
            Assert.Equal(100000000.0, fre.MeasFrequencies(0))
            ' The end frequency is compared to 3 decimals, while the start is compared exactly.
            Assert.Equal(1000000000.0, fre.MeasFrequencies(90), 3)
            Assert.Equal(91, data.Count)
            ' RMS in the analyser's RBW = generator level: no loss on the bench
            Assert.Equal(data, fre.MeasAttenuation)
            Assert.All(data, Sub(a) Assert.InRange(a, -0.5, 0.5))
            Assert.Contains(messages, Function(m) m.StartsWith("Connected to generator") AndAlso m.Contains("SMU200A"))
            ' the generator is at the last frequency with its output on
            Assert.Equal(1, gen.ReadInteger("OUTP?"))
            Assert.Equal(-10.0, gen.ReadDouble("POW?"))
            ' a frequency list is swept whatever start and stop say
            ctl.SweepMode = cSweepControl.eSweepMode.ListBased
            ctl.FrequencyList = {200000000.0, 300000000.0}
            ctl.FrequencyStop = ctl.FrequencyStart
            Assert.True(fre.Sweep(gen, ana, ctl))
            Assert.Equal(ctl.FrequencyList, fre.MeasFrequencies)
        Finally
            gen.CloseDevice()
            ana.CloseDevice()
        End Try
        ' the generator cannot be reached
        Dim g2 As New cVIF, a2 As New cVIF
        ctl.GeneratorID = "TCPIP::nosuch.gen::INSTR"
        ' Fresh sessions and an unreachable generator address make Sweep return False, and its
        ' last message starts with "!!".
        Assert.False(fre.Sweep(g2, a2, ctl))
        Assert.StartsWith("!!Could not connect to generator", messages.Last)
    End Sub

    <Fact> Public Sub AutoLevel()
        Dim vif As cVIF = Open("analyzer.autolevel")
        Dim al As New cAutoLevel
        ' The link is set before AutoLevel, which talks to the instrument through this session.
        al.SetInstrumentLink(vif)
        al.RFFreq = 1000000000.0
        al.RBW = 100000
        Dim status As String = Nothing
        ' tone at -20 dBm, reference level -10 dBm: underrange, set to peak + 3 dB
        Assert.True(al.AutoLevel(status))
        Assert.Equal("", status)
        ' The -20 dBm peak plus 3 dB gives -17 dBm, and the range allows half a dB either side.
        Assert.InRange(al.RefLevel, -17.5, -16.5)
        Assert.InRange(al.CrestFactor, -0.5, 0.5)
        Assert.True(al.InterationCount >= 2)
        ' The mechanical attenuation the class reports is the one it left on the unit.
        Assert.Equal(al.MecAtt, vif.ReadInteger("INP:ATT?"))
        ' trigger level from the peak trace: tone everywhere in zero span
        Dim level As Double
        Assert.True(al.AutoPowerTriggerLevel(level))
        Assert.InRange(level, -20.5, -19.5)
        ' no signal: the unit's input is switched to a generator whose output is off
        Dim gen As cVIF = Open("gen.autolevel")
        Assert.False(al.AutoLevel(status))
        Assert.Equal("NO SIGNAL", status)
        gen.CloseDevice()
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub IQSampler()
        Dim errors As New List(Of String)
        Dim s As New cIQSampler("Rohde&Schwarz,FSQ26,123456/026,4.75", "")
        AddHandler s.ConfigError, Sub(p, r) errors.Add(p)
        Assert.Equal(eInstrument.FSQ, s.SamplerModel)
        ' An out-of-range value raises ConfigError with the property name; the valid settings that
        ' follow raise nothing more, which the single entry confirms.
        s.RFFrequency = 30000000000.0
        Assert.Equal({"RF Frequency"}, errors)
        s.RFFrequency = 1000000000.0
        s.SampleClock = 32000000.0
        s.SampleTime = 0.0001
        s.PreTriggerTime = 0
        s.RFAtt = 10
        Assert.Single(errors)
        Dim vif As cVIF = Open("analyzer.sampler")
        Assert.True(s.Initialize(vif))
        s.ConfRFFrontEnd(vif)
        Assert.Equal(1000000000.0, vif.ReadDouble("FREQ:CENT?"))
        Assert.Equal(0.0, vif.ReadDouble("FREQ:SPAN?"))
        Dim i() As Single = {}, q() As Single = {}
        Assert.True(s.Measure(vif, i, q))
        ' 32 MHz × 0.0001 s = 3200 samples, with no pretrigger.
        Assert.Equal(3200, i.Length)
        ' After Measure the unit's I/Q state reads 0, off again.
        Assert.Equal(0, vif.ReadInteger("TRAC:IQ:STAT?"))
        s.Bandwidth = eIQBandwidth.BW_10MHz
        Assert.True(s.PrepareIQ(vif))
        ' the bandwidth reaches the unit, picked from the FSQ's list
        Assert.StartsWith("NORM,10000000Hz,32MHz,", vif.ReadString("TRAC:IQ:SET?"))
        Assert.True(s.DeactivateIQ(vif))
        Assert.Empty(s.IsQuestionable(vif))
        ' an FSV, read into arrays that are not yet made
        Dim v As New cIQSampler("Rohde&Schwarz,FSV7,123456/007,1.0", "")
        v.SampleClock = 32000000.0
        v.SampleTime = 0.0001
        v.PreTriggerTime = 0
        Dim vi() As Single = Nothing, vq() As Single = Nothing
        Assert.True(v.Measure(vif, vi, vq))
        Assert.Equal(3200, vq.Length)
        ' the largest depth the unit takes
        Dim svc As New cIQSamplerServices
        svc.AttachToInstrument(vif)
        ' at 1 MHz the capture takes over 10 s, so no block is read back: Mono cannot pass a binary
        ' block through the String that the transfer check reads
        Assert.Equal(16776704L, svc.GetMaximumIQSamplingDepth(eInstrument.FSQ, "", 1000000.0))
        ' The session's error query mode reads Off after the depth search.
        Assert.Equal(cVIF.eErrorQueryMode.Off, vif.ErrorQueryMode)
        vif.CloseDevice()
    End Sub

    <Fact> Public Sub SelfTestADCReadout()
        Dim vif As cVIF = Open("analyzer.adc")
        vif.WriteString("INP:ATT 20dB")
        ' Three readings are taken per channel, so each ValueCount is 3, and the means are
        ' compared to six places with the simulated unit's values.
        Dim adc = FSx_ServiceFunctions.ReadADCValues(vif, 3)
        Assert.Equal(3L, adc.RF.ValueCount)
        Assert.Equal(0.5 * 4 + 0.02, adc.RF.Mean, 6)
        Assert.Equal(0.5 * 9 + 0.02, adc.LO1_current.Mean, 6)
        Assert.Equal(0.5 * 14 + 0.02, adc.IF3.Mean, 6)
        Assert.Equal(3L, adc.IF1.ValueCount)
        vif.CloseDevice()
    End Sub

End Class
