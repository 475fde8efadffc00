' Declares the numeric codes for talking to a VISA instrument I/O library: interface types, event
' types and event mechanisms, status codes with readable messages, attribute ids, and boolean and
' access-mode values. It also declares enums that name the wrapped calls, the moment a call is
' reported, the debug level for that reporting and the supported instrument models. The types hold
' no logic and share no state. The explicit values follow the VISA standard's constants, so
' changing one changes what is exchanged with the library. Status codes split by sign: every error
' entry is negative as an Integer, while successes and warnings are zero or positive.
Imports System.ComponentModel
Namespace InstControl
    ''' <summary>
    ''' Interface types numbered from 1, so 0 is not a member and a default-initialised eVI_INTF
    ''' holds no named interface.
    ''' </summary>
    Public Enum eVI_INTF
        GPIB = 1
        VXI = 2
        GPIB_VXI = 3
        ASRL = 4
        PXI = 5
        TCPIP = 6
        USB = 7
    End Enum

    ''' <summary>
    ''' Event type ids. Hex literals above &amp;H7FFFFFFF become negative Integers in VB, so TRIG,
    ''' EXCEPTION and VXI_VME_INTR are negative while the other events are positive.
    ''' </summary>
    Public Enum eVI_EVENT
        IO_COMPLETION = &H3FFF2009
        TRIG = &HBFFF200A
        SERVICE_REQ = &H3FFF200B
        CLEAR = &H3FFF200D
        EXCEPTION = &HBFFF200E
        GPIB_CIC = &H3FFF2012
        GPIB_TALK = &H3FFF2013
        GPIB_LISTEN = &H3FFF2014
        VXI_VME_SYSFAIL = &H3FFF201D
        VXI_VME_SYSRESET = &H3FFF201E
        VXI_SIGP = &H3FFF2020
        VXI_VME_INTR = &HBFFF2021
        TCPIP_CONNECT = &H3FFF2036
        ''' <summary>
        ''' Not one event but the value that stands for all events enabled on a session.
        ''' </summary>
        ALL_ENABLED_EVENTS = &H3FFF7FFF
    End Enum

    ''' <summary>
    ''' QUEUE, HNDLR and SUSPEND_HNDLR are separate bits (1, 2, 4) that combine with Or, e.g. QUEUE
    ''' Or HNDLR = 3, and ALL_MECH (&amp;H7FFF) sets every non-sign bit of the Short. There is no
    ''' Flags attribute, so a combined value such as 3 prints as "3" rather than as member names.
    ''' Friend keeps the type inside this assembly.
    ''' </summary>
    Friend Enum eVI_EventMechanism As Short
        QUEUE = &H1S
        HNDLR = &H2S
        SUSPEND_HNDLR = &H4S
        ALL_MECH = &H7FFFS
    End Enum

    ''' <summary>
    ''' Status codes returned by VISA calls, each with its message in a Description attribute that
    ''' can be read by reflection on the enum field. A status missing from this list can still be
    ''' converted to eVI_ERROR, but it then has no member name (ToString gives the number) and no
    ''' Description.
    ''' </summary>
    Public Enum eVI_ERROR
        <Description("Operation completed successfully.")> _
        VI_SUCCESS = &H0
        <Description("Specified event is already enabled for at least one of the specified mechanisms.")> _
        VI_SUCCESS_EVENT_EN = &H3FFF0002
        <Description("Specified event is already disabled for at least one of the specified mechanisms.")> _
        VI_SUCCESS_EVENT_DIS = &H3FFF0003
        <Description("Operation completed successfully, but queue was already empty.")> _
        VI_SUCCESS_QUEUE_EMPTY = &H3FFF0004
        <Description("The specified termination character was read.")> _
        VI_SUCCESS_TERM_CHAR = &H3FFF0005
        <Description("The number of bytes read is equal to the input count.")> _
        VI_SUCCESS_MAX_CNT = &H3FFF0006
        ''' <summary>
        ''' Warnings share the &amp;H3FFF prefix of the success codes, so the sign separates them
        ''' only from errors; a warning and a success differ only by member.
        ''' </summary>
        <Description("VISA received more event information of the specified type than the configured queue size could hold.")> _
        VI_WARN_QUEUE_OVERFLOW = &H3FFF000C
        <Description("The specified configuration either does not exist or could not be loaded; using VISA-specified defaults.")> _
        VI_WARN_CONFIG_NLOADED = &H3FFF0077
        <Description("Session opened successfully, but the device at the specified address is not responding.")> _
        VI_SUCCESS_DEV_NPRESENT = &H3FFF007D
        <Description("The path from trigSrc to trigDest is already mapped.")> _
        VI_SUCCESS_TRIG_MAPPED = &H3FFF007E
        <Description("Wait terminated successfully on receipt of an event notification. There is still at least one more event occurrence of the requested type(s) available for this session.")> _
        VI_SUCCESS_QUEUE_NEMPTY = &H3FFF0080
        <Description("The specified object reference is uninitialized.")> _
        VI_WARN_NULL_OBJECT = &H3FFF0082
        <Description("Although the specified state of the attribute is valid, it is not supported by this resource implementation.")> _
        VI_WARN_NSUP_ATTR_STATE = &H3FFF0084
        <Description("The status code passed to the operation could not be interpreted.")> _
        VI_WARN_UNKNOWN_STATUS = &H3FFF0085
        <Description("The specified buffer is not supported.")> _
        VI_WARN_NSUP_BUF = &H3FFF0088
        <Description("Event handled successfully. Do not invoke any other handlers on this session for this event.")> _
        VI_SUCCESS_NCHAIN = &H3FFF0098
        <Description("Operation completed successfully, and this session has nested shared locks.")> _
        VI_SUCCESS_NESTED_SHARED = &H3FFF0099
        <Description("Operation completed successfully, and this session has nested exclusive locks.")> _
        VI_SUCCESS_NESTED_EXCLUSIVE = &H3FFF009A
        <Description("Asynchronous operation request was actually performed synchronously.")> _
        VI_SUCCESS_SYNC = &H3FFF009B
        <Description("The operation succeeded, but a lower level driver did not implement the extended functionality.")> _
        VI_WARN_EXT_FUNC_NIMPL = &H3FFF00A9
        ''' <summary>
        ''' From this entry on, every value has the &amp;HBFFF prefix and is therefore negative. For
        ''' example, TMO = &amp;HBFFF0015 = 3221159957 - 2^32 = -1073807339 as an Integer, so any
        ''' error compares less than VI_SUCCESS.
        ''' </summary>
        <Description("Unknown system error (miscellaneous error).")> _
        SYSTEM_ERROR = &HBFFF0000
        <Description("The given session or object reference is invalid.")> _
        INV_OBJECT = &HBFFF000E
        <Description("Specified type of lock cannot be obtained or specified operation cannot be performed, because the resource is locked.")> _
        RSRC_LOCKED = &HBFFF000F
        <Description("Invalid expression specified for search.")> _
        INV_EXPR = &HBFFF0010
        <Description("Insufficient location information or the device or resource is not present in the system.")> _
        RSRC_NFOUND = &HBFFF0011
        <Description("Invalid resource reference specified. Parsing error.")> _
        INV_RSRC_NAME = &HBFFF0012
        <Description("Invalid access mode.")> _
        INV_ACC_MODE = &HBFFF0013
        <Description("Timeout expired before operation completed.")> _
        TMO = &HBFFF0015
        <Description("Unable to deallocate the previously allocated data structures corresponding to this session or object reference.")> _
        CLOSING_FAILED = &HBFFF0016
        <Description("Specified degree is invalid.")> _
        INV_DEGREE = &HBFFF001B
        <Description("Specified job identifier is invalid.")> _
        INV_JOB_ID = &HBFFF001C
        <Description("The specified attribute is not defined or supported by the referenced session, event, or find list.")> _
        NSUP_ATTR = &HBFFF001D
        <Description("The specified state of the attribute is not valid, or is not supported as defined by the session, event, or find list.")> _
        NSUP_ATTR_STATE = &HBFFF001E
        <Description("The specified attribute is Read Only.")> _
        ATTR_READONLY = &HBFFF001F
        <Description("The specified type of lock is not supported by this resource.")> _
        INV_LOCK_TYPE = &HBFFF0020
        <Description("The access key to the resource associated with this session is invalid.")> _
        INV_ACCESS_KEY = &HBFFF0021
        <Description("Specified event type is not supported by the resource.")> _
        INV_EVENT = &HBFFF0026
        <Description("Invalid mechanism specified.")> _
        INV_MECH = &HBFFF0027
        <Description("A handler is not currently installed for the specified event.")> _
        HNDLR_NINSTALLED = &HBFFF0028
        <Description("The given handler reference is invalid.")> _
        INV_HNDLR_REF = &HBFFF0029
        <Description("Specified event context is invalid.")> _
        INV_CONTEXT = &HBFFF002A
        <Description("The event queue for the specified type has overflowed (usually due to previous events not having been closed).")> _
        QUEUE_OVERFLOW = &HBFFF002D
        <Description("The session must be enabled for events of the specified type in order to receive them.")> _
        NENABLED = &HBFFF002F
        <Description("The operation was aborted.")> _
        ABORT = &HBFFF0030
        <Description("Violation of raw write protocol occurred during transfer.")> _
        RAW_WR_PROT_VIOL = &HBFFF0034
        <Description("Violation of raw read protocol occurred during transfer.")> _
        RAW_RD_PROT_VIOL = &HBFFF0035
        <Description("Device reported an output protocol error during transfer.")> _
        OUTP_PROT_VIOL = &HBFFF0036
        <Description("Device reported an input protocol error during transfer.")> _
        INP_PROT_VIOL = &HBFFF0037
        <Description("Bus error occurred during transfer.")> _
        BERR = &HBFFF0038
        <Description("Unable to queue the asynchronous operation because there is already an operation in progress.")> _
        IN_PROGRESS = &HBFFF0039
        <Description("Unable to start operation because setup is invalid (due to attributes being set to an inconsistent state).")> _
        INV_SETUP = &HBFFF003A
        <Description("Unable to queue asynchronous operation.")> _
        QUEUE_ERROR = &HBFFF003B
        <Description("Insufficient system resources to perform necessary memory allocation.")> _
        ALLOC = &HBFFF003C
        <Description("Invalid buffer mask specified.")> _
        INV_MASK = &HBFFF003D
        <Description("Could not perform operation because of I/O error.")> _
        IO = &HBFFF003E
        <Description("A format specifier in the format string is invalid.")> _
        INV_FMT = &HBFFF003F
        <Description("A format specifier in the format string is not supported.")> _
        NSUP_FMT = &HBFFF0041
        <Description("The specified trigger line is currently in use.")> _
        LINE_IN_USE = &HBFFF0042
        <Description("The specified mode is not supported by this VISA implementation.")> _
        NSUP_MODE = &HBFFF0046
        <Description("Service request has not been received for the session.")> _
        SRQ_NOCCURRED = &HBFFF004A
        <Description("Invalid address space specified.")> _
        INV_SPACE = &HBFFF004E
        <Description("Invalid offset specified.")> _
        INV_OFFSET = &HBFFF0051
        <Description("Invalid source or destination width specified.")> _
        INV_WIDTH = &HBFFF0052
        <Description("Specified offset is not accessible from this hardware.")> _
        NSUP_OFFSET = &HBFFF0054
        <Description("Cannot support source and destination widths that are different.")> _
        NSUP_VAR_WIDTH = &HBFFF0055
        <Description("The specified session is not currently mapped.")> _
        WINDOW_NMAPPED = &HBFFF0057
        <Description("A previous response is still pending, causing a multiple query error.")> _
        RESP_PENDING = &HBFFF0059
        <Description("No Listeners condition is detected (both NRFD and NDAC are deasserted).")> _
        NLISTENERS = &HBFFF005F
        <Description("The interface associated with this session is not currently the controller in charge.")> _
        NCIC = &HBFFF0060
        <Description("The interface associated with this session is not the system controller.")> _
        NSYS_CNTLR = &HBFFF0061
        <Description("The given session or object reference does not support this operation.")> _
        NSUP_OPER = &HBFFF0067
        <Description("An interrupt is still pending from a previous call.")> _
        INTR_PENDING = &HBFFF0068
        <Description("A parity error occurred during transfer.")> _
        ASRL_PARITY = &HBFFF006A
        <Description("A framing error occurred during transfer.")> _
        ASRL_FRAMING = &HBFFF006B
        <Description("An overrun error occurred during transfer. A character was not read from the hardware before the next character arrived.")> _
        ASRL_OVERRUN = &HBFFF006C
        <Description("The path from trigSrc to trigDest is not currently mapped.")> _
        TRIG_NMAPPED = &HBFFF006E
        <Description("The specified offset is not properly aligned for the access width of the operation.")> _
        NSUP_ALIGN_OFFSET = &HBFFF0070
        <Description("A specified user buffer is not valid or cannot be accessed for the required size.")> _
        USER_BUF = &HBFFF0071
        <Description("The resource is valid, but VISA cannot currently access it.")> _
        RSRC_BUSY = &HBFFF0072
        <Description("Specified width is not supported by this hardware.")> _
        NSUP_WIDTH = &HBFFF0076
        <Description("The value of some parameter - which parameter is not known - is invalid.")> _
        INV_PARAMETER = &HBFFF0078
        <Description("The protocol specified is invalid.")> _
        INV_PROT = &HBFFF0079
        <Description("Invalid size of window specified.")> _
        INV_SIZE = &HBFFF007B
        ''' <summary>
        ''' WINDOW_MAPPED (&amp;HBFFF0080) and VI_SUCCESS_QUEUE_NEMPTY (&amp;H3FFF0080) share the
        ''' same low 16 bits and differ only in the top bits, so codes must be compared as whole
        ''' values, not by their low word.
        ''' </summary>
        <Description("The specified session currently contains a mapped window.")> _
        WINDOW_MAPPED = &HBFFF0080
        <Description("The given operation is not implemented.")> _
        NIMPL_OPER = &HBFFF0081
        <Description("Invalid length specified.")> _
        INV_LENGTH = &HBFFF0083
        <Description("The specified mode is invalid.")> _
        INV_MODE = &HBFFF0091
        <Description("The current session did not have any lock on the resource.")> _
        SESN_NLOCKED = &HBFFF009C
        <Description("The device does not export any memory.")> _
        MEM_NSHARED = &HBFFF009D
        <Description("A code library required by VISA could not be located or loaded.")> _
        LIBRARY_NFOUND = &HBFFF009E
        <Description("The interface cannot generate an interrupt on the requested level or with the requested statusID value.")> _
        NSUP_INTR = &HBFFF009F
        <Description("The value specified by the line parameter is invalid.")> _
        INV_LINE = &HBFFF00A0
        <Description("An error occurred while trying to open the specified file. Possible reasons include an invalid path or lack of access rights.")> _
        FILE_ACCESS = &HBFFF00A1
        <Description("An error occurred while performing I/O on the specified file.")> _
        FILE_IO = &HBFFF00A2
        <Description("One of the specified lines (trigSrc or trigDest) is not supported by this VISA implementation, or the combination of lines is not a valid mapping.")> _
        NSUP_LINE = &HBFFF00A3
        <Description("The specified mechanism is not supported by the given event type.")> _
        NSUP_MECH = &HBFFF00A4
        <Description("The interface type is valid but the specified interface number is not configured.")> _
        INTF_NUM_NCONFIG = &HBFFF00A5
        <Description("The connection for the given session has been lost.")> _
        CONN_LOST = &HBFFF00A6
        <Description("The remote machine does not exist or is not accepting any connections.")> _
        MACHINE_NAVAIL = &HBFFF00A7
        <Description("Access to the remote machine is denied.")> _
        NPERMISSION = &HBFFF00A8
    End Enum

    ''' <summary>
    ''' How much of each VISA call cVISACaller reports through its VISACall event. Off is the default.
    ''' </summary>
    Public Enum eVI_DebugMode As Byte
        Off = 0
        ''' <summary>
        ''' Brackets are needed because Short is a VB keyword; after a qualifying dot, as in
        ''' eVI_DebugMode.Short, they can be left out.
        ''' </summary>
        [Short] = 1
        Full = 2
    End Enum

    ''' <summary>
    ''' Attribute ids for reading and setting session properties. TERMCHAR holds the termination
    ''' character that TERMCHAR_EN switches on, and TMO_VALUE holds the timeout. The entries ending
    ''' in _EN are on/off switches that take eVI_BOOLEAN values.
    ''' </summary>
    Public Enum eVI_ATTR
        SEND_END_EN = &H3FFF0016
        TERMCHAR = &H3FFF0018
        TMO_VALUE = &H3FFF001A
        GPIB_READDR_EN = &H3FFF001B
        SUPPRESS_END_EN = &H3FFF0036
        TERMCHAR_EN = &H3FFF0038
    End Enum

    ''' <summary>
    ''' Only the no-lock mode is named; its value 0 is also the default of the type.
    ''' </summary>
    Public Enum eVI_AccessMode
        NO_LOCK = 0
    End Enum

    ''' <summary>
    ''' VISA's integer booleans. VB's CInt(True) is -1, not VI_TRUE (1), so a .NET Boolean has to be
    ''' mapped explicitly, e.g. If(flag, VI_TRUE, VI_FALSE), rather than converted numerically.
    ''' </summary>
    Public Enum eVI_BOOLEAN
        VI_FALSE = 0
        VI_TRUE = 1
    End Enum

    ''' <summary>
    ''' Names each wrapped VISA operation. Values are implicit, from OpenDefaultRM = 0 to StatusDesc
    ''' = 10 in declaration order, so inserting a member shifts the numbers of all later ones.
    ''' </summary>
    Public Enum eVISAFunction
        OpenDefaultRM
        Open
        Close
        Clear
        Write
        Read
        ReadToFile
        ReadSTB
        GetAttribute
        SetAttribute
        StatusDesc
    End Enum

    ''' <summary>
    ''' Distinguishes a report made before a call runs (CallEntry) from one made after it returns
    ''' (CallComplete).
    ''' </summary>
    Public Enum eVISACallMoment
        CallEntry = 0
        CallComplete = 1
    End Enum

    ''' <summary>
    ''' Unknown is 0 and therefore the default; the models are numbered implicitly from FSP = 1 to
    ''' SMBV = 16, so their order matters wherever the number is stored. Each model carries an
    ''' InfoEx attribute with a category text, "Analyzer" for FSP through FSWG and "Generator" for
    ''' SMU through SMBV, while Unknown carries none.
    ''' </summary>
    Public Enum eInstrument
        Unknown = 0
        <Attributes.InfoEx("Analyzer")> FSP
        <Attributes.InfoEx("Analyzer")> FSU
        <Attributes.InfoEx("Analyzer")> FSUP
        <Attributes.InfoEx("Analyzer")> FSQ
        <Attributes.InfoEx("Analyzer")> FSG
        <Attributes.InfoEx("Analyzer")> FMU
        <Attributes.InfoEx("Analyzer")> FSL
        <Attributes.InfoEx("Analyzer")> FSMR
        <Attributes.InfoEx("Analyzer")> FSV
        <Attributes.InfoEx("Analyzer")> FSVR
        <Attributes.InfoEx("Analyzer")> FSW
        <Attributes.InfoEx("Analyzer")> FSWG
        <Attributes.InfoEx("Generator")> SMU
        <Attributes.InfoEx("Generator")> SMATE
        <Attributes.InfoEx("Generator")> SMJ
        <Attributes.InfoEx("Generator")> SMBV
    End Enum
End Namespace
