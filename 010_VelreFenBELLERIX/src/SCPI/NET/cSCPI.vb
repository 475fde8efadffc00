Imports System.Net.Sockets
Imports System.ComponentModel
Imports System.Text
Imports System.Threading

Namespace SCPI.NET
''' <summary>
''' Serves text commands over TCP from one BackgroundWorker: it accepts clients, splits their byte
''' streams into commands, answers a few common ones itself and hands the rest to the owner through
''' the ReceivedCommand event.
''' </summary>
Public Class cSCPI

    ''' <summary>
    ''' Byte values that GetNextCommand splits on; Terminator has the same value as the default
    ''' TermChar, but parsing always uses Terminator while TermChar only ends outgoing answers.
    ''' </summary>
    Public Class Chars
        Public Const Col As Byte = 58
        Public Const Space As Byte = 32
        Public Const SemCol As Byte = 59
        Public Const Terminator As Byte = 10
    End Class

    ''' <summary>
    ''' Growing byte buffer for one connection: received data is appended at the end, GetNextCommand
    ''' reads from NextCommandPtr onward and moves the pointer past each finished command, and
    ''' CleanUp drops the consumed front.
    ''' </summary>
    Public Class cReceiveBuffer

        Public Bytes() As Byte = New Byte() {}
        ''' <summary>
        ''' Scratch array for CleanUp; it only grows and is reused, so repeated clean-ups of similar
        ''' size allocate no new scratch.
        ''' </summary>
        Public CleanTempBytes() As Byte = New Byte() {}
        Public NextCommandPtr As Integer = 0

        Public Sub New()

        End Sub

        Public Sub New(ByRef Buffer As String)
            AppendToBuffer(Buffer)
        End Sub

        Public Sub Clear()
            Bytes = New Byte() {}
            CleanTempBytes = New Byte() {}
            NextCommandPtr = 0
        End Sub

        ''' <summary>
        ''' Index of the last byte, so -1 for an empty buffer, in which case the scan in
        ''' GetNextCommand runs zero times.
        ''' </summary>
        Public ReadOnly Property [End]() As Integer
            Get
                Return Bytes.GetUpperBound(0)
            End Get
        End Property

        Public Sub AppendToBuffer(ByRef Buffer As String)
            ' Encoding.ASCII turns any character outside ASCII into a question mark byte.
            AppendToBuffer(Encoding.ASCII.GetBytes(Buffer))
        End Sub

        Public Sub AppendToBuffer(ByRef NewBytes() As Byte)
            ' With 3 stored bytes and 2 new ones, LastInputPosition is 3 and the ReDim raises the
            ' upper bound to 4, so the new bytes land at indexes 3 and 4; an empty buffer has
            ' upper bound -1, so copying starts at 0.
            Dim LastInputPosition As Integer = Bytes.GetUpperBound(0) + 1
            ReDim Preserve Bytes(Bytes.GetUpperBound(0) + NewBytes.Length)
            Array.ConstrainedCopy(NewBytes, 0, Bytes, LastInputPosition, NewBytes.Length)
        End Sub

        ''' <summary>
        ''' With Bytes of length 10 and NextCommandPtr 6, the 4 unread bytes move to indexes 0 to 3
        ''' through CleanTempBytes and the pointer returns to 0; when every byte was consumed, the
        ''' length is 0 and Bytes becomes empty.
        ''' </summary>
        Public Sub CleanUp()
            If NextCommandPtr > 0 Then
                Dim LengthForClean As Integer = Bytes.Length - NextCommandPtr
                If CleanTempBytes.Length < LengthForClean Then ReDim CleanTempBytes(LengthForClean - 1)
                Array.ConstrainedCopy(Bytes, NextCommandPtr, CleanTempBytes, 0, LengthForClean)
                ReDim Bytes(LengthForClean - 1)
                Array.ConstrainedCopy(CleanTempBytes, 0, Bytes, 0, LengthForClean)
                NextCommandPtr = 0
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Per-connection state; its position in RemoteClients is the connection index used by events,
    ''' PushAnswer and PushError, and nothing in this class removes entries, so indexes stay fixed.
    ''' </summary>
    Public Class sRemoteClients
        Public Client As TcpClient
        Public NetworkReceiveBuffer As cReceiveBuffer
        Public AnswersToSend As Queue(Of Byte())
        Public ErrorBuffer As Queue(Of Byte())
        ''' <summary>
        ''' Passed ByRef to GetNextCommand, which resets it after a finished command or sets it to
        ''' the inherited form when the next command continues the same path.
        ''' </summary>
        Public LastCommand As sSCPICommand
        ''' <summary>
        ''' Starts True; the worker sets it False before reporting a device command, then waits
        ''' until the ProgressChanged handler sets it True again.
        ''' </summary>
        Public CommandProcessed As Boolean

        Public Sub New(ByVal NewClient As TcpClient)
            Client = NewClient
            AnswersToSend = New Queue(Of Byte())
            ErrorBuffer = New Queue(Of Byte())
            NetworkReceiveBuffer = New cReceiveBuffer
            CommandProcessed = True
        End Sub

        Public Sub SetCommandProcessed(ByVal State As Boolean)
            CommandProcessed = State
        End Sub
    End Class

    ''' <summary>
    ''' Handles *CLS, *IDN as a query and SYST:ERR as a query for one connection, returning True
    ''' only for those; SCPIError always comes back with number 0, so this path never queues an
    ''' error.
    ''' </summary>
    Public Function ProcessCommonCommand(ByVal ConnectionIdx As Integer, ByVal Command As sSCPICommand, ByRef Answer() As Byte, ByRef SCPIError As sSCPIError) As Boolean
        Dim Processed As Boolean = False
        Dim NewSCPIError As sSCPIError = New sSCPIError(0)
        SCPIError = NewSCPIError
        If Command.IsCommand("*CLS") AndAlso Not Command.IsQuery Then
            ' Clearing the receive buffer also drops any commands still waiting behind *CLS in the
            ' same data, because the parse loop then finds an empty buffer and stops.
            Me.RemoteClients(ConnectionIdx).AnswersToSend.Clear()
            Me.RemoteClients(ConnectionIdx).ErrorBuffer.Clear()
            Me.RemoteClients(ConnectionIdx).NetworkReceiveBuffer.Clear()
            Processed = True
        End If
        If Command.IsCommand("*IDN") AndAlso Command.IsQuery Then
            Dim IDNStrings As New List(Of String)
            IDNStrings.Add("Bellefen&Prisator")
            IDNStrings.Add(My.Application.Info.ProductName)
            IDNStrings.Add(Me.KMatNumber)
            IDNStrings.Add(Utility.SpecialValues.VersionToString(My.Application.Info.Version))
            ' The answer is four comma-joined fields: a fixed maker string, the product name,
            ' KMatNumber and the application version.
            Answer = sSCPICommand.GetBytesToSend(Join(IDNStrings.ToArray, ","))
            Processed = True
        End If
        If Command.IsCommand("SYST:ERR") AndAlso Command.IsQuery Then
            ' Each SYST:ERR query removes the oldest queued error; with none queued the answer is
            ' 0,"No error".
            If Me.RemoteClients(ConnectionIdx).ErrorBuffer.Count > 0 Then
                Answer = Me.RemoteClients(ConnectionIdx).ErrorBuffer.Dequeue
            Else
                Dim LastError As New sSCPIError(0, "No error")
                Answer = LastError.GetBytesToSend
            End If
            Processed = True
        End If
        Return Processed
    End Function

    Public Event ReceivedCommand(ByVal ConnectionIdx As Integer, ByRef Command As sSCPICommand)
    ''' <summary>
    ''' Created inside the worker, so StartListener must run before PushAnswer, PushError or
    ''' ProcessCommonCommand touch it.
    ''' </summary>
    Public RemoteClients As List(Of sRemoteClients)
    Private WithEvents NetListener As New BackgroundWorker

    Private MyKMatNumber As String = "0000.0000K00"
    Public Property KMatNumber() As String
        Get
            Return MyKMatNumber
        End Get
        Set(ByVal value As String)
            MyKMatNumber = value
        End Set
    End Property

    Private MyPort As Integer = 5050
    Public Property Port() As Integer
        Get
            Return MyPort
        End Get
        Set(ByVal value As Integer)
            MyPort = value
        End Set
    End Property

    ''' <summary>
    ''' Appended after every outgoing answer; parsing of incoming data ignores it.
    ''' </summary>
    Private MyTermChar As Byte = 10
    Public Property TermChar() As Byte
        Get
            Return MyTermChar
        End Get
        Set(ByVal value As Byte)
            MyTermChar = value
        End Set
    End Property

    ''' <summary>
    ''' ProgressChanged, and with it ReceivedCommand, is raised on the synchronization context
    ''' current when this is called, such as a UI thread; a second call while the worker runs makes
    ''' RunWorkerAsync throw.
    ''' </summary>
    Public Sub StartListener()
        With NetListener
            .WorkerReportsProgress = True
            .WorkerSupportsCancellation = True
            .RunWorkerAsync()
        End With
    End Sub

    Public Sub PushAnswer(ByVal ConnectionIdx As Integer, ByVal Bytes() As Byte)
        ' Queued answers go out, each followed by TermChar, on the worker's next pass over this
        ' client.
        RemoteClients.Item(ConnectionIdx).AnswersToSend.Enqueue(Bytes)
    End Sub

    Public Sub PushError(ByVal ConnectionIdx As Integer, ByVal Bytes() As Byte)
        RemoteClients.Item(ConnectionIdx).ErrorBuffer.Enqueue(Bytes)
    End Sub

    ''' <summary>
    ''' Polls without end: accepts at most one pending client per pass, reads what each client has
    ''' available, parses and dispatches every complete command, then writes queued answers; any
    ''' exception other than a per-client IOException ends the loop and the worker.
    ''' </summary>
    Private Sub NetListener_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles NetListener.DoWork
        Dim MyBackgroundWorker As BackgroundWorker = CType(sender, BackgroundWorker)
        RemoteClients = New List(Of sRemoteClients)
        Dim Listener As TcpListener = New TcpListener(System.Net.IPAddress.Any, Me.Port)
        Listener.Start()
        Try
            Dim NewClient As TcpClient = Nothing
            While True
                If Listener.Pending Then
                    NewClient = Listener.AcceptTcpClient
                    Me.RemoteClients.Add(New sRemoteClients(NewClient))
                End If
                'NetworkStream.Read
                For RemoteClientCNT As Integer = 0 To Me.RemoteClients.Count - 1
                    Dim RemoteClient As sRemoteClients = Me.RemoteClients.Item(RemoteClientCNT)
                    If RemoteClient.Client.Available > 0 Then
                        ' Only bytes already available are read, so a command split across reads
                        ' stays incomplete in the buffer until the rest arrives.
                        Dim ReceivedBytes(Me.RemoteClients(RemoteClientCNT).Client.Available - 1) As Byte
                        Me.RemoteClients(RemoteClientCNT).Client.GetStream.Read(ReceivedBytes, 0, ReceivedBytes.Length)
                        Me.RemoteClients(RemoteClientCNT).NetworkReceiveBuffer.AppendToBuffer(ReceivedBytes)
                        Do
                            ' RemoteClient.LastCommand is a field passed ByRef, so GetNextCommand
                            ' updates the client's carried command directly.
                            Dim NewSCPICommand As sSCPICommand = Me.GetNextCommand(Me.RemoteClients(RemoteClientCNT).NetworkReceiveBuffer, RemoteClient.LastCommand)
                            Me.RemoteClients(RemoteClientCNT) = RemoteClient
                            ' Compacting after each parse keeps NextCommandPtr at 0 for the next
                            ' call.
                            Me.RemoteClients(RemoteClientCNT).NetworkReceiveBuffer.CleanUp()
                            If NewSCPICommand.IsEmpty Then
                                Exit Do
                            Else

                                ' ********************************
                                ' * Handling of common commands  *
                                ' ********************************
                                Dim Answer() As Byte = New Byte() {}
                                Dim SCPIError As New sSCPIError(0)
                                If ProcessCommonCommand(RemoteClientCNT, NewSCPICommand, Answer, SCPIError) Then
                                    If Answer.Length > 0 Then PushAnswer(RemoteClientCNT, Answer)
                                    If SCPIError.IsError Then PushError(RemoteClientCNT, SCPIError.GetBytesToSend)
                                Else

                                    ' *******************************
                                    ' * Handling device commands    *
                                    ' * Answers to queries will be  *
                                    ' * handled in the             *
                                    ' * NetListener_ProgressChanged *
                                    ' * routine                     *
                                    ' *******************************
                                    RemoteClients(RemoteClientCNT).SetCommandProcessed(False)
                                    ' The client index travels as the progress percentage and the
                                    ' command as UserState; the worker then spins until the
                                    ' handler marks it processed, so device commands from all
                                    ' clients are handled one at a time and in order.
                                    MyBackgroundWorker.ReportProgress(RemoteClientCNT, NewSCPICommand)
                                    Do Until RemoteClients.Item(RemoteClientCNT).CommandProcessed
                                    Loop
                                End If
                            End If

                        Loop
                    End If
                    Try
                        If Me.RemoteClients.Item(RemoteClientCNT).AnswersToSend.Count > 0 Then
                            Do
                                Dim BytesToSend As New List(Of Byte)
                                BytesToSend.AddRange(Me.RemoteClients(RemoteClientCNT).AnswersToSend.Dequeue)
                                ' Every answer gets TermChar appended and is flushed on its own,
                                ' so answers leave in the order they were pushed.
                                BytesToSend.Add(Me.TermChar)
                                Me.RemoteClients(RemoteClientCNT).Client.GetStream.Write(BytesToSend.ToArray, 0, BytesToSend.Count)
                                Me.RemoteClients(RemoteClientCNT).Client.GetStream.Flush()
                            Loop While Me.RemoteClients(RemoteClientCNT).AnswersToSend.Count <> 0

                        End If
                    Catch ex As IO.IOException
                        ' This client has dropped its connection, and the answer is lost. The other
                        ' clients are still served.
                    End Try
                Next
                ' Short pause so the polling loop yields between passes.
                Thread.Sleep(1)
            End While
        Catch ex As Exception

        End Try
    End Sub

    Private Sub NetListener_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles NetListener.ProgressChanged
        ' Unpacks the client index and command the worker put into the progress report.
        Dim RemoteClientIdx As Integer = e.ProgressPercentage
        Dim SCPICommand As sSCPICommand = CType(e.UserState, sSCPICommand)
        RaiseEvent ReceivedCommand(e.ProgressPercentage, SCPICommand)
        ' Setting the flag only after the event returns releases the waiting worker; answers
        ' pushed by handlers are written in that same pass once the rest of the buffer is parsed.
        RemoteClients(RemoteClientIdx).SetCommandProcessed(True)
    End Sub

    ''' <summary>
    ''' Scans ReceiveBuffer from NextCommandPtr, building on LastSCPICommand, and returns the first
    ''' command closed by SemCol or Terminator; without such a byte it returns an empty command and
    ''' leaves NextCommandPtr and LastSCPICommand unchanged.
    ''' </summary>
    Public Function GetNextCommand(ByRef ReceiveBuffer As cReceiveBuffer, ByRef LastSCPICommand As sSCPICommand) As sSCPICommand
        Dim RetVal As sSCPICommand = LastSCPICommand
        ' A command cut off at the end of the buffer is parsed again from its start: its nodes go to a copy.
        If Not IsNothing(RetVal.Nodes) Then RetVal.Nodes = New List(Of Byte())(RetVal.Nodes)
        Dim CommandIsComplete As Boolean = False
        Dim ParameterMode As Boolean = False
        Dim NodeName As New List(Of Byte)
        Dim ParameterValue As New List(Of Byte)
        Try
            For CNT As Integer = ReceiveBuffer.NextCommandPtr To ReceiveBuffer.End
                ' For bytes A, Col, B, Space, 1, SemCol, C, Terminator, the first call adds nodes
                ' A and B, sets parameter 1 and, since C follows SemCol, hands back the inherited
                ' command with the pointer past SemCol; the next call adds C to it and stops after
                ' Terminator.
                Select Case ReceiveBuffer.Bytes(CNT)
                    Case Chars.Col
                        If Not ParameterMode Then
                            ' Add node
                            RetVal.AddNode(NodeName)
                        Else
                            ParameterValue.Add(ReceiveBuffer.Bytes(CNT))
                        End If

                    ' Only the first Space ends the header; later spaces and Col bytes become part
                    ' of the parameter.
                    Case Chars.Space
                        If Not ParameterMode Then
                            ' Add node
                            RetVal.AddNode(NodeName)
                            ParameterMode = True
                        Else
                            ParameterValue.Add(ReceiveBuffer.Bytes(CNT))
                        End If

                    Case Chars.SemCol
                        If ParameterMode Then
                            RetVal.SetParameter(ParameterValue.ToArray)
                        Else
                            RetVal.AddNode(NodeName)
                        End If
                        CommandIsComplete = True
                        LastSCPICommand = sSCPICommand.EmptyCommand()
                        ' When SemCol is the last byte, the next command starts empty; otherwise a
                        ' following Col marks a root command and is skipped, while any other byte
                        ' continues from the inherited path.
                        If CNT < ReceiveBuffer.End Then
                            If ReceiveBuffer.Bytes(CNT + 1) = Chars.Col Then
                                ' Node after terminator has root node
                                ReceiveBuffer.NextCommandPtr = CNT + 2
                            Else
                                ' Node after terminator has not root node
                                LastSCPICommand = RetVal.Inherited
                                ReceiveBuffer.NextCommandPtr = CNT + 1
                            End If
                        Else
                            ReceiveBuffer.NextCommandPtr = CNT + 1
                        End If
                        Exit For

                    Case Chars.Terminator
                        If Not ParameterMode Then
                            ' Add node
                            RetVal.AddNode(NodeName)
                        Else
                            RetVal.SetParameter(ParameterValue.ToArray)
                        End If
                        CommandIsComplete = True
                        LastSCPICommand = sSCPICommand.EmptyCommand()
                        ' Terminator always ends the chain of inherited nodes.
                        ReceiveBuffer.NextCommandPtr = CNT + 1
                        Exit For

                    Case Else
                        If Not ParameterMode Then
                            NodeName.Add(ReceiveBuffer.Bytes(CNT))
                        Else
                            ParameterValue.Add(ReceiveBuffer.Bytes(CNT))
                        End If
                End Select
            Next CNT
        Catch ex As Exception

        End Try
        ' An incomplete scan discards RetVal, and the next call parses those bytes again from
        ' NextCommandPtr.
        If CommandIsComplete Then
            Return RetVal
        Else
            Return sSCPICommand.EmptyCommand()
        End If
    End Function

