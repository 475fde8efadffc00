Option Strict On
Option Explicit On
Imports System.Xml.Serialization
Imports VelreFen.BELLERIX.Utility

Namespace Debugging
''' <summary>
''' This class implements a basic remote log functionality. Each log entry is serialized to XML and transmitted
''' to a corresponding log sink located within the local PC.
''' </summary>
''' <remarks></remarks>
Public Class cRemoteLog

    'A basic enumeration
    Public Enum eCategory
        [StepInAndOut] = 0
        [Message] = 1
        [SCPIError] = 2
        [VISALog] = 3
        [MeasResult] = 4
    End Enum
    Public Enum eMsgType
        [Debug] = 0
        [Info] = 1
        [Warning] = 2
        [Error] = 3
        [Fatal] = 4
    End Enum
    ''' <summary>
    ''' XmlSerializer writes the public fields, and byte arrays appear as base64 text. The meaning
    ''' of BoolFlag depends on Category.
    ''' </summary>
    <Serializable()> Public Structure sLogAtom
        Public Category As eCategory
        Public MsgType As eMsgType
        Public BoolFlag As Boolean
        Public TextContent As String
        Public Inputs As Byte()
        Public Outputs As Byte()
        Public Sub New(ByVal Category As eCategory, ByVal MsgType As eMsgType, ByVal TextContent As String)
            Me.New()
            Me.Category = Category
            Me.MsgType = MsgType
            Me.TextContent = TextContent
        End Sub
    End Structure

    'The physical connection
    Private LogConnector As New System.Net.Sockets.TcpClient
    Private LogStream As System.Net.Sockets.NetworkStream

    'We use the .NET XML de-/serialization for the communication
    Private AtomSender As New XmlSerializer(GetType(sLogAtom))
#Region "Events"

    'Connection established event
    Public Event Connected()

    'Connection closed event
    Public Event Disconnected()
#End Region

#Region "Properties"
    'The port to connect to
    Private MyPort As Integer = 4711
    ''' <summary>
    ''' Only affects later connection attempts, because the constructor has already tried the
    ''' default 4711.
    ''' </summary>
    Public Property Port() As Integer
        Get
            Return MyPort
        End Get
        Set(ByVal value As Integer)
            MyPort = value
        End Set
    End Property
#End Region

    Public Function MainInProgress() As Boolean
    End Function

    Public Sub EnterStep(ByVal Message As String)
        Dim NewAtom As New sLogAtom(eCategory.StepInAndOut, eMsgType.Debug, Message)
        ' True marks entering a step. LeaveStep sends the matching False atom with PASS or FAIL as
        ' text.
        NewAtom.BoolFlag = True
        Me.SendData(NewAtom)
    End Sub

    Public Sub LeaveStep(ByVal Passed As Boolean)
        Dim NewAtom As New sLogAtom(eCategory.StepInAndOut, eMsgType.Debug, CStr(IIf(Passed, "PASS", "FAIL")))
        NewAtom.BoolFlag = False
        Me.SendData(NewAtom)
    End Sub
    Public Sub Message(ByVal Type As eMsgType, ByVal Content As String)
        Dim NewAtom As New sLogAtom(eCategory.Message, Type, Content)
        Me.SendData(NewAtom)
    End Sub
    Public Sub SCPIError(ByVal Instrument As String, ByVal Command As String, ByVal Errors() As String)
        Dim NewAtom As New sLogAtom(eCategory.SCPIError, eMsgType.Error, Instrument)
        Dim ErrorList As New Hashtable()
        'Put into hashtable
        ErrorList.Add("Command", Command)
        Dim Idx As Integer
        For Idx = 0 To Errors.GetUpperBound(0)
            ErrorList.Add(Idx, Errors(Idx))
        Next
        NewAtom.Outputs = SerializerServices.SerializeHashTable(ErrorList)
        Me.SendData(NewAtom)
    End Sub
    Public Sub VISACallStart(ByVal Name As String, ByVal Inputs As Hashtable)
        Dim NewAtom As New sLogAtom
        NewAtom.Category = eCategory.VISALog
        NewAtom.TextContent = Name
        ' For VISA atoms False marks the call start with Inputs, and True marks the finish with
        ' Outputs. This is the opposite sense to the step atoms. MsgType stays at its default,
        ' Debug.
        NewAtom.BoolFlag = False
        NewAtom.Inputs = SerializerServices.SerializeHashTable(Inputs)
        Me.SendData(NewAtom)
    End Sub
    Public Sub VISACallFinished(ByVal Name As String, ByVal Outputs As Hashtable)
        Dim NewAtom As New sLogAtom
        NewAtom.Category = eCategory.VISALog
        NewAtom.TextContent = Name
        NewAtom.BoolFlag = True
        NewAtom.Outputs = SerializerServices.SerializeHashTable(Outputs)
        Me.SendData(NewAtom)
    End Sub
    Public Sub MeasurementValue(ByVal Name As String, ByVal Params() As String, ByVal ParamValues() As Double, ByVal Value As Double, ByVal ValueUnit As String)

    End Sub
    Public Sub MeasurementValue(ByVal Name As String, ByVal Value As Double, ByVal ValueUnit As String)
        Dim NewAtom As New sLogAtom
        NewAtom.Category = eCategory.MeasResult
        NewAtom.TextContent = Name
        Dim Vals As New Hashtable
        ' The measurement reaches the sink only through the serialized Outputs, under the keys
        ' "Value" and "ValueUnit".
        Call Vals.Add("Value", Value)
        Call Vals.Add("ValueUnit", ValueUnit)
        NewAtom.Outputs = SerializerServices.SerializeHashTable(Vals)
        Me.SendData(NewAtom)
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Connection failures are swallowed here, so the object can be used without a running sink.
    ''' SendData tries to connect again on later sends.
    ''' </summary>
    Public Sub New()
        Call StartConnection()
    End Sub

    'Start a new connection to the log sink
    Private Function StartConnection() As Boolean
        If Not LogConnector.Connected Then
            Try
                ' Disconnected is raised even when no connection existed before, so every
                ' Connected is preceded by a Disconnected.
                Call StopConnection()
                ' A client that has been connected once cannot connect again, so each attempt
                ' takes a new one.
                LogConnector.Close()
                LogConnector = New System.Net.Sockets.TcpClient
                LogConnector.Connect("localhost", Port)
                LogStream = LogConnector.GetStream
                RaiseEvent Connected()
            Catch ex As Exception
            End Try
        End If
    End Function
    Private Function StopConnection() As Boolean
        Try
            ' LogStream is Nothing before the first connection, and the resulting exception is
            ' swallowed.
            LogStream.Flush()
        Catch ex As Exception
        End Try
        RaiseEvent Disconnected()
    End Function
    'We send an XML data element based upon the .NET XML serialization
    Private Function SendData(ByVal Data As sLogAtom) As Boolean
        If Not IsNothing(Data) Then 'Trap illegal data
            'If connection is not ready, go to start
            If IsNothing(LogStream) Then
                Call StartConnection()
            End If
            If IsNothing(LogStream) = False Then 'And again trap illegal cases
                If LogStream.CanWrite = True Then 'If the transmission is alive, do it
                    Try
                        'Serialize
                        AtomSender.Serialize(LogStream, Data)
                        LogStream.Flush()
                    Catch ex As System.IO.IOException
                        ' On a transport error the atom is dropped, not resent. Only the
                        ' connection is renewed for the next send.
                        Call StopConnection()
                        Call StartConnection()
                    Catch ex As System.Net.Sockets.SocketException
                        Call StopConnection()
                        Call StartConnection()
                    Catch ex As Exception
                    End Try
                Else 'If connection is not alive, start it
                    ' The atom is dropped here as well. Only the connection attempt is made.
                    Call StartConnection()
                End If
            End If
        End If
    End Function

#End Region

End Class
End Namespace
