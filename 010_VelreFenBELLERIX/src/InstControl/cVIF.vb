' Drives one instrument over VISA: OpenDevice opens a resource manager and an instrument session
' and applies the cached timeout and termination settings. WriteString sends text with an optional
' completion wait, the Read overloads query and parse text replies, and the array, IQ and file
' readers parse an IEEE 488.2 block header before moving binary data. Every write and read method
' first passes CheckIfCallCanBeExecuted, so nothing is sent before OpenDevice succeeds, and VISA
' statuses are judged by ProcessVISACall. MyDevice holds the handles, last command and last error
' these paths share, and PollErrors checks the error queue after each write or read unless
' ErrorQueryMode is Off.
#Region "Imports"

Imports VelreFen.BELLERIX.StringOp
Imports System.IO
Imports System.Text
Imports VISA

#End Region

Namespace InstControl


    Public Class cVIF

#Region "Structure"


        ''' <summary>
        ''' Per-connection state kept in the MyDevice field. MasterHandle is the resource-manager
        ''' session from OpenDefaultRM, and Handle is the instrument session opened from it; both
        ''' hold HandleInvalid (-1) while closed. LastCommand is overwritten by every write or
        ''' query, so PollErrors can tag the errors it finds with the command sent just before them.
        ''' </summary>
        Private Structure sInstType
            Dim MasterHandle As Integer
            Dim Handle As Integer
            Dim VISAAddress As String
            Dim ErrorQueryCommand As String
            ''' <summary>
            ''' Read by ProcessVISACall: when True, a failed VISA call drops Handle to HandleInvalid
            ''' and raises VIFConnectionClosed. The constructor sets it False, and nothing else in
            ''' the class changes it.
            ''' </summary>
            Dim CloseIfError As Boolean
            Dim LastError As String
            Dim LastErrorCommand As String
            Dim LastCommand As String
            ''' <summary>
            ''' Divisor in the timeout estimate that ReadIQ builds when an expected size is given;
            ''' the constructor sets 20000.
            ''' </summary>
            Dim InterfaceSpeed As Integer 'Speed in kBit/s 
            ''' <summary>
            ''' Compared with eVI_INTF.GPIB by the array and IQ readers to decide whether GPIB
            ''' readdressing is switched off around a block transfer.
            ''' </summary>
            Dim InterfaceType As eVI_INTF
            ''' <summary>
            ''' Passed as the read block size, in values, by the short ReadIQ overloads; 2048 after
            ''' construction and exposed through the TransferBlockSize property.
            ''' </summary>
            Dim TransferBlockSize As Integer 'Max length of a transfer block in bytes
        End Structure
#End Region 'Structure

#Region "Enum"

        ''' <summary>
        ''' Selects how WriteString waits for a command. None sends it as is; WAI appends ;*WAI;
        ''' QueryOPC sends *CLS, appends ;*OPC? and reads until a nonzero reply; STBPoll sends *CLS,
        ''' appends ;*OPC and polls the status byte in WaitSRQ; CallBack does the same but waits for
        ''' a service-request handler to set ServiceRequestReceived.
        ''' </summary>
        Public Enum eVIFSyncMethod
            None = 0
            WAI = 1
            QueryOPC = 2
            STBPoll = 3
            CallBack = 4
        End Enum
        ''' <summary>
        ''' Controls PollErrors when it is not forced. Off makes QueryInstrumentErrors False, so no
        ''' error check runs after operations; PollSystError always sends the error query; UseSTB
        ''' reads the status byte first and queries only while bit 2 (ErrorQueueNotEmpty) is set.
        ''' </summary>
        Public Enum eErrorQueryMode
            Off = 0
            PollSystError = 1
            UseSTB = 2
        End Enum

#End Region 'Enum

#Region "Flags"

        ''' <summary>
        ''' Bit masks of the standard event status register, written with *ESE by ESRConfig and read
        ''' with *ESR? by ESRQuery. Each 2 ^ n gives bit n, so OperationComplete is 1,
        ''' ExecutionError 16 and CommandError 32; bit 1 has no member.
        ''' </summary>
        <Flags()> Public Enum eESR
            OperationComplete = 2 ^ 0
            QueryError = 2 ^ 2
            DeviceDependantError = 2 ^ 3
            ExecutionError = 2 ^ 4
            CommandError = 2 ^ 5
            UserRequest = 2 ^ 6
            PowerOn = 2 ^ 7
        End Enum
        ''' <summary>
        ''' Bit masks of the status byte used with *SRE and *STB?. ErrorQueueNotEmpty (4) is the bit
        ''' PollErrors tests in UseSTB mode, and MSS (64) is the summary bit; bits 0 and 1 have no
        ''' member.
        ''' </summary>
        <Flags()> Public Enum eStatusRegister
            ErrorQueueNotEmpty = 2 ^ 2
            StatusSumQUES = 2 ^ 3
            MAV = 2 ^ 4
            ESB = 2 ^ 5
            MSS = 2 ^ 6
            StatusSumOPER = 2 ^ 7
        End Enum

#End Region 'Flags

#Region "Delegates"


        ''' <summary>
        ''' The two error handler types receive the command that was last sent and one string per
        ''' error entry; ErrorMessageBox has this same signature so it can be attached directly.
        ''' </summary>
        Public Delegate Sub VIFSCPIErrorEventHandler(ByVal Command As String, ByVal ErrorInfo As String())
        Public Delegate Sub VIFConnectionClosedEventHandler()
        Public Delegate Sub VIFInternalErrorEventHandler(ByVal Command As String, ByVal ErrorInfo As String())
        Public Delegate Sub VIFInformationEventHandler(ByVal Message As String)
        Public Delegate Sub VIFProgressEventHandler(ByVal InPercent As Single)
        Public Delegate Sub VIFSyncStartEventHandler()
        Public Delegate Sub VIFSyncFinishedEventHandler()
        Public Delegate Sub CommentEventHandler(ByVal Content As String)
        Public Delegate Sub VISACallEventHandler(ByVal LogAtom As sVISADebugElement)

#End Region 'Delegates

#Region "Events"

        ''' <summary>
        ''' Raised by PollErrors with LastErrorCommand and the split error queue entries, only when
        ''' entries were read and the caller asked for the event.
        ''' </summary>
        Public Event VIFSCPIError As VIFSCPIErrorEventHandler
        ''' <summary>
        ''' Raised by ProcessVISACall after it has dropped the handle because a VISA call failed
        ''' while CloseIfError was set.
        ''' </summary>
        Public Event VIFConnectionClosed As VIFConnectionClosedEventHandler
        ''' <summary>
        ''' Raised by the pre-call checks (VISA missing, session closed) with an empty command, and
        ''' by GetBlockDataLength with "&lt;IQ data query&gt;" when a block header cannot be used.
        ''' </summary>
        Public Event VIFInternalError As VIFInternalErrorEventHandler
        ''' <summary>
        ''' Carries counts reported after block reads, such as the number of IQ pairs or array
        ''' values moved.
        ''' </summary>
        Public Event VIFInformation As VIFInformationEventHandler
        ''' <summary>
        ''' Raised by the IQ readers after every chunk, with a value from 0 to 100.
        ''' </summary>
        Public Event VIFProgress As VIFProgressEventHandler
        ''' <summary>
        ''' VIFSyncStart and VIFSyncFinished bracket the wait in WriteString for every sync method
        ''' except None; VIFSyncFinished is skipped when WaitSRQ gives up.
        ''' </summary>
        Public Event VIFSyncStart As VIFSyncStartEventHandler
        Public Event VIFSyncFinished As VIFSyncFinishedEventHandler
        ''' <summary>
        ''' Forwarded from the cVISACaller's VISACall event by vi_Call, with InstrumentID stamped on
        ''' each entry.
        ''' </summary>
        Public Event VISACall As VISACallEventHandler
        ''' <summary>
        ''' Raised only by the PushComment overloads, so a listener can interleave free text with
        ''' the VISA call log.
        ''' </summary>
        Public Event Comment As CommentEventHandler

#End Region 'Events

#Region "Shared Methods"


        ''' <summary>
        ''' HandleInvalid (-1) marks a closed session; the same value also means "no character" for
        ''' WriteTerminationChar and "no limit" for STBPollTimeOut.
        ''' </summary>
        Private Const HandleInvalid As Integer = -1
        Private Const ChrSpace As Char = " "c
        Private Const EmptyString As String = ""
        Private Const ValueSplitSign As String = ";"
        ''' <summary>
        ''' Tri-state cache for VISAInstalled: -1 not checked yet, 0 missing, 1 present. It is
        ''' shared by all instances, so the check runs once and its result is reused afterwards.
        ''' </summary>
        Private Shared VISAInstalledChecked As Integer = -1
        ''' <summary>
        ''' Resource-manager session used only by ProbeConnection; it is opened on first use, kept
        ''' open afterwards and is separate from each instance's MasterHandle.
        ''' </summary>
        Private Shared SharedManagerHandle As Integer = HandleInvalid

        ''' <summary>
        ''' The result is worked out on first access and cached. On Unix the probe opens and closes
        ''' a default resource manager, and only a missing library or entry point counts as not
        ''' installed, so a manager that fails to open still counts as installed.
        ''' </summary>
        Shared ReadOnly Property VISAInstalled As Boolean
            Get
                If VISAInstalledChecked = -1 Then
                    ' Looks for visa32.dll in the Windows system folder; on Unix (Mono) VISA counts as
                    ' installed when the library Mono finds for VISA32.DLL (libVISA32.DLL.so or a dllmap) loads.
                    Dim myFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\visa32.dll"
                    If Environment.OSVersion.Platform = PlatformID.Unix Then
                        Try
                            Dim rm As Integer
                            If viOpenDefaultRM(rm) = eVI_ERROR.VI_SUCCESS Then viClose(rm)
                            VISAInstalledChecked = 1
                        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                            VISAInstalledChecked = 0
                        End Try
                    ElseIf File.Exists(myFilePath) = False Then
                        VISAInstalledChecked = 0
                    Else
                        VISAInstalledChecked = 1
                    End If
                End If
                If VISAInstalledChecked = 1 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Fixed multi-line text for callers to show when VISAInstalled is False; nothing in this
        ''' class displays it.
        ''' </summary>
        Shared ReadOnly Property VISANotInstalledMessage As String
            Get
                Dim MyString As New StringBuilder
                MyString.AppendLine("VISA is required, but not installed.")
                MyString.AppendLine("Please get a VISA installation from")
                MyString.AppendLine("  - National Instruments if you use any equipment or software from National Instruments")
                MyString.AppendLine("  - Agilent if you use any equipment or software from Agilent")
                MyString.AppendLine("  - Rohde & Schwarz as OEM vendor of the National Instruments VISA ")
                Return MyString.ToString

            End Get
        End Property

        ''' <summary>
        ''' Check if an address can be opended
        ''' </summary>
        ''' <param name="Address">address that needs to be checked</param>
        ''' <param name="TimeOut">Timeout in ms</param>
        ''' <returns>true if address is present</returns>
        Public Shared Function ProbeConnection(ByVal Address As String, ByVal TimeOut As Integer) As Boolean

            ' The shared resource manager is opened lazily; if that fails the probe reports False.
            If SharedManagerHandle = HandleInvalid Then
                'No session to instrument manager
                If viOpenDefaultRM(SharedManagerHandle) <> eVI_ERROR.VI_SUCCESS Then
                    Return False
                End If
            End If

            Dim DevHandle As Integer
            ' Opens without a lock, using TimeOut as the open timeout, and closes the session at
            ' once, so success only shows that the resource could be opened; no session is kept.
            If viOpen(SharedManagerHandle, Address, eVI_AccessMode.NO_LOCK, TimeOut, DevHandle) = eVI_ERROR.VI_SUCCESS Then
                viClose(DevHandle)
                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Default error message on VISA communication error
        ''' </summary>
        Public Sub ErrorMessageBox(ByVal Command As String, ByVal ErrorInfo As String())

            ' Builds one line naming the command, then one indented line per error entry; the
            ' plural "s" is added when more than one entry is passed, so two entries give "caused
            ' errors". The dialog title uses VerboseName when it is set.
            Dim MyString As New List(Of String)
            MyString.Add("Command <" & Command & "> caused error" _
                   & CStr(IIf(ErrorInfo.Length > 1, "s", String.Empty)))
            For Each Item As String In ErrorInfo
                MyString.Add("  -> " & Item)
            Next
            If String.IsNullOrEmpty(VerboseName) = False Then
                MsgBox(Join(MyString.ToArray, Environment.NewLine), MsgBoxStyle.Exclamation, "Error on " & VerboseName)
            Else
                MsgBox(Join(MyString.ToArray, Environment.NewLine), MsgBoxStyle.Exclamation, "Instrument control error")
            End If

        End Sub


#End Region 'Shared Methods

#Region "Private Methods"


        ''' <summary>
        ''' Check if execution is possible, including VISA and Handle Check
        ''' </summary>
        Private Function CheckIfCallCanBeExecuted() As Boolean

            ' Gate at the start of the write and read methods. VISA presence is tested before the
            ' handle, so a machine without VISA reports that rather than a closed connection; each
            ' failing check raises VIFInternalError itself, so callers only see False.
            If Check_VISAInstalled() = False Then
                Return False
            End If

            If Check_HandleIsOpen() = False Then
                Return False
            End If

            Return True
        End Function
        ''' <summary>
        ''' Check if VISA driver is present
        ''' </summary>
        Private Function Check_VISAInstalled() As Boolean

            If VISAInstalled = False Then
                RaiseEvent VIFInternalError(String.Empty, New String() {"VISA not installed."})
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Check if Instrument handle is present
        ''' </summary>
        Private Function Check_HandleIsOpen() As Boolean

            ' Only the instrument handle is tested; the resource-manager handle is not looked at.
            If MyDevice.Handle = HandleInvalid Then
                RaiseEvent VIFInternalError(String.Empty, _
                    New String() {"Instrument connection is CLOSED at the moment."})
                Return False
            Else
                Return True
            End If

        End Function


