' Sends short debug texts as single UDP datagrams to a sink whose host and port come from a
' registry string of the form host:port. The SendMessage overloads read that string on every call,
' format their arguments into one text and pass both to SendMessageToEndPoint. That method splits
' the string, stores the parsed address and port in the shared fields, and hands them to
' SendMessageToFinalEndPoint. SendMessageToConfiguredEndPoint reuses whatever address and port
' were stored last, so its target depends on earlier calls or on the public properties. Parsing
' and sending errors are caught and dropped.
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports VelreFen.BELLERIX.StringOp

Namespace Debugging
''' <summary>
''' The UDP debug adapter implements a mechanism for sending debug information to an UDP sink program running either on the local PC or
''' on a specified remote PC. The sink host is specified in the registry of the instrument using the following entry:
''' HKEY_LOCAL_MACHINE\SOFTWARE\Rohde&amp;Schwarz\UDPDebugger as string.
''' Using this key, a local or remote host for debugging may be switched on or off.
''' </summary>
''' <remarks></remarks>
Public Class UDPDebugAdapter
    Private Shared RegKeyName As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Rohde&Schwarz"
    Private Shared RegKeyValue As String = "UDPDebugger"
    ''' <summary>
    ''' Shared by all callers; Nothing means no sink is set, which makes
    ''' SendMessageToConfiguredEndPoint do nothing.
    ''' </summary>
    Private Shared BroadcastAddress As System.Net.IPAddress = Nothing
    Private Shared MyDebuggerPort As Integer = 11000
    Public Shared Property DebuggerAddress() As String
        Get
            If IsNothing(UDPDebugAdapter.BroadcastAddress) Then Return String.Empty
            Return UDPDebugAdapter.BroadcastAddress.ToString()
        End Get
        Set(ByVal value As String)
            ' Empty or unparsable text clears the address instead of raising, so the getter then
            ' returns String.Empty.
            If String.IsNullOrEmpty(value) Then UDPDebugAdapter.BroadcastAddress = Nothing : Exit Property
            Try
                UDPDebugAdapter.BroadcastAddress = System.Net.IPAddress.Parse(value)
            Catch ex As Exception
                UDPDebugAdapter.BroadcastAddress = Nothing
            End Try
        End Set
    End Property
    Public Shared Property DebuggerPort() As Integer
        Get
            Return UDPDebugAdapter.MyDebuggerPort
        End Get
        Set(ByVal value As Integer)
            UDPDebugAdapter.MyDebuggerPort = value
        End Set
    End Property
    Private Shared Function GetDefaultRegEntry() As String
        Try
            ' Read on every send, so changing the registry value redirects or disables output
            ' while the program runs; a missing value yields Nothing, which SendMessageToEndPoint
            ' treats as off.
            Return CStr(Registry.GetValue(RegKeyName, RegKeyValue, Nothing))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Shared Sub SendMessage(ByVal Description As String, ByVal value As Single)
        Call UDPDebugAdapter.SendMessageToEndPoint(GetDefaultRegEntry(), Description + ":" + value.ToString.Trim)
    End Sub
    Public Shared Sub SendMessage(ByVal Description As String, ByVal value() As Single)
        Call UDPDebugAdapter.SendMessageToEndPoint(GetDefaultRegEntry(), Description + ":" + ValToString.Join(value, ";"))
    End Sub

    Public Shared Sub SendMessage(ByVal Text As String)
        UDPDebugAdapter.SendMessageToEndPoint(GetDefaultRegEntry(), Text)
    End Sub
    Public Shared Sub SendMessageToEndPoint(ByVal EndPoint As String, ByVal Text As String)
        If IsNothing(EndPoint) Then Exit Sub
        If EndPoint.Length = 0 Then Exit Sub
        Try
            ' The first colon splits host from port; with no colon, or one at index 0, nothing is
            ' sent and the stored address and port are reset to none and 11000.
            Dim Idx As Integer = EndPoint.IndexOf(":")
            If Idx > 0 Then
                UDPDebugAdapter.DebuggerAddress = EndPoint.Substring(0, Idx)
                UDPDebugAdapter.DebuggerPort = CInt(EndPoint.Substring(Idx + 1))
                ' The host passes through the DebuggerAddress setter first; if it does not parse,
                ' the getter returns an empty string, Parse throws here and the Catch drops the
                ' message. A non-numeric port makes CInt throw before this line, with the same
                ' effect.
                SendMessageToFinalEndPoint(System.Net.IPAddress.Parse(UDPDebugAdapter.DebuggerAddress), UDPDebugAdapter.DebuggerPort, Text)
            Else
                UDPDebugAdapter.DebuggerAddress = Nothing
                UDPDebugAdapter.DebuggerPort = 11000
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub SendMessageToConfiguredEndPoint(ByVal Text As String)
        ' Uses the address and port left by the last SendMessageToEndPoint call or set through the
        ' properties.
        If Not IsNothing(UDPDebugAdapter.BroadcastAddress) Then SendMessageToFinalEndPoint(UDPDebugAdapter.BroadcastAddress, UDPDebugAdapter.DebuggerPort, Text)
    End Sub
    Private Shared Sub SendMessageToFinalEndPoint(ByVal Address As System.Net.IPAddress, ByVal Port As Integer, ByVal Text As String)
        Try
            ' A new socket is made for each message and closed by Using right after the single
            ' SendTo, so no state is kept between messages.
            Using s As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                Dim data As Byte()
                ' ASCII encoding turns every character outside that range into '?'.
                data = System.Text.Encoding.ASCII.GetBytes(Text)

                ' Defines the target end point of the debug sink
                Dim iep As System.Net.IPEndPoint = New System.Net.IPEndPoint(Address, Port)

                Call s.SendTo(data, iep)
            End Using
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
