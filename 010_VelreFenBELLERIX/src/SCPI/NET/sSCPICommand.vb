Imports System.Collections.Generic
Imports VelreFen.BELLERIX.ComponentModel
Imports VelreFen.BELLERIX.StringOp

Namespace SCPI.NET
''' <summary> Represents a SCPI-Command as a structure </summary>
<System.CLSCompliant(True)> Public Structure sSCPICommand

    ''' <summary> A list of nodes in the command tree </summary>
    Public Nodes As List(Of Byte())

    ''' <summary>
    ''' a (probably empty) list of parameters for the actual command Node
    ''' </summary>
    Public Parameter As List(Of Byte)

    ''' <summary>
    ''' ASCII encoding: characters outside 7-bit ASCII become '?' when encoding, and bytes above 127
    ''' decode to '?'.
    ''' </summary>
    Private Shared ByteToString As System.Text.Encoding = System.Text.Encoding.ASCII

    ''' <summary> Returns the Boolean Value as Byte() </summary>
    Public Shared Function GetBytesToSend(ByRef Value As Boolean) As Byte()
        ' Booleans go out as "1" or "0". GetParameterBoolean accepts 1, TRUE, ON and YES on the
        ' way back.
        Dim KeyValue As String
        If Value Then
            KeyValue = "1"
        Else
            KeyValue = "0"
        End If
        Return GetBytesToSend(KeyValue)
    End Function

    ''' <summary> The Parameter list as string </summary>
    Public ReadOnly Property ParameterString() As String
        Get
            If IsNothing(Parameter) Then
                Return String.Empty
            Else
                Return GetTextFromBytes(Parameter.ToArray)
            End If
        End Get
    End Property

    ''' <summary> Returns the Parameter to send as Integer as Byte() </summary>
    Public Shared Function GetBytesToSend(ByRef Value As Integer) As Byte()
        ' The Integer is widened to Long before formatting.
        Return GetBytesToSend(ValToString.SCPINum(CLng(Value)))
    End Function

    ''' <summary> Returns the Parameter to send as Double as Byte() </summary>
    Public Shared Function GetBytesToSend(ByRef Value As Double) As Byte()
        Return GetBytesToSend(ValToString.SCPINum(Value))
    End Function

    ''' <summary> Returns the Parameter to send as String as Byte() </summary>
    Public Shared Function GetBytesToSend(ByRef Value As String) As Byte()
        Return ByteToString.GetBytes(Value)
    End Function

    ''' <summary> Returns the Parameter to send as Enum as Byte() </summary>
    Public Function GetBytesToSend(ByVal Value As System.Enum) As Byte()
        ' A query whose parameter is LIST (any case) answers with every SCPI value of the enum,
        ' joined by ";". Otherwise only the value passed in is sent.
        If Me.IsQuery And (Not IsNothing(ParameterString)) AndAlso (ParameterString.ToUpper = "LIST") Then
            Return GetBytesToSend(Join(EnumSCPIConverter.AllSCPIValues(Value.GetType), ";"))
        Else
            Return GetBytesToSend(EnumSCPIConverter.GetSCPIFromEnum(Value))
        End If
    End Function

    ''' <summary> Returns the text of a byte array </summary>
    Public Shared Function GetTextFromBytes(ByVal Value As Byte()) As String
        Return ByteToString.GetString(Value)
    End Function

    ''' <summary> Creates an new Command Object </summary>
    Public Shared Function EmptyCommand() As sSCPICommand
        'create structure holding all relevant informations
        Dim retValue As sSCPICommand

        'create empty list
        retValue.Nodes = New List(Of Byte())
        ' Parameter stays Nothing. ParameterString and GetParameterString treat that as an empty
        ' string.
        Return retValue
    End Function

    ''' <summary> Creates a Copy of the Node-List except the last Item </summary>
    Public Function Inherited() As sSCPICommand
        'create empty command
        Dim Value As sSCPICommand = Nothing
        ' Assigning Nothing to a structure resets every field to its default.
        Value.Nodes = New List(Of Byte())

        'check if command is empty
        If Not IsNothing(Me.Nodes) Then

            'copy all nodes except last item
            If Nodes.Count > 1 Then
                ' The node arrays are added by reference, so the copy and this command share the
                ' same Byte() instances. A command with one node or none gives an empty node list.
                For Idx As Integer = 0 To Nodes.Count - 2
                    Value.Nodes.Add(Nodes(Idx))
                Next
            End If

        End If

        'clear parameter
        Value.Parameter = Nothing

        'return new copied value
        Return Value
    End Function

    ''' <summary> Adds a new SCPI-Noded </summary>
    Public Sub AddNode(ByRef Element As List(Of Byte))
        'if Command is nothing then create new List
        If IsNothing(Nodes) Then Nodes = New List(Of Byte())

        'add new element
        Nodes.Add(Element.ToArray)

        'create new list
        Element = New List(Of Byte)
    End Sub

    ''' <summary> Retrieves the SCPI-Node Text as String </summary>
    Public Function GetRawNodeText(ByVal idx As Integer) As String

        If IsNothing(Nodes) Then Return String.Empty
        ' An index past the end gives an empty string, which ends the loops in IsCommand.
        If idx > Nodes.Count - 1 Then Return String.Empty
        'return raw-node text
        Return ByteToString.GetString(Nodes(idx)).ToUpper()

    End Function

    ''' <summary> Retrieves the SCPI-Node Text as String </summary>
    Public Function GetNodeText(ByVal Idx As Integer) As String
        ' GetRawNodeText already upper-cases the text, so matching against it is only
        ' case-insensitive if the keys are upper case too.
        Dim rv As String = GetRawNodeText(Idx)
        If String.IsNullOrEmpty(rv) Then Return rv
        'if item is last item, then remove "?"
        If Idx = Nodes.Count - 1 Then
            ' Only the last node loses a trailing '?'. A '?' inside an earlier node is kept.
            If rv.EndsWith("?") Then
                Return rv.Substring(0, rv.Length - 1)
            Else
                Return rv
            End If
        End If
        Return rv
    End Function


    ''' <summary> Sets the Parameter list </summary>

    Public Sub SetParameter(ByRef Element As Byte())
        ' The List constructor copies the bytes, so later changes to Element do not reach
        ' Parameter.
        Me.Parameter = New List(Of Byte)(Element)
    End Sub

    ''' <summary> Reads the requested Parameter from List </summary>
    Public Function GetParameterString() As String
        'if array is nothing then return string
        If IsNothing(Parameter) Then Return String.Empty
        If Parameter.Count = 0 Then Return String.Empty
        Return ByteToString.GetString(Parameter.ToArray)
    End Function

    ''' <summary> Reads the requested Parameter from List </summary>
    Public Function GetParameterBoolean() As Boolean
        ' Trimmed and upper-cased before the comparison. Empty or any other text gives False.
        Select Case GetParameterString.Trim().ToUpper()
            Case "1", "TRUE", "ON", "YES"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary> Reads the requested Parameter from List </summary>
    Public Function GetParameterInteger() As Integer
        Return StringToVal.ToInteger(GetParameterString)
    End Function

    ''' <summary> Reads the requested Parameter from List </summary>
    Public Function GetParameterDouble() As Double
        Return StringToVal.ToDouble(GetParameterString)
    End Function

    ''' <summary> Reads the requested Parameter from List </summary>
    Public Function GetParameterDouble(ByVal Unit As String) As Double
        Return StringToVal.ToDouble(GetParameterString, Unit)
    End Function

    ''' <summary> Reads the requested Parameter from List </summary>
    Public Function GetParameterEnum(Of T)(ByVal Value As T) As T
        If Value.GetType().IsEnum Then
            ' Value is used only for its type, so any member of the enum can be passed in.
            Return EnumSCPIConverter.GetEnumFromSCPI(Value.GetType, GetParameterString)
        Else
            ' A non-enum T returns the default value of T.
            Return Nothing
        End If
    End Function


    ''' <summary> Indicates wether Command-Node is a query or not </summary>
    Public ReadOnly Property IsQuery(ByVal NodeTree As String) As Boolean
        Get
            ' Needs both a prefix match on the node tree and a trailing '?' on the last node.
            If IsCommand(NodeTree) AndAlso Me.IsQuery Then Return True
            Return False
        End Get
    End Property

    ''' <summary> Indicates wether Command-Node is a Set Command or not </summary>
    Public ReadOnly Property IsSet(ByVal NodeTree As String) As Boolean
        Get
            ' A prefix match with no trailing '?' counts as a set command.
            If IsCommand(NodeTree) AndAlso (Not IsQuery) Then Return True
            Return False
        End Get
    End Property

    ''' <summary> Indicates wether the kommandos NodeTree starts with the NodeString </summary>
    Public Function IsCommand(ByVal NodeTree As String) As Boolean
        'call real function
        Return IsCommand(NodeTree, False, String.Empty)
    End Function

    ''' <summary> Indicates wether the kommandos NodeTree starts with the NodeString and  </summary>
    Public Function IsCommand(ByVal NodeTree As String, _
                              ByRef RemainingPart As String) As Boolean
        'call real function
        Return IsCommand(NodeTree, True, RemainingPart)
    End Function

    ''' <summary> Indicates wether the kommandos NodeTree starts with the NodeString </summary>
    Private Function IsCommand(ByVal NodeTree As String, _
                               ByVal GetRemainingPart As Boolean, _
                               ByRef RemainingPart As String) As Boolean

        'so far so good
        Dim Idx As Integer = 0

        'create a key-tree to serach in
        Dim KeyTree() As String = Split(NodeTree, ":")

        'we check all nodes
        Do

            'create current node as string
            Dim StrNode As String = GetNodeText(Idx)

            'check for contains
            If String.IsNullOrEmpty(StrNode) Then Return False

            'check if node starts with
            If Not StrNode.StartsWith(KeyTree(Idx)) Then Return False

            'if we matched all values then we return true ...
            If Idx = KeyTree.GetUpperBound(0) Then Exit Do

            'else we check the next one ...
            Idx += 1

        Loop

        'set remainingPartValue if requested 
        If GetRemainingPart Then

            'tree-part
            Dim StrNode As String
            ' The remaining nodes are taken raw: upper-cased, and with any '?' on the last node
            ' still in place. For example, nodes SENS, FREQ, CENT with parameter "1E9" and
            ' NodeTree "SENS" give "FREQ:CENT 1E9". An empty node array ends the collection early.
            Dim RemainingParts As New List(Of String)

            'add current index by one to get the other elements
            Idx += 1

            'run through all
            Do

                'get current element
                StrNode = GetRawNodeText(Idx)

                'if we have found empty element then exit
                If String.IsNullOrEmpty(StrNode) Then Exit Do

                'else add elements
                RemainingParts.Add(StrNode)

                'increase element
                Idx += 1

            Loop While Not String.IsNullOrEmpty(StrNode)

            'set remaining part
            RemainingPart = Join(RemainingParts.ToArray, ":")

            'set parameter
            If (Not String.IsNullOrEmpty(Me.ParameterString)) Then
                RemainingPart = RemainingPart & " " & Me.ParameterString
            End If

        End If

        'if all keys are contained we are ok ...
        Return True

    End Function

    ''' <summary> Returns the name of the command (concatinated nodes) </summary>
    Public ReadOnly Property FullCommand() As String
        Get
            'create empty string
            Dim retValue As String = String.Empty

            'create empty list
            Dim nodeList As New List(Of String)

            ' Unlike the other members, this needs Nodes to be set (see EmptyCommand). Node text
            ' is joined here as stored: not upper-cased, and with the '?' kept.
            For Idx As Integer = 0 To Nodes.Count - 1
                nodeList.Add(ByteToString.GetString(Nodes(Idx)))
            Next

            'join node-list and add to return-value
            retValue &= Join(nodeList.ToArray, ":")

            'if parameter-list not nothing
            If (Not String.IsNullOrEmpty(GetParameterString)) Then
                ' The parameter is separated from the node path by one space, so the result reads
                ' like a command line.
                retValue = retValue & " " & Me.GetParameterString
            End If

            Return retValue
        End Get
    End Property

    ''' <summary> Indicates wether the Object represents a Query or not </summary>
    Public ReadOnly Property IsQuery() As Boolean
        Get
            'if list is nothing then no query ...
            If IsNothing(Me.Nodes) Then Return False

            'if element count is zero then not query ...
            If Nodes.Count = 0 Then Return False

            'if last element is an Empty Array then no query
            If Nodes(Nodes.Count - 1).Length = 0 Then Return False

            'if last element is not ? the not a query ...
            If Nodes(Nodes.Count - 1)(Nodes(Nodes.Count - 1).Length - 1) <> Asc("?") Then Return False

            'otherwise it is a query ...
            Return True

        End Get
    End Property

    ''' <summary> Indicates wether the Object stores a SCPI Command or not </summary>
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            'if list is nothing then return true
            If IsNothing(Nodes) Then Return True

            'if list is empty then return truw
            If Nodes.Count = 0 Then Return True

            'otherwise return false ... 
            Return False
        End Get

    End Property

End Structure
End Namespace