#End Region 'Private Methods

#Region "Properties"

        ''' <summary>
        ''' Check if connected device
        ''' </summary>
        Public ReadOnly Property IsOpen() As Boolean
            Get
                ' Reflects only whether Handle holds a session; it turns False after CloseDevice,
                ' after a failed OpenDevice, or after a VISA failure while CloseIfError is set.
                If MyDevice.Handle <> HandleInvalid Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Get VISA Address from shadow Device
        ''' </summary>
        Public ReadOnly Property VISAAddress() As String
            Get
                ' Holds the resource string only after an OpenDevice succeeded; every OpenDevice
                ' clears it at the start.
                Return MyDevice.VISAAddress
            End Get
        End Property


        'Class Info
        Private MyVerboseName As String = String.Empty
        ''' <summary>
        ''' Used only as the dialog title in ErrorMessageBox.
        ''' </summary>
        Public Property VerboseName() As String
            Get
                Return MyVerboseName
            End Get
            Set(ByVal value As String)
                MyVerboseName = value
            End Set
        End Property
        'Sync Method
        Private MyDefaultSyncMethod As eVIFSyncMethod = eVIFSyncMethod.None
        ''' <summary>
        ''' Applied by the one-argument WriteString, which is also what OpenDevice and the IQ
        ''' readers use for their *CLS, so a sync method set here changes those writes too.
        ''' </summary>
        Public Property DefaultSyncMethod() As eVIFSyncMethod
            Get
                Return MyDefaultSyncMethod
            End Get
            Set(ByVal value As eVIFSyncMethod)
                MyDefaultSyncMethod = value
            End Set
        End Property
        'STB Polling syncing
        Private MySTBPollInterval As Integer = 0
        ''' <summary>
        ''' Sleep in milliseconds between status-byte reads in WaitSRQ; 0 polls back to back.
        ''' </summary>
        Public Property STBPollInterval() As Integer
            Get
                Return MySTBPollInterval
            End Get
            Set(ByVal value As Integer)
                MySTBPollInterval = value
            End Set
        End Property
        Private MySTBPollGUIUpdateInterval As Integer = 0
        ''' <summary>
        ''' Milliseconds between Application.DoEvents calls while WaitSRQ polls; 0 turns them off,
        ''' so the calling thread does nothing else for the whole wait.
        ''' </summary>
        Public Property STBPollGUIUpdateInterval() As Integer
            Get
                Return MySTBPollGUIUpdateInterval
            End Get
            Set(ByVal value As Integer)
                MySTBPollGUIUpdateInterval = value
            End Set
        End Property
        Private MySTBPollTimeOut As Integer = -1
        ''' <summary>
        ''' Upper bound in milliseconds for WaitSRQ; -1 (HandleInvalid) means the wait has no limit.
        ''' </summary>
        Public Property STBPollTimeOut() As Integer
            Get
                Return MySTBPollTimeOut
            End Get
            Set(ByVal value As Integer)
                MySTBPollTimeOut = value
            End Set
        End Property
        'Error Query
        Private MyErrorQueryMode As eErrorQueryMode = eErrorQueryMode.PollSystError
        ''' <summary>
        ''' The field starts as PollSystError, but the constructor sets Off, so error polling stays
        ''' disabled until a caller enables it.
        ''' </summary>
        Property ErrorQueryMode() As eErrorQueryMode
            Get
                Return MyErrorQueryMode
            End Get
            Set(ByVal value As eErrorQueryMode)
                MyErrorQueryMode = value
            End Set
        End Property
        ''' <summary>
        ''' True for PollSystError and UseSTB; the write and read methods consult this before
        ''' calling PollErrors.
        ''' </summary>
        ReadOnly Property QueryInstrumentErrors() As Boolean
            Get
                If ErrorQueryMode = eErrorQueryMode.Off Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property
        'Query buffers
        Private MyStringBufferSize As Integer = 1000
        ''' <summary>
        ''' Character count of the buffer for text reads that give no length of their own and for
        ''' each error-queue answer; a read takes at most this many characters.
        ''' </summary>
        Public Property StringBufferSize() As Integer
            Get
                Return MyStringBufferSize
            End Get
            Set(ByVal value As Integer)
                MyStringBufferSize = value
            End Set
        End Property
        Private MyWriteTerminationChar As Integer = HandleInvalid
        ''' <summary>
        ''' Character code appended to every command and error query, e.g. 10 adds a line feed; -1
        ''' appends nothing.
        ''' </summary>
        Public Property WriteTerminationChar() As Integer
            Get
                Return MyWriteTerminationChar
            End Get
            Set(ByVal value As Integer)
                MyWriteTerminationChar = value
            End Set
        End Property

        'Block transfer properties
        Property TransferBlockSize() As Integer
            Get
                ' Backed by MyDevice rather than a field of its own; the short ReadIQ overloads
                ' pass it on as the read block size.
                Return MyDevice.TransferBlockSize
            End Get
            Set(ByVal value As Integer)
                MyDevice.TransferBlockSize = value
            End Set
        End Property
        ''' <summary>
        ''' Sets the global level of VISA call logging
        ''' </summary>
        ''' <value>Debug Mode</value>
        Property VISADebugMode() As eVI_DebugMode
            Get
                ' Get and set go straight through to the cVISACaller instance held in vi; the
                ' constructor switches it Off.
                Return vi.GlobalDebugMode
            End Get
            Set(ByVal value As eVI_DebugMode)
                vi.GlobalDebugMode = value
            End Set
        End Property
        'Instrument Error Handling
        Private MyInstrumentErrorInvalidatesCommand As Boolean
        ''' <summary>
        ''' When True, a command after which PollErrors reports errors makes the method return
        ''' False; when False, instrument errors only surface through VIFSCPIError.
        ''' </summary>
        Property InstrumentErrorInvalidatesCommand() As Boolean
            Get
                Return MyInstrumentErrorInvalidatesCommand
            End Get
            Set(ByVal value As Boolean)
                MyInstrumentErrorInvalidatesCommand = value
            End Set
        End Property

        'Communication Timing
        Private MyOpenTimeOut As Integer
        ''' <summary>
        ''' Default open timeout in milliseconds for the short OpenDevice overloads; 5000 after
        ''' construction.
        ''' </summary>
        Public Property OpenTimeOut() As Integer
            Get
                Return MyOpenTimeOut
            End Get
            Set(ByVal value As Integer)
                MyOpenTimeOut = value
            End Set
        End Property
        Private MySupportsSegmentedWrite As Boolean
        ''' <summary>
        ''' True makes WriteFromFile send header, data and tail as three writes; False copies them
        ''' into one array and sends a single write.
        ''' </summary>
        Public Property SupportsSegmentedWrite() As Boolean
            Get
                Return MySupportsSegmentedWrite
            End Get
            Set(ByVal value As Boolean)
                MySupportsSegmentedWrite = value
            End Set
        End Property

        'IQ specific values and paramets
        ReadOnly Property IQBlockSize() As Integer
            Get
                ' 512 * 1024 = 524288 pairs, the IQMaxBlockSize that the short ReadIQ overloads
                ' pass on.
                Return 512 * 1024
            End Get
        End Property
        ''' <summary>
        ''' Pushes the cached timeout, termination and END settings onto the session. The setters
        ''' below only reach the instrument while a handle is open, so OpenDevice calls this right
        ''' after opening to apply values set while closed; without an open session it does nothing.
        ''' </summary>
        Sub SetAllAttributes()
            If MyDevice.Handle <> HandleInvalid Then
                ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, TimeOut))
                ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TERMCHAR_EN, TermCharEnabled))
                ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TERMCHAR, TermChar))
                ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.SEND_END_EN, SendEnd))
                ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.SUPPRESS_END_EN, SupressEnd))
            End If
        End Sub
        Private MyTimeOut As Integer
        Public Property TimeOut() As Integer
            Get
                Return MyTimeOut
            End Get
            Set(ByVal value As Integer)
                ' The value is always cached; while open it also goes to TMO_VALUE at once, and a
                ' VISA failure there is not passed back to the caller.
                MyTimeOut = value
                If MyDevice.Handle <> HandleInvalid Then
                    ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, value))
                End If
            End Set
        End Property
        ''' <summary>
        ''' False by default; like the other settings below it is cached and written to the session
        ''' immediately when open, otherwise by SetAllAttributes.
        ''' </summary>
        Private MyTermCharEnabled As Boolean = False
        Public Property TermCharEnabled() As Boolean
            Get
                Return MyTermCharEnabled
            End Get
            Set(ByVal value As Boolean)
                MyTermCharEnabled = value
                If MyDevice.Handle <> HandleInvalid Then
                    ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TERMCHAR_EN, value))
                End If
            End Set
        End Property
        ''' <summary>
        ''' 10, the line feed code, by default.
        ''' </summary>
        Private MyTermChar As Integer = CInt(AscW(vbLf))
        Public Property TermChar() As Integer
            Get
                Return MyTermChar
            End Get
            Set(ByVal value As Integer)
                MyTermChar = value
                If MyDevice.Handle <> HandleInvalid Then
                    ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TERMCHAR, value))
                End If
            End Set
        End Property
        ''' <summary>
        ''' True by default; written to SEND_END_EN.
        ''' </summary>
        Private MySendEnd As Boolean = True
        Public Property SendEnd() As Boolean
            Get
                Return MySendEnd
            End Get
            Set(ByVal value As Boolean)
                MySendEnd = value
                If MyDevice.Handle <> HandleInvalid Then
                    ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.SEND_END_EN, value))
                End If
            End Set
        End Property
        ''' <summary>
        ''' False by default; written to SUPPRESS_END_EN.
        ''' </summary>
        Private MySupressEnd As Boolean = False
        Public Property SupressEnd() As Boolean
            Get
                Return MySupressEnd
            End Get
            Set(ByVal value As Boolean)
                MySupressEnd = value
                If MyDevice.Handle <> HandleInvalid Then
                    ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.SUPPRESS_END_EN, value))
                End If
            End Set
        End Property

#End Region 'Properties

#Region "HardwareEvents"

        ''' <summary>
        ''' Enables the service request event
        ''' </summary>
        Function EnableSTBEvent() As Boolean
            ' The flag is cleared first, so a service request from an earlier wait cannot end the
            ' next one. A handler is installed only when none is held; if one already exists the
            ' function falls through and returns the Boolean default, False, without enabling
            ' anything.
            ServiceRequestReceived = False

            If IsNothing(MyEventHandler) Then
                Try
                    ' The delegate is kept in MyEventHandler so it stays referenced while native
                    ' VISA holds the callback, and DisableSTBEvent can pass the same instance to
                    ' uninstall it.
                    MyEventHandler = New VISA.ViEventHandler(AddressOf STBHandle)
                    ' MyUserHandle is passed here and again on uninstall, so the same value is
                    ' used for both.
                    viInstallHandler(MyDevice.Handle, eVI_EVENT.SERVICE_REQ, MyEventHandler, MyUserHandle)
                    viEnableEvent(MyDevice.Handle, eVI_EVENT.SERVICE_REQ, eVI_EventMechanism.HNDLR, 0)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If

        End Function
        Function DisableSTBEvent() As Boolean
            If IsNothing(MyEventHandler) = False Then
                Try
                    ' The event is disabled before the handler is removed; MyEventHandler is
                    ' cleared only after both calls succeed, so after an exception it stays set
                    ' and EnableSTBEvent will not install another handler.
                    viDisableEvent(MyDevice.Handle, eVI_EVENT.SERVICE_REQ, eVI_EventMechanism.HNDLR)
                    viUninstallHandler(MyDevice.Handle, eVI_EVENT.SERVICE_REQ, MyEventHandler, MyUserHandle)
                    MyEventHandler = Nothing
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Function
        ''' <summary>
        ''' Event that is raised on step by the instrument
        ''' </summary>
        Private Function STBHandle(ByVal vi As Integer, ByVal inEventType As eVI_EVENT, ByVal inContext As Integer, ByVal inUserHandle As Integer) As Integer
            ' Runs on the VISA callback and only sets the flag that the CallBack loop in
            ' WriteString polls; the function returns 0, the Integer default.
            ServiceRequestReceived = True
        End Function
        ''' <summary>
        ''' Public so callers can read or reset it; STBHandle sets it and EnableSTBEvent clears it.
        ''' </summary>
        Public ServiceRequestReceived As Boolean
        Private MyEventHandler As VISA.ViEventHandler
        ''' <summary>
        ''' Random user handle given to viInstallHandler and viUninstallHandler.
        ''' </summary>
        Private MyUserHandle As Integer = CInt(Rnd() * Integer.MaxValue)
        ''' <summary>
        ''' Reused by WaitSRQ, which resets and restarts it on every call.
        ''' </summary>
        Private SRQStopper As New Stopwatch
        ''' <summary>
        ''' Declared WithEvents so vi_Call receives its VISACall log events.
        ''' </summary>
        Private WithEvents vi As New cVISACaller


#End Region 'HardwareEvents

#Region "Device Control"

        ''' <summary>
        ''' A structure held in a field, so member assignments such as MyDevice.Handle = ... change
        ''' this instance's state directly.
        ''' </summary>
        Private MyDevice As sInstType
        ''' <summary>
        ''' Saved attribute values keyed by eVI_ATTR; AttributeChange fills it and AttributeRecover
        ''' reads it.
        ''' </summary>
        Private AttributeStorage As New Hashtable
        ''' <summary>
        ''' Every property set here goes through its setter while Handle is still HandleInvalid, so
        ''' TimeOut only fills the cache and nothing reaches VISA except the debug mode.
        ''' ErrorQueryMode ends up Off, overriding its field default.
        ''' </summary>
        Sub New()
            'Set device to defined defaults
            MyDevice.Handle = HandleInvalid
            MyDevice.MasterHandle = HandleInvalid
            ' SCPI error query sent by PollErrors, one entry per round trip.
            MyDevice.ErrorQueryCommand = "SYST:ERR?"
            MyDevice.CloseIfError = False
            MyDevice.LastCommand = String.Empty
            MyDevice.LastError = String.Empty
            MyDevice.LastErrorCommand = String.Empty
            MyDevice.InterfaceSpeed = 20000
            MyDevice.TransferBlockSize = 2048
            With Me
                .ErrorQueryMode = eErrorQueryMode.Off
                .InstrumentErrorInvalidatesCommand = False
                .OpenTimeOut = 5000
                .TimeOut = 5000
                .SupportsSegmentedWrite = True
                'Set Global Debug mode in VISA
                .VISADebugMode = eVI_DebugMode.Off
            End With
        End Sub
        ''' <summary>
        ''' Stamps each log entry from the caller with the current address, empty before a
        ''' successful open, before forwarding it.
        ''' </summary>
        Private Sub vi_Call(ByVal LogAtom As sVISADebugElement) Handles vi.VISACall
            LogAtom.InstrumentID = MyDevice.VISAAddress
            RaiseEvent VISACall(LogAtom)
        End Sub
        ''' <summary>
        ''' Opens the device and initializes settings
        ''' </summary>
        ''' <param name="ResString">Resource string</param>
        ''' <returns>True if operation was successfully ended</returns>
        Function OpenDevice(ByVal ResString As String) As Boolean
            ' Defaults: clear the error queue, no reset, OpenTimeOut as open timeout, and a
            ' status-byte read after open.
            Return OpenDevice(ResString, True, False, OpenTimeOut, True)
        End Function
        ''' <summary>
        ''' Opens the device and initializes settings
        ''' </summary>
        ''' <param name="ResString">Resource string</param>
        ''' <param name="ClearErrorQuery">True, if error queue will be cleared</param>
        ''' <param name="Reset">True, if device was reseted</param>
        ''' <returns>True if operation was successfully ended</returns>
        Function OpenDevice(ByVal ResString As String, ByVal ClearErrorQuery As Boolean, ByVal Reset As Boolean) As Boolean
            ' Same as the full overload with OpenTimeOut and the status-byte read switched on.
            Return OpenDevice(ResString, ClearErrorQuery, Reset, OpenTimeOut, True)
        End Function
        ''' <summary>
        ''' Opens the device and initializes settings
        ''' </summary>
        ''' <param name="ResString">Resource string</param>
        ''' <param name="ClearErrorQuery">True, if error queue will be cleared</param>
        ''' <param name="Reset">True, if device was reseted</param>
        ''' <param name="TimeOut">Timeout during open operation</param>
        ''' <param name="UseSTBSeq">Polls STB to establish communication</param>
        ''' <returns>True if operation was successfully ended</returns>
        Function OpenDevice(ByVal ResString As String, ByVal ClearErrorQuery As Boolean, _
                            ByVal Reset As Boolean, ByVal TimeOut As Integer, _
                            ByVal UseSTBSeq As Boolean) As Boolean
            Dim ErrorText As String = String.Empty
            Dim ResetAnswer As String = String.Empty
            Dim ContinueOpen As Boolean = True
            'Open default Visa session
            Dim Connected As Boolean = False
            ' Both fields are reset before anything else, so a failed open leaves IsOpen False and
            ' VISAAddress empty even if a session was open before.
            MyDevice.Handle = HandleInvalid
            MyDevice.VISAAddress = String.Empty
            If Check_VISAInstalled() = False Then Return False
            'Open master Visa session
            If (MyDevice.MasterHandle = HandleInvalid) AndAlso Not ProcessVISACall(vi.OpenDefaultRM(MyDevice.MasterHandle)) Then
                ContinueOpen = False
            End If
            ' Everything below runs only with a positive resource-manager handle. Later steps
            ' still run after an earlier step failed; ContinueOpen just records the failure and
            ' decides the result at the end.
            If MyDevice.MasterHandle > 0 Then
                'Open slave and clear slave
                If Not ProcessVISACall(vi.Open(MyDevice.MasterHandle, ResString, _
                    eVI_AccessMode.NO_LOCK, TimeOut, MyDevice.Handle)) Then
                    ContinueOpen = False
                End If

                'Set all manual attributes
                Call SetAllAttributes()

                ' A device clear on the new session before the first command is sent.
                If Not ProcessVISACall(vi.Clear(MyDevice.Handle)) Then
                    ContinueOpen = False
                End If

                ' A status-byte read as the first exchange, whose failure makes the open fail.
                If UseSTBSeq Then
                    Dim STB As Short
                    If Not ProcessVISACall(vi.ReadSTB(MyDevice.Handle, STB)) Then
                        ContinueOpen = False
                    End If
                End If

                ' *RST;*OPC? is sent as a query, so the call blocks until the instrument answers
                ' and the *CLS below only goes out after the reset has completed.
                If Reset Then
                    'Write blanc query to read of buffer
                    Read("*RST;*OPC?", ResetAnswer)
                End If
                'Clear status
                If Reset Then
                    ' WriteString uses DefaultSyncMethod, so a sync method set before opening
                    ' applies to this *CLS as well.
                    WriteString("*CLS")
                End If
                'Clear errorqueue
                If ClearErrorQuery = True Then
                    ' Forced reading empties the error queue regardless of ErrorQueryMode and
                    ' without raising VIFSCPIError; the collected text is not used.
                    PollErrors(ErrorText, False, True)
                End If
                'Set Timeout (a failure falls through to the reset of both handles below, so that a
                ' session that did not open is not reported as open)
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, Me.TimeOut)) Then ContinueOpen = False

                Connected = True

                vi.ErrorCountReset()

            End If
            ' The address is recorded only on full success; on any failure both handles are set
            ' back to HandleInvalid, so IsOpen reports False.
            If ContinueOpen Then
                MyDevice.VISAAddress = ResString
            Else
                MyDevice.MasterHandle = HandleInvalid
                MyDevice.Handle = HandleInvalid
            End If

            Return ContinueOpen
        End Function
        ''' <summary>
        ''' Closes the device connection
        ''' </summary>
        ''' <returns>True if operation was successful</returns>
        Function CloseDevice() As Boolean

            Dim Result As Boolean = True
            ' The instrument session is closed before the resource manager it came from. Each
            ' handle is set invalid even when its close fails, and the result is False if either
            ' close failed.
            If MyDevice.Handle >= 0 Then
                If Not ProcessVISACall(vi.Close(MyDevice.Handle)) Then Result = False
                MyDevice.Handle = HandleInvalid
            End If
            If MyDevice.MasterHandle >= 0 Then
                If Not ProcessVISACall(vi.Close(MyDevice.MasterHandle)) Then Result = False
                MyDevice.MasterHandle = HandleInvalid
            End If
            Return Result
        End Function
        ''' <summary>
        ''' Clear instruement communication
        ''' </summary>
        ''' <returns>True if operation was successfully ended</returns>
        Function Clear() As Boolean
            ' Without a positive handle nothing is sent and True is returned.
            If MyDevice.Handle > 0 Then
                If Not ProcessVISACall(vi.Clear(MyDevice.Handle)) Then Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Read the STB register of device
        ''' </summary>
        ''' <param name="Status">Return value for STB</param>
        ''' <returns>True if operation was successfully ended</returns>
        Function ReadSTB(ByRef Status As Short) As Boolean
            ' Preset to Int16.MinValue so a caller can tell a failed read from a real status byte.
            Status = Int16.MinValue
            If Not CheckIfCallCanBeExecuted() Then
                Return False
            End If
            Return ProcessVISACall(vi.ReadSTB(MyDevice.Handle, Status))
        End Function
        ''' <summary>
        ''' set Bits in ESR register
        ''' </summary>
        ''' <param name="ESR">ESR setting</param>
        ''' <returns>True if operation was successfully ended</returns>
        Function ESRConfig(ByVal ESR As eESR) As Boolean
            ' Sends *ESE with the sum of the flags, e.g. OperationComplete Or CommandError = 1 +
            ' 32 = 33, formatted by ValToString.SCPINum.
            Return WriteString("*ESE " & ValToString.SCPINum(CInt(ESR)))
        End Function
        ''' <summary>
        ''' Query Error Register
        ''' </summary>
        ''' <returns>ESR of instrument</returns>
        Function ESRQuery() As eESR
            ' The *ESR? answer is parsed by ReadByte, so a failed read yields 0, which has no
            ' flags set.
            Return CType(ReadByte("*ESR?"), eESR)
        End Function
        ''' <summary>
        ''' Configure STB trigger register
        ''' </summary>
        ''' <param name="StatusRegister">Register configuration</param>
        ''' <returns>True if operation was successfully ended</returns>
        Function STBConfig(ByVal StatusRegister As eStatusRegister) As Boolean
            ' *SRE selects which status-byte bits raise a service request, which is what the
            ' CallBack wait in WriteString waits for.
            Return WriteString("*SRE " & ValToString.SCPINum(CInt(StatusRegister)))
        End Function
        ''' <summary>
        ''' Query STB
        ''' </summary>
        ''' <returns>STB of instrument</returns>
        Function STBQuery() As eStatusRegister
            ' The *STB? answer is parsed by ReadByte; a failed read yields 0.
            Return CType(ReadByte("*STB?"), eStatusRegister)
        End Function

