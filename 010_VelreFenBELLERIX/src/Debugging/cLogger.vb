' Collects log records in an in-memory queue and notifies listeners as each accepted record is
' added. Append builds an sLoggingInfo from a source, level, description and optional type and
' count. It keeps the record only when its level is at least FirstLogLevel, and then enqueues it
' and raises NewLogElement. The nested structures wrap the level and source enumerations with
' display names and with matching value and name lists. The logger removes records only in Clear,
' and QueryAll hands out the queue itself rather than a copy.
Namespace Debugging
Public Class cLogger
#Region "Nested Types"
    'Firstly define enumerations that are important for the logging
    Public Structure seDebugMessageLevel
        ''' <summary>
        ''' The numeric order is the severity order used by the comparison in Append, from Unknown
        ''' (-1) up to Fatal (5).
        ''' </summary>
        Public Enum eDebugMessageLevel
            [Unknown] = -1
            [Trace] = 0
            [Debug] = 1
            [Info] = 2
            [Warning] = 3
            [Error] = 4
            [Fatal] = 5
        End Enum
        ''' <summary>
        ''' Read by the instance ToString; a new structure starts at 0, which is Trace, not Unknown.
        ''' </summary>
        Public Value As eDebugMessageLevel
        Public Function ToString() As String
            ' Delegates to the shared overload, so both give the same names.
            Return seDebugMessageLevel.ToString(Me.Value)
        End Function
        Public Shared Function ToString(ByVal Value As eDebugMessageLevel) As String
            Select Case Value
                Case eDebugMessageLevel.Debug
                    Return "Debug"
                Case eDebugMessageLevel.Fatal
                    Return "Fatal"
                Case eDebugMessageLevel.Info
                    Return "Info"
                Case eDebugMessageLevel.Unknown
                    Return "Unknown"
                Case eDebugMessageLevel.Warning
                    Return "Warning"
                Case eDebugMessageLevel.Trace
                    Return "Trace"
                Case eDebugMessageLevel.Error
                    Return "Error"
                Case Else
                    ' Reached only for numbers that are not declared members, such as a value cast
                    ' from an integer.
                    Return String.Empty
            End Select
        End Function
        Public Shared Function ValueList() As Long()
            ' Holds Trace through Error only, leaving out Unknown and Fatal; StringList gives the
            ' names in the same order, so one index selects the same level in both.
            ValueList = New Long() {eDebugMessageLevel.Trace, _
                                    eDebugMessageLevel.Debug, _
                                    eDebugMessageLevel.Info, _
                                    eDebugMessageLevel.Warning, _
                                    eDebugMessageLevel.Error}
        End Function
        Public Shared Function StringList() As String()
            StringList = New String() {seDebugMessageLevel.ToString(eDebugMessageLevel.Trace), _
                 seDebugMessageLevel.ToString(eDebugMessageLevel.Debug), _
                seDebugMessageLevel.ToString(eDebugMessageLevel.Info), _
                 seDebugMessageLevel.ToString(eDebugMessageLevel.Warning), _
                  seDebugMessageLevel.ToString(eDebugMessageLevel.Error)}
        End Function
    End Structure
    'Declare an error source structure that shall be used
    Public Structure seErrorSource
        Public Enum eErrorSource
            [Unknown] = 0
            [Generic] = 1
            [SaveRecall] = 2
            [InstrumentLink] = 3
            [IQSampler] = 4
            [DSP] = 5
            [DataConversion] = 6
        End Enum
        ''' <summary>
        ''' A new structure starts at 0, which is Unknown.
        ''' </summary>
        Public Value As eErrorSource
        Public Sub FromString(ByVal Text As String)
            ' In this comparison both an empty string and Nothing count as empty, so either one
            ' leaves Value unchanged.
            If Text <> String.Empty Then
                Me.Value = seErrorSource.ToVal(Text)
            End If
        End Sub
        Public Shared Function ToVal(ByVal Text As String) As eErrorSource
            ' Matching ignores case and uses the display names from ToString, so 'save and recall'
            ' yields SaveRecall, while the enum name 'SaveRecall' matches nothing. Text that
            ' matches no name falls out of the Select, and the function returns the enum default
            ' 0, which is Unknown.
            Select Case UCase(Text)
                Case UCase(seErrorSource.ToString(eErrorSource.Unknown)) : Return eErrorSource.Unknown
                Case UCase(seErrorSource.ToString(eErrorSource.Generic)) : Return eErrorSource.Generic
                Case UCase(seErrorSource.ToString(eErrorSource.SaveRecall)) : Return eErrorSource.SaveRecall
                Case UCase(seErrorSource.ToString(eErrorSource.InstrumentLink)) : Return eErrorSource.InstrumentLink
                Case UCase(seErrorSource.ToString(eErrorSource.IQSampler)) : Return eErrorSource.IQSampler
                Case UCase(seErrorSource.ToString(eErrorSource.DSP)) : Return eErrorSource.DSP
                Case UCase(seErrorSource.ToString(eErrorSource.DataConversion)) : Return eErrorSource.DataConversion
            End Select
        End Function
        Public Function ToString() As String
            Return seErrorSource.ToString(Me.Value)
        End Function
        ''' <summary>
        ''' These names are also the keys that ToVal accepts, so changing one changes what ToVal
        ''' parses.
        ''' </summary>
        Public Shared Function ToString(ByVal Value As eErrorSource) As String
            Select Case Value
                Case eErrorSource.Unknown : Return "Unknown"
                Case eErrorSource.Generic : Return "Generic"
                Case eErrorSource.SaveRecall : Return "Save and Recall"
                Case eErrorSource.InstrumentLink : Return "Instrument Link"
                Case eErrorSource.IQSampler : Return "IQ Sampler"
                Case eErrorSource.DSP : Return "DSP"
                Case eErrorSource.DataConversion : Return "Data Conversion"
                Case Else : Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' Unlike the level list, this one covers every source, in the same order as StringList.
        ''' </summary>
        Public Shared Function ValueList() As Long()
            ValueList = New Long() _
            {eErrorSource.Unknown, _
             eErrorSource.Generic, _
             eErrorSource.SaveRecall, _
             eErrorSource.InstrumentLink, _
             eErrorSource.IQSampler, _
             eErrorSource.DSP, _
             eErrorSource.DataConversion}
        End Function
        Public Shared Function StringList() As String()
            StringList = New String() _
            {seErrorSource.ToString(eErrorSource.Unknown), _
             seErrorSource.ToString(eErrorSource.Generic), _
             seErrorSource.ToString(eErrorSource.SaveRecall), _
             seErrorSource.ToString(eErrorSource.InstrumentLink), _
             seErrorSource.ToString(eErrorSource.IQSampler), _
             seErrorSource.ToString(eErrorSource.DSP), _
             seErrorSource.ToString(eErrorSource.DataConversion)}
        End Function
    End Structure

    'Define next the basic data structure used to log information
    Public Enum eDebugMessageType
        ''' <summary>
        ''' The type selects how sLoggingInfo.ToString renders the numeric part.
        ''' </summary>
        [Standard] = 0
        [Memory] = 1
        [Timing] = 2
    End Enum
    Public Structure sLoggingInfo
        Public DateTime As Date 'Time of the logging
        Public Level As seDebugMessageLevel.eDebugMessageLevel 'Level
        Public Type As eDebugMessageType 'Type of the message
        Public Source As seErrorSource.eErrorSource 'Error source
        ''' <summary>
        ''' Used by the Memory and Timing output; the Double constructor overload sets it to 0.
        ''' </summary>
        Public NumericLong As Long 'Numeric information to be logged
        ''' <summary>
        ''' NaN marks the lack of a floating-point value; the Long constructor overload sets NaN.
        ''' </summary>
        Public NumericDouble As Double 'Numeric information to be logged
        Public Description As String 'Description
        Public Sub New(ByVal Description As String)
            ' Defaults to the Generic source and Info level; the Double.NaN argument picks the
            ' Double overload, so NumericLong is 0.
            Me.New(seErrorSource.eErrorSource.Generic, seDebugMessageLevel.eDebugMessageLevel.Info, Description, eDebugMessageType.Standard, Double.NaN)
        End Sub
        Public Sub New(ByVal Source As seErrorSource.eErrorSource, _
                       ByVal Level As seDebugMessageLevel.eDebugMessageLevel, _
                       ByVal Description As String)
            Me.New(Source, Level, Description, eDebugMessageType.Standard, Double.NaN)
        End Sub
        Public Sub New(ByVal Source As seErrorSource.eErrorSource, _
                       ByVal Level As seDebugMessageLevel.eDebugMessageLevel, _
                      ByVal Description As String, _
                      ByVal Type As eDebugMessageType, _
                      ByVal Val As Long)
            ' Me.New() starts from all-zero fields; the record is stamped with the local time when
            ' it is built, not when it is queued.
            Me.New()
            Me.DateTime = Now
            Me.Source = Source
            Me.Level = Level
            Me.Description = Description
            Me.Type = Type
            Me.NumericLong = Val
            Me.NumericDouble = Double.NaN
        End Sub
        Public Sub New(ByVal Source As seErrorSource.eErrorSource, _
                        ByVal Level As seDebugMessageLevel.eDebugMessageLevel, _
                       ByVal Description As String, _
                       ByVal Type As eDebugMessageType, _
                       ByVal Val As Double)
            Me.New()
            Me.DateTime = Now
            Me.Source = Source
            Me.Level = Level
            Me.Description = Description
            Me.Type = Type
            Me.NumericLong = 0
            Me.NumericDouble = Val
        End Sub
        ''' <summary>
        ''' Only NumericLong is shown, so a record built with the Double overload shows 0 in the
        ''' Memory and Timing forms.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Me.Type
                Case eDebugMessageType.Memory
                    ' Integer division by 1024 truncates; for example, NumericLong 5000 gives
                    ' 'Description: 4 kByte'.
                    Return Description & ": " & Format(Me.NumericLong \ 1024, "0") & " kByte"
                Case eDebugMessageType.Timing
                    ' There is no space after the colon here, unlike the memory case; for example,
                    ' Description 'Load' with 1500 gives 'Load:1500 ms'.
                    Return Description & ":" & Me.NumericLong.ToString() & " ms"
                Case Else
                    Return Description
            End Select
        End Function
    End Structure
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised synchronously after the record is queued, so handlers run on the caller's thread
    ''' before Append returns.
    ''' </summary>
    Public Event NewLogElement(ByVal Element As sLoggingInfo)
#End Region

#Region "Methods"
    Public Sub Append(ByVal Source As seErrorSource.eErrorSource, ByVal Level As seDebugMessageLevel.eDebugMessageLevel, _
                      ByVal Description As String, _
                      Optional ByVal Type As eDebugMessageType = eDebugMessageType.Standard, _
                      Optional ByVal NumLong As Long = 0)
        ' The record is built, with its time stamp, before the level check and always through the
        ' Long constructor, so NumericDouble is NaN.
        Dim Info As sLoggingInfo = New sLoggingInfo(Source, Level, Description, Type, NumLong)
        ' For example, with FirstLogLevel at Warning (3), Error (4) is kept while Info (2) is
        ' dropped with neither queuing nor event. With the default Fatal, only Fatal records pass.
        If Level >= Me.FirstLogLevel Then
            'Point to the descriptor string
            DebugQueue.Enqueue(Info)
            RaiseEvent NewLogElement(Info)
        End If
    End Sub
    Public Function QueryAll() As Queue(Of sLoggingInfo)
        ' Returns the internal queue, not a copy, so a caller that dequeues from it or clears it
        ' changes the logger's contents and QueueLength.
        QueryAll = Me.DebugQueue
    End Function
    Public Sub Clear()
        ' Removes the queued records only; FirstLogLevel and the event handlers stay as they are.
        Me.DebugQueue.Clear()
    End Sub
#End Region

#Region "Variables and Properties"
    'Define based upon which level a log shall be done
    Private DebugQueue As New Queue(Of sLoggingInfo)
    Private Structure stIntProps
        Public FirstLogLevel As seDebugMessageLevel.eDebugMessageLevel
    End Structure
    Private IntProp As stIntProps
    Public Property FirstLogLevel() As seDebugMessageLevel.eDebugMessageLevel
        Get
            Return Me.IntProp.FirstLogLevel
        End Get
        Set(ByVal Value As seDebugMessageLevel.eDebugMessageLevel)
            Me.IntProp.FirstLogLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' Counts what is queued now, including changes made through the queue returned by QueryAll.
    ''' </summary>
    Public ReadOnly Property QueueLength() As Integer
        Get
            Return Me.DebugQueue.Count
        End Get
    End Property
#End Region

    Public Sub New()
        ' Starts by accepting Fatal records only; lower FirstLogLevel to record less severe
        ' levels.
        Me.FirstLogLevel = seDebugMessageLevel.eDebugMessageLevel.Fatal
    End Sub
End Class
End Namespace