End Class

''' <summary>
''' Error entry whose GetBytesToSend output is queued per client and handed out by SYST:ERR queries;
''' an ErrorNumber of zero means no error.
''' </summary>
Public Structure sSCPIError
    Private Shared ByteToString As Encoding = Encoding.ASCII
    Public ErrorNumber As Integer
    Public ReadOnly Property IsError As Boolean
        Get
            If ErrorNumber = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' Set by Init from ASCII text; a default-constructed structure leaves both arrays Nothing, and
    ''' GetBytesToSend needs them set.
    ''' </summary>
    Public ErrorText() As Byte
    Public CommandContent() As Byte

    Public Sub New(ByVal NewErrorNumber As Integer)
        Init(NewErrorNumber, String.Empty, String.Empty)
    End Sub

    Public Sub New(ByVal NewErrorNumber As Integer, ByVal NewErrorText As String)
        Init(NewErrorNumber, NewErrorText, String.Empty)
    End Sub

    Public Sub New(ByVal NewErrorNumber As Integer, ByVal NewErrorText As String, ByVal NewCommandContent As String)
        Init(NewErrorNumber, NewErrorText, NewCommandContent)
    End Sub

    Public Sub Init(ByVal NewErrorNumber As Integer, ByVal NewErrorText As String, ByVal NewCommandContent As String)
        Me.ErrorNumber = NewErrorNumber
        Me.ErrorText = ByteToString.GetBytes(NewErrorText)
        Me.CommandContent = ByteToString.GetBytes(NewCommandContent)
    End Sub

    Public Function GetBytesToSend() As Byte()
        Dim RetVal As New List(Of Byte)
        ' The layout is number, comma, quote, text, an optional SemCol plus command content, then
        ' a closing quote, so Init(5, "Bad", "X") gives 5,"Bad;X".
        RetVal.AddRange(ByteToString.GetBytes(Me.ErrorNumber.ToString.Trim & "," & Chr(34)))
        RetVal.AddRange(Me.ErrorText)
        If CommandContent.Length > 0 Then
            RetVal.Add(cSCPI.Chars.SemCol)
            RetVal.AddRange(Me.CommandContent)
        End If
        RetVal.Add(34)
        Return RetVal.ToArray
    End Function
End Structure
End Namespace