#End Region 'Device Control

#Region "Write Commands"

        Public Function WriteString(ByVal Command As String) As Boolean
            ' Uses DefaultSyncMethod.
            Return WriteString(Command, DefaultSyncMethod)
        End Function
        Public Function WriteString(ByVal Command As String, ByVal SkipBlankCommands As Boolean) As Boolean
            ' With SkipBlankCommands True a blank command returns True at once, even on a closed
            ' session; otherwise it goes on to WriteString, which fails on a closed session before
            ' its own blank test. Either way the sync method is DefaultSyncMethod.
            If SkipBlankCommands And String.IsNullOrEmpty(Command) Then
                Return True
            Else
                Return Me.WriteString(Command)
            End If
        End Function
        Public Function WriteString(ByVal Command As String, ByVal SyncMethod As eVIFSyncMethod) As Boolean

            Dim EndReached As Boolean = False
            ' The open checks run before the null and empty tests, so a blank command on a closed
            ' session returns False.
            If CheckIfCallCanBeExecuted() = False Then
                Return False
            End If

            If IsNothing(Command) Then
                Return True
            End If
            If String.IsNullOrEmpty(Command) Then
                Return True
            End If
            ' The terminator is appended before any sync suffix; with WriteTerminationChar 10 and
            ' QueryOPC the text sent is the command, a line feed, then ;*OPC?.
            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If


            ' LastCommand is stored before the sync suffix is added, so errors are reported
            ' against the command plus its terminator.
            MyDevice.LastCommand = Command

            ' *CLS clears the event registers so a completion left from an earlier operation
            ' cannot satisfy the wait that follows.
            Dim ClearStr As String = "*CLS"
            If Me.WriteTerminationChar <> HandleInvalid Then
                ClearStr = ClearStr & Chr(Me.WriteTerminationChar)
            End If

            'Prepare specific sync methods
            Select Case SyncMethod
                Case eVIFSyncMethod.QueryOPC
                    If Not ProcessVISACall(vi.Write(MyDevice.Handle, ClearStr)) Then
                        Return False
                    End If
                    ' The instrument answers 1 once all pending operations have finished.
                    Command = Command & ";*OPC?"
                Case eVIFSyncMethod.STBPoll
                    If Not ProcessVISACall(vi.Write(MyDevice.Handle, ClearStr)) Then
                        Return False
                    End If
                    ' *OPC sets the operation-complete event when done; WaitSRQ ends as soon as
                    ' the status byte is nonzero.
                    Command = Command & ";*OPC"
                Case eVIFSyncMethod.WAI
                    Command = Command & ";*WAI"
                Case eVIFSyncMethod.CallBack
                    If Not ProcessVISACall(vi.Write(MyDevice.Handle, ClearStr)) Then
                        Return False
                    End If
                    Command = Command & ";*OPC"
                    ' The handler is installed before the command goes out, so a fast service
                    ' request is not missed.
                    EnableSTBEvent()
            End Select

            ' VIFSyncStart fires after the preparatory *CLS but before the command itself is
            ' written.
            If SyncMethod <> eVIFSyncMethod.None Then

                RaiseEvent VIFSyncStart()

            End If

            Dim ReadStr As String
            If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command)) Then
                Return False
            End If

            ' Marks that the write went through; only a failed WaitSRQ clears it again.
            EndReached = True

            Select Case SyncMethod

                Case eVIFSyncMethod.QueryOPC
                    ' Five-character buffer; the loop reads again while Val of the answer is 0, so
                    ' a reply of 1 ends it, and a failing read ends the whole call with False.
                    ReadStr = New String(" "c, 5)
                    Do
                        If Not ProcessVISACall(vi.Read(MyDevice.Handle, ReadStr)) Then
                            Return False
                        End If
                    Loop While Val(ReadStr) = 0
                Case eVIFSyncMethod.STBPoll
                    ' On a timeout or a failed status read the method still returns True below;
                    ' only VIFSyncFinished is skipped.
                    If WaitSRQ() = False Then
                        EndReached = False
                    End If
                Case eVIFSyncMethod.CallBack
                    ' Waits in 1 ms sleeps until STBHandle sets the flag; this loop has no time
                    ' limit of its own.
                    Do
                        System.Threading.Thread.Sleep(1)
                    Loop Until ServiceRequestReceived = True
                    DisableSTBEvent()
            End Select

            If SyncMethod <> eVIFSyncMethod.None And EndReached = True Then

                RaiseEvent VIFSyncFinished()

            End If


            If Me.QueryInstrumentErrors Then
                ' After *WAI the error poll is skipped.
                If SyncMethod <> eVIFSyncMethod.WAI Then
                    Dim Discard As String = String.Empty
                    ' PollErrors returns True when the queue held errors or a VISA call inside it
                    ' failed; only then can InstrumentErrorInvalidatesCommand turn the result into
                    ' False.
                    If PollErrors(Discard) Then
                        If Me.InstrumentErrorInvalidatesCommand Then Return False
                    End If
                End If
            End If

            Return True

        End Function
        ''' <summary>
        ''' Sends a file's bytes as one block: Header, then a definite-length prefix unless
        ''' AddBinaryHeader is False, then the raw bytes, then Tail with an optional sync suffix and
        ''' the terminator. Only the STBPoll and WAI sync methods change what is sent, and the whole
        ''' file is read into memory first.
        ''' </summary>
        Public Function WriteFromFile(ByVal FileToWrite As String, _
                                Optional ByVal Header As String = "", _
                                Optional ByVal Tail As String = "", _
                                Optional ByVal AddBinaryHeader As Boolean = True, _
                                Optional ByVal SyncMethod As eVIFSyncMethod = eVIFSyncMethod.None) As Boolean


            Dim SizeString As String = String.Empty
            Dim byteWritten As Integer
            Dim ByteArray() As Byte
            Dim HeaderString As String
            Dim TailString As String
            Dim asciiEncoding As New ASCIIEncoding
            If Me.CheckIfCallCanBeExecuted = False Then
                Return False
            End If

            'Read binary file
            If File.Exists(FileToWrite) Then

                If AddBinaryHeader = True Then
                    SizeString = CStr(FileLen(FileToWrite))
                    ' The prefix is "#", the digit count, then the byte count: a 1500-byte file
                    ' gives "#41500".
                    SizeString = "#" & CStr(Val(SizeString.Length)) & SizeString
                Else
                    SizeString = EmptyString
                End If
                HeaderString = Header & SizeString
                ByteArray = File.ReadAllBytes(FileToWrite)
                TailString = Tail

            Else
                Return False
            End If

            ' Only Header is recorded as the last command, not the data.
            MyDevice.LastCommand = Header

            If SyncMethod = eVIFSyncMethod.STBPoll Then
                Dim ClearStr As String = "*CLS"
                If Me.WriteTerminationChar <> HandleInvalid Then
                    ClearStr = ClearStr & Chr(Me.WriteTerminationChar)
                End If
                ' Here the *CLS write passes its length explicitly, unlike the *CLS writes in
                ' WriteString.
                If Not ProcessVISACall(vi.Write(MyDevice.Handle, ClearStr, _
                    ClearStr.Length, byteWritten)) Then
                    Return False
                End If
                ' The *OPC suffix goes after Tail, so the instrument receives it after the data
                ' block.
                TailString = TailString & ";*OPC"
            End If


            If SyncMethod = eVIFSyncMethod.WAI Then
                TailString = TailString & ";*WAI"
            End If

            If Me.WriteTerminationChar <> HandleInvalid Then
                TailString = TailString & Chr(Me.WriteTerminationChar)
            End If

            'Calculate total length for single write
            Dim LengthComplete As Integer = HeaderString.Length + ByteArray.Length + TailString.Length

            ' Segmented path: GPIB readdressing is switched off through AttributeChange for the
            ' three writes, and AttributeRecover puts the saved value back once all three have
            ' succeeded.
            If Me.SupportsSegmentedWrite Then
                'Segmented write is supportet
                Call Me.AttributeChange(eVI_ATTR.GPIB_READDR_EN, eVI_BOOLEAN.VI_FALSE)

                'Writing header as ascii
                If Not ProcessVISACall(vi.Write(MyDevice.Handle, HeaderString, HeaderString.Length, byteWritten)) Then
                    Return False
                End If

                'Writing binary data from file 
                If Not ProcessVISACall(vi.Write(MyDevice.Handle, ByteArray, ByteArray.Length, byteWritten)) Then
                    Return False
                End If


                'Write string as ascii
                If Not ProcessVISACall(vi.Write(MyDevice.Handle, TailString, TailString.Length, byteWritten)) Then
                    Return False
                End If

                Call Me.AttributeRecover(eVI_ATTR.GPIB_READDR_EN)

            Else
                ' Single-write path: header, data and tail are copied into one array of
                ' LengthComplete bytes, e.g. an empty Header, prefix "#41500" (6), 1500 data bytes
                ' and a line feed tail (1) give 1507. ASCIIEncoding turns characters above 127 in
                ' header or tail into "?".
                Dim ArrayComplete(LengthComplete - 1) As Byte

                'Converting parts to byte Array
                Dim asciiEncoding2 As New ASCIIEncoding()

                'Write header as ascii
                asciiEncoding2.GetBytes(HeaderString, 0, HeaderString.Length, ArrayComplete, 0)

                'Write binary data from file 
                Array.ConstrainedCopy(ByteArray, 0, ArrayComplete, HeaderString.Length, ByteArray.Length)

                'Write string as ascii
                asciiEncoding2.GetBytes(TailString, 0, TailString.Length, ArrayComplete, HeaderString.Length + ByteArray.Length)

                If Not ProcessVISACall(vi.Write(MyDevice.Handle, ArrayComplete, ArrayComplete.Length, byteWritten)) Then
                    Return False
                End If
            End If


            ' The result of WaitSRQ is not checked here.
            Select Case SyncMethod
                Case eVIFSyncMethod.STBPoll
                    Call WaitSRQ()
            End Select

            If Me.QueryInstrumentErrors Then
                Dim discard As String = String.Empty
                If PollErrors(discard) Then
                    If Me.InstrumentErrorInvalidatesCommand Then Return False
                End If
            End If

            Return True
        End Function

