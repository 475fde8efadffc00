' Captures one VISA call event, at either its entry or its completion, with a local timestamp, the
' function, its status and its arguments, and turns it into log text. ShortMessage keeps only
' instrument traffic as an arrow plus the Buffer argument, while VerboseMessage prints the
' function and every argument. Neither constructor sets InstrumentID, so it stays Nothing until a
' caller assigns the field.
Namespace InstControl

    Public Structure sVISADebugElement
        Public TimeStamp As DateTime
        Public InstrumentID As String
        Public VISAFunction As eVISAFunction
        Public Status As eVI_ERROR
        Public Moment As eVISACallMoment
        Public Arguments As Hashtable

        ''' <summary>
        ''' Records the event with VI_SUCCESS as its status.
        ''' </summary>
        Public Sub New(ByVal VISAFunction As eVISAFunction, ByVal Moment As eVISACallMoment, ByVal Arguments As Hashtable)
            Me.New(VISAFunction, Moment, Arguments, eVI_ERROR.VI_SUCCESS)
        End Sub
        Public Sub New(ByVal VISAFunction As eVISAFunction, ByVal Moment As eVISACallMoment, ByVal Arguments As Hashtable, ByVal Status As eVI_ERROR)
            Me.TimeStamp = Now
            Me.VISAFunction = VISAFunction
            Me.Moment = Moment
            Me.Arguments = Arguments
            Me.Status = Status
        End Sub
        Public Function ShortMessage() As String
            Return ShortMessage(False)
        End Function
        ''' <summary>
        ''' Returns the data leaving and entering the intrument only.
        ''' Any other source returns Nothing.
        ''' Format: ->Command
        ''' </summary>
        ''' <returns>Nothing if not applicable</returns>
        ''' <remarks></remarks>
        Public Function ShortMessage(ByVal AddTimeAndAdr As Boolean) As String
            Dim ReducedData As Boolean = False
            If Moment = eVISACallMoment.CallEntry And VISAFunction = eVISAFunction.Write Then ReducedData = True
            If Moment = eVISACallMoment.CallComplete And VISAFunction = eVISAFunction.Read Then ReducedData = True

            If Not ReducedData Then Return Nothing
            Dim TimeAndAdr As String = String.Empty
            ' The "hh" format is the 12-hour clock with no AM/PM marker, so 14:05:01 appears as
            ' 02:05:01.
            If AddTimeAndAdr Then TimeAndAdr = Format(TimeStamp, "hh:mm:ss.fff") & ":" & Me.InstrumentID
            If Moment = eVISACallMoment.CallEntry Then TimeAndAdr &= "-> " Else TimeAndAdr &= "<- "
            ' A Buffer value of "*IDN?" on a write entry gives "-> *IDN?" when no time is
            ' requested; Arguments must not be Nothing here.
            If Moment = eVISACallMoment.CallEntry And VISAFunction = eVISAFunction.Write Then TimeAndAdr &= Arguments.Item("Buffer")
            If Moment = eVISACallMoment.CallComplete And VISAFunction = eVISAFunction.Read Then TimeAndAdr &= Arguments.Item("Buffer")
            Return TimeAndAdr
        End Function

        Public Function VerboseMessage() As String
            Dim s As String
            s = Format(TimeStamp, "hh:mm:ss.fff") & ":" & Me.InstrumentID
            If Moment = eVISACallMoment.CallEntry Then s &= "-> " Else s &= "<- "
            s &= System.Enum.GetName(GetType(eVISAFunction), VISAFunction)
            If Not IsNothing(Arguments) Then
                Dim argListStr As New List(Of String)
                s &= "("
                Dim key As Object
                ' Hashtable keys come in hash order, not insertion order, so the argument order
                ' can differ between entries.
                For Each key In Arguments.Keys
                    argListStr.Add(key.ToString & "=" & Arguments.Item(key))
                Next
                s &= Join(argListStr.ToArray, ",") & ")"
            End If
            Return s
        End Function

    End Structure
End Namespace
