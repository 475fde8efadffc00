Namespace Threading

''' <summary>
''' Samples a process's CPU time between calls and returns a moving average over the last
''' AveragingCount samples.
''' </summary>
Public Class cProcessInfo

    Dim ProcessToMonitor As Process
    Dim LastCallMoment As DateTime
    Dim LastConsumedTime As TimeSpan
    Dim CPUUsages As Queue(Of Double)
    Dim MaxProcessors As Long
    ''' <summary>
    ''' Number of samples averaged. The queue drops only one old sample per call, so lowering this
    ''' value shrinks the window one call at a time.
    ''' </summary>
    Public Property AveragingCount As Integer = 10

    ''' <summary>
    ''' Creates a new Processinfo object which enables you to check CPU statistics for a specific process
    ''' </summary>
    ''' <param name="Proc">The process to be monitored</param>
    Public Sub New(ByRef Proc As Process)
        ' The baseline taken here makes the first GetCPUUsage call measure the time since
        ' construction.
        ProcessToMonitor = Proc
        LastCallMoment = Now()
        LastConsumedTime = ProcessToMonitor.TotalProcessorTime
        CPUUsages = New Queue(Of Double)
        ' Read once here, so later affinity changes do not change the processor count used for
        ' clamping.
        MaxProcessors = GetMaxprocessorCount(ProcessToMonitor.ProcessorAffinity.ToInt64)
        ' An affinity mask of 0 (as Mono reports) counts all processors of the machine.
        If MaxProcessors = 0 Then MaxProcessors = Environment.ProcessorCount
    End Sub

    ''' <summary>
    ''' Returns the CPU usage of the process.
    ''' Must be called periodically!
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCPUUsage() As Double

        ' Any exception, such as reading a process that has exited, returns 0 instead of
        ' propagating.
        Try
            Dim RetVal As Double = 0
            Dim UsageSinceCall As Double
            Dim ConsumedTime As TimeSpan
            Dim CurrentTime As DateTime

            CurrentTime = Now()
            ConsumedTime = ProcessToMonitor.TotalProcessorTime
            ' CPU milliseconds consumed divided by wall-clock milliseconds elapsed. 500 ms of CPU
            ' over 1000 ms gives 0.5; two fully busy cores over the same second give 2.
            UsageSinceCall = ConsumedTime.Subtract(LastConsumedTime).TotalMilliseconds / CurrentTime.Subtract(LastCallMoment).TotalMilliseconds
            ' The baseline moves forward before any branch, so clamped and discarded samples still
            ' end the interval, and each call measures only the time since the previous one.
            LastCallMoment = CurrentTime
            LastConsumedTime = ConsumedTime

            ' A ratio at or above the number of processors in the affinity mask is treated as all
            ' of them fully loaded.
            If UsageSinceCall >= MaxProcessors Then
                RetVal = MaxProcessors
            ElseIf UsageSinceCall <= 0 Then
                Return 0 'Avoid negative usage values which can occur due to inaccuracies
            Else
                CPUUsages.Enqueue(100 * (UsageSinceCall))
                ' After this line the queue holds at most AveragingCount samples. With the default
                ' of 10, the result is the mean of the last ten queued samples.
                If CPUUsages.Count > AveragingCount Then CPUUsages.Dequeue()
                Return VelreFen.BELLERIX.Math.ArrayMath.Sum(CPUUsages.ToArray) / CPUUsages.Count

            End If

            Return 100 * RetVal

        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Counts the Number of processors included in the affinity mask
    ''' </summary>
    ''' <param name="ProcessorAffinityPtr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMaxprocessorCount(ByVal ProcessorAffinityPtr As Long) As Integer
        ' Each set bit in the affinity mask is one processor the process may run on: mask 15
        ' (binary 1111) gives 4.
        Dim Count As Integer = 0
        ' A Long gives eight bytes, so masks covering up to 64 processors are counted.
        Dim ByteArr As Byte() = BitConverter.GetBytes(ProcessorAffinityPtr)
        Dim ThisByte() As Boolean
        For n As Integer = 0 To ByteArr.GetUpperBound(0)
            ThisByte = VelreFen.BELLERIX.Converter.BitLevelConverter.GetBits(ByteArr(n))
            For p As Integer = 0 To ThisByte.GetUpperBound(0)
                If ThisByte(p) Then Count += 1
            Next
        Next
        Return Count
    End Function

End Class


''' <summary>
''' Status message passed from worker threads. Build values only through the shared factory
''' functions. A default-constructed value has TimingValue 0 instead of TimingInvalid, so ToString
''' would add "Time: 0 ms", and ObjectIsNothing would be False.
''' </summary>
Public Structure sThreadInfo

    ''' <summary>
    ''' Marks that no timing was given. SetDefault sets it and only TimingInfo overwrites it, so
    ''' only timing messages print a time.
    ''' </summary>
    Private Const TimingInvalid As Long = Long.MinValue
    Private ObjectIsEmpty As Boolean
    Private MyTime As DateTime
    Private MySource As String
    Private MyRunning As eTriState
    Private MyErrors As eTriState

    ''' <summary>
    ''' As fields of a structure, these are copied with the value; changing one on a received copy
    ''' does not change the sender's value.
    ''' </summary>
    Public MsgLevel As eLevel
    Public MsgBox As Boolean
    Public Msg As String
    Public ex As Exception
    Public TimingValue As Long

    ReadOnly Property Time As DateTime
        Get
            Return MyTime
        End Get
    End Property

    ReadOnly Property Source As String
        Get
            Return MySource
        End Get
    End Property

    ReadOnly Property Running As eTriState
        Get
            Return MyRunning
        End Get
    End Property

    ReadOnly Property Errors As eTriState
        Get
            Return MyErrors
        End Get
    End Property

    ReadOnly Property ObjectIsNothing As Boolean
        Get
            Return ObjectIsEmpty
        End Get
    End Property

    ''' <summary>
    ''' Information has no case and falls to black. Progress colours depend on Running: Start gives
    ''' dark blue, Stop gives blue, and a plain Progress message (NotSet) gives black.
    ''' </summary>
    ReadOnly Property MessageColor As System.Drawing.Color
        Get
            Select Case MsgLevel
                Case eLevel.Exception, eLevel.Error
                    Return System.Drawing.Color.Red
                Case eLevel.Warning
                    Return System.Drawing.Color.Orange
                Case eLevel.Message
                    Return System.Drawing.Color.Green
                Case eLevel.Debug
                    Return System.Drawing.Color.DarkGray
                Case eLevel.Progress
                    Select Case Running
                        Case eTriState.True
                            Return Drawing.Color.DarkBlue
                        Case eTriState.False
                            Return Drawing.Color.Blue
                        Case Else
                            Return Drawing.Color.Black
                    End Select
                Case eLevel.Report
                    Return Drawing.Color.Black
                Case Else
                    Return System.Drawing.Color.Black
            End Select
        End Get

    End Property

    ''' <summary>
    ''' Nothing-Object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function [Nothing]() As sThreadInfo
        ' A structure cannot be Nothing, so this value stands for "no info"; callers test
        ' ObjectIsNothing.
        Dim Retval As sThreadInfo = sThreadInfo.SetDefault(String.Empty)
        Retval.ObjectIsEmpty = True
        Return Retval
    End Function

    ''' <summary>
    ''' Thread Started
    ''' </summary>
    ''' <param name="Source">The Function which has been started</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Start(ByVal Source As String) As sThreadInfo
        ' Assigning to the function name sets the return value. Fields not set here keep the
        ' values from SetDefault.
        Start = sThreadInfo.SetDefault(Source)
        Start.MsgLevel = eLevel.Progress
        Start.MyRunning = eTriState.True
    End Function

    ''' <summary>
    ''' Thread Terminated
    ''' </summary>
    ''' <param name="Source">The Function which has terminated</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function [Stop](ByVal Source As String) As sThreadInfo
        [Stop] = sThreadInfo.SetDefault(Source)
        [Stop].MsgLevel = eLevel.Progress
        [Stop].MyRunning = eTriState.False
    End Function

    ''' <summary>
    ''' Progress Report- Thread is running
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="Message">The Message the thread should report</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Progress(ByVal Source As String, ByVal Message As String) As sThreadInfo
        Progress = sThreadInfo.SetDefault(Source)
        Progress.MsgLevel = eLevel.Progress
        Progress.Msg = Message
    End Function

    ''' <summary>
    ''' Normal Message- Should not be displayed on GUI, only for internal logging
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="MessageText">The Message the Thread should report</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Message(ByVal Source As String, ByVal MessageText As String) As sThreadInfo
        Message = sThreadInfo.SetDefault(Source)
        Message.MsgLevel = eLevel.Message
        Message.Msg = MessageText
    End Function

    ''' <summary>
    ''' Information which should be displayed as Message Box
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="MessageText">The Text to display</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InformationBox(ByVal Source As String, ByVal MessageText As String) As sThreadInfo
        InformationBox = sThreadInfo.SetDefault(Source)
        InformationBox.MsgLevel = eLevel.Information
        InformationBox.MsgBox = True
        InformationBox.Msg = MessageText
    End Function

    ''' <summary>
    ''' A Warning
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="WarningText">The Warning to display</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Warning(ByVal Source As String, ByVal WarningText As String) As sThreadInfo
        Warning = sThreadInfo.SetDefault(Source)
        Warning.MsgLevel = eLevel.Warning
        Warning.Msg = WarningText
    End Function

    ''' <summary>
    ''' A Warning displayed within a Messagebox which needs the user to confirm with OK
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="WarningText">The warning to display</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WarningBox(ByVal Source As String, ByVal WarningText As String) As sThreadInfo
        WarningBox = sThreadInfo.SetDefault(Source)
        WarningBox.MsgLevel = eLevel.Warning
        WarningBox.Msg = WarningText
        WarningBox.MsgBox = True
    End Function

    ''' <summary>
    ''' Reports a Ecxeption at the given Source
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="ErrorText">The Errormessage</param>
    ''' <returns></returns>
    ''' <remarks>Throws a Message Box</remarks>
    Public Shared Function Exception(ByVal Source As String, ByVal ErrorText As String) As sThreadInfo
        ' MsgBox stays False here; ExceptionBox is the variant that sets it.
        Exception = sThreadInfo.SetDefault(Source)
        Exception.MsgLevel = eLevel.Exception
        Exception.MyErrors = eTriState.True
        Exception.Msg = ErrorText
    End Function

    ''' <summary>
    ''' Instead of a string, immediately pass a .NET exception in order to retrieve the message.
    ''' </summary>    
    Public Shared Function Exception(ByVal Source As String, ex As Exception) As sThreadInfo
        ' Msg stays empty; ToString shows ex.Message instead.
        Exception = sThreadInfo.SetDefault(Source)
        Exception.MsgLevel = eLevel.Exception
        Exception.MyErrors = eTriState.True
        Exception.ex = ex
    End Function

    ''' <summary>
    ''' Reports a Ecxeption at the given Source and throws a Message Box
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="ErrorText">The Errormessage</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExceptionBox(ByVal Source As String, ByVal ErrorText As String) As sThreadInfo
        ExceptionBox = sThreadInfo.SetDefault(Source)
        ExceptionBox.MsgLevel = eLevel.Exception
        ExceptionBox.MyErrors = eTriState.True
        ExceptionBox.Msg = ErrorText
        ExceptionBox.MsgBox = True
    End Function

    ''' <summary>
    ''' Reports a Error at the given Source
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="ErrorText">The Errormessage</param>
    ''' <returns></returns>
    ''' <remarks>Displays in Status Bar</remarks>
    Public Shared Function [Error](ByVal Source As String, ByVal ErrorText As String) As sThreadInfo
        [Error] = sThreadInfo.SetDefault(Source)
        [Error].MsgLevel = eLevel.Error
        [Error].MyErrors = eTriState.True
        [Error].Msg = ErrorText
    End Function

    ''' <summary>
    ''' Instead of a string, immediately pass a .NET exception in order to retrieve the message.
    ''' </summary>    
    Public Shared Function [Error](ByVal Source As String, ex As Exception) As sThreadInfo
        [Error] = sThreadInfo.SetDefault(Source)
        [Error].MsgLevel = eLevel.Error
        [Error].MyErrors = eTriState.True
        [Error].ex = ex
    End Function


    ''' <summary>
    ''' Reports a Error at the given Source and throws a Message Box
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="ErrorText">The Errormessage</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ErrorBox(ByVal Source As String, ByVal ErrorText As String) As sThreadInfo
        ErrorBox = sThreadInfo.SetDefault(Source)
        ErrorBox.MsgLevel = eLevel.Error
        ErrorBox.MyErrors = eTriState.True
        ErrorBox.Msg = ErrorText
        ErrorBox.MsgBox = True
    End Function

    ''' <summary>
    ''' Reports a successful action
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Succeeded(ByVal Source As String) As sThreadInfo
        ' Succeeded and Failed carry no text. ToString shows "OK" or "FAILED".
        Succeeded = sThreadInfo.SetDefault(Source)
        Succeeded.MsgLevel = eLevel.Message
        Succeeded.MyErrors = eTriState.False
    End Function

    ''' <summary>
    ''' Reports a failed action
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Failed(ByVal Source As String) As sThreadInfo
        Failed = sThreadInfo.SetDefault(Source)
        Failed.MsgLevel = eLevel.Message
        Failed.MyErrors = eTriState.True
    End Function

    ''' <summary>
    ''' Debug Message for Log Output
    ''' </summary>
    ''' <param name="Source">The Function Source</param>
    ''' <param name="Message">The Message to log</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Debug(ByVal Source As String, ByVal Message As String) As sThreadInfo
        Debug = sThreadInfo.SetDefault(Source)
        Debug.MsgLevel = eLevel.Debug
        Debug.Msg = Message
    End Function

    ''' <summary>
    ''' Timing message with value- can be displayed in debug window or accumulated somewhere
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <param name="Message"></param>
    ''' <param name="Timing">Timing value in ms.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TimingInfo(ByVal Source As String, ByVal Message As String, ByVal Timing As Long) As sThreadInfo
        TimingInfo = sThreadInfo.SetDefault(Source)
        TimingInfo.MsgLevel = eLevel.Debug
        TimingInfo.Msg = Message
        TimingInfo.TimingValue = Timing
    End Function

    ''' <summary>
    ''' Report for Taskmanager: E.g. "Operation completed successfully"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Report(ByVal Message As String) As sThreadInfo
        ' Report messages have an empty Source, so ToString prints no "Source: " prefix.
        Report = sThreadInfo.SetDefault(String.Empty)
        Report.MsgLevel = eLevel.Report
        Report.Msg = Message
    End Function

    ''' <summary>
    ''' Report for Taskmanager: E.g. "Resultvalue: 123"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Report(ByVal Item As String, ByVal Value As [Enum]) As sThreadInfo
        Report = sThreadInfo.SetDefault(String.Empty)
        Report.MsgLevel = eLevel.Report
        Report.Msg = Item & ": " & VelreFen.BELLERIX.ComponentModel.EnumDesciptionConverter.GetEnumDescription(Value)
    End Function

    ''' <summary>
    ''' Report for Taskmanager: E.g. "Resultvalue: 123"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Report(ByVal Item As String, ByVal Value As String) As sThreadInfo
        Report = sThreadInfo.SetDefault(String.Empty)
        Report.MsgLevel = eLevel.Report
        Report.Msg = Item & ": " & Value
    End Function

    Public Function HasErrors() As Boolean
        ' NotSet counts as no errors, so only messages that set MyErrors to True return True.
        Select Case MyErrors
            Case eTriState.False, eTriState.NotSet
                Return False
            Case eTriState.True
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Gets the sThreadInfo object from an passed object, e.g. ByRef Sender As Object
    ''' </summary>
    ''' <param name="Argument"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Get_sThreadInfo(ByRef Argument As Object) As sThreadInfo
        ' Only an exact boxed sThreadInfo is unboxed. Nothing or any other type gives the
        ' sThreadInfo.Nothing value instead of a cast failure.
        If IsNothing(Argument) Then Return sThreadInfo.Nothing
        If Argument.GetType IsNot GetType(sThreadInfo) Then Return sThreadInfo.Nothing
        Dim objStatus As Object = TryCast(Argument, Object)
        If objStatus Is Nothing Then Return Nothing
        Return DirectCast(objStatus, sThreadInfo)
    End Function

    ''' <summary>
    ''' Parts appear in this order: run state, error state, Msg, exception message, timing. They are
    ''' joined with ", " and prefixed with "Source: " when Source is set. Start("Sweep") gives
    ''' "Sweep: Running"; TimingInfo("Sweep", "Read", 12) gives "Sweep: Read, Time: 12 ms".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim RetValColl As New System.Collections.Generic.List(Of String)

        Select Case Running
            Case eTriState.True
                RetValColl.Add("Running")
            Case eTriState.False
                RetValColl.Add("Finished")
        End Select


        Select Case Errors
            Case eTriState.True
                RetValColl.Add("FAILED")
            Case eTriState.False
                RetValColl.Add("OK")
        End Select

        If Not IsNothing(Msg) AndAlso Msg.Length > 0 Then
            RetValColl.Add(Msg)
        End If

        If Not IsNothing(ex) Then
            RetValColl.Add(ex.Message)
        End If

        If TimingValue <> TimingInvalid Then
            RetValColl.Add("Time: " & TimingValue.ToString.Trim & " ms")
        End If

        If Not String.IsNullOrEmpty(Source) Then
            ' Join here is the Visual Basic Strings.Join on a String array.
            Return Source & ": " & Join(RetValColl.ToArray, ", ")
        Else
            Return Join(RetValColl.ToArray, ", ")
        End If

    End Function

    ''' <summary>
    ''' Every factory starts here, so all fields have defined values, including TimingInvalid and a
    ''' fresh timestamp.
    ''' </summary>
    Private Shared Function SetDefault(ByVal Source As String) As sThreadInfo
        SetDefault.ObjectIsEmpty = False
        ' Time records when the message was created, not when it is shown.
        SetDefault.MyTime = Now()
        SetDefault.MySource = Source
        SetDefault.MsgLevel = eLevel.Message
        SetDefault.MsgBox = False
        SetDefault.MyRunning = eTriState.NotSet
        SetDefault.MyErrors = eTriState.NotSet
        SetDefault.Msg = String.Empty
        SetDefault.ex = Nothing
        SetDefault.TimingValue = TimingInvalid
    End Function
End Structure

End Namespace