#End Region 'Write Commands

#Region "Read Commands"

        ''' <summary>
        ''' ascii string read
        ''' </summary>
        Public Function Read(ByVal Command As String, ByRef Buffer As String, _
                             ByVal BufferLength As Integer) As Boolean


            Dim Length As Integer
            Dim ByteWrite As Integer
            Dim Success As Boolean = False


            If CheckIfCallCanBeExecuted() = False Then Return False

            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If

            MyDevice.LastCommand = Command

            ' A command that is blank after Trim is not written, so an empty command only collects
            ' output already pending; Trim also removes a line-feed terminator, so the terminator
            ' alone counts as blank.
            If String.IsNullOrEmpty(Command.Trim) = False Then
                Length = Command.Length
                If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command, Length, ByteWrite)) Then Return False
            End If

            ByteWrite = 0

            ' The buffer is BufferLength spaces; the answer is cut to the bytes actually read and
            ' trimmed, so reading 9 bytes "+1.00E+3" plus a line feed leaves "+1.00E+3".
            Buffer = Space(BufferLength)
            Length = Buffer.Length
            If Not ProcessVISACall(vi.Read(MyDevice.Handle, Buffer, Length, ByteWrite)) Then
                ' A failed read empties Buffer, so callers never parse the space padding.
                Buffer = String.Empty
                Return False
            End If

            Success = True
            Buffer = Buffer.Substring(0, ByteWrite).Trim
            ' Errors are polled after the answer was read, so the reply stays in Buffer even when
            ' Success turns False.
            If Me.QueryInstrumentErrors Then
                Dim Discard As String = String.Empty
                If PollErrors(Discard) And Me.InstrumentErrorInvalidatesCommand Then
                    Success = False
                End If
            End If

            Return Success

        End Function
        ''' <summary>
        ''' Sends the query, then reads one definite-length block as raw bytes through
        ''' IntReadByteArray; on GPIB the readdressing attribute is switched off for the read and
        ''' restored afterwards.
        ''' </summary>
        Function ReadByteArray(ByVal Command As String, ByRef Vector() As Byte, _
                               Optional ByVal DontRaiseError As Boolean = False) As Boolean
            Dim ByteWrite As Integer = 0
            Dim Success As Boolean = False
            If CheckIfCallCanBeExecuted() = False Then Return False
            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If
            MyDevice.LastCommand = Command
            If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command, Command.Length, ByteWrite)) Then Return False
            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                Call AttributeChange(eVI_ATTR.GPIB_READDR_EN, eVI_BOOLEAN.VI_FALSE)
            End If
            Success = IntReadByteArray(Vector)
            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                Call AttributeRecover(eVI_ATTR.GPIB_READDR_EN)
            End If
            If Me.QueryInstrumentErrors Then
                Dim Discard As String = String.Empty
                If PollErrors(Discard) And Me.InstrumentErrorInvalidatesCommand Then
                    Success = False
                End If
            End If
            Return Success
        End Function
        ''' <summary>
        ''' Starts from an empty array, which stays empty when the query or the block header fails.
        ''' </summary>
        Function ReadFloatArray(ByVal Command As String, _
                        Optional ByVal DontRaiseError As Boolean = False) As Single()
            Dim retVal(-1) As Single
            Call ReadFloatArray(Command, retVal, DontRaiseError)
            Return retVal
        End Function
        ''' <summary>
        ''' Same sequence as ReadByteArray, with each 4 bytes of the block stored as one Single by
        ''' IntRead32BitArray.
        ''' </summary>
        Function ReadFloatArray(ByVal Command As String, ByRef Vector() As Single, _
                                Optional ByVal DontRaiseError As Boolean = False) As Boolean

            Dim ByteWrite As Integer = 0
            Dim Success As Boolean = False


            If CheckIfCallCanBeExecuted() = False Then Return False

            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If
            MyDevice.LastCommand = Command
            If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command, Command.Length, ByteWrite)) Then Return False

            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                Call AttributeChange(eVI_ATTR.GPIB_READDR_EN, eVI_BOOLEAN.VI_FALSE)
            End If

            Success = IntRead32BitArray(Vector)

            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                Call AttributeRecover(eVI_ATTR.GPIB_READDR_EN)
            End If

            If Me.QueryInstrumentErrors Then
                Dim Discard As String = String.Empty
                If PollErrors(Discard) And Me.InstrumentErrorInvalidatesCommand Then
                    Success = False
                End If
            End If

            Return Success
        End Function
        ''' <summary>
        ''' Starts from an empty array, which stays empty when the query or the block header fails.
        ''' </summary>
        Function ReadDoubleArray(ByVal Command As String, _
                        Optional ByVal DontRaiseError As Boolean = False) As Double()
            Dim Vector(-1) As Double
            Call ReadDoubleArray(Command, Vector, DontRaiseError)
            Return Vector
        End Function
        ''' <summary>
        ''' Same sequence as ReadByteArray, with each 8 bytes of the block stored as one Double by
        ''' IntRead64BitArray.
        ''' </summary>
        Function ReadDoubleArray(ByVal Command As String, ByRef Vector() As Double, _
                                Optional ByVal DontRaiseError As Boolean = False) As Boolean

            Dim ByteWrite As Integer = 0
            Dim Success As Boolean = False


            If CheckIfCallCanBeExecuted() = False Then Return False

            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If
            MyDevice.LastCommand = Command
            If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command, Command.Length, ByteWrite)) Then Return False

            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                Call AttributeChange(eVI_ATTR.GPIB_READDR_EN, eVI_BOOLEAN.VI_FALSE)
            End If

            Success = IntRead64BitArray(Vector)

            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                Call AttributeRecover(eVI_ATTR.GPIB_READDR_EN)
            End If

            If Me.QueryInstrumentErrors Then
                Dim Discard As String = String.Empty
                If PollErrors(Discard) And Me.InstrumentErrorInvalidatesCommand Then
                    Success = False
                End If
            End If

            Return Success
        End Function

        ''' <summary>
        ''' IQ array read to single array with unknown lenght
        ''' </summary>
        Function ReadIQ(ByVal Command As String, ByRef I() As Single, ByRef Q() As Single) As Boolean
            ' dbDummy only receives the elapsed seconds; ExpectedSize -1 keeps the session timeout
            ' unchanged.
            Dim dbDummy As Double = 0
            Return Me.ReadIQ(Command, I, Q, IQBlockSize, MyDevice.TransferBlockSize, -1, dbDummy)
        End Function
        ''' <summary>
        ''' IQArray data read function
        ''' </summary>
        ''' <param name="Command">Command that will init data transfer</param>
        ''' <param name="I">In phase component</param>
        ''' <param name="Q">Quadrator component</param>
        ''' <param name="IQMaxBlockSize">Max buffer size in IQ pairs that can be stored in instrument</param>
        ''' <param name="TransBlockSize">Max block sizein IQ pairs that can be written at the same time from instrument</param>
        ''' <param name="ExpectedSize">Expected block size in IQ pairs at start of transfer</param>
        ''' <param name="TimeToExecute">time that was needed to execute command</param>
        ''' <returns>Boolean</returns>
        Function ReadIQ(ByVal Command As String, ByRef I() As Single, ByRef Q() As Single, _
                        ByVal IQMaxBlockSize As Integer, ByVal TransBlockSize As Integer, _
                        ByVal ExpectedSize As Integer, ByRef TimeToExecute As Double) As Boolean

            Dim CountWrite As Integer
            Dim GPIBAdress As Integer
            Dim TimeOutTime As Integer
            Dim ReadingRes As Boolean = False


            If Me.CheckIfCallCanBeExecuted = False Then Return False

            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If

            MyDevice.LastCommand = Command

            If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command, Command.Length, CountWrite)) Then Return False

            ' The current readdressing value is saved in GPIBAdress, then readdressing is switched
            ' off for the transfer and the saved value written back afterwards.
            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                If Not ProcessVISACall(vi.GetAttribute(MyDevice.Handle, eVI_ATTR.GPIB_READDR_EN, GPIBAdress)) Then Return False
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.GPIB_READDR_EN, eVI_BOOLEAN.VI_FALSE)) Then Return False
            End If

            ' With an expected size, the timeout for the transfer becomes 1000 * ExpectedSize * 4
            ' / InterfaceSpeed ms: 10000 pairs at 20000 give 2000 ms. The previous timeout is
            ' saved in TimeOutTime and restored below.
            If ExpectedSize <> -1 Then
                If Not ProcessVISACall(vi.GetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, TimeOutTime)) Then Return False
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, _
                       CInt(1000 * (ExpectedSize * 4 / MyDevice.InterfaceSpeed)))) Then Return False
            End If

            ReadingRes = IntRead32BitIQArray(I, Q, IQMaxBlockSize, TimeToExecute, TransBlockSize)

            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.GPIB_READDR_EN, GPIBAdress)) Then Return False
            End If

            If ExpectedSize <> -1 Then
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, TimeOutTime)) Then Return False
            End If

            If Me.QueryInstrumentErrors Then
                Dim DiscardStr As String = String.Empty
                If PollErrors(DiscardStr) And Me.InstrumentErrorInvalidatesCommand Then
                    ReadingRes = False
                End If
            End If

            Return ReadingRes
        End Function
        ''' <summary>
        ''' IQArray data read function
        ''' </summary>
        Function ReadIQ(ByVal Command As String, ByRef I() As Double, ByRef Q() As Double) As Boolean
            Dim DoubleDummy As Double = 0
            Return Me.ReadIQ(Command, I, Q, Me.IQBlockSize, MyDevice.TransferBlockSize, -1, DoubleDummy)
        End Function
        ''' <summary>
        ''' IQArray data read function
        ''' </summary>
        ''' <param name="Command">Command that will init data transfer</param>
        ''' <param name="I">In phase component</param>
        ''' <param name="Q">Quadrator component</param>
        Function ReadIQ(ByVal Command As String, ByRef I() As Double, ByRef Q() As Double, _
                        ByVal IQMaxBlockSize As Integer, ByVal TransBlockSize As Integer, _
                        ByVal ExpectedSize As Integer, ByRef TimeToExecute As Double) As Boolean

            Dim CountWrite As Integer
            Dim GPIBAdress As Integer
            Dim TimeOutTime As Integer
            Dim ReadingRes As Boolean = False

            If Me.CheckIfCallCanBeExecuted = False Then Return False

            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If
            MyDevice.LastCommand = Command
            If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command, Command.Length, CountWrite)) Then Return False

            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                If Not ProcessVISACall(vi.GetAttribute(MyDevice.Handle, eVI_ATTR.GPIB_READDR_EN, GPIBAdress)) Then Return False
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.GPIB_READDR_EN, eVI_BOOLEAN.VI_FALSE)) Then Return False
            End If

            If ExpectedSize <> -1 Then
                If Not ProcessVISACall(vi.GetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, TimeOutTime)) Then Return False
                ' Same estimate with 8 bytes per value: 10000 pairs at 20000 give 4000 ms.
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, _
                       CInt(1000 * (ExpectedSize * 8 / MyDevice.InterfaceSpeed)))) Then Return False
            End If

            ReadingRes = IntRead64BitIQArray(I, Q, IQMaxBlockSize, TimeToExecute, TransBlockSize)

            If MyDevice.InterfaceType = eVI_INTF.GPIB Then
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.GPIB_READDR_EN, GPIBAdress)) Then Return False
            End If

            If ExpectedSize <> -1 Then
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, TimeOutTime)) Then Return False
            End If

            If Me.QueryInstrumentErrors Then
                Dim discard As String = String.Empty
                If PollErrors(discard) And Me.InstrumentErrorInvalidatesCommand Then
                    ReadingRes = False
                End If
            End If

            Return ReadingRes
        End Function
        ''' <summary>
        ''' reads ascii string from device, assuming a buffer of MyStringBufferSize
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Buffer">String Buffer.</param>
        Function Read(ByVal Command As String, ByRef Buffer As String) As Boolean
            ' The buffer is StringBufferSize characters, 1000 unless changed.
            Return Me.Read(Command, Buffer, MyStringBufferSize)
        End Function
        ''' <summary>
        ''' Returns an empty string when the call fails, since Buffer either stays "" or is emptied
        ''' by Read.
        ''' </summary>
        Function ReadString(ByVal Command As String) As String
            Dim Buffer As String = ""
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        Function ReadString(ByVal Command As String, ByVal BufferLength As Integer) As String
            Dim Buffer As String = ""
            Me.Read(Command, Buffer, BufferLength)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads a boolean value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">Boolean ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As Boolean) As Boolean
            Dim arg As String = String.Empty
            Value = False
            If Me.Read(Command, arg) Then
                ' The answer is upper-cased, so "on", "True" and "1" all give True; any other text
                ' makes the call return False with Value False.
                Select Case UCase(arg)
                    Case "1", "TRUE", "ON"
                        Value = True
                    Case "0", "FALSE", "OFF"
                        Value = False
                    Case Else
                        Return False
                End Select
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' A failed read and a real 0 both yield False.
        ''' </summary>
        Function ReadBoolean(ByVal Command As String) As Boolean
            Dim buffer As Boolean
            Me.Read(Command, buffer)
            Return buffer
        End Function
        ''' <summary>
        ''' reads a Byte value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">Byte ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As Byte) As Boolean
            Dim arg As String = ""
            Value = 0
            If Me.Read(Command, arg) Then
                ' Val reads the leading number and ignores the rest, so "12,OK" gives 12; the
                ' Double is then narrowed to Byte by implicit conversion, which rounds.
                Value = Val(arg)
                Return True
            End If
            Return False
        End Function
        Function ReadByte(ByVal Command As String) As Byte
            Dim Buffer As Byte = 0
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads a Short-integer value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">Short ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As Short) As Boolean
            Dim arg As String = ""
            Value = 0
            If Me.Read(Command, arg) Then
                ' Val handles exponent notation, so "+1.2E+2" gives 120.
                Value = Val(arg)
                Return True
            End If
            Return False
        End Function
        Function ReadShort(ByVal Command As String) As Short
            Dim Buffer As Short = 0
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads a Integer value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">Integer ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As Integer) As Boolean
            Dim arg As String = ""
            Value = 0
            If Me.Read(Command, arg) Then
                ' An empty answer gives Val 0, so Value is 0 and the call still returns True.
                Value = Val(arg)
                Return True
            End If
            Return False
        End Function
        Function ReadInteger(ByVal Command As String) As Integer
            Dim Buffer As Integer = 0
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads a UInteger value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">UInteger ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As UInteger) As Boolean
            Dim arg As String = ""
            ' Value starts at 0, so a failed read leaves 0.
            Value = 0
            If Me.Read(Command, arg) Then
                Value = Val(arg)
                Return True
            End If
            Return False
        End Function
        Function ReadUInteger(ByVal Command As String) As UInteger
            Dim Buffer As UInteger = 0
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads a Long-integer value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">Long ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As Long) As Boolean
            Dim arg As String = ""
            Value = 0
            If Me.Read(Command, arg) Then
                Value = Val(arg)
                Return True
            End If
            Return False
        End Function
        Function ReadLong(ByVal Command As String) As Long
            Dim Buffer As Long = 0
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads a Single (Real) value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">Single ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As Single) As Boolean
            Dim arg As String = ""
            ' NaN marks a failed read; ReadSingle passes it on, because this overload overwrites
            ' the 0 it was given.
            Value = Single.NaN
            If Me.Read(Command, arg) Then
                Value = CSng(Val(arg))
                Return True
            End If
            Return False
        End Function
        Function ReadSingle(ByVal Command As String) As Single
            Dim Buffer As Single = 0
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads a Double value from device
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Value">Double ByRef Value.</param>
        Public Function Read(ByVal Command As String, ByRef Value As Double) As Boolean
            Dim arg As String = ""
            ' NaN marks a failed read, and ReadDouble returns it in that case.
            Value = Double.NaN
            If Me.Read(Command, arg) Then
                Value = CDbl(Val(arg))
                Return True
            End If
            Return False
        End Function
        Function ReadDouble(ByVal Command As String) As Double
            Dim Buffer As Double = 0
            Me.Read(Command, Buffer)
            Return Buffer
        End Function
        ''' <summary>
        ''' reads an Array of Single values from device using requested separator in response
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Values">Array of Single, ByRef Values.</param>
        ''' <returns>Response as Array of Single.</returns>
        Public Function ReadStringArray(ByVal Command As String, ByRef Values() As Single) As Boolean
            ' Default buffer is 1000 * 20 = 20000 characters, split at ";".
            Return Me.ReadStringArray(Command, Values, 1000, ValueSplitSign)
        End Function
        ''' <summary>
        ''' reads an Array of Single values from device using requested separator in response 
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Values">>Array of Single, ByRef Values.</param>
        ''' <param name="ExpectedCount">Requested size of array depending on splitsign, ascii value maxlength is 20.</param>
        ''' <param name="SplitSign">Split sign used to separate values in response.</param>
        ''' <returns>Response as Array of Single.</returns>
        Public Function ReadStringArray(ByVal Command As String, ByRef Values() As Single, ByVal ExpectedCount As Integer, ByVal SplitSign As String) As Boolean
            Dim Buffer As String = ""
            ' The buffer allows 20 characters per expected value, so ExpectedCount 50 reads at
            ' most 1000 characters.
            Dim Success As Boolean = Read(Command, Buffer, ExpectedCount * 20)
            If Success Then
                ' Splitting and parsing are done by StringToVal.SplitToSingle with the given
                ' separator; Values is replaced only after a successful read.
                Values = StringToVal.SplitToSingle(Buffer, SplitSign)
            End If
            Return Success
        End Function
        ''' <summary>
        ''' reads an Array of Double values from device using requested separator in response
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Values">Array of Double, ByRef Values.</param>
        ''' <returns>Response as Array of Double.</returns>
        Public Function ReadStringArray(ByVal Command As String, ByRef Values() As Double) As Boolean
            Return Me.ReadStringArray(Command, Values, 1000, ValueSplitSign)
        End Function
        ''' <summary>
        ''' reads an Array of Double values from device using requested separator in response 
        ''' </summary>
        ''' <param name="Command">Command.</param>
        ''' <param name="Values">>Array of Double, ByRef Values.</param>
        ''' <param name="ExpectedCount">Requested size of array depending on SplitSign, ascii value maxlength is 20.</param>
        ''' <param name="SplitSign">Split sign used to separate values in response.</param>
        ''' <returns>Response as Array of Double.</returns>
        Public Function ReadStringArray(ByVal Command As String, ByRef Values() As Double, ByVal ExpectedCount As Integer, ByVal SplitSign As String) As Boolean
            Dim Buffer As String = ""
            Dim Success As Boolean = Read(Command, Buffer, ExpectedCount * 20)
            If Success Then
                Values = StringToVal.SplitToDouble(Buffer, SplitSign)
            End If
            Return Success
        End Function
        ''' <summary>
        ''' Block data write to binary file
        ''' </summary>
        ''' <param name="Command">Command that will trigger data transfer</param>
        ''' <param name="FileName">Filename that will be used to write data.</param>
        Public Function ReadToFile(ByVal Command As String, ByVal FileName As String) As Boolean

            Dim TransferSize As Integer
            Dim Count As Integer
            Dim Watch As New Stopwatch
            Count = 0

            If CheckIfCallCanBeExecuted() = False Then Return False

            Watch.Reset()
            Watch.Start()


            If Me.WriteTerminationChar <> HandleInvalid Then
                Command = Command & Chr(Me.WriteTerminationChar)
            End If

            MyDevice.LastCommand = Command

            ' As in Read, a command that is blank after Trim is not sent and the method only
            ' reads.
            If String.IsNullOrEmpty(Command.Trim) = False Then
                Dim CommandLength As Integer = Command.Length
                If Not ProcessVISACall(vi.Write(MyDevice.Handle, Command, CommandLength, Count)) Then Return False
            End If
            'Get the block length information from the device
            Dim HeaderRead As Boolean = Me.GetBlockDataLength(TransferSize)
            ' vi.ReadToFile writes TransferSize bytes from the session into FileName; PollLastByte
            ' then takes the one byte that follows the block.
            If HeaderRead Then
                'Write data to file
                If Not ProcessVISACall(vi.ReadToFile(MyDevice.Handle, FileName, TransferSize, Count)) Then Return False
                'read last byte of command
                Call PollLastByte()
            End If

            ' Errors are polled also when the header could not be read, and the result is then False.
            If Me.QueryInstrumentErrors Then
                Dim discard As String = String.Empty
                If PollErrors(discard) And InstrumentErrorInvalidatesCommand Then
                    Return False
                End If
            End If

            Return HeaderRead
        End Function

