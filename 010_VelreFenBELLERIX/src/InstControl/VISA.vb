' Declares entry points into VISA32.DLL for instrument sessions, read and write, attributes,
' resource search, GPIB bus control, events and locking, and adds a helper that classifies status
' codes. Following VISA, a caller first opens the default resource manager with viOpenDefaultRM.
' Its handle goes to viOpen, viFindRsrc or viParseRsrc, the returned instrument handle is used for
' I/O, and each session ends with viClose. Most functions return an eVI_ERROR status that the
' caller checks with IsVISAError.
Imports System

Namespace InstControl
  Friend Class VISA

#Region "Fassade"

    ''' <summary>
    ''' Only negative statuses count as errors. Zero and positive completion or warning codes return
    ''' False, so warnings pass as success. The ByRef argument is only read.
    ''' </summary>
    Public Shared Function IsVISAError(ByRef VI_STATUS As Integer) As Boolean
      If (VI_STATUS < 0) Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Same rule for the enum-typed status: the underlying value is compared with zero.
    ''' </summary>
    Public Shared Function IsVISAError(ByRef VI_STATUS As eVI_ERROR) As Boolean
      If (VI_STATUS < 0) Then
        Return True
      Else
        Return False
      End If
    End Function

#End Region

#Region " Code aus NationalInstruments VB32.bas"

    ' VISA COMPLETION AND ERROR CODES 
    ' There are three kinds of codes returned by VISA functions -
    ' (1) completion codes -- returned on successful operations,
    ' (2) error codes -- mean an operation was unsuccessful, and
    ' (3) warning codes -- returned on successful operations, and
    '                   yet they raise a concern to the program.

    'viOpenDefaultRM
    Friend Declare Function viOpenDefaultRM Lib "VISA32.DLL" (ByRef rsrcManagerHandle As Integer) As eVI_ERROR

    'viOpen
    Friend Declare Function viOpen Lib "VISA32.DLL" (ByVal rsrcManagerHandle As Integer, ByVal instrumentDescriptor As String, ByVal accessMode As eVI_AccessMode, ByVal timeout As Integer, ByRef instrumentHandle As Integer) As eVI_ERROR

    'viClose
    Friend Declare Function viClose Lib "VISA32.DLL" (ByVal objectHandle As Integer) As eVI_ERROR

    'viGetAttribute
    Friend Declare Function viGetAttribute Lib "VISA32.DLL" (ByVal objectHandle As Integer, ByVal attributeName As eVI_ATTR, ByRef attributeValue As Integer) As eVI_ERROR

    'viSetAttribute
    Friend Declare Function viSetAttribute Lib "VISA32.DLL" (ByVal objectHandle As Integer, ByVal attributeName As eVI_ATTR, ByVal attributeValue As Integer) As eVI_ERROR

    ''' <summary>
    ''' The interface type and number of the parsed descriptor come back through the two ByRef Short
    ''' arguments.
    ''' </summary>
    Friend Declare Function viParseRsrc Lib "VISA32.DLL" (ByVal rsrcManagerHandle As Integer, ByVal desc As String, ByRef intfType As Short, ByRef intfNum As Short) As eVI_ERROR

    'viStatusDesc
    Friend Declare Function viStatusDesc Lib "VISA32.DLL" (ByVal vi As Integer, ByVal status As Integer, ByVal desc As String) As eVI_ERROR

    ''' <summary>
    ''' The last three strings are output buffers filled by the DLL, so the caller must preallocate
    ''' them with enough room for VISA resource names.
    ''' </summary>
    Friend Declare Function viParseRsrcEx Lib "VISA32.DLL" (ByVal sesn As Integer, ByVal desc As String, ByRef intfType As Short, ByRef intfNum As Short, ByVal rsrcClass As String, ByVal expandedUnaliasedName As String, ByVal aliasIfExists As String) As eVI_ERROR

    'viRead
    Friend Declare Function viRead Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal Buffer As String, ByVal Count As Integer, ByRef returnCount As Integer) As eVI_ERROR
    'Vorsicht Overload :
    Friend Declare Function viRead Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal Buffer As System.IntPtr, ByVal Count As Integer, ByRef returnCount As Integer) As eVI_ERROR

    ''' <summary>
    ''' Reads through the session's formatted I/O buffer instead of directly from the device. The
    ''' count and string handling are the same as viRead.
    ''' </summary>
    Friend Declare Function viBufRead Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal Buffer As String, ByVal Count As Integer, ByRef returnCount As Integer) As eVI_ERROR

    ''' <summary>
    ''' Stores up to Count received bytes in the named file instead of a memory buffer. returnCount
    ''' reports how many were transferred.
    ''' </summary>
    Friend Declare Function viReadToFile Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal FileName As String, ByVal Count As Integer, ByRef returnCount As Integer) As eVI_ERROR

    'viWrite
    Friend Declare Function viWrite Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal Buffer As String, ByVal Count As Integer, ByRef returnCount As Integer) As eVI_ERROR
    ''' <summary>
    ''' The byte-array overload sends binary data with no string conversion. Count must not exceed
    ''' the array length.
    ''' </summary>
    Friend Declare Function viWrite Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal Buffer() As Byte, ByVal Count As Integer, ByRef returnCount As Integer) As eVI_ERROR
    ''' <summary>
    ''' Sends up to Count bytes taken from the named file. returnCount reports how many went out.
    ''' </summary>
    Friend Declare Function viWriteFromFile Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal FileName As String, ByVal Count As Integer, ByRef returnCount As Integer) As eVI_ERROR

    ' VISA bus-specific definitions

    'viReadSTB
    Friend Declare Function viReadSTB Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByRef statusByte As Short) As eVI_ERROR

    'viClear
    Friend Declare Function viClear Lib "VISA32.DLL" (ByVal instrumentHandle As Integer) As eVI_ERROR

    ''' <summary>
    ''' The first argument is a resource manager session despite its name. On success, vi receives a
    ''' find-list handle, retCount the number of matches, and desc the first matching descriptor.
    ''' </summary>
    Friend Declare Function viFindRsrc Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal Expr As String, ByRef vi As Integer, ByRef retCount As Integer, ByVal desc As String) As eVI_ERROR

    ''' <summary>
    ''' Called with the find-list handle from viFindRsrc to fill desc with each further match in
    ''' turn. That handle is released with viClose.
    ''' </summary>
    Friend Declare Function viFindNext Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal desc As String) As eVI_ERROR

    ''' <summary>
    ''' Mode selects how the GPIB remote-enable line is driven for the session.
    ''' </summary>
    Friend Declare Function viGpibControlREN Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal Mode As Short) As eVI_ERROR

    ''' <summary>
    ''' Pulses interface clear on a GPIB interface session, resetting the bus.
    ''' </summary>
    Friend Declare Function viGpibSendIFC Lib "VISA32.DLL" (ByVal Handle As Integer) As eVI_ERROR

    ' VISA EVENT FUNCTIONS
    Friend Declare Function viEnableEvent Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal eventType As eVI_EVENT, ByVal mechanism As eVI_EventMechanism, ByVal context As Integer) As Integer

    ''' <summary>
    ''' Unlike most declarations here, it returns a plain Integer, which the Integer overload of
    ''' IsVISAError can check.
    ''' </summary>
    Friend Declare Function viDisableEvent Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal eventType As eVI_EVENT, ByVal mechanism As eVI_EventMechanism) As Integer

    'VI Event handler
    Friend Delegate Function ViEventHandler(ByVal instrumentHandle As Integer, ByVal EventType As eVI_EVENT, ByVal Context As Integer, ByVal UserHandle As Integer) As Integer

    ''' <summary>
    ''' The delegate is called from native code. The managed program must keep a reference to it for
    ''' as long as it is installed, or the garbage collector may free it while VISA still calls it.
    ''' </summary>
    Friend Declare Function viInstallHandler Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal inEventType As eVI_EVENT, ByVal inHandler As ViEventHandler, ByVal inUserHandle As Integer) As Integer

    ''' <summary>
    ''' Pass the same event type, delegate and user handle given to viInstallHandler.
    ''' </summary>
    Friend Declare Function viUninstallHandler Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal inEventType As eVI_EVENT, ByVal inHandler As ViEventHandler, ByVal inUserHandle As Integer) As Integer

    'VI Locking Functions
    Friend Declare Function viLock Lib "VISA32.DLL" (ByVal instrumentHandle As Integer, ByVal lockType As eVI_AccessMode, ByVal timeout As Integer, ByVal requestedKey As String, ByVal accessKey As String) As eVI_ERROR

    ''' <summary>
    ''' Releases a lock that viLock took on the session.
    ''' </summary>
    Friend Declare Function viUnlock Lib "VISA32.DLL" (ByVal Handle As Integer) As eVI_ERROR
#End Region

  End Class
End Namespace
