Imports VelreFen.ViCom
Namespace InstControl
'''<summary>
''' This class can be used as a 1:1 replacement for the VISA class.
''' It adds additional event handling capabilities and keeps track of the
''' errors counted by the object.
''' Additionally one can set a global debug mode here, so that every call using
''' the LocalDebugMode parameter set to the default value (which is assigned to
''' GlobalDebugMode at the start of the program) will be logged with the debug 
''' information set for the class.
''' </summary>
''' <remarks>see documentation for the VISA class delivered with ViCom .Net library for details</remarks>
Friend Class cVISACaller

#Region "Properties"
#Region "Public Events"
    ''' <summary>
    ''' Event signature of the VISA call eventhandler
    ''' </summary>
    ''' <param name="LogAtom">Log information about the VISA call</param>
    Public Delegate Sub VISACallEventHandler(ByVal LogAtom As sVISADebugElement)
    ''' <summary>
    ''' Event raised for every VISA call made by the object
    ''' </summary>
    Public Event VISACall As VISACallEventHandler

    ''' <summary>
    ''' Event signature of the VISA Error eventhandler
    ''' </summary>
    ''' <param name="Command">string containing the description of the VISA error</param>
    Public Delegate Sub VISAErrorEventHandler(ByVal Command As sVISADebugElement)
    ''' <summary>
    ''' Event for VISA errors.
    ''' </summary>
    Public Event VISAError As VISAErrorEventHandler
#End Region

#Region "Private fields & constants"
    ''' <summary>
    ''' This limit applies only in Short debug mode. It is the number of characters of a string
    ''' buffer, or the element limit handed to VectorToString for arrays, that is logged before
    ''' truncation.
    ''' </summary>
    Private Const ShortLogLength As Integer = 400
    ''' <summary>
    ''' This is read by every overload that omits LocalDebugMode. The constructor sets it to Off.
    ''' </summary>
    Private MyGlobalDebugMode As eVI_DebugMode
    ''' <summary>
    ''' This is raised by one on each call whose status VISA.IsVISAError reports as an error. It is
    ''' set back to zero only by ErrorCountReset.
    ''' </summary>
    Private MyErrorCount As Integer
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Sets the GlobalDebugMode to control the format of the Hashtables containing debugging information
    ''' </summary>
    ''' <value>Gets or sets the GlobalDebugMode</value>
    ''' <returns>GlobalDebugMode</returns>
    ''' <remarks>this property is defined at the class level and normally used together with the default value of 
    ''' the parameter LocalDebugMode!</remarks>
    Public Property GlobalDebugMode() As eVI_DebugMode
        Get
            ' Overloads without a LocalDebugMode parameter pass this value on at the moment of
            ' each call.
            Return Me.MyGlobalDebugMode
        End Get
        Set(ByVal Value As eVI_DebugMode)
            ' The new mode is used by every later call made through an overload without a
            ' LocalDebugMode parameter. Calls already running keep the mode they started with.
            Me.MyGlobalDebugMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts the errors
    ''' </summary>
    ''' <value>every error that occurs during a VISA call is counted by this property</value>
    ''' <returns>current error count</returns>
    Public ReadOnly Property ErrorCount() As Integer
        Get
            ' This is a running total since construction or the last ErrorCountReset, not the
            ' result of the most recent call.
            Return Me.MyErrorCount
        End Get
    End Property
#End Region

#End Region

#Region "Public methods"
    ''' <summary>
    ''' Resets the current error count
    ''' </summary>
    Public Sub ErrorCountReset()
        ' Only the counter is cleared. The debug mode and any event handlers are left as they are.
        Me.MyErrorCount = 0
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' initializes some properties
    ''' </summary>
    Sub New()
        ' Logging starts disabled. Every overload that takes no LocalDebugMode reads
        ' GlobalDebugMode at call time, so changing it affects only later calls.
        Me.GlobalDebugMode = eVI_DebugMode.Off
        ' The counter starts at zero through the same path that callers use to reset it.
        Me.ErrorCountReset()
    End Sub
#End Region

#Region "VISA interfaces"
    ''' <summary>
    ''' Opens a VISA Session to the default resource manager (VISA) software.  This session serves as the default resource managerand is needed to access all other resources on the system.
    ''' </summary>
    ''' <param name="rsrcManagerHandle">Unique logical identifier reference to a session</param>
    ''' <returns>possible error codes (listed below) 
    ''' <code>
    '''     VI_WARN_QUEUE_OVERFLOW - The session has queuing enabled and an incoming event fills the queue.
    ''' </code>
    ''' </returns>
    ''' <remarks>Calls viOpenDefaultRM function to open VISA session; sVISADebugElement contains logging information</remarks>
    Public Function OpenDefaultRM(ByRef rsrcManagerHandle As Int32) As eVI_ERROR
        ' GlobalDebugMode is read now, so a later change does not affect this call.
        Return Me.OpenDefaultRM(rsrcManagerHandle, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Opens a VISA Session to the default resource manager (VISA) software.  This session serves as the default resource manager (VISA) and is needed to access all other resources on the system. 
    ''' </summary>
    ''' <param name="rsrcManagerHandle">Unique logical identifier reference to a session</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below) 
    ''' <code>
    '''     VI_WARN_QUEUE_OVERFLOW - The session has queuing enabled and an incoming event fills the queue.
    ''' </code>
    ''' </returns>
    ''' <remarks>Calls viOpenDefaultRM function to open VISA session; sVISADebugElement contains logging information</remarks>
    Public Function OpenDefaultRM(ByRef rsrcManagerHandle As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        ' Both events are raised only when the debug mode is not Off. With logging off, no
        ' Hashtable is allocated and handlers receive nothing for this call.
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            ' The entry event carries an empty Hashtable here, because opening the default
            ' resource manager takes no input values.
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.OpenDefaultRM, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        ' When VISA is not installed the native call is skipped and VI_SUCCESS is returned, so
        ' rsrcManagerHandle keeps the value the caller passed in. Callers cannot tell a skipped
        ' call from a real success by the status alone.
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viOpenDefaultRM(rsrcManagerHandle)
        End If
        ' Only statuses that VISA.IsVISAError classifies as errors raise the count. The count is
        ' raised before the completion event, so a handler reading ErrorCount already sees this
        ' call's failure.
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' The handle is an output of the call, so it is recorded only in the completion event.
            DebugOut.Add("rsrcManagerHandle", rsrcManagerHandle)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.OpenDefaultRM, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Opens a session to the specified resource and returns a session. This function should be considered as the other VXI-11 clients.
    ''' </summary>
    ''' <param name="rsrcManagerHandle">Resource Manager session (should always be a valid session handle returned from 
    '''     <code>viOpenDefaultRM</code></param>
    ''' <param name="instrumentDescriptor">Unique symbolic name of a resource. VISA Resource Syntax and Examples for each interface (such 
    '''     as GPIB, ASRL, VXI, TCPIP, USB, etc.) can be found in the VISA Library Reference under VISA Resource.</param>
    ''' <param name="accessMode">Specifies the mode by which the resource is to be accessed. The possible access modes on this 
    '''     interface are:  
    '''     <list type="table">
    '''         <item>
    '''             <term>VI_NO_LOCK</term>
    '''             <description >Used to specify that the session should not aquire a lock for this session. This is the default.
    '''             </description>
    '''         </item>
    '''         <item>
    '''             <term>VI_EXCLUSIVE_LOCK</term>
    '''             <description >Used to specify that the session should try for 10 seconds to aquire an exclusive lock for this
    '''                 session. This is shorthand for using <code>viLock</code> to aquire an exclusive lock.  All other sessions
    '''                 to this resource will be unable to access the resource until the lock is released.
    '''             </description>
    '''         </item>
    '''         <item>
    '''             <term>VI_SHARED_LOCK</term>
    '''             <description >Used to specify that the session should try for 10 seconds to aquire a shared lock for this
    '''                 session. Other sessions may also aquire a shared lock.  Do not specify VI_LOAD_CONFIG because this
    '''                 operates on the interface of the session not the underlying device.
    '''             </description>
    '''         </item>
    '''         <item>
    '''             <term>VI_LOAD_CONFIG</term>
    '''             <description >Used to specify that the session should use the configuration for the resource that is named
    '''                 in the IVI Configuration Store. The IVI Configuration Store file is searched for a physical name that matches
    '''                 the logical VISA resource that is named by the indicated resource descriptor.  The properties of the physical
    '''                 device are then recalled. This is only available on systems that include the IVI Configuration store.
    '''             </description>
    '''         </item>
    ''' </list></param>
    ''' <param name="Timeout">Specifies the maximum time period (in milliseconds) that this session's I/O functions will wait
    '''     before returning a timeout error.  If this is 0, 0 milliseconds, then immediately return for a timeout.  The default 
    '''     value for the VISA Session is IMMEDIATE.  This can be changed via the VI_ATTR_TMO_VALUE Attribute.  Set this field 
    '''     to the value of the attribute to use this value as the default time-out value for this session.  Set this value to   
    '''     VI_TMO_INFINITE to enable infinite timeout.
    ''' </param>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session.</param>
    ''' <returns>
    '''<list type="table">
    '''    <listheader>
    '''       <term > completion status</term>
    '''        <description>Meaning</description>
    '''    </listheader>
    '''    <item>
    '''        <term > VI_SUCCESS</term>
    '''        <description>Session opened successfully.</description>
    '''    </item>
    '''    <item>
    '''        <term > VI_SUCCESS_DEV_NPRESENT</term>
    '''        <description>Session opened successfully, but the device at the specified address is not responding.</description>
    '''    </item>
    '''    <item>
    '''         <term >VI_WARN_CONFIG_NLOADED </term>
    '''        <description>The specified configuration either does not exist or could not be loaded; using VISA-specified defaults.</description>
    '''     </item>
    '''     <item>
    '''         <term > VI_ERROR_INV_RSRC_NAME</term>
    '''        <description>Invalid resource reference specified. Parsing error.</description>
    ''' </item>
    ''' <item>
    ''' <term > VI_ERROR_NSUP_ACC_MODE</term>
    ''' <description>The specified mode is not supported by this VISA implementation.</description>
    '''  </item>
    '''  <item>
    ''' <term > VI_ERROR_RSRC_LOCKED</term>
    ''' <description>Could not open the specified device with the given lock type because another session has the requested lock.</description>
    ''' </item>
    ''' <item>
    ''' <term > VI_ERROR_RSRC_NFOUND</term>
    ''' <description> Insufficient location information or the device or resource is not present in the system.</description>
    ''' </item>
    ''' </list>
    '''</returns>
    ''' <remarks>Calls viOpen function to open VISA session; sVISADebugElement contains logging information</remarks>
    Public Function Open(ByVal rsrcManagerHandle As Int32, ByVal instrumentDescriptor As String, _
    ByVal accessMode As eVI_AccessMode, ByVal Timeout As Int32, ByRef instrumentHandle As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode. The debug level is the only difference
        ' from the full overload.
        Return Me.Open(rsrcManagerHandle, instrumentDescriptor, accessMode, Timeout, instrumentHandle, Me.GlobalDebugMode)
    End Function
    ''' <summary>
    ''' Opens a session to the specified resource and returns a session. This function should be considered as the other VXI-11 clients.
    ''' </summary>
    ''' <param name="rsrcManagerHandle">Resource Manager session (should always be a valid session handle returned from   
    '''     <code>viOpenDefaultRM</code></param>
    ''' <param name="instrumentDescriptor">Unique symbolic name of a resource. VISA Resource Syntax and Examples for each interface (such 
    '''     as GPIB, ASRL, VXI, TCPIP, USB, etc.) can be found in the VISA Library Reference under VISA Resource.</param>
    ''' <param name="accessMode">Specifies the mode by which the resource is to be accessed. The possible access modes on this 
    '''     interface are:  
    '''     <list type="table">
    '''         <item>
    '''             <term>VI_NO_LOCK</term>
    '''             <description >Used to specify that the session should not aquire a lock for this session. This is the default.
    '''             </description>
    '''         </item>
    '''         <item>
    '''             <term>VI_EXCLUSIVE_LOCK</term>
    '''             <description >Used to specify that the session should try for 10 seconds to aquire an exclusive lock for this
    '''                 session. This is shorthand for using <code>viLock</code> to aquire an exclusive lock.  All other sessions
    '''                 to this resource will be unable to access the resource until the lock is released.
    '''             </description>
    '''         </item>
    '''         <item>
    '''             <term>VI_SHARED_LOCK</term>
    '''             <description >Used to specify that the session should try for 10 seconds to aquire a shared lock for this
    '''                 session. Other sessions may also aquire a shared lock.  Do not specify VI_LOAD_CONFIG because this
    '''                 operates on the interface of the session not the underlying device.
    '''             </description>
    '''         </item>
    '''         <item>
    '''             <term>VI_LOAD_CONFIG</term>
    '''             <description >Used to specify that the session should use the configuration for the resource that is named
    '''                 in the IVI Configuration Store. The IVI Configuration Store file is searched for a physical name that matches
    '''                 the logical VISA resource that is named by the indicated resource descriptor.  The properties of the physical
    '''                 device are then recalled. This is only available on systems that include the IVI Configuration store.
    '''             </description>
    '''         </item>
    ''' </list></param>
    ''' <param name="Timeout">Specifies the maximum time period (in milliseconds) that this session's I/O functions will wait
    '''     before returning a timeout error.  If this is 0, 0 milliseconds, then immediately return for a timeout.  The default 
    '''     value for the VISA Session is IMMEDIATE.  This can be changed via the VI_ATTR_TMO_VALUE Attribute.  Set this field    
    '''     to the value of the attribute to use this value as the default time-out value for this session.  Set this value to   
    '''     VI_TMO_INFINITE to enable infinite timeout.
    ''' </param>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session.</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>
    '''<list type="table">
    '''    <listheader>
    '''       <term > completion status</term>
    '''        <description>Meaning</description>
    '''    </listheader>
    '''    <item>
    '''        <term > VI_SUCCESS</term>
    '''        <description>Session opened successfully.</description>
    '''    </item>
    '''    <item>
    '''        <term > VI_SUCCESS_DEV_NPRESENT</term>
    '''        <description>Session opened successfully, but the device at the specified address is not responding.</description>
    '''    </item>
    '''    <item>
    '''         <term >VI_WARN_CONFIG_NLOADED </term>
    '''        <description>The specified configuration either does not exist or could not be loaded; using VISA-specified defaults.</description>
    '''     </item>
    '''     <item>
    '''         <term > VI_ERROR_INV_RSRC_NAME</term>
    '''        <description>Invalid resource reference specified. Parsing error.</description>
    ''' </item>
    ''' <item>
    ''' <term > VI_ERROR_NSUP_ACC_MODE</term>
    ''' <description>The specified mode is not supported by this VISA implementation.</description>
    '''  </item>
    '''  <item>
    ''' <term > VI_ERROR_RSRC_LOCKED</term>
    ''' <description>Could not open the specified device with the given lock type because another session has the requested lock.</description>
    ''' </item>
    ''' <item>
    ''' <term > VI_ERROR_RSRC_NFOUND</term>
    ''' <description> Insufficient location information or the device or resource is not present in the system.</description>
    ''' </item>
    ''' </list>
    '''</returns>
    Public Function Open(ByVal rsrcManagerHandle As Int32, ByVal instrumentDescriptor As String, _
    ByVal accessMode As eVI_AccessMode, ByVal Timeout As Int32, ByRef instrumentHandle As Int32, _
    ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        ' DebugIn and DebugOut are filled only when logging is on. The same test guards each use,
        ' so neither is read while still unset.
        Dim DebugIn, DebugOut As Hashtable
        ' Entry values are recorded before the native call, so the trace still shows what was
        ' requested if viOpen blocks, for example while waiting for a lock.
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("rsrcManagerHandle", rsrcManagerHandle)
            DebugIn.Add("instrumentDescriptor", instrumentDescriptor)
            DebugIn.Add("accessMode", accessMode)
            DebugIn.Add("Timeout", Timeout)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Open, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        ' With VISA absent, viOpen is not called and instrumentHandle is left unchanged, while the
        ' status still reports VI_SUCCESS.
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viOpen(rsrcManagerHandle, instrumentDescriptor, accessMode, Timeout, instrumentHandle)
        End If
        ' The error count is updated before the CallComplete event, so handlers reading ErrorCount
        ' see the current total.
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' instrumentHandle is an output and appears only at completion. When VISA is not
            ' installed it holds whatever the caller passed in.
            DebugOut.Add("instrumentHandle", instrumentHandle)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Open, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Closes the specified session, event, or find list.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session.</param>
    ''' <returns>
    ''' <list type="table">
    '''     <listheader>
    '''         <term > completion status</term>
    '''         <description>Meaning</description>
    '''     </listheader>
    '''     <item>
    '''         <term >VI_SUCCESS</term>
    '''         <description>Session closed successfully.</description>
    '''     </item>
    '''     <item>
    '''         <term > VI_ERROR_INV_OBJECT</term>
    '''         <description>The given session or object reference is invalid.</description>
    '''     </item>
    '''     </list>
    ''' </returns>
    ''' <remarks>Calls viClose function to close VISA session; sVISADebugElement contains logging information</remarks>
    Public Function Close(ByVal instrumentHandle As Int32) As eVI_ERROR
        ' This delegates with the current GlobalDebugMode.
        Return Me.Close(instrumentHandle, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Closes the specified session, event, or find list.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session.</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>
    ''' <list type="table">
    '''     <listheader>
    '''         <term > completion status</term>
    '''         <description>Meaning</description>
    '''     </listheader>
    '''     <item>
    '''         <term >VI_SUCCESS</term>
    '''         <description>Session closed successfully.</description>
    '''     </item>
    '''     <item>
    '''         <term > VI_ERROR_INV_OBJECT</term>
    '''         <description>The given session or object reference is invalid.</description>
    '''     </item>
    '''     </list>
    ''' </returns>
    ''' <remarks>Calls viClose function to close VISA session; sVISADebugElement contains logging information</remarks>
    Public Function Close(ByVal instrumentHandle As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            ' The handle is logged at entry because after a successful close it no longer refers
            ' to an open session.
            DebugIn.Add("instrumentHandle", instrumentHandle)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Close, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        ' Without VISA the session is not closed, yet VI_SUCCESS is returned.
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viClose(instrumentHandle)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Close, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region
    ''' <summary>
    ''' Clears a device
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session.</param>
    ''' <returns> completion status
    ''' <list type="table">
    '''         <item>
    '''             <term >Read returned data was less than the requested; the last byte read was            
    '''                 the END indicator.</term>
    '''             <description>VI_SUCCESS</description>
    '''         </item>
    '''         <item>
    '''             <term > Timeout expired before operation completed.</term>
    '''             <description >VI_ERROR_TMO</description>
    '''         </item>
    '''         <item>
    '''             <term >The given session or object reference is invalid.</term>
    '''             <description >VI_ERROR_INV_OBJECT</description>
    '''         </item>
    '''         <item>
    '''             <term > Could not perform clear for this session.        </term>
    '''             <description >VI_ERROR_SESN_NLOCKED</description>
    '''         </item>
    '''         <item>
    '''             <term >Could not perform clear because another session in this process has a shared lock.</term>
    '''             <description >VI_ERROR_RSRC_LOCKED</description>
    '''         </item>
    '''         <item>
    '''             <term >The device could not be cleared.</term>
    '''             <description >VI_ERROR_SESN_NLOCKED</description>
    '''         </item>
    ''' </list></returns>
    ''' <remarks>Clears the device associated with the specified session.</remarks>
    Public Function Clear(ByVal instrumentHandle As Int32) As eVI_ERROR
        ' This delegates with the current GlobalDebugMode.
        Return Me.Clear(instrumentHandle, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Clears a device
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session.</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns> completion status
    ''' <list type="table">
    '''         <item>
    '''             <term >Read returned data was less than the requested; the last byte read was            
    '''                 the END indicator.</term>
    '''             <description>VI_SUCCESS</description>
    '''         </item>
    '''         <item>
    '''             <term > Timeout expired before operation completed.</term>
    '''             <description >VI_ERROR_TMO</description>
    '''         </item>
    '''         <item>
    '''             <term >The given session or object reference is invalid.</term>
    '''             <description >VI_ERROR_INV_OBJECT</description>
    '''         </item>
    '''         <item>
    '''             <term > Could not perform clear for this session.        </term>
    '''             <description >VI_ERROR_SESN_NLOCKED</description>
    '''         </item>
    '''         <item>
    '''             <term >Could not perform clear because another session in this process has a shared lock.</term>
    '''             <description >VI_ERROR_RSRC_LOCKED</description>
    '''         </item>
    '''         <item>
    '''             <term >The device could not be cleared.</term>
    '''             <description >VI_ERROR_SESN_NLOCKED</description>
    '''         </item>
    ''' </list></returns>
    ''' <remarks>Clears the device associated with the specified session.</remarks>
    Public Function Clear(ByVal instrumentHandle As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Clear, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        ' When VISA is not installed the device is not cleared, but the result still reads
        ' VI_SUCCESS.
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viClear(instrumentHandle)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Clear, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Asynchronously writes data to the device or interface
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Contains the data to be written to the device</param>
    ''' <returns> possible return codes
    ''' <list type="table">
    '''     <item>
    '''         <term >Write completed successfully</term>
    '''         <description>VI_SUCCESS</description>
    '''     </item>
    '''     <item>
    '''         <term >The given session or object reference is invalid.</term>
    '''         <description>VI_ERROR_INV_OBJECT</description>
    '''     </item>
    '''     <item>
    '''         <term >Invalid address of buffer.</term>
    '''         <description>VI_ERROR_INV_SETUP</description>
    '''     </item>
    ''' </list></returns>
    ''' <remarks>this can only be the case for USB devices!</remarks>
    Public Function Write(ByVal instrumentHandle As Int32, ByVal Buffer As String) As eVI_ERROR
        Dim returnCount As Int32
        ' The string's character count is passed as Count, so the whole string is sent. If Buffer
        ' is Nothing, the Length access throws before any event is raised. The returnCount local
        ' exists only to satisfy the ByRef parameter and is discarded.
        Return Me.Write(instrumentHandle, Buffer, Buffer.Length, returnCount, Me.GlobalDebugMode)
    End Function
    ''' <summary>
    ''' Asynchronously writes data to the device or interface
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Contains the data to be written to the device</param>
    ''' <param name="Count">number of elements to be written (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns> possible return codes
    ''' <list type="table">
    '''     <item>
    '''         <term >Write completed successfully</term>
    '''         <description>VI_SUCCESS</description>
    '''     </item>
    '''     <item>
    '''         <term >The given session or object reference is invalid.</term>
    '''         <description>VI_ERROR_INV_OBJECT</description>
    '''     </item>
    '''     <item>
    '''         <term >Invalid address of buffer.</term>
    '''         <description>VI_ERROR_INV_SETUP</description>
    '''     </item>
    ''' </list></returns>
    Public Function Write(ByVal instrumentHandle As Int32, ByVal Buffer As String, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode. Count may be smaller than the string, in
        ' which case only the first Count bytes are requested.
        Return Me.Write(instrumentHandle, Buffer, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Asynchronously writes data to the device or interface
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Contains the data to be written to the device</param>
    ''' <param name="Count">number of elements to be written (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns> possible return codes
    ''' <list type="table">
    '''     <item>
    '''         <term >Write completed successfully</term>
    '''         <description>VI_SUCCESS</description>
    '''     </item>
    '''     <item>
    '''         <term >The specified session is not currently locked.</term>
    '''         <description>VI_ERROR_SESN_NLOCKED</description>
    '''     </item>
    '''     <item>
    '''         <term >Invalid object reference</term>
    '''         <description>VI_ERROR_INV_OBJECT</description>
    '''     </item>
    '''     <item>
    '''         <term >Could not perform the write operation.</term>
    '''         <description>VI_ERROR_IO</description>
    '''     </item>
    ''' </list></returns>
    Public Function Write(ByVal instrumentHandle As Int32, ByVal Buffer As String, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            ' In Short mode only the first ShortLogLength characters of the outgoing text are
            ' logged, together with the total length.
            DebugIn.Add("Buffer", Me.FormatBufferForLogging(Buffer, LocalDebugMode))
            DebugIn.Add("Count", Count)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Write, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        ' When VISA is absent nothing is sent, and returnCount keeps the caller's value.
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viWrite(instrumentHandle, Buffer, Count, returnCount)
        End If
        ' Counting happens before the completion event, so a handler that reads ErrorCount sees
        ' the result of this write included.
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("returnCount", returnCount)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Write, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

#Region "byte array overrides"
    ''' <summary>
    ''' Asynchronously writes data to the device or interface (byte array as buffer)
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Contains the data to be written to the device</param>
    ''' <param name="Count">number of elements to be written (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns> possible return codes
    ''' <list type="table">
    '''     <item>
    '''         <term >Write completed successfully</term>
    '''         <description>VI_SUCCESS</description>
    '''     </item>
    '''     <item>
    '''         <term >The given session or object reference is invalid.</term>
    '''         <description>VI_ERROR_INV_OBJECT</description>
    '''     </item>
    '''     <item>
    '''         <term >Invalid address of buffer.</term>
    '''         <description>VI_ERROR_INV_SETUP</description>
    '''     </item>
    ''' </list></returns>
    ''' <remarks>this can only be the case for USB devices!</remarks>
    Public Function Write(ByVal instrumentHandle As Int32, ByVal Buffer() As Byte, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' This forwards to the byte-array overload with the current GlobalDebugMode.
        Return Write(instrumentHandle, Buffer, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Asynchronously writes data to the device or interface (byte array as buffer)
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Contains the data to be written to the device</param>
    ''' <param name="Count">number of elements to be written (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns> possible return codes
    ''' <list type="table">
    '''     <item>
    '''         <term >Write completed successfully</term>
    '''         <description>VI_SUCCESS</description>
    '''     </item>
    '''     <item>
    '''         <term >The given session or object reference is invalid.</term>
    '''         <description>VI_ERROR_INV_OBJECT</description>
    '''     </item>
    '''     <item>
    '''         <term >Invalid address of buffer.</term>
    '''         <description>VI_ERROR_INV_SETUP</description>
    '''     </item>
    ''' </list></returns>
    Public Function Write(ByVal instrumentHandle As Int32, ByVal Buffer() As Byte, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            ' The outgoing bytes are logged as a comma-separated list of decimal values, truncated
            ' in Short mode.
            DebugIn.Add("Buffer", Me.FormatBufferForLogging(Buffer, LocalDebugMode))
            DebugIn.Add("Count", Count)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Write, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' Without VISA no bytes are sent, and returnCount is left as the caller passed it.
            returnValue = VISA.viWrite(instrumentHandle, Buffer, Count, returnCount)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("returnCount", returnCount)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Write, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Queries a device for a formatted message.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <returns> possible error (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' </code>
    ''' </returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer As String) As eVI_ERROR
        Dim returnCount As Int32
        ' The string's current length is used as the number of bytes to read, so the caller must
        ' preallocate Buffer to the wanted capacity. If Buffer is Nothing, the Length access
        ' throws before any event is raised. The returnCount local only exists to fill the ByRef
        ' parameter and is thrown away.
        Return Me.Read(instrumentHandle, Buffer, Buffer.Length, returnCount, Me.GlobalDebugMode)
    End Function
    ''' <summary>
    ''' Reads data from device or interface asynchronously.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer As String, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' Count is passed through unchanged, so the caller decides how much of Buffer the read may
        ' fill.
        Return Me.Read(instrumentHandle, Buffer, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Queries a device for a formatted message.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns> possible error (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' </code>
    ''' </returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer As String, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            ' Buffer is not logged at entry because its content is only meaningful once the read
            ' has completed.
            DebugIn.Add("Count", Count)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viRead(instrumentHandle, Buffer, Count, returnCount)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' Only the first returnCount characters are logged, so leftover content from the
            ' caller's preallocated string does not appear in the trace. When VISA is not
            ' installed, returnCount keeps whatever value the caller passed in. The Read overload
            ' that takes only a buffer passes 0, so an empty string is logged.
            DebugOut.Add("Buffer", Me.FormatBufferForLogging(Buffer.Substring(0, returnCount), LocalDebugMode))
            DebugOut.Add("returnCount", returnCount)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

#Region "array overrides with optional starting position"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (byte array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Byte, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' The read starts at element 0 of the array.
        Return Read(instrumentHandle, Buffer, 0, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (byte array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Byte, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        ' This is the same as the positioned overload with WritePosition 0.
        Return Read(instrumentHandle, Buffer, 0, Count, returnCount, LocalDebugMode)
    End Function

#End Region

    ''' <summary>
    ''' Reads data from device or interface asynchronously (float array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Single, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' This reads into the array starting at element 0.
        Return Read(instrumentHandle, Buffer, 0, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (float array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Single, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        ' WritePosition 0 is the only difference from the positioned overload.
        Return Read(instrumentHandle, Buffer, 0, Count, returnCount, LocalDebugMode)
    End Function
#End Region
    ''' <summary>
    ''' Reads data from device or interface asynchronously (float array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Single, ByVal WritePosition As Int32, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Read(instrumentHandle, Buffer, WritePosition, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (float array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Single, ByVal WritePosition As Int32, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            ' Only the handle and the requested count are logged before the call. WritePosition is
            ' not recorded.
            DebugIn.Add("Count", Count)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallEntry, DebugIn))
        End If
        'to have a floating point array passed to the function
        'input has to be a pinned address of a single value within the array
        Dim BufferHandle = System.Runtime.InteropServices.GCHandle.Alloc(Buffer, Runtime.InteropServices.GCHandleType.Pinned)
        Const TypeSizeInBytes As Integer = 4    'Single is a 4 byte type
        ' The read starts at the pinned array's start address plus WritePosition elements of 4
        ' bytes each. For example, WritePosition 10 gives an offset of 40 bytes, so the first
        ' value read lands in Buffer(10) and elements 0 to 9 keep their contents. The native read
        ' writes into this memory directly, so callers must keep WritePosition and Count inside
        ' the array. No bounds check is made here.
        Dim BufferPtr = New IntPtr(BufferHandle.AddrOfPinnedObject.ToInt64 + WritePosition * TypeSizeInBytes)
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' This overload of viRead receives a raw pointer, not the managed array, so the array
            ' must stay pinned until it returns.
            returnValue = VISA.viRead(instrumentHandle, BufferPtr, Count, returnCount)
        End If
        ' The error is counted before the pin is released and before the completion event is
        ' raised.
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        ' The pin is released only after viRead has returned, because the native code writes
        ' through BufferPtr until then. Once the handle is freed the garbage collector may move
        ' the array again, so BufferPtr must not be used after this line.
        BufferHandle.Free()
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' The whole array is logged, including elements before WritePosition and any elements
            ' this read did not fill, so the trace can show values left over from earlier reads.
            DebugOut.Add("Buffer", Me.FormatBufferForLogging(Buffer, LocalDebugMode))
            DebugOut.Add("returnCount", returnCount)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region


    ''' <summary>
    ''' Reads data from device or interface asynchronously (byte array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Byte, ByVal WritePosition As Int32, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Read(instrumentHandle, Buffer, WritePosition, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (byte array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Byte, ByVal WritePosition As Int32, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            DebugIn.Add("Count", Count)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallEntry, DebugIn))
        End If
        'to have a byte array passed to the function
        'input has to be a pinned address of a single value within the array
        Dim BufferHandle = System.Runtime.InteropServices.GCHandle.Alloc(Buffer, Runtime.InteropServices.GCHandleType.Pinned)
        Const TypeSizeInBytes As Integer = 1     'Byte is a 1 byte type
        ' The byte offset equals WritePosition because each element is 1 byte. For example,
        ' WritePosition 16 makes the read start at Buffer(16). Callers must keep WritePosition and
        ' Count inside the array, since the native read writes straight into the pinned memory.
        Dim BufferPtr = New IntPtr(BufferHandle.AddrOfPinnedObject.ToInt64 + WritePosition * TypeSizeInBytes)
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' The native read writes through BufferPtr into the pinned byte array, starting at
            ' element WritePosition.
            returnValue = VISA.viRead(instrumentHandle, BufferPtr, Count, returnCount)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        ' The pin must outlive the native call and no longer. After Free the array may be moved,
        ' and BufferPtr then no longer points into it.
        BufferHandle.Free()
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' The full array is logged, not just the returnCount bytes received, so bytes outside
            ' the part written by this read also appear in the trace.
            DebugOut.Add("Buffer", Me.FormatBufferForLogging(Buffer, LocalDebugMode))
            DebugOut.Add("returnCount", returnCount)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

#Region "double array overrides"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (double array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Double, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' The read starts at element 0 of the array.
        Return Read(instrumentHandle, Buffer, 0, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (double array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Double, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        ' This is the same as the positioned overload with WritePosition 0.
        Return Read(instrumentHandle, Buffer, 0, Count, returnCount, LocalDebugMode)
    End Function
#End Region

    ''' <summary>
    ''' Reads data from device or interface asynchronously (double array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Double, ByVal WritePosition As Int32, ByVal Count As Int32, ByRef returnCount As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Read(instrumentHandle, Buffer, WritePosition, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Reads data from device or interface asynchronously (double array as buffer).
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="Buffer">Designates the location at which data is stored</param>
    ''' <param name="Count">number of elements to be read (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT </code></returns>
    Public Function Read(ByVal instrumentHandle As Int32, ByRef Buffer() As Double, ByVal WritePosition As Int32, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            DebugIn.Add("Count", Count)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallEntry, DebugIn))
        End If
        'to have a double array passed to the function
        'input has to be a pinned address of a single value within the array
        Dim BufferHandle = System.Runtime.InteropServices.GCHandle.Alloc(Buffer, Runtime.InteropServices.GCHandleType.Pinned)
        Const TypeSizeInBytes As Integer = 8     'Double is an 8 byte type
        ' Each Double is 8 bytes, so WritePosition 10 starts the read 80 bytes past the array
        ' start, at Buffer(10). The caller must keep WritePosition and Count inside the array,
        ' because no check is made before the native write.
        Dim BufferPtr = New IntPtr(BufferHandle.AddrOfPinnedObject.ToInt64 + WritePosition * TypeSizeInBytes)
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' The Double array is reached only through BufferPtr, so the pin taken above must
            ' still be held at this point.
            returnValue = VISA.viRead(instrumentHandle, BufferPtr, Count, returnCount)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        ' The array is unpinned only once viRead has returned. After this line BufferPtr must not
        ' be used, because the garbage collector may relocate the array.
        BufferHandle.Free()
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' The whole array is logged regardless of WritePosition and returnCount.
            DebugOut.Add("Buffer", Me.FormatBufferForLogging(Buffer, LocalDebugMode))
            DebugOut.Add("returnCount", returnCount)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.Read, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region
#End Region
#End Region


    ''' <summary>
    ''' Reads data from a device or interface synchronously and writes it to a file
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="FileName">Name of file to which data will be written</param>
    ''' <param name="Count">number of elements to be written to the file (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <returns> possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_INV_SETUP
    ''' </code>
    ''' </returns>
    Public Function ReadToFile(ByVal instrumentHandle As Int32, ByVal FileName As String, ByVal Count As Int32, _
    ByRef returnCount As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.ReadToFile(instrumentHandle, FileName, Count, returnCount, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Reads data from a device or interface synchronously and writes it to a file
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="FileName">Name of file to which data will be written</param>
    ''' <param name="Count">number of elements to be written to the file (a number of bytes)</param>
    ''' <param name="returnCount">contains the number of elements actually transferred (a number of bytes)</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns> possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_INV_SETUP
    ''' </code>
    ''' </returns>
    Public Function ReadToFile(ByVal instrumentHandle As Int32, ByVal FileName As String, ByVal Count As Int32, _
    ByRef returnCount As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            ' The target file name is logged at entry so that the trace shows where the data was
            ' meant to go, even if the call fails.
            DebugIn.Add("FileName", FileName)
            DebugIn.Add("Count", Count)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.ReadToFile, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' Without VISA no file is written, returnCount is left unchanged, and the status is
            ' VI_SUCCESS.
            returnValue = VISA.viReadToFile(instrumentHandle, FileName, Count, returnCount)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' The received data goes to the file, not to memory, so only the transferred count and
            ' the status are logged.
            DebugOut.Add("returnCount", returnCount)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.ReadToFile, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Reads a status byte of the service request.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="statusByte">Service request status byte</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_OPER
    ''' VI_ERROR_INV_OBJECT
    ''' </code></returns>
    Public Function ReadSTB(ByVal instrumentHandle As Int32, ByRef statusByte As Int16) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.ReadSTB(instrumentHandle, statusByte, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    Public Function ReadSTB(ByVal instrumentHandle As Int32, ByRef statusByte As Int16, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.ReadSTB, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' When VISA is not installed statusByte keeps the caller's value while the status
            ' reports success.
            returnValue = VISA.viReadSTB(instrumentHandle, statusByte)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' The status byte is logged as the Int16 value received from the native call.
            DebugOut.Add("statusByte", statusByte)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.ReadSTB, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Retrieves the state of an attribute.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="attributeName">Resource attribute for which the state query is made (see the Attributes)</param>
    ''' <param name="attributeValue">The state of the queried attribute for a specified resource</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_ATTR
    ''' </code></returns>
    Public Function GetAttribute(ByVal instrumentHandle As Int32, ByVal attributeName As eVI_ATTR, ByRef attributeValue As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.GetAttribute(instrumentHandle, attributeName, attributeValue, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Retrieves the state of an attribute.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="attributeName">Resource attribute for which the state query is made (see the Attributes)</param>
    ''' <param name="attributeValue">The state of the queried attribute for a specified resource</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_ATTR
    ''' </code></returns>
    Public Function GetAttribute(ByVal instrumentHandle As Int32, ByVal attributeName As eVI_ATTR, _
    ByRef attributeValue As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            DebugIn.Add("attributeName", attributeName)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.GetAttribute, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' Without VISA, attributeValue is not written and keeps the caller's value.
            returnValue = VISA.viGetAttribute(instrumentHandle, attributeName, attributeValue)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' The attribute value is an output and is therefore logged only at completion.
            DebugOut.Add("attributeValue", attributeValue)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.GetAttribute, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region


    ''' <summary>
    ''' Sets the state of an attribute
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="attributeName">Attribute for which the state is to be modified (see the Attributes)</param>
    ''' <param name="attributeValue">The state of the attribute to be set for the specified object.</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_ATTR
    ''' </code></returns>
    Public Function SetAttribute(ByVal instrumentHandle As Int32, ByVal attributeName As eVI_ATTR, ByVal attributeValue As Boolean) As eVI_ERROR
        ' The Boolean is mapped onto the VISA boolean enumeration before forwarding.
        Dim AttributeStateValue As eVI_BOOLEAN
        ' True becomes VI_TRUE and False becomes VI_FALSE. No other value can occur.
        If attributeValue = True Then
            AttributeStateValue = eVI_BOOLEAN.VI_TRUE
        Else : AttributeStateValue = eVI_BOOLEAN.VI_FALSE
        End If
        ' This overload always uses the current GlobalDebugMode. No Boolean overload takes a
        ' LocalDebugMode.
        Return SetAttribute(instrumentHandle, attributeName, AttributeStateValue, Me.GlobalDebugMode)
    End Function
    ''' <summary>
    ''' Sets the state of an attribute
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="attributeName">Attribute for which the state is to be modified (see the Attributes)</param>
    ''' <param name="attributeValue">The state of the attribute to be set for the specified object.</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_ATTR
    ''' </code></returns>
    Public Function SetAttribute(ByVal instrumentHandle As Int32, ByVal attributeName As eVI_ATTR, ByVal attributeValue As eVI_BOOLEAN) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.SetAttribute(instrumentHandle, attributeName, attributeValue, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Sets the state of an attribute
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="attributeName">Attribute for which the state is to be modified (see the Attributes)</param>
    ''' <param name="attributeValue">The state of the attribute to be set for the specified object.</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_ATTR
    ''' </code></returns>
    Public Function SetAttribute(ByVal instrumentHandle As Int32, ByVal attributeName As eVI_ATTR, ByVal attributeValue As eVI_BOOLEAN, _
    ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            DebugIn.Add("attributeName", attributeName)
            ' The value being set is logged at entry. The completion event carries only the
            ' status, because no output is returned.
            DebugIn.Add("attributeValue", attributeValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.SetAttribute, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viSetAttribute(instrumentHandle, attributeName, attributeValue)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.SetAttribute, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Sets the state of an attribute.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="attributeName">Attribute for which the state is to be modified (see the Attributes)</param>
    ''' <param name="attributeValue">The state of the attribute to be set for the specified object.</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_ATTR
    ''' </code></returns>
    Public Function SetAttribute(ByVal instrumentHandle As Int32, ByVal attributeName As eVI_ATTR, ByVal attributeValue As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.SetAttribute(instrumentHandle, attributeName, attributeValue, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Sets the state of an attribute.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="attributeName">Attribute for which the state is to be modified (see the Attributes)</param>
    ''' <param name="attributeValue">The state of the attribute to be set for the specified object.</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error codes (listed below)
    ''' <code>
    '''     VI_ERROR_INV_OBJECT
    ''' VI_ERROR_NSUP_ATTR
    ''' </code></returns>
    Public Function SetAttribute(ByVal instrumentHandle As Int32, ByVal attributeName As eVI_ATTR, ByVal attributeValue As Int32, _
    ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            DebugIn.Add("attributeName", attributeName)
            ' The requested value is logged before the call, so a rejected setting still shows in
            ' the trace.
            DebugIn.Add("attributeValue", attributeValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.SetAttribute, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            If cVIF.VISAInstalled = True Then
                returnValue = VISA.viSetAttribute(instrumentHandle, attributeName, attributeValue)
            End If
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.SetAttribute, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' This operation returns the user-readable description of the status code passed to the operation.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session or the Resource Manager.</param>
    ''' <param name="status">Status code to interpret</param>
    ''' <param name="description">Allocation of a string for description, size must be at least 256 bytes</param>
    ''' <returns>possible error code
    ''' <code>
    ''' VI_ERROR_INV_OBJECT
    ''' </code></returns>
    Public Function StatusDesc(ByVal instrumentHandle As Int32, ByVal status As eVI_ATTR, ByRef description As String) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.StatusDesc(instrumentHandle, status, description, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' This operation returns the user-readable description of the status code passed to the operation.
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session or the Resource Manager.</param>
    ''' <param name="status">Status code to interpret</param>
    ''' <param name="description">Allocation of a string for description, size must be at least 256 bytes</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>possible error code
    ''' <code>
    ''' VI_ERROR_INV_OBJECT
    ''' </code></returns>
    Public Function StatusDesc(ByVal instrumentHandle As Int32, ByVal status As eVI_ATTR, ByRef description As String, _
    ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            ' The status code being described is logged at entry.
            DebugIn.Add("status", status)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            returnValue = VISA.viStatusDesc(instrumentHandle, status, description)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("description", description)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region


    ''' <summary>
    ''' Establishes access mode to the specified resource
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="lockType">Specifies the type of lock requested, either VI_EXCLUSIVE_LOCK or VI_SHARED_LOCK</param>
    ''' <param name="timeOut">Absolute time period (in milliseconds) that the resource waits for the unlock 
    '''     before returning an error, either from a previous or this call to viLock.
    '''     Use VI_TMO_IMMEDIATE for immediate return or VI_TMO_INFINITE to suspend operation until
    '''     the resource is unlocked.
    ''' </param>
    ''' <param name="requestedKey">This parameter is not used and should be VI_NULL when VI_EXCLUSIVE_LOCK is used. 
    '''     If VI_SHARED_LOCK is used, this parameter is used by the server to either return that it has been resolved to an 
    '''     exclusive lock (VI_NULL) or is shared amongst other specific VISA sessions. If not VI_NULL, 
    '''     this value should be supplied to viUnlock by one of the other sessions with which it is shared.</param>
    '''         <paramref>VI_NULL</paramref>accessKey - The access_key cannot be 
    ''' <param name="accessKey">This value must be passed to viUnlock to release the lock.</param>
    ''' <returns>returns a long integer number indicating a VISA error code
    ''' <code></code></returns>
    Public Function Lock(ByVal instrumentHandle As Int32, ByVal lockType As eVI_AccessMode, ByVal timeout As Int32, _
    ByVal requestedKey As String, ByRef accessKey As String) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.Lock(instrumentHandle, lockType, timeout, requestedKey, accessKey, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Establishes access mode to the specified resource
    ''' </summary>
    ''' <param name="instrumentHandle">Unique logical identifier reference to a session</param>
    ''' <param name="lockType">Specifies the type of lock requested, either VI_EXCLUSIVE_LOCK or VI_SHARED_LOCK</param>
    ''' <param name="TimeOut">Absolute time period (in milliseconds) that the resource waits for the unlock 
    '''     before returning an error, either from a previous or this call to viLock.
    '''     Use VI_TMO_IMMEDIATE for immediate return or VI_TMO_INFINITE to suspend operation until
    '''     the resource is unlocked.
    ''' </param>
    ''' <param name="requestedKey">This parameter is not used and should be VI_NULL when VI_EXCLUSIVE_LOCK is used. 
    '''     If VI_SHARED_LOCK is used, this parameter is used by the server to either return that it has been resolved to an 
    '''     exclusive lock (VI_NULL) or is shared amongst other specific VISA sessions. If not VI_NULL, 
    '''     this value should be supplied to viUnlock by one of the other sessions with which it is shared.</param>
    '''         <paramref>VI_NULL</paramref>accessKey - The access_key cannot be 
    ''' <param name="accessKey">This value must be passed to viUnlock to release the lock.</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>returns a long integer number indicating a VISA error code
    ''' <code></code></returns>
    Public Function Lock(ByVal instrumentHandle As Int32, ByVal lockType As eVI_AccessMode, ByVal TimeOut As Int32, ByVal requestedKey As String, _
    ByRef accessKey As String, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("instrumentHandle", instrumentHandle)
            DebugIn.Add("lockType", lockType)
            DebugIn.Add("timeout", TimeOut)
            ' requestedKey is logged at entry. accessKey is recorded only at completion.
            DebugIn.Add("requestedKey", requestedKey)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' When VISA is not installed no lock is taken, yet VI_SUCCESS is returned.
            returnValue = VISA.viLock(instrumentHandle, lockType, TimeOut, requestedKey, accessKey)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("accessKey", accessKey)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' This operation is used to relinquish a lock for the specified resource.
    ''' </summary>
    ''' <param name="Handle">Unique logical identifier reference to a session</param>
    ''' <returns> possible error codes (listed below)
    ''' <code>
    '''     VI_SUCCESS_NESTED_SHARED
    ''' VI_ERROR_INV_OBJECT
    ''' VI_ERROR_SESN_NLOCKED 
    ''' </code>
    ''' </returns>
    ''' <remarks>this call should  only be made from the session that originally created the lock</remarks>
    Public Function UnLock(ByVal Handle As Int32) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.UnLock(Handle, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' This operation is used to relinquish a lock for the specified resource.
    ''' </summary>
    ''' <param name="Handle">Unique logical identifier reference to a session</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns> possible error codes (listed below)
    ''' <code>
    '''     VI_SUCCESS_NESTED_SHARED
    ''' VI_ERROR_INV_OBJECT
    ''' VI_ERROR_SESN_NLOCKED 
    ''' </code>
    ''' </returns>
    ''' <remarks>this call should  only be made from the session that originally created the lock</remarks>
    Public Function UnLock(ByVal Handle As Int32, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("Handle", Handle)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' Without VISA nothing is unlocked, and the status is VI_SUCCESS.
            returnValue = VISA.viUnlock(Handle)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Parses a resource string to get the interface and manufacturer information.
    ''' </summary>
    ''' <param name="rsrcManagementHandle">Resource Manager session (should always be a valid session handle returned from
    '''     thresourceManagerSession viOpenDefaultRM.</param>
    ''' <param name="Description">Unique symbolic name of a resource.</param>
    ''' <param name="InterfaceType">Interface type of the specified resource.</param>
    ''' <param name="InterfaceNumber">Interface board number of the specified resource.</param>
    ''' <returns>
    ''' <list type="table">
    '''     <listheader>
    '''         <term >CompletionCode</term>
    '''         <description > Description </description>
    '''     </listheader>
    '''     <item>
    '''         <term >VI_SUCCESS</term>
    '''         <description >Call was successful</description>
    '''     </item>
    '''     <item>
    '''         <term >VI_ERROR_INV_OBJECT</term>
    '''         <description >The given session or object reference is invalid.</description>
    '''     </item>
    '''     <item>
    '''         <term >VI_ERROR_INV_RSRC_NAME</term>
    '''         <description >Invalid resource reference specified. Parsing error.      </description>
    '''     </item>
    '''     <item>
    '''         <term >VI_ERROR_RSRC_NFOUND</term>
    '''         <description >Insufficient location information or the resource is not present in the system.</description>
    '''     </item>
    '''     </list>
    ''' </returns>
    ''' <remarks>sVISADebugElement contains logging information</remarks>
    Public Function ParseRsrc(ByVal rsrcManagementHandle As Int32, ByVal Description As String, ByRef InterfaceType As Int16, ByRef InterfaceNumber As Int16) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.ParseRsrc(rsrcManagementHandle, Description, InterfaceType, InterfaceNumber, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Parses a resource string to get the interface and manufacturer information.
    ''' </summary>
    ''' <param name="rsrcManagementHandle">Resource Manager session (should always be a valid session handle returned from
    '''     thresourceManagerSession viOpenDefaultRM.</param>
    ''' <param name="Description">Unique symbolic name of a resource.</param>
    ''' <param name="InterfaceType">Interface type of the specified resource.</param>
    ''' <param name="InterfaceNumber">Interface board number of the specified resource.</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>
    ''' <list type="table">
    '''     <listheader>
    '''         <term >CompletionCode</term>
    '''         <description > Description </description>
    '''     </listheader>
    '''     <item>
    '''         <term >VI_SUCCESS</term>
    '''         <description >Call was successful</description>
    '''     </item>
    '''     <item>
    '''         <term >VI_ERROR_INV_OBJECT</term>
    '''         <description >The given session or object reference is invalid.</description>
    '''     </item>
    '''     <item>
    '''         <term >VI_ERROR_INV_RSRC_NAME</term>
    '''         <description >Invalid resource reference specified. Parsing error.      </description>
    '''     </item>
    '''     <item>
    '''         <term >VI_ERROR_RSRC_NFOUND</term>
    '''         <description >Insufficient location information or the resource is not present in the system.</description>
    '''     </item>
    '''     </list>
    ''' </returns>
    ''' <remarks>sVISADebugElement contains logging information</remarks>
    Public Function ParseRsrc(ByVal rsrcManagementHandle As Int32, ByVal Description As String, ByRef InterfaceType As Int16, _
    ByRef InterfaceNumber As Int16, ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("rsrcManagementHandle", rsrcManagementHandle)
            DebugIn.Add("Description", Description)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' With VISA absent, InterfaceType and InterfaceNumber keep the caller's values while
            ' the status reports success.
            returnValue = VISA.viParseRsrc(rsrcManagementHandle, Description, InterfaceType, InterfaceNumber)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            ' Both parsed values are outputs and are logged only after the call.
            DebugOut.Add("InterfaceType", InterfaceType)
            DebugOut.Add("InterfaceNumber", InterfaceNumber)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Parses a resource string to get the interface and manufacturer information.
    ''' </summary>
    ''' <param name="sesn">Resource Manager session (should always be a valid session handle returned from viOpenDefaultRM.</param>
    ''' <param name="desc">Unique symbolic name of a resource.</param>
    ''' <param name="intfType">Interface type of the specified resource.</param>
    ''' <param name="intfNum">Interface board number of the specified resource.</param>
    ''' <param name="rsrcClass">Optional 4-character string indicating the resource class</param>
    ''' <param name="expandedUnaliasedName">Optional string that is the unique identifier for a resource <example>(I.E. USB0::0x1234::125::0A00::INSTR)</example></param>
    ''' <param name="aliasIfExists">Optional string that is the user-defined alias for the resource</param>
    ''' <returns>
    ''' <list type="table">
    ''' <listheader><term >completion status</term><description>Meaning</description></listheader>
    ''' <item><term >VI_SUCCESS</term><description>Resource parsed successfully.</description></item>
    ''' <item><term > VI_ERROR_INV_OBJECT</term><description >The given session or object reference is invalid.</description></item>
    ''' <item><term >VI_ERROR_INV_PARAMETER</term><description >Invalid parameter.</description></item>
    ''' <item><term > VI_ERROR_INV_RSRC_NAME</term><description >Invalid resource reference specified. Parsing error.</description></item>
    ''' <item><term > VI_ERROR_RSRC_NFOUND</term><description >Insufficient location information or the device or resource is not present in the system.</description></item>
    ''' </list>
    ''' </returns>
    Public Function ParseRsrcEx(ByVal sesn As Int32, ByVal desc As String, ByRef intfType As Int16, _
    ByRef intfNum As Int16, ByRef rsrcClass As String, ByRef expandedUnaliasedName As String, ByRef aliasIfExists As String) As eVI_ERROR
        ' This forwards with the current GlobalDebugMode.
        Return Me.ParseRsrcEx(sesn, desc, intfType, intfNum, rsrcClass, expandedUnaliasedName, aliasIfExists, Me.GlobalDebugMode)
    End Function
#Region "parameter extension"
    ''' <summary>
    ''' Parses a resource string to get the interface and manufacturer information.
    ''' </summary>
    ''' <param name="sesn">Resource Manager session (should always be a valid session handle returned from viOpenDefaultRM.</param>
    ''' <param name="desc">Unique symbolic name of a resource.</param>
    ''' <param name="intfType">Interface type of the specified resource.</param>
    ''' <param name="intfNum">Interface board number of the specified resource.</param>
    ''' <param name="rsrcClass">Optional 4-character string indicating the resource class</param>
    ''' <param name="expandedUnaliasedName">Optional string that is the unique identifier for a resource <example>(I.E. USB0::0x1234::125::0A00::INSTR)</example></param>
    ''' <param name="aliasIfExists">Optional string that is the user-defined alias for the resource</param>
    ''' <param name="LocalDebugMode">detail level wih regards to the debug information in XXXEventArgs (from Off to Full)</param>
    ''' <returns>
    ''' <list type="table">
    ''' <listheader><term >completion status</term><description>Meaning</description></listheader>
    ''' <item><term >VI_SUCCESS</term><description>Resource parsed successfully.</description></item>
    ''' <item><term > VI_ERROR_INV_OBJECT</term><description >The given session or object reference is invalid.</description></item>
    ''' <item><term >VI_ERROR_INV_PARAMETER</term><description >Invalid parameter.</description></item>
    ''' <item><term > VI_ERROR_INV_RSRC_NAME</term><description >Invalid resource reference specified. Parsing error.</description></item>
    ''' <item><term > VI_ERROR_RSRC_NFOUND</term><description >Insufficient location information or the device or resource is not present in the system.</description></item>
    ''' </list>
    ''' </returns>
    Public Function ParseRsrcEx(ByVal sesn As Int32, ByVal desc As String, ByRef intfType As Int16, _
    ByRef intfNum As Int16, ByRef rsrcClass As String, ByRef expandedUnaliasedName As String, ByRef aliasIfExists As String, _
    ByVal LocalDebugMode As eVI_DebugMode) As eVI_ERROR
        Dim DebugIn, DebugOut As Hashtable
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugIn = New Hashtable()
            DebugIn.Add("sesn", sesn)
            ' Only the inputs are logged at entry. The string outputs are recorded at completion.
            DebugIn.Add("desc", desc)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallEntry, DebugIn))
        End If
        Dim returnValue = eVI_ERROR.VI_SUCCESS
        If cVIF.VISAInstalled = True Then
            ' When VISA is not installed, all five ByRef outputs keep the values the caller passed
            ' in.
            returnValue = VISA.viParseRsrcEx(sesn, desc, intfType, intfNum, rsrcClass, expandedUnaliasedName, aliasIfExists)
        End If
        If VISA.IsVISAError(returnValue) Then Me.MyErrorCount += 1
        If LocalDebugMode <> eVI_DebugMode.Off Then
            DebugOut = New Hashtable()
            DebugOut.Add("intfType", intfType)
            DebugOut.Add("intfNum", intfNum)
            ' The three optional strings are logged as returned. Each Hashtable key is added only
            ' once, so Add cannot meet a duplicate here.
            DebugOut.Add("rsrcClass", rsrcClass)
            DebugOut.Add("expandedUnaliasedName", expandedUnaliasedName)
            DebugOut.Add("aliasIfExists", aliasIfExists)
            DebugOut.Add("status", returnValue)
            RaiseEvent VISACall(New sVISADebugElement(eVISAFunction.StatusDesc, eVISACallMoment.CallComplete, DebugOut, returnValue))
        End If
        Return returnValue
    End Function
#End Region

#End Region

#Region "internal functions for var_to_ptr"
    ''' <summary>
    ''' This is shorthand for the address of element 0. The array must already be pinned for the
    ''' pointer to stay valid.
    ''' </summary>
    Friend Function GetIntPtr(ByRef Vector() As Single) As IntPtr
        Return Me.GetIntPtr(Vector, 0)
    End Function
    ''' <summary>
    ''' The address of element Start is returned. For a Single array, Start 5 lies 20 bytes past
    ''' element 0.
    ''' </summary>
    Friend Function GetIntPtr(ByRef Vector() As Single, ByVal Start As Integer) As IntPtr
        ' UnsafeAddrOfPinnedArrayElement does not pin anything itself. The returned address stays
        ' valid only while the caller keeps Vector pinned, and Start is an element index, not a
        ' byte offset.
        Return Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(Vector, Start)
    End Function
    Friend Function GetIntPtr(ByRef Vector() As Double) As IntPtr
        Return Me.GetIntPtr(Vector, 0)
    End Function
    ''' <summary>
    ''' The same applies as for the Single overload, with 8-byte elements, so Start 5 lies 40 bytes
    ''' past element 0.
    ''' </summary>
    Friend Function GetIntPtr(ByRef Vector() As Double, ByVal Start As Integer) As IntPtr
        Return Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(Vector, Start)
    End Function
#End Region

#Region "functions for FormatBufferForLogging"
    ''' <summary>
    ''' Strings longer than ShortLogLength are cut in Short mode. For example, a 1000-character
    ''' buffer is logged as its first 400 characters followed by "... (in total: 1000 byte)". Full
    ''' mode returns the string unchanged. Off and any unlisted mode return String.Empty.
    ''' </summary>
    Private Function FormatBufferForLogging(ByRef Buffer As String, ByVal DebugMode As eVI_DebugMode) As String
        Select Case DebugMode
            Case eVI_DebugMode.Off : Return String.Empty
            Case eVI_DebugMode.Short
                ' Exactly 400 characters pass unchanged, because only a length strictly greater
                ' than ShortLogLength is cut.
                If Buffer.Length > ShortLogLength Then
                    Return Buffer.Substring(0, ShortLogLength) & "... (in total: " & Buffer.Length.ToString.Trim & " byte)"
                Else : Return Buffer
                End If
            Case eVI_DebugMode.Full : Return Buffer
            Case Else : Return String.Empty
        End Select
    End Function
    ''' <summary>
    ''' Short mode passes ShortLogLength as the limit only when the array holds more than that many
    ''' elements. Otherwise, and in Full mode, Integer.MaxValue is passed so that every element is
    ''' written.
    ''' </summary>
    Private Function FormatBufferForLogging(ByRef Buffer() As Byte, ByVal DebugMode As eVI_DebugMode) As String
        Select Case DebugMode
            Case eVI_DebugMode.Off : Return String.Empty
            Case eVI_DebugMode.Short
                If Buffer.Length > ShortLogLength Then
                    Return VectorToString(Buffer, ShortLogLength) & "... (in total: " & Buffer.Length.ToString.Trim & " byte)"
                Else : Return VectorToString(Buffer, Integer.MaxValue)
                End If
            Case eVI_DebugMode.Full : Return VectorToString(Buffer, Integer.MaxValue)
            Case Else : Return String.Empty
        End Select
    End Function
    Private Function FormatBufferForLogging(ByRef Buffer() As Single, ByVal DebugMode As eVI_DebugMode) As String
        Select Case DebugMode
            Case eVI_DebugMode.Off : Return String.Empty
            Case eVI_DebugMode.Short
                If Buffer.Length > ShortLogLength Then
                    Return VectorToString(Buffer, ShortLogLength) & "... (in total: " & Buffer.Length.ToString.Trim & " byte)"
                Else : Return VectorToString(Buffer, Integer.MaxValue)
                End If
            Case eVI_DebugMode.Full : Return VectorToString(Buffer, Integer.MaxValue)
            Case Else : Return String.Empty
        End Select
    End Function
    Private Function FormatBufferForLogging(ByRef Buffer() As Double, ByVal DebugMode As eVI_DebugMode) As String
        Select Case DebugMode
            Case eVI_DebugMode.Off : Return String.Empty
            Case eVI_DebugMode.Short
                If Buffer.Length > ShortLogLength Then
                    Return VectorToString(Buffer, ShortLogLength) & "... (in total: " & Buffer.Length.ToString.Trim & " byte)"
                Else : Return VectorToString(Buffer, Integer.MaxValue)
                End If
            Case eVI_DebugMode.Full : Return VectorToString(Buffer, Integer.MaxValue)
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Elements are written comma-separated, with no trailing comma, because the last element is
    ''' appended after the loop. For example, {1, 2, 3} becomes "1,2,3".
    ''' </summary>
    Private Function VectorToString(ByRef Vector() As Byte, ByVal MaxLen As Integer) As String
        ' The capacity is only a starting estimate of about 4 characters per element.
        ' StringBuilder grows as needed, so longer values still fit.
        Dim ReturnValue As New System.Text.StringBuilder(Vector.Length * 4)
        Dim UpperBound = Vector.GetUpperBound(0)
        ' UpperBound is lowered to MaxLen only when MaxLen is smaller. Passing Integer.MaxValue
        ' therefore keeps the array's own upper bound.
        If MaxLen < UpperBound Then UpperBound = MaxLen
        For k As Integer = 0 To UpperBound - 1
            ReturnValue.Append(Vector(k).ToString.Trim & ",")
        Next
        ' The final element is appended separately so that no comma follows it.
        ReturnValue.Append(Vector(UpperBound).ToString.Trim)
        Return ReturnValue.ToString
    End Function
    Private Function VectorToString(ByRef Vector() As Single, ByVal MaxLen As Integer) As String
        Dim ReturnValue As New System.Text.StringBuilder(Vector.Length * 4)
        Dim UpperBound = Vector.GetUpperBound(0)
        If MaxLen < UpperBound Then UpperBound = MaxLen
        For k As Integer = 0 To UpperBound - 1
            ReturnValue.Append(Vector(k).ToString.Trim & ",")
        Next
        ReturnValue.Append(Vector(UpperBound).ToString.Trim)
        Return ReturnValue.ToString
    End Function
    Private Function VectorToString(ByRef Vector() As Double, ByVal MaxLen As Integer) As String
        ' The starting capacity assumes about 8 characters per element, because Double values
        ' usually print longer than bytes.
        Dim ReturnValue As New System.Text.StringBuilder(Vector.Length * 8)
        Dim UpperBound = Vector.GetUpperBound(0)
        If MaxLen < UpperBound Then UpperBound = MaxLen
        For k As Integer = 0 To UpperBound - 1
            ReturnValue.Append(Vector(k).ToString.Trim & ",")
        Next
        ReturnValue.Append(Vector(UpperBound).ToString.Trim)
        Return ReturnValue.ToString
    End Function
#End Region


End Class
End Namespace