#End Region 'Read Commands

#Region "Block data transfer"

        Private Function IntRead32BitIQArray(ByRef I() As Single, ByRef Q() As Single, ByVal IQMaxBlockSize As Integer, _
                                             ByRef TimeToExecute As Double, Optional ByVal ReadBlockSize As Integer = 0) As Boolean
            Dim ByteCount As Integer
            Dim BlockCount As Integer
            Dim PairCount As Integer
            Dim IPos As Integer
            Dim QPos As Integer
            Dim Result As Boolean = False
            Dim Watch As New Stopwatch

            If CheckIfCallCanBeExecuted() = False Then Return False

            Watch.Reset()
            Watch.Start()

            If GetBlockDataLength(ByteCount) Then
                ' A header announcing 8000 bytes gives 1000 pairs.
                PairCount = CInt(ByteCount / 8)
                ' Arrays are resized only when their length differs; Preserve keeps old values,
                ' which the transfer then overwrites.
                If I Is Nothing OrElse PairCount <> I.Length Then
                    ReDim Preserve I(PairCount - 1)
                End If
                If Q Is Nothing OrElse PairCount <> Q.Length Then
                    ReDim Preserve Q(PairCount - 1)
                End If
                ' ReadBlockSize is capped at IQMaxBlockSize so one chunk never crosses a group.
                If ReadBlockSize > IQMaxBlockSize Then
                    ReadBlockSize = IQMaxBlockSize
                End If
                IPos = 0
                QPos = 0
                Dim Points As Integer
                Do
                    'Read I block
                    BlockCount = 0
                    Do
                        If BlockCount <= IQMaxBlockSize - ReadBlockSize Then
                            Points = ReadBlockSize
                        Else
                            Points = IQMaxBlockSize - BlockCount
                        End If
                        If IPos + Points > PairCount Then
                            Points = PairCount - IPos
                        End If
                        IntReadIQBlock(Points, IPos, True, I, Q)
                        IPos += Points
                        BlockCount += Points
                        RaiseEvent VIFProgress(CSng(50 * ((IPos + QPos) / PairCount)))
                    Loop Until BlockCount = IQMaxBlockSize Or IPos = PairCount
                    'Read Q block
                    BlockCount = 0
                    Do
                        If BlockCount <= IQMaxBlockSize - ReadBlockSize Then
                            Points = ReadBlockSize
                        Else
                            Points = IQMaxBlockSize - BlockCount
                        End If
                        If QPos + Points > PairCount Then
                            Points = PairCount - QPos
                        End If
                        IntReadIQBlock(Points, QPos, False, I, Q)
                        QPos += Points
                        BlockCount += Points
                        RaiseEvent VIFProgress(CSng(50 * ((IPos + QPos) / PairCount)))
                    Loop Until BlockCount = IQMaxBlockSize Or QPos = PairCount
                Loop Until IPos = PairCount And QPos = PairCount
                ' Seconds from the stopwatch: 2350 ms give 2.35.
                TimeToExecute = Watch.ElapsedMilliseconds / 1000
                ' This *CLS goes through WriteString with DefaultSyncMethod and error polling like
                ' any other write.
                WriteString("*CLS")
                RaiseEvent VIFInformation(PairCount.ToString & " IQ pairs transfered")
                Result = True
            End If

            Return Result
        End Function
        ''' <summary>
        ''' Same layout and chunking as IntRead32BitIQArray with 8-byte values, so PairCount is
        ''' ByteCount / 16.
        ''' </summary>
        Private Function IntRead64BitIQArray(ByRef I() As Double, ByRef Q() As Double, ByVal IQMaxBlockSize As Integer, _
                                             ByRef TimeToExecute As Double, Optional ByVal ReadBlockSize As Integer = 0) As Boolean
            Dim ByteCount As Integer
            Dim BlockCount As Integer
            Dim PairCount As Integer
            Dim IPos As Integer
            Dim QPos As Integer
            Dim Result As Boolean = False
            Dim Watch As New Stopwatch

            If CheckIfCallCanBeExecuted() = False Then Return False

            Watch.Reset()
            Watch.Start()

            If GetBlockDataLength(ByteCount) Then
                PairCount = CInt(ByteCount / 16)
                ReDim I(PairCount - 1)
                ReDim Q(PairCount - 1)
                If ReadBlockSize > IQMaxBlockSize Then
                    ReadBlockSize = IQMaxBlockSize
                End If
                IPos = 0
                QPos = 0
                Dim Points As Integer
                Do
                    'Read I block
                    BlockCount = 0
                    Do
                        If BlockCount <= IQMaxBlockSize - ReadBlockSize Then
                            Points = ReadBlockSize
                        Else
                            Points = IQMaxBlockSize - BlockCount
                        End If
                        If IPos + Points > PairCount Then
                            Points = PairCount - IPos
                        End If
                        IntReadIQBlock(Points, IPos, True, I, Q)
                        IPos += Points
                        BlockCount += Points
                        RaiseEvent VIFProgress(CSng(50 * ((IPos + QPos) / PairCount)))
                    Loop Until BlockCount = IQMaxBlockSize Or IPos = PairCount
                    'Read Q block
                    BlockCount = 0
                    Do
                        If BlockCount <= IQMaxBlockSize - ReadBlockSize Then
                            Points = ReadBlockSize
                        Else
                            Points = IQMaxBlockSize - BlockCount
                        End If
                        If QPos + Points > PairCount Then
                            Points = PairCount - QPos
                        End If
                        IntReadIQBlock(Points, QPos, False, I, Q)
                        QPos += Points
                        BlockCount += Points
                        RaiseEvent VIFProgress(CSng(50 * ((IPos + QPos) / PairCount)))
                    Loop Until BlockCount = IQMaxBlockSize Or QPos = PairCount
                Loop Until IPos = PairCount And QPos = PairCount
                TimeToExecute = Watch.ElapsedMilliseconds / 1000
                WriteString("*CLS")
                RaiseEvent VIFInformation(PairCount.ToString & " IQ pairs transfered")
                Result = True
            End If

            Return Result
        End Function
        ''' <summary>
        ''' Reads the block data header and returns the number of data bytes that follow
        ''' </summary>
        ''' <param name="Length">Number of data bytes, -1 on error</param>
        ''' <returns>True if a valid header was read</returns>
        Private Function GetBlockDataLength(ByRef Length As Integer) As Boolean
            ' The first read takes exactly two characters: "#" and the digit count, or "#" and
            ' "(".
            Dim Buffer As String = Space(2)
            Dim ByteCount As Integer
            Dim ReadLength As Integer = 2

            If Not ProcessVISACall(vi.Read(MyDevice.Handle, Buffer, ReadLength, ByteCount)) Then Return False

            Dim LengthString As String
            ' Fewer than two characters means nothing usable arrived; Length is -1 after this and
            ' the other header errors.
            If ByteCount < 2 Then
                RaiseEvent VIFInternalError("<IQ data query>", _
                    New String() {"No data received from the instrument when running IQ data query."})
                Length = -1
                Return False
            End If

            If Buffer.Substring(0, 1) <> "#" Then
                RaiseEvent VIFInternalError("<IQ data query>", _
                    New String() {"Block data expected, but response does not start with #."})
                Length = -1
                Return False
            End If

            ' The bracketed form is read one character at a time up to ")", and the digits in
            ' between give the length, so "#(1024)" gives 1024.
            If Buffer.Substring(1, 1) = "(" Then
                'Length is given in brackets
                Buffer = Space(1)
                ReadLength = 1
                LengthString = ""
                Do
                    If Not ProcessVISACall(vi.Read(MyDevice.Handle, Buffer, ReadLength, ByteCount)) Then Return False
                    If Buffer.Substring(0, 1) <> ")" Then
                        LengthString = LengthString & Buffer
                    End If
                Loop While Buffer.Substring(0, 1) <> ")"
                Length = CInt(LengthString)
                Return True
            End If

            ' Definite form: "#3512" gives a digit count of 3, then "512" is read, so Length is
            ' 512 and the next read starts at the first data byte.
            ReadLength = CInt(Buffer.Substring(1, 1))
            ' A digit count of 0 is the indefinite-length form of IEEE 488.2, which this reader
            ' rejects.
            If ReadLength = 0 Then
                RaiseEvent VIFInternalError("<IQ data query>", _
                    New String() {"IQ data query returned 0 byte length info."})
                Length = -1
                Return False
            End If

            Buffer = Space(ReadLength)
            If Not ProcessVISACall(vi.Read(MyDevice.Handle, Buffer, ReadLength, ByteCount)) Then Return False

            If ByteCount = 0 Then
                RaiseEvent VIFInternalError("<IQ data query>", _
                    New String() {"IQ data query returned 0 bytes to read."})
                Length = -1
                Return False
            End If

            ' Only the characters actually read are converted, so a short read yields a shorter
            ' number.
            Length = CInt(Buffer.Substring(0, ByteCount))
            Return True
        End Function
        Private Function IntReadIQBlock(ByVal FloatPoints As Integer, ByRef StartPoint As Integer, ByVal IsI As Boolean, _
                                        ByRef I() As Single, ByRef Q() As Single) As Boolean
            Dim ByteCount As Integer
            Dim ByteLength As Integer
            Dim ValueSize As Short = 4
            ByteLength = FloatPoints * ValueSize
            If IsI Then
                Return ProcessVISACall(vi.Read(MyDevice.Handle, I, StartPoint, ByteLength, ByteCount))
            End If
            Return ProcessVISACall(vi.Read(MyDevice.Handle, Q, StartPoint, ByteLength, ByteCount))
        End Function
        ''' <summary>
        ''' Double version: 8 bytes per value, so 150 points request 1200 bytes.
        ''' </summary>
        Private Function IntReadIQBlock(ByVal FloatPoints As Integer, ByRef StartPoint As Integer, ByVal IsI As Boolean, _
                                        ByRef I() As Double, ByRef Q() As Double) As Boolean
            Dim ByteCount As Integer
            Dim ByteLength As Integer
            Dim ValueSize As Short = 8
            ByteLength = FloatPoints * ValueSize
            If IsI Then
                Return ProcessVISACall(vi.Read(MyDevice.Handle, I, StartPoint, ByteLength, ByteCount))
            End If
            Return ProcessVISACall(vi.Read(MyDevice.Handle, Q, StartPoint, ByteLength, ByteCount))
        End Function
        ''' <summary>
        ''' The vector is made one element larger than the header announces, filled by one read,
        ''' then trimmed to the announced size, so one byte read past the block lands in the spare
        ''' element and is cut off.
        ''' </summary>
        Private Function IntReadByteArray(ByRef Vector() As Byte) As Boolean
            Dim ByteCount As Integer
            Dim DataLength As Integer
            Dim Reserve As Integer = 1

            If CheckIfCallCanBeExecuted() = False Then Return False

            If GetBlockDataLength(DataLength) Then
                Array.Resize(Vector, DataLength \ 1 + Reserve)
                If Not ProcessVISACall(vi.Read(MyDevice.Handle, Vector, Vector.Length * 1, ByteCount)) Then Return False
                Array.Resize(Vector, DataLength \ 1)
                RaiseEvent VIFInformation(Vector.Length.ToString.Trim & " 8-bit values transfered")
                Return True
            End If
            Return False
        End Function
        Private Function IntRead32BitArray(ByRef Vector() As Single) As Boolean
            Dim ByteCount As Integer
            Dim DataLength As Integer
            Dim Reserve As Integer = 1

            If CheckIfCallCanBeExecuted() = False Then Return False

            If GetBlockDataLength(DataLength) Then
                ' 400 announced bytes give 101 Singles (404 bytes requested), then 100 are kept.
                Array.Resize(Vector, DataLength \ 4 + Reserve)
                If Not ProcessVISACall(vi.Read(MyDevice.Handle, Vector, Vector.Length * 4, ByteCount)) Then Return False
                Array.Resize(Vector, DataLength \ 4)
                RaiseEvent VIFInformation(Vector.Length.ToString.Trim & " 32-bit float values transfered")
                Return True
            End If
            Return False
        End Function
        Private Function IntRead64BitArray(ByRef Vector() As Double) As Boolean
            Dim ByteCount As Integer
            Dim DataLength As Integer
            Dim Reserve As Integer = 1

            If CheckIfCallCanBeExecuted() = False Then Return False

            If GetBlockDataLength(DataLength) Then
                ' 800 announced bytes give 101 Doubles (808 bytes requested), then 100 are kept.
                Array.Resize(Vector, DataLength \ 8 + Reserve)
                If Not ProcessVISACall(vi.Read(MyDevice.Handle, Vector, Vector.Length * 8, ByteCount)) Then Return False
                Array.Resize(Vector, DataLength \ 8)
                RaiseEvent VIFInformation(Vector.Length.ToString.Trim & " 64-bit float values transfered")
                Return True
            End If
            Return False
        End Function

#End Region 'Block data transfer

#Region "Read Result status information from device"

        ''' <summary>
        ''' Swaps the timeout to 10 ms for a single one-byte read and restores it afterwards. If no
        ''' byte arrives, the timeout goes through ProcessVISACall, which also runs a device clear
        ''' on the session.
        ''' </summary>
        Private Function PollLastByte() As Boolean
            Dim dummy As String = Space(1)
            Dim TimeOutTime As Integer
            Dim ByteCount As Integer
            If Not ProcessVISACall(vi.GetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, TimeOutTime)) Then Return False
            If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, 10)) Then Return False
            ' The read's status is not allowed to stop the method, so the timeout is restored even
            ' when no byte arrived.
            Call ProcessVISACall(vi.Read(MyDevice.Handle, dummy, 1, ByteCount))
            If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, eVI_ATTR.TMO_VALUE, TimeOutTime)) Then Return False
        End Function
        ''' <summary>
        ''' Polls error queue until it is empty, using current settings for ErrorQueryMode
        ''' </summary>
        ''' <param name="ErrorText">Whole error queue content.</param>
        ''' <returns>True if communication with instrument is properly working.</returns>
        Private Function PollErrors(ByRef ErrorText As String) As Boolean
            ' The mode-dependent form that raises VIFSCPIError; it is the one used after each
            ' write and read.
            Return PollErrors(ErrorText, True, False)
        End Function
        ''' <summary>
        ''' Polls error queue until it is empty
        ''' </summary>
        ''' <param name="ErrorText">Whole error queue content</param>
        ''' <param name="RaiseErrorEvent">True if SCPI error event shall be raised</param>
        ''' <param name="ForceReading">True if polling shall be performed regardless of current settings</param>
        ''' <returns>True if communication with instrument is properly working</returns>
        Private Function PollErrors(ByRef ErrorText As String, ByVal RaiseErrorEvent As Boolean, ByVal ForceReading As Boolean) As Boolean
            Dim ByteReadActual As Integer
            Dim ByteWriteActual As Integer
            Dim STB As Short
            Dim ErrorNumber As Integer = 0
            Dim ErrorList As New List(Of String)
            Dim ErrorsOccured As Boolean = False
            If CheckIfCallCanBeExecuted() = False Then Return False


            ErrorText = String.Empty
            ' Each pass reads one queue entry; the loop stops at the first entry whose number is
            ' 0, and in UseSTB mode a clear bit 2 ends it without sending a query.
            Do
                ErrorNumber = 0
                Dim Reading As Boolean = False
                If ForceReading = True Then
                    Reading = True
                Else
                    Select Case ErrorQueryMode
                        Case eErrorQueryMode.PollSystError
                            Reading = True
                        Case eErrorQueryMode.UseSTB
                            If Not ProcessVISACall(vi.ReadSTB(MyDevice.Handle, STB)) Then
                                ' A failed VISA call ends the poll with True, which callers treat
                                ' the same as found errors.
                                Return True
                            Else
                                If (STB And eStatusRegister.ErrorQueueNotEmpty) <> 0 Then
                                    Reading = True
                                End If
                            End If
                    End Select
                End If
                If Reading Then
                    Dim CommandString As String = MyDevice.ErrorQueryCommand
                    If WriteTerminationChar <> HandleInvalid Then
                        CommandString = CommandString & Chr(WriteTerminationChar)
                    End If
                    Dim MyString As String = New String(" "c, MyStringBufferSize)
                    If Not ProcessVISACall(vi.Write(MyDevice.Handle, CommandString, CommandString.Length, ByteWriteActual, eVI_DebugMode.Off)) Then Return True
                    If Not ProcessVISACall(vi.Read(MyDevice.Handle, MyString, MyString.Length, ByteReadActual, eVI_DebugMode.Off)) Then Return True
                    ' An answer such as -113,"Undefined header" has its comma at index 4, so
                    ' ErrorNumber is -113 and the entry is kept; 0,"No error" gives 0 and ends the
                    ' loop. An answer with no comma after index 0 leaves the number at 0 and also
                    ' ends it.
                    MyString = MyString.Substring(0, ByteReadActual).Trim
                    Dim Commakey As Integer = MyString.IndexOf(",")
                    If Commakey > 0 Then
                        ErrorNumber = CInt(Val(MyString.Substring(0, Commakey)))
                    End If
                    If ErrorNumber <> 0 Then
                        ErrorList.Add(MyString)
                        ErrorsOccured = True
                    End If
                End If

            Loop While ErrorNumber <> 0
            If ErrorList.Count > 0 Then
                ' Entries are joined with Environment.NewLine into ErrorText and LastError, paired
                ' with the command that was last sent.
                ErrorText = Join(ErrorList.ToArray, Environment.NewLine)
                MyDevice.LastError = ErrorText
                MyDevice.LastErrorCommand = MyDevice.LastCommand
                If RaiseErrorEvent Then
                    ' LastError is joined with Environment.NewLine, so splitting on it gives back
                    ' one array entry per queue entry.
                    RaiseEvent VIFSCPIError(MyDevice.LastErrorCommand, Manipulation.SplitFast(MyDevice.LastError, Environment.NewLine))
                End If
            End If


            ' True when at least one nonzero entry was read.
            Return ErrorsOccured
        End Function
        ''' <summary>
        ''' Wait for SRQ bit in STB.
        ''' </summary>
        ''' <returns>True if communication with instrument is running fine.</returns>
        Private Function WaitSRQ() As Boolean

            Dim NextUpdate As Long = STBPollGUIUpdateInterval
            Dim STBPollGUIUpdateLimit As Long
            Dim Status As Short
            Dim NoError As Boolean = False

            SRQStopper.Reset()
            SRQStopper.Start()
            If CheckIfCallCanBeExecuted() = False Then Return False

            ' -1 means no limit (Int64.MaxValue ms); otherwise the loop ends once STBPollTimeOut
            ' ms have passed since the stopwatch started, e.g. after 5000.
            If STBPollTimeOut = HandleInvalid Then
                STBPollGUIUpdateLimit = Int64.MaxValue
            Else
                STBPollGUIUpdateLimit = STBPollTimeOut
            End If

            ' This first status-byte read is discarded; only the reads inside the loop decide.
            If Not ProcessVISACall(vi.ReadSTB(MyDevice.Handle, Status)) Then Return NoError

            Do
                If Not ProcessVISACall(vi.ReadSTB(MyDevice.Handle, Status)) Then Return NoError
                ' Any nonzero status byte ends the wait, not one particular bit.
                If Status <> 0 Then
                    NoError = True
                    Exit Do
                End If
                If STBPollInterval > 0 Then System.Threading.Thread.Sleep(STBPollInterval)
                ' DoEvents runs at most once per STBPollGUIUpdateInterval: with 200 it runs at 200
                ' ms, 400 ms and so on, so window messages are handled while this thread polls.
                If (STBPollGUIUpdateInterval > 0) AndAlso (SRQStopper.ElapsedMilliseconds >= NextUpdate) Then
                    System.Windows.Forms.Application.DoEvents()
                    NextUpdate = NextUpdate + STBPollGUIUpdateInterval
                End If
            Loop While SRQStopper.ElapsedMilliseconds < STBPollGUIUpdateLimit

            ' False after a timeout or a failed status read.
            Return NoError
        End Function

