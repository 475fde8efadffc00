' Tests of the 010 SCPI server and debugging area: cSCPI over loopback, sSCPICommand parsing,
' SCPICommandAttribute, cRemoteLog to a TCP sink, UDPDebugAdapter through its registry setting,
' cConsoleUtil and cLogger. 127.0.0.1 only.
Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports VelreFen.BELLERIX.SCPI.NET
Imports VelreFen.BELLERIX.Debugging
Imports VelreFen.BELLERIX.Attributes

''' <summary>
''' Every test builds its own servers, sinks and receivers on loopback ports that the system hands
''' out, so tests share no sockets with each other.
''' </summary>
Public Class Bellerix_SCPI_Log_Tests

    ''' <summary>
    ''' Immediate carries both a SCPI text and a command, External only a SCPI text, and Video
    ''' neither. The tests show that Video still parses and is listed under its own name, and that
    ''' GetCommand gives "" for External.
    ''' </summary>
    Public Enum eSrc
        <EnumSCPI("IMM"), SCPICommand("TRIG:IMM")> Immediate
        <EnumSCPI("EXT")> External
        Video
    End Enum

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test thread formats and parses numbers
    ''' with the invariant culture, whatever the machine's settings.
    ''' </summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the system pick a free loopback port, which is read back before the
    ''' listener is stopped again.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim P As Integer = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Return P
    End Function

    ''' <summary>
    ''' Polls every 5 ms until the condition holds or Ms milliseconds have passed. A final check
    ''' after the deadline still counts a condition that became true during the last sleep.
    ''' </summary>
    Private Shared Function WaitFor(ByVal Cond As Func(Of Boolean), Optional ByVal Ms As Integer = 5000) As Boolean
        Dim W As Stopwatch = Stopwatch.StartNew()
        While W.ElapsedMilliseconds < Ms
            If Cond() Then Return True
            Threading.Thread.Sleep(5)
        End While
        Return Cond()
    End Function

    ' The caller's device behind cSCPI: MEAS:FREQ? answers, TRIG:SOUR is stored and read back,
    ' anything else is an unknown header (-113) queued for SYST:ERR?.
    Private Class Device
        Implements IDisposable
        ''' <summary>
        ''' WithEvents lets the Handles clause below attach OnCommand to the server's
        ''' ReceivedCommand.
        ''' </summary>
        Public WithEvents S As New cSCPI
        ''' <summary>
        ''' Concurrent because OnCommand runs on pool threads while the test thread reads Count.
        ''' </summary>
        Public Received As New Concurrent.ConcurrentQueue(Of String)
        ''' <summary>
        ''' Starts at Immediate, so the first EXT setting in the tests is a real change.
        ''' </summary>
        Public Source As eSrc = eSrc.Immediate
        Public SetDelay As Integer = 0     ' ms a TRIG:SOUR setting takes

        Public Sub New()
            S.Port = FreePort()
            ' Started from a thread without SynchronizationContext: ReceivedCommand comes on the
            ' thread pool, as in a console host.
            Assert.True(Task.Run(Sub() S.StartListener()).Wait(5000))
        End Sub

        ''' <summary>
        ''' A MEAS:FREQ? query with no parameter is answered with 1e6, and one with a parameter
        ''' queues error -108 instead. TRIG:SOUR? returns the stored enum, and a TRIG:SOUR setting
        ''' sleeps SetDelay before parsing, with the current Source as the fallback. Settings push
        ''' nothing.
        ''' </summary>
        Private Sub OnCommand(ByVal Idx As Integer, ByRef C As sSCPICommand) Handles S.ReceivedCommand
            If C.IsQuery("MEAS:FREQ") Then
                If C.ParameterString = "" Then
                    S.PushAnswer(Idx, sSCPICommand.GetBytesToSend(1000000.0))
                Else
                    S.PushError(Idx, New sSCPIError(-108, "Parameter not allowed", C.FullCommand).GetBytesToSend())
                End If
            ElseIf C.IsQuery("TRIG:SOUR") Then
                S.PushAnswer(Idx, C.GetBytesToSend(CType(Source, [Enum])))
            ElseIf C.IsSet("TRIG:SOUR") Then
                Threading.Thread.Sleep(SetDelay)
                Source = C.GetParameterEnum(Source)
            Else
                S.PushError(Idx, New sSCPIError(-113, "Undefined header", C.FullCommand).GetBytesToSend())
            End If
            ' Enqueued last, after any answer or error has been pushed, so a test that waits for
            ' Received.Count knows the handler has finished with that command.
            Received.Enqueue(C.FullCommand)
        End Sub

        ''' <summary>
        ''' Retries the connect for up to 5 s. The 5 s ReceiveTimeout makes a missing answer end
        ''' ReadLine with an exception instead of blocking the test.
        ''' </summary>
        Public Function Connect() As TcpClient
            Dim C As TcpClient = Nothing
            Assert.True(WaitFor(Function()
                                    Try
                                        C = New TcpClient("127.0.0.1", S.Port)
                                        Return True
                                    Catch ex As SocketException
                                        Return False
                                    End Try
                                End Function), "server not listening")
            C.ReceiveTimeout = 5000
            Return C
        End Function

        ' cSCPI has no Stop: its clients are closed here and the listener loop
        ' ends on the exception it meets once RemoteClients is gone.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' RemoteClients is cleared before the clients are closed, which is the state the
            ' listener loop ends on.
            Dim Clients As List(Of cSCPI.sRemoteClients) = S.RemoteClients
            S.RemoteClients = Nothing
            If Clients IsNot Nothing Then
                ' Iterating a copy keeps the loop valid even if the list changes while clients
                ' close.
                For Each RC As cSCPI.sRemoteClients In Clients.ToArray()
                    RC.Client.Close()
                Next
            End If
        End Sub
    End Class

    Private Shared Sub Send(ByVal C As TcpClient, ByVal Text As String)
        ' One byte per character: CByte throws for any character above 255, so only single-byte
        ' text can be sent.
        Dim B() As Byte = Text.Select(Function(x) CByte(AscW(x))).ToArray()
        C.GetStream().Write(B, 0, B.Length)
    End Sub

    ''' <summary>
    ''' Reads byte by byte up to LF or end of stream and drops the LF. Nothing past the line is
    ''' consumed, so the next call finds the following answer intact.
    ''' </summary>
    Private Shared Function ReadLine(ByVal C As TcpClient) As String
        Dim Sb As New Text.StringBuilder
        Do
            Dim B As Integer = C.GetStream().ReadByte()
            If B < 0 OrElse B = 10 Then Exit Do
            Sb.Append(ChrW(B))
        Loop
        Return Sb.ToString()
    End Function

    Private Shared Function Ask(ByVal C As TcpClient, ByVal Text As String) As String
        Send(C, Text & vbLf)
        Return ReadLine(C)
    End Function

    ' ---------- SCPI server ----------
    <Fact>
    Public Sub SCPI_Server_AnswersOverLoopback()
        ' Both are disposed at the end, the client first and then the Device.
        Using D As New Device(), C As TcpClient = D.Connect()
            D.S.KMatNumber = "1234.5678K90"
            ' *IDN? and SYST:ERR? are answered by the server itself: only MEAS:FREQ? and TRIG:SOUR
            ' EXT reach OnCommand, which is why the wait below expects a count of 2. The third
            ' field is KMatNumber and the fourth a four-part dotted number.
            Dim Idn() As String = Ask(C, "*IDN?").Split(","c)
            Assert.Equal(4, Idn.Length)
            Assert.Equal("Bellefen&Prisator", Idn(0))
            Assert.Equal("1234.5678K90", Idn(2))
            Assert.Matches("^\d+\.\d+\.\d+\.\d+$", Idn(3))
            Assert.Equal("0,""No error""", Ask(C, "SYST:ERR?"))
            Assert.Equal(1000000.0, Double.Parse(Ask(C, "MEAS:FREQ?"), Globalization.CultureInfo.InvariantCulture))
            Send(C, "TRIG:SOUR EXT" & vbLf)
            ' A setting gets no answer, so completion is seen only through Received.
            Assert.True(WaitFor(Function() D.Received.Count = 2))
            Assert.Equal("EXT", Ask(C, "TRIG:SOUR?"))
        End Using
    End Sub

    <Fact>
    Public Sub SCPI_Server_ErrorPaths()
        Using D As New Device(), C As TcpClient = D.Connect()
            ' unknown command: queued by the device, read by the server's own SYST:ERR?
            Send(C, "FOO:BAR 1" & vbLf)
            Assert.True(WaitFor(Function() D.Received.Count = 1))
            ' The error reads as the code, then the message and full command joined by ';' inside
            ' quotes. Reading it removes it, so the second SYST:ERR? gives 0.
            Assert.Equal("-113,""Undefined header;FOO:BAR 1""", Ask(C, "SYST:ERR?"))
            Assert.Equal("0,""No error""", Ask(C, "SYST:ERR?"))
            ' a query with parameters: LIST names every value, otherwise the device refuses it
            Assert.Equal("IMM;EXT;Video", Ask(C, "TRIG:SOUR? LIST"))
            ' Received now counts FOO:BAR 1, TRIG:SOUR? LIST and this query, so the LIST query
            ' also went through OnCommand. This one only queues -108.
            Send(C, "MEAS:FREQ? MAX" & vbLf)
            Assert.True(WaitFor(Function() D.Received.Count = 3))
            ' *CLS also empties the client's input, so the next query waits until it is done
            Send(C, "*CLS" & vbLf)
            ' Index 0 is this first client. An empty buffer shows that *CLS has been handled and
            ' cleared the -108.
            Assert.True(WaitFor(Function() D.S.RemoteClients(0).ErrorBuffer.Count = 0))
            Assert.Equal("0,""No error""", Ask(C, "SYST:ERR?"))
            ' a client that disconnects leaves the server serving the next with its own queues
            Send(C, "FOO" & vbLf)
            ' FOO leaves a -113 queued for C, which must not show up for C2.
            Assert.True(WaitFor(Function() D.Received.Count = 4))
            C.Close()
            Using C2 As TcpClient = D.Connect()
                Assert.Equal("0,""No error""", Ask(C2, "SYST:ERR?"))
                Assert.Equal(1000000.0, Double.Parse(Ask(C2, "MEAS:FREQ?"), Globalization.CultureInfo.InvariantCulture))
                ' The closed client is still counted next to C2.
                Assert.Equal(2, D.S.RemoteClients.Count)
            End Using
            ' a client that drops its connection before its answer is written: the others are still served
            D.SetDelay = 300
            Dim C3 As TcpClient = D.Connect()
            Send(C3, "TRIG:SOUR EXT" & vbLf & "TRIG:SOUR?" & vbLf)
            Assert.True(WaitFor(Function() D.S.RemoteClients.Count = 3 AndAlso Not D.S.RemoteClients(2).CommandProcessed))
            ' Linger on with a zero timeout makes Close reset the connection instead of closing it
            ' gracefully, so the server's later answer meets a dropped socket.
            C3.LingerState = New LingerOption(True, 0)
            C3.Close()
            Using C4 As TcpClient = D.Connect()
                Assert.Equal("0,""No error""", Ask(C4, "SYST:ERR?"))
            End Using
        End Using
    End Sub

    ' Commands and queries in one write are handled and answered one after the other, in the order
    ' sent: a query waits for a slow setting before it, however many pool threads are free.
    <Fact>
    Public Sub SCPI_Server_OneWriteInOrder()
        ' A setting of 1 s is far slower than the queries behind it.
        Using D As New Device() With {.SetDelay = 1000}, C As TcpClient = D.Connect()
            ' If the query ran before the setting finished, it would return the previous value and
            ' fail.
            For Each Src As String In {"EXT", "IMM"}     ' each a change from the value before
                ' The second line holds two queries; ':' after ';' starts MEAS:FREQ? again from
                ' the root.
                Send(C, "TRIG:SOUR " & Src & vbLf & "TRIG:SOUR?;:MEAS:FREQ?" & vbLf)
                Assert.Equal(Src, ReadLine(C))
                Assert.Equal(1000000.0, Double.Parse(ReadLine(C), Globalization.CultureInfo.InvariantCulture))
            Next
        End Using
    End Sub

    ' ---------- sSCPICommand parsing: splitting, command path, incomplete input ----------
    <Theory>
    <InlineData("*IDN?;MEAS:FREQ?" & vbLf, "", "*IDN?|MEAS:FREQ?")>
    <InlineData("SENS:FREQ:CENT 1e9;SPAN 1e6" & vbLf, "", "SENS:FREQ:CENT 1e9|SENS:FREQ:SPAN 1e6")>
    <InlineData("SENS:FREQ:CENT 1;:INIT" & vbLf, "", "SENS:FREQ:CENT 1|INIT")>
    <InlineData("*CLS;", "", "*CLS")>
    <InlineData("SENS:FREQ:CENT 1;SPAN 2;AVER:CO", "UNT 3" & vbLf, "SENS:FREQ:CENT 1|SENS:FREQ:SPAN 2||SENS:FREQ:AVER:COUNT 3")>
    Public Sub SCPI_SplitsCommands(ByVal Input As String, ByVal Later As String, ByVal Expected As String)
        ' Part 0 parses Input. Part 1 runs only when Later is not empty: it adds an empty marker,
        ' which is the "||" in Expected, and appends Later. Each pass takes up to five commands
        ' and stops at the first empty one. In the last case "AVER:CO" has no terminator, so it
        ' stays in the buffer as an empty result. After "UNT 3" and LF arrive it completes as
        ' SENS:FREQ:AVER:COUNT 3, keeping the SENS:FREQ path of the commands before it.
        Dim S As New cSCPI
        Dim Buf As New cSCPI.cReceiveBuffer(Input)
        Dim Last As sSCPICommand = sSCPICommand.EmptyCommand()
        Dim Got As New List(Of String)
        For Part As Integer = 0 To 1
            If Part = 1 Then
                If Later = "" Then Exit For
                Got.Add("")
                Buf.AppendToBuffer(Later)
            End If
            For I As Integer = 1 To 5
                Dim Cmd As sSCPICommand = S.GetNextCommand(Buf, Last)
                Buf.CleanUp()
                If Cmd.IsEmpty Then Exit For
                Got.Add(Cmd.FullCommand)
            Next
        Next
        Assert.Equal(Expected, String.Join("|", Got))
    End Sub

    Private Shared Function Parse(ByVal Text As String) As sSCPICommand
        ' The appended LF completes the command, and the fresh server and empty previous command
        ' give no inherited path.
        Return New cSCPI().GetNextCommand(New cSCPI.cReceiveBuffer(Text & vbLf), sSCPICommand.EmptyCommand())
    End Function

    <Fact>
    Public Sub SCPI_CommandRules()
        ' Lower-case long forms match the short-form headers.
        Dim C As sSCPICommand = Parse("sense:frequency:center 1GHz")
        Assert.True(C.IsSet("SENS:FREQ:CENT"))
        Assert.False(C.IsQuery)
        Assert.False(C.IsCommand("SENS:BAND"))
        Dim Rest As String = Nothing
        ' Rest keeps the text after the matched node as it was sent, in long form and original
        ' case.
        Assert.True(C.IsCommand("SENS", Rest))
        Assert.Equal("FREQUENCY:CENTER 1GHz", Rest)
        ' With Hz as the unit, "1GHz" scales by 1e9 to give 1000000000.
        Assert.Equal(1000000000.0, C.GetParameterDouble("Hz"))
        Dim Q As sSCPICommand = Parse("MEAS:FREQ?")
        Assert.True(Q.IsQuery("MEAS:FREQ"))
        Assert.False(Q.IsSet("MEAS:FREQ"))
        Assert.False(Q.IsQuery("MEAS:POW"))
        ' ON gives True and 0 gives False.
        Assert.True(Parse("OUTP ON").GetParameterBoolean())
        Assert.False(Parse("OUTP 0").GetParameterBoolean())
        Assert.Equal(42, Parse("AVER:COUN 42").GetParameterInteger())
        Assert.Equal(eSrc.External, Parse("TRIG:SOUR EXT").GetParameterEnum(eSrc.Immediate))
        ' EXT is matched through its EnumSCPI text, and Video through the enum name itself.
        Assert.Equal(eSrc.Video, Parse("TRIG:SOUR Video").GetParameterEnum(eSrc.Immediate))
        ' attribute lookup
        Assert.Equal("TRIG:IMM", SCPICommandAttribute.GetCommand(eSrc.Immediate))
        Assert.Equal("", SCPICommandAttribute.GetCommand(eSrc.External))
    End Sub

    ' ---------- remote XML log ----------
    <Fact>
    Public Sub RemoteLog_SendsXmlAtomsToSink()
        Dim Sink As New TcpListener(IPAddress.Loopback, 0)
        Sink.Start()
        Try
            Dim Log As New cRemoteLog()
            Dim Connects As Integer = 0
            ' Counts Connected events, so the test can see when the log opens a new connection.
            AddHandler Log.Connected, Sub() Connects += 1
            Log.Port = CType(Sink.LocalEndpoint, IPEndPoint).Port
            Log.EnterStep("Init")
            Log.LeaveStep(True)
            Log.MeasurementValue("P", 1.5, "dBm")
            Log.SCPIError("FSQ", "FOO", New String() {"-113,""Undefined header"""})
            ' All four atoms went out over a single connection, opened by the time the calls
            ' return.
            Assert.Equal(1, Connects)
            ' The connection sits in the listener backlog until it is accepted, so the log could
            ' send before the accept.
            Assert.True(WaitFor(Function() Sink.Pending()))
            Dim Got As String = ""
            ' Leaving this Using closes the peer, and that dropped connection is what the
            ' reconnect check below relies on.
            Using Peer As TcpClient = Sink.AcceptTcpClient()
                Peer.ReceiveTimeout = 5000
                Dim Buf(65535) As Byte
                Dim Ms As New IO.MemoryStream
                ' Splitting on the closing tag gives one more piece than there are tags, so fewer
                ' than 5 pieces means fewer than four complete atoms.
                While Got.Split(New String() {"</sLogAtom>"}, StringSplitOptions.None).Length < 5
                    Dim N As Integer = Peer.GetStream().Read(Buf, 0, Buf.Length)
                    If N <= 0 Then Exit While
                    Ms.Write(Buf, 0, N)
                    ' The whole stream is decoded again each time, so a character split across two
                    ' reads is not garbled.
                    Got = Text.Encoding.UTF8.GetString(Ms.ToArray())
                End While
            End Using
            Dim Ser As New Xml.Serialization.XmlSerializer(GetType(cRemoteLog.sLogAtom))
            ' Each atom arrives as its own XML document. Splitting on the declaration and trimming
            ' byte-order marks, spaces and CR/LF between documents leaves one text per atom, and
            ' the prefix is put back before deserializing.
            Dim Atoms As List(Of cRemoteLog.sLogAtom) = Got.Split(New String() {"<?xml"}, StringSplitOptions.RemoveEmptyEntries) _
                .Select(Function(x) x.TrimEnd(ChrW(&HFEFF), " "c, ChrW(13), ChrW(10))).Where(Function(x) x <> "") _
                .Select(Function(x) CType(Ser.Deserialize(New IO.StringReader("<?xml" & x)), cRemoteLog.sLogAtom)).ToList()
            Assert.Equal(4, Atoms.Count)
            ' EnterStep is sent with BoolFlag True and the step name. LeaveStep(True) is sent with
            ' BoolFlag False and PASS.
            Assert.Equal(cRemoteLog.eCategory.StepInAndOut, Atoms(0).Category)
            Assert.True(Atoms(0).BoolFlag)
            Assert.Equal("Init", Atoms(0).TextContent)
            Assert.False(Atoms(1).BoolFlag)
            Assert.Equal("PASS", Atoms(1).TextContent)
            Assert.Equal(cRemoteLog.eCategory.MeasResult, Atoms(2).Category)
            ' Outputs holds key=value lines, each ended by LF.
            Dim Vals As String = Text.Encoding.UTF8.GetString(Atoms(2).Outputs)
            Assert.Contains("Value=1.5" & vbLf, Vals)
            Assert.Contains("ValueUnit=dBm" & vbLf, Vals)
            Assert.Equal(cRemoteLog.eCategory.SCPIError, Atoms(3).Category)
            Assert.Equal("FSQ", Atoms(3).TextContent)
            Dim Errs As String = Text.Encoding.UTF8.GetString(Atoms(3).Outputs)
            Assert.Contains("Command=FOO" & vbLf, Errs)
            ' Each error string is keyed by its index, starting at 0.
            Assert.Contains("0=-113,""Undefined header""" & vbLf, Errs)
            ' the sink dropped the connection: a failed send makes the log connect anew
            Assert.True(WaitFor(Function()
                                    Log.Message(cRemoteLog.eMsgType.Info, "lost")
                                    Return Connects = 2
                                End Function))
            Log.Message(cRemoteLog.eMsgType.Info, "again")
            ' The second accept takes the new connection. Earlier "lost" messages may arrive on it
            ' too, so reading goes on until "again" is seen.
            Using Peer As TcpClient = Sink.AcceptTcpClient()
                Peer.ReceiveTimeout = 5000
                Dim Buf(65535) As Byte, Seen As String = ""
                While Not Seen.Contains("again")
                    Dim N As Integer = Peer.GetStream().Read(Buf, 0, Buf.Length)
                    If N <= 0 Then Exit While
                    Seen &= Text.Encoding.UTF8.GetString(Buf, 0, N)
                End While
                Assert.Contains("again", Seen)
            End Using
        Finally
            ' Stops the sink even if an assertion failed.
            Sink.Stop()
        End Try
        ' no sink listening: the atom is dropped without an exception
        Dim Lonely As New cRemoteLog()
        ' Nothing listens on this port, and Message must simply return.
        Lonely.Port = FreePort()
        Lonely.Message(cRemoteLog.eMsgType.Info, "nobody")
    End Sub

    ' ---------- UDP debug adapter, target from its registry setting ----------
    <Fact>
    Public Sub UDPDebugAdapter_SendsToRegistryTarget()
        Const Key As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Rohde&Schwarz"
        ' Existed and Old let the cleanup below put the machine-wide setting back as it was.
        Dim Existed As Boolean = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Rohde&Schwarz") IsNot Nothing
        Dim Old As Object = Microsoft.Win32.Registry.GetValue(Key, "UDPDebugger", Nothing)
        Try
            Using U As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
                ' Recv throws after 5 s instead of blocking when no datagram comes.
                U.Client.ReceiveTimeout = 5000
                Dim Port As Integer = CType(U.Client.LocalEndPoint, IPEndPoint).Port
                Dim Recv As Func(Of String) = Function()
                                                  Dim From As New IPEndPoint(IPAddress.Any, 0)
                                                  Return Text.Encoding.ASCII.GetString(U.Receive(From))
                                              End Function
                Microsoft.Win32.Registry.SetValue(Key, "UDPDebugger", "127.0.0.1:" & Port)
                Try
                    ' A value is sent as name:value and an array as its items joined by ';'. For
                    ' example, 1.0F and 2.5F become "1;2.5".
                    UDPDebugAdapter.SendMessage("lvl", 1.5F)
                    Assert.Equal("lvl:1.5", Recv())
                    UDPDebugAdapter.SendMessage("arr", New Single() {1.0F, 2.5F})
                    Assert.Equal("arr:1;2.5", Recv())
                    UDPDebugAdapter.SendMessage("hello")
                    Assert.Equal("hello", Recv())
                Finally
                    If Existed Then
                        Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Rohde&Schwarz", True).DeleteValue("UDPDebugger", False)
                    Else
                        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Rohde&Schwarz", False)
                    End If
                End Try
                ' the last target read stays configured; without the setting nothing is sent
                UDPDebugAdapter.SendMessageToConfiguredEndPoint("cfg")
                Assert.Equal("cfg", Recv())
                UDPDebugAdapter.SendMessage("gone")
                ' An absent datagram cannot be waited for, so a fixed 200 ms gives a stray one
                ' time to arrive before Available is checked.
                Threading.Thread.Sleep(200)
                Assert.Equal(0, U.Available)
            End Using
        Finally
            ' Restores the value only if there was one. When there was none, the inner cleanup has
            ' already removed the setting.
            If Old IsNot Nothing Then Microsoft.Win32.Registry.SetValue(Key, "UDPDebugger", Old)
        End Try
    End Sub

    ' ---------- console and file log ----------
    <Fact>
    Public Sub ConsoleUtil_WritesConsoleAndFile()
        ' A GUID in "N" format makes a directory name unique to this run.
        Dim Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "scpilog_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Dir)
        Try
            Dim F As String = IO.Path.Combine(Dir, "log.txt")
            Dim Con As New cConsoleUtil(F, True)
            Con.WriteLine("x")
            Con.StartAction("Load")
            Con.Progress()
            Con.TerminateAction(True)
            Con.TimeStamping = False
            Con.WriteError("bad")
            Dim Lines() As String = IO.File.ReadAllLines(F)
            Assert.Equal(5, Lines.Length)
            ' Timestamp in year-month-day, T, hours:minutes:seconds, then ':' and the text.
            Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d:x$", Lines(0))
            Assert.EndsWith(":Load...", Lines(1))
            Assert.EndsWith(":DONE.", Lines(2))
            ' The dash count follows the console buffer width minus one, with 80 taken when the
            ' width is 0.
            Dim W As Integer = If(Console.BufferWidth > 0, Console.BufferWidth, 80)
            Assert.EndsWith(":" & New String("-"c, W - 1), Lines(3))
            Assert.Equal("!!!<bad>!!!", Lines(4))
        Finally
            ' Recursive delete, run even when an assertion fails.
            IO.Directory.Delete(Dir, True)
        End Try
    End Sub

    ' ---------- levelled log queue ----------
    <Fact>
    Public Sub Logger_KeepsLevelsFromFirstLogLevel()
        Dim L As New cLogger()
        Dim Events As Integer = 0
        AddHandler L.NewLogElement, Sub(E) Events += 1
        ' Set before FirstLogLevel is assigned, so with the default setting even an Error entry is
        ' not queued.
        L.Append(cLogger.seErrorSource.eErrorSource.DSP, cLogger.seDebugMessageLevel.eDebugMessageLevel.Error, "dropped")
        L.FirstLogLevel = cLogger.seDebugMessageLevel.eDebugMessageLevel.Info
        L.Append(cLogger.seErrorSource.eErrorSource.DSP, cLogger.seDebugMessageLevel.eDebugMessageLevel.Debug, "dropped")
        ' Memory values are shown in kByte: 5000000 / 1024 ≈ 4882.8, and the assertion shows 4882,
        ' so the fraction is dropped.
        L.Append(cLogger.seErrorSource.eErrorSource.IQSampler, cLogger.seDebugMessageLevel.eDebugMessageLevel.Warning, "buf", cLogger.eDebugMessageType.Memory, 5000000)
        Assert.Equal(1, L.QueueLength)
        ' Only the queued entry raised NewLogElement; the two dropped ones raised nothing.
        Assert.Equal(1, Events)
        Assert.Equal("buf: 4882 kByte", L.QueryAll().Peek().ToString())
        L.Clear()
        Assert.Equal(0, L.QueueLength)
        Assert.Equal("Trace", cLogger.seDebugMessageLevel.ToString(cLogger.seDebugMessageLevel.eDebugMessageLevel.Trace))
        ' ToVal maps the readable text back to the enum value.
        Assert.Equal(cLogger.seErrorSource.eErrorSource.SaveRecall, cLogger.seErrorSource.ToVal("save and recall"))
    End Sub

End Class