#End Region 'Read Result status information from device

#Region "Read common parts"

        ''' <summary>
        ''' Judges every VISA status passed in: whatever VISA.IsVISAError does not flag gives True.
        ''' On an error it runs a device clear on the session, and with CloseIfError also drops the
        ''' handle and raises VIFConnectionClosed; in both cases the result is False, the Boolean
        ''' default when the function ends without Return.
        ''' </summary>
        Private Function ProcessVISACall(ByVal TempStatus As eVI_ERROR) As Boolean
            If VISA.IsVISAError(TempStatus) = False Then
                Return True
            End If

            ' The status of this clear is not passed back through ProcessVISACall.
            vi.Clear(MyDevice.Handle)
            If MyDevice.CloseIfError Then
                MyDevice.Handle = HandleInvalid
                RaiseEvent VIFConnectionClosed()
                Return False
            End If

        End Function

#End Region 'Read common parts

#Region "Attribute handling"

        ''' <summary>
        ''' Reads the current value first and saves it only after the new value is set, so
        ''' AttributeRecover restores the value from before the last successful change; a second
        ''' change before recovering replaces the saved value with the changed one.
        ''' </summary>
        Private Function AttributeChange(ByVal Attrib As eVI_ATTR, ByVal NewValue As Integer) As Boolean
            Dim dummy As Integer
            If Not ProcessVISACall(vi.GetAttribute(MyDevice.Handle, Attrib, dummy)) Then Return False
            If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, Attrib, NewValue)) Then Return False
            If AttributeStorage.ContainsKey(Attrib) Then AttributeStorage.Remove(Attrib)
            AttributeStorage.Add(Attrib, dummy)
            Return True
        End Function
        Private Function AttributeRecover(ByVal Attrib As eVI_ATTR) As Boolean
            ' The entry stays in AttributeStorage after restoring; False is returned when nothing
            ' was saved for the attribute.
            If AttributeStorage.ContainsKey(Attrib) Then
                If Not ProcessVISACall(vi.SetAttribute(MyDevice.Handle, Attrib, CInt(AttributeStorage.Item(Attrib)))) Then Return False
                Return True
            End If
            Return False
        End Function

#End Region 'Attribute handling

#Region "Custom Commands"

        ''' <summary>
        ''' Raises Comment and always returns True.
        ''' </summary>
        Public Function PushComment(ByVal Content As String) As Boolean
            RaiseEvent Comment(Content)
            Return True
        End Function
        Public Function PushComment() As Boolean
            Return Me.PushComment(String.Empty)
        End Function
        ''' <summary>
        ''' Frames Content between two lines made of the first character of LineCharacter, repeated
        ''' to Content's length: "Init" with "=" gives "====", "Init", "====". Empty Content sends
        ''' one empty comment instead.
        ''' </summary>
        Public Function PushComment(ByVal Content As String, ByVal LineCharacter As String) As Boolean
            Dim Length As Integer = Content.Length
            If Length > 0 Then
                Dim Seperator As String = New String(CChar(LineCharacter), Length)
                Me.PushComment(Seperator)
                Me.PushComment(Content)
                Me.PushComment(Seperator)
            Else
                Me.PushComment()
            End If
            Return True
        End Function

#End Region 'Custom Commands

    End Class

End Namespace
