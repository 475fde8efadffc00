' Builds SCPI command and query strings for a spectrum analyzer and returns them to the caller for
' sending; nothing here talks to an instrument or keeps state, so calls can happen in any order.
' Public enums and structures describe settings, and private converter functions map each enum
' value to its instrument mnemonic. Number, unit, on/off and quoting come from helpers inherited
' from cShortCutServices. The bandwidth functions are the only ones that do real work: they build
' analyzer properties from the instrument type and option string and snap a requested or derived
' rate to a supported bandwidth.
Option Explicit On

Imports VelreFen.BELLERIX.InstControl
Imports VelreFen.BELLERIX.StringOp

Namespace InstCommand
''' <summary>
''' Every member is Shared, so callers use FSx.Method() directly; the base class is inherited only
''' to reach its Friend formatting helpers without qualifying them.
''' </summary>
Public Class FSx
    Inherits cShortCutServices

#Region "Structures & Enums"

    ''' <summary>
    ''' One measurement point for list mode; ListModeList writes its fields in declaration order as
    ''' nine comma-separated values, adding a fixed hold delay of 0 as the last.
    ''' </summary>
    Public Structure sListModeElement
        Dim Frequency As Double
        Dim RefLevel As Double
        Dim RFAtt As Integer
        ''' <summary>
        ''' ListModeList writes -1 as OFF instead of a dB value.
        ''' </summary>
        Dim ElecAtt As Integer
        Dim FilterType As eFilterType
        Dim RBW As Double
        Dim VBW As Double
        Dim MeasTime As Double

        Public Sub New(ByVal Frequency As Double, ByVal RefLevel As Double, ByVal RFAtt As Integer, ByVal ElecAtt As Integer, ByVal FilterType As eFilterType, ByVal RBW As Double, ByVal VBW As Double, ByVal MeasTime As Double)
            Me.Frequency = Frequency
            Me.RefLevel = RefLevel
            Me.RFAtt = RFAtt
            Me.ElecAtt = ElecAtt
            Me.FilterType = FilterType
            Me.RBW = RBW
            Me.VBW = VBW
            Me.MeasTime = MeasTime
        End Sub
    End Structure

    ''' <summary>
    ''' Input for IQConfig; UseWidebandPath is not part of the TRAC:IQ:SET string that IQConfig
    ''' builds.
    ''' </summary>
    Public Structure sIQConfigElement
        Dim FilterType As eFilterType
        ''' <summary>
        ''' Passed to IQRBW as the forced bandwidth, so 0 makes the bandwidth come from 1.5 times
        ''' SampleRate.
        ''' </summary>
        Dim RBW As Integer
        Dim SampleRate As Double
        Dim TriggerSource As eTriggerSource
        Dim PreTriggerSamples As Integer
        Dim Samples As Integer
        Dim UseWidebandPath As Types.eOnOffNA
    End Structure

    Public Enum eDataFormat
        ASCII
        REAL32
    End Enum

    Public Enum eDetector
        AutoPeak
        Negative
        Peak
        Sample
        RMS
        Average
        QuasiPeak
    End Enum

    Public Enum eTraceMode
        ''' <summary>
        ''' The Description text is for display only; TraceMode maps each value to its mnemonic
        ''' separately.
        ''' </summary>
        <System.ComponentModel.Description("Average")> AVERage
        <System.ComponentModel.Description("Blank")> BLANk
        <System.ComponentModel.Description("MAX hold")> MAXHold
        <System.ComponentModel.Description("MIN hold")> MINHold
        <System.ComponentModel.Description("View")> VIEW
        <System.ComponentModel.Description("Write")> WRITe
    End Enum

    Public Enum eFilterType
        Normal
        FFT
        ChannelFilter
        RootRaisedCosine
        FivePole
    End Enum

    Public Enum eHardcopyDestination
        Memory
        Printer
        Clipboard
    End Enum

    Public Enum eIQDataFormat
        COMPatible
        IQBLock
        IQPair
    End Enum

    Public Enum eTriggerSource
        <System.ComponentModel.Description("Immediate")> Immediate
        <System.ComponentModel.Description("External")> External
        <System.ComponentModel.Description("Video")> Video
        <System.ComponentModel.Description("IF Power")> IFPower
        <System.ComponentModel.Description("AF")> AF
        <System.ComponentModel.Description("FM")> FM
        <System.ComponentModel.Description("AM")> AM
        <System.ComponentModel.Description("PM")> PM
    End Enum

    Public Enum eTriggerSlope
        Positive
        Negative
    End Enum

    Public Enum eMarkerMode
        Normal
        Delta
    End Enum

    Public Enum eHardcopyFormat
        GDI
        WMF
        EWMF
        BMP
        PNG
    End Enum

    Public Enum eGSMModulation
        GMSK
        EDGE
    End Enum

    Public Enum eGSMMeasMode
        PhaseFreqError
        ModulationAccuracy
        CarrierPower
        PvT
    End Enum

#End Region


#Region "Convert Enum to parameter string"

    ''' <summary>
    ''' Returns the short mnemonic that Trigger, IQConfig and ListModeSet place into their commands.
    ''' </summary>
    Private Shared Function eTriggerSourceToString(ByVal Value As eTriggerSource) As String
        Select Case Value
            Case eTriggerSource.AF
                Return "AF"
            Case eTriggerSource.AM
                Return "AM"
            Case eTriggerSource.External
                Return "EXT"
            Case eTriggerSource.FM
                Return "FM"
            Case eTriggerSource.IFPower
                Return "IFP"
            Case eTriggerSource.Immediate
                Return "IMM"
            Case eTriggerSource.PM
                Return "PM"
            Case eTriggerSource.Video
                Return "VID"
            ' An undefined enum value gives an empty string, and the calling command then goes out
            ' with nothing after its header; every converter below behaves the same way.
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Shared Function eFilterTypeToString(ByVal Value As eFilterType) As String
        Select Case Value
            Case eFilterType.ChannelFilter
                Return "CFILT"
            Case eFilterType.FFT
                Return "FFT"
            Case eFilterType.Normal
                Return "NORM"
            Case eFilterType.FivePole
                Return "P5"
            Case eFilterType.RootRaisedCosine
                Return "RRC"
            Case Else
                Return String.Empty
        End Select
    End Function

    Friend Shared Function eDataFormatToString(ByVal Value As eDataFormat) As String
        Select Case Value
            Case eDataFormat.ASCII
                Return "ASCII"
            Case eDataFormat.REAL32
                Return "REAL"
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Shared Function eTriggerSlopeToString(ByVal Value As eTriggerSlope) As String
        Select Case Value
            Case eTriggerSlope.Positive
                Return "POS"
            Case eTriggerSlope.Negative
                Return "NEG"
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Shared Function eIQDataFormatToString(ByVal value As eIQDataFormat) As String
        Select Case value
            Case eIQDataFormat.COMPatible
                Return "COMP"
            Case eIQDataFormat.IQBLock
                Return "IQBL"
            Case eIQDataFormat.IQPair
                Return "IQP"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Unlike the other converters, these values come back wrapped in single quotes, because the
    ''' destination is sent as a quoted string parameter.
    ''' </summary>
    Private Shared Function eHardcopyDestinationToString(ByVal Value As eHardcopyDestination) As String
        Select Case Value
            Case eHardcopyDestination.Memory
                Return SCPIString("MMEM")
            Case eHardcopyDestination.Printer
                Return SCPIString("SYST:COMM:PRIN")
            Case eHardcopyDestination.Clipboard
                Return SCPIString("SYST:COMM:CLIP")
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Shared Function eHardcopyFormatToString(ByVal Value As eHardcopyFormat) As String
        Select Case Value
            Case eHardcopyFormat.BMP
                Return "BMP"
            Case eHardcopyFormat.EWMF
                Return "EWMF"
            Case eHardcopyFormat.GDI
                Return "GDI"
            Case eHardcopyFormat.WMF
                Return "WMF"
            Case eHardcopyFormat.PNG
                Return "PNG"
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Shared Function eGSMModulationToString(ByVal Value As eGSMModulation) As String
        Select Case Value
            Case eGSMModulation.GMSK
                Return "GMSK"
            Case eGSMModulation.EDGE
                Return "EDGE"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Returns a complete configure command rather than a parameter, which is why GSMMeasMode
    ''' returns this result unchanged.
    ''' </summary>
    Private Shared Function eGSMMeasModeToString(ByVal Value As eGSMMeasMode) As String
        Select Case Value
            Case eGSMMeasMode.PhaseFreqError
                Return "CONF:BURS:PFER"
            Case eGSMMeasMode.ModulationAccuracy
                Return "CONF:BURS:MACC"
            Case eGSMMeasMode.CarrierPower
                Return "CONF:BURS:POW"
            Case eGSMMeasMode.PvT
                Return "CONF:BURS:PTEM"
            Case Else
                Return String.Empty
        End Select
    End Function

#End Region


#Region "Screen Setup"

    Public Shared Function Preset() As String
        Return "SYST:PRES"
    End Function
    Public Shared Function DisplayUpdate(ByVal IsOn As Boolean) As String
        Return "SYST:DISP:UPD " & OnOff(IsOn)
    End Function
    Public Shared Function FullScreen(ByVal IsFullScreen As Boolean) As String
        ' True selects the single-window layout (SING) and False the split layout (SPL).
        Return "DISP:FORM " & CStr(IIf(IsFullScreen, "SING", "SPL"))
    End Function
    Public Shared Function WindowSelect(ByVal Window As Integer) As String
        ' For window 2 this gives "DISP:WIND2:SEL".
        Return "DISP:WIND" & NumFormat(Window) & ":SEL"
    End Function

    ' Set Data output
    Public Shared Function DataFormat(ByVal Value As eDataFormat) As String
        Return "FORM:DATA " & eDataFormatToString(Value)
    End Function

    ' Reading of Traces
    Public Shared Function TraceQuery(ByVal TraceNumber As Integer) As String
        ' Queries the trace data with no window suffix, so the instrument applies it to its
        ' default window.
        Return "TRACE:DATA? TRACE" & NumFormat(TraceNumber)
    End Function
    Public Shared Function TraceQuery(ByVal Window As Integer, ByVal TraceNumber As Integer) As String
        ' The window number becomes the TRACE suffix; window 2 and trace 1 give "TRACE2:DATA?
        ' TRACE1".
        Return "TRACE" & NumFormat(Window) & ":DATA? TRACE" & NumFormat(TraceNumber)
    End Function

    ' Massmemory    
    Public Shared Function MassMemoryDirectory(ByVal Directory As String) As String
        Return "MMEM:CDIR " & SCPIString(Directory)
    End Function
    Public Shared Function MassMemoryName(ByVal Name As String) As String
        Return "MMEM:NAME " & SCPIString(Name)
    End Function
    Public Shared Function MassMemoryRead(ByVal FileName As String) As String
        Return "MMEM:DATA? " & SCPIString(FileName)
    End Function

    ' Screenshots
    Public Shared Function HardcopyDestination(ByVal Destination As eHardcopyDestination) As String
        Return "HCOP:DEST " & eHardcopyDestinationToString(Destination)
    End Function
    Public Shared Function HardcopyFormat(ByVal Format As eHardcopyFormat) As String
        Return "HCOP:DEV:LANG " & eHardcopyFormatToString(Format)
    End Function
    Public Shared Function HardcopyExecute() As String
        Return "HCOP:IMM"
    End Function

#End Region


#Region "Frequency, reference, Level"

    ' Frequency Settings
    Public Shared Function Frequency() As String
        Return "FREQ:CENT?"
    End Function
    Public Shared Function Frequency(ByVal RFFrequency As Double) As String
        ' The frequency goes through the SI-unit formatter with Hz, so the value carries its unit
        ' rather than a plain number.
        Return "FREQ:CENT " & NumFormat(RFFrequency, "Hz")
    End Function

    Public Shared Function Span(ByVal RFFrequency As Double) As String
        Return "FREQ:SPAN " & NumFormat(RFFrequency, "Hz")
    End Function
    Public Shared Function ZeroSpan() As String
        Return "FREQ:SPAN 0Hz"
    End Function

    ' Reference frequency
    Public Shared Function RefFreq(ByVal IsExtern As Boolean) As String
        If IsExtern Then
            Return "ROSC:SOUR EXT"
        Else
            Return "ROSC:SOUR INT"
        End If
    End Function

    ' Levels
    Public Shared Function Level(ByVal RFLevel As Double) As String
        Return "DISP:TRAC:Y:RLEV " & NumFormatNoKMG(RFLevel, "dBm")
    End Function
    Public Shared Function Level() As String
        ' CURRent maps to an empty keyword, so this yields the bare query "DISP:TRAC:Y:RLEV?".
        Return Level(eSCPIKeyword.CURRent)
    End Function
    Public Shared Function Level(ByVal SCPIKeyword As eSCPIKeyword) As String
        ' Any keyword other than CURRent adds a space and the keyword after the question mark,
        ' asking for the limit or default value instead of the present one.
        Return "DISP:TRAC:Y:RLEV?" & Keyword(SCPIKeyword)
    End Function

    ' Attenuators
    Public Shared Function Attenuator(ByVal Attenuation As Integer) As String
        ' Widened to Double so the Double formatter can be used; the empty unit sends the value
        ' with no unit.
        Return "INP:ATT " & NumFormat(CDbl(Attenuation), String.Empty)
    End Function
    Public Shared Function Attenuator() As String
        Return Attenuator(eSCPIKeyword.CURRent)
    End Function
    Public Shared Function Attenuator(ByVal SCPIKeyword As eSCPIKeyword) As String
        Return "INP:ATT?" & Keyword(SCPIKeyword)
    End Function
    Public Shared Function AttenuatorAuto(ByVal IsOn As Boolean) As String
        Return "INP:ATT:AUTO " & OnOff(IsOn)
    End Function

    ' Electronic Attenuators
    Public Shared Function AttenuatorElecState(ByVal IsOn As Boolean) As String
        Return "INP:EATT:STAT " & OnOff(IsOn)
    End Function
    Public Shared Function AttenuatorElecState() As String
        Return "INP:EATT:STAT?"
    End Function
    Public Shared Function AttenuatorElec(ByVal Attenuation As Integer) As String
        Return "INP:EATT " & NumFormat(CDbl(Attenuation), String.Empty)
    End Function
    Public Shared Function AttenuatorElec() As String
        Return AttenuatorElec(eSCPIKeyword.CURRent)
    End Function
    Public Shared Function AttenuatorElec(ByVal SCPIKeyword As eSCPIKeyword) As String
        Return "INP:EATT?" & Keyword(SCPIKeyword)
    End Function
    Public Shared Function AttenuatorElecAuto(ByVal IsOn As Boolean) As String
        Return "INP:EATT:AUTO " & OnOff(IsOn)
    End Function

    ' Preamplifier
    Public Shared Function Preamplifier(ByVal IsOn As Boolean) As String
        Return "INP:GAIN:STAT " & OnOff(IsOn)
    End Function
    Public Shared Function Preamplifier() As String
        Return "INP:GAIN:STAT?"
    End Function
    Public Shared Function PreamplifierGain(ByVal Value As Integer) As String
        Return "INP:GAIN:VAL " & NumFormat(Value)
    End Function
    Public Shared Function PreamplifierGain() As String
        Return "INP:GAIN:VAL?"
    End Function

    ' Mixer
    Public Shared Function MixLevel(ByVal Level As Double) As String
        Return "INP:MIX " & NumFormatNoKMG(Level, "dBm")
    End Function

#End Region


#Region "Sweep"

    Public Shared Function Sweep() As String
        Return "INIT:IMM"
    End Function
    Public Shared Function SweepCount(ByVal Count As Integer) As String
        Return "SWE:COUN " & NumFormat(Count)
    End Function
    Public Shared Function Sweeping(ByVal IsOn As Boolean) As String
        Return "INIT:CONT " & OnOff(IsOn)
    End Function
    Public Shared Function SweepTime(ByVal Time As Double) As String
        Return "SWE:TIME " & NumFormat(Time, "s")
    End Function

#End Region


#Region "Bandwidth, filter"

    ' RBW settings    
    Public Shared Function ZeroSpanRBW(ByVal Instrument As eInstrument, ByVal AnswerToOPT As String, ByVal ForcedBandwidth As eIQBandwidth, ByVal SampleClock As Double) As Integer
        ' Gets the supported zero-span bandwidth list from the analyzer properties; the
        ' eIQBandwidth value is converted to Integer and acts as the forced bandwidth.
        Dim InstProps As New cAnalyzerProperties(Instrument, AnswerToOPT)
        Return GetCorrectRBW(InstProps.ZeroSpanBWList, ForcedBandwidth, SampleClock)
    End Function
    Public Shared Function IQRBW(ByVal Instrument As eInstrument, ByVal AnswerToOPT As String, ByVal ForcedBandwidth As Integer, ByVal SampleClock As Double) As Integer
        Dim InstProps As New cAnalyzerProperties(Instrument, AnswerToOPT)
        Return GetCorrectRBW(InstProps.TraceIQBWList, ForcedBandwidth, SampleClock)
    End Function
    ''' <summary>
    ''' Picks the bandwidth to use from AvailableBWs: an exact match to the target rate, else the
    ''' first list entry larger than it, else the last entry. For example, with entries 10, 20, 40
    ''' and a target of 15 it returns 20, and with a target of 50 it returns 40.
    ''' </summary>
    Private Shared Function GetCorrectRBW(ByVal AvailableBWs() As Integer, ByVal ForcedBandwidth As Integer, ByVal SampleClock As Double) As Integer
        Dim rate As Integer = ForcedBandwidth
        ' A forced bandwidth of 0 means derive it from the sample clock: 10,000,000 gives
        ' 15,000,000. CInt rounds to the nearest integer and throws OverflowException if the
        ' product exceeds Integer range.
        If ForcedBandwidth = 0 Then
            rate = CInt(SampleClock * 1.5)
        End If

        ' A one-entry list returns that entry whatever the target rate is.
        If AvailableBWs.Length = 1 Then
            Return AvailableBWs(0)
        End If

        ' The exact-match pass comes first so a rate that is in the list is returned as it is.
        For i As Integer = 0 To AvailableBWs.GetUpperBound(0)
            If AvailableBWs(i) = rate Then Return rate
        Next
        ' Returns the first larger entry in list order; it is the smallest larger one only if the
        ' list is sorted in ascending order.
        For i As Integer = 0 To AvailableBWs.GetUpperBound(0)
            If AvailableBWs(i) > rate Then Return AvailableBWs(i)
        Next
        ' No entry equals or exceeds the rate, so the last entry is used; an empty list makes this
        ' index -1 and throws.
        Return AvailableBWs(AvailableBWs.GetUpperBound(0))
    End Function

    Public Shared Function RBW(ByVal BW As Double) As String
        ' Formats the number with SCPINum and a literal HZ suffix instead of going through
        ' NumFormat, so no unit prefix is applied.
        Return "BWID " & ValToString.SCPINum(BW) & "HZ"
    End Function
    Public Shared Function RBW(ByVal SCPIKeyword As eSCPIKeyword) As String
        Return "BWID?" & Keyword(SCPIKeyword)
    End Function
    Public Shared Function RBW() As String
        Return RBW(eSCPIKeyword.CURRent)
    End Function

    ' Filtertype (CHP,EMI,SPECTRUM)   
    Public Shared Function FilterType(ByVal Value As eFilterType) As String
        Return "BAND:TYPE " & eFilterTypeToString(Value)
    End Function

    ' Filter Delay Compensation
    Public Shared Function FilterDelayCompensation(ByVal IsOn As Boolean) As String
        Return "TRIG:HOLD:ADJ:AUTO " & OnOff(IsOn)
    End Function

#End Region


#Region "Trace Settings"

    'Trace modes
    Public Shared Function TraceMode(ByVal Trace As Integer, ByVal Mode As eTraceMode) As String
        ' The trace number becomes the suffix of TRAC; a value outside the Select leaves the
        ' command ending in "MODE " with no argument.
        Dim Command As String = "DISP:TRAC" & NumFormat(Trace) & ":MODE "
        Select Case Mode
            Case eTraceMode.AVERage
                Command &= "AVER"
            Case eTraceMode.BLANk
                Command &= "BLAN"
            Case eTraceMode.MAXHold
                Command &= "MAXH"
            Case eTraceMode.MINHold
                Command &= "MINH"
            Case eTraceMode.VIEW
                Command &= "VIEW"
            Case eTraceMode.WRITe
                Command &= "WRIT"
        End Select
        Return Command
    End Function

#End Region


#Region "Detectors"

    'detector settings
    Public Shared Function Detector(ByVal Trace As Integer, ByVal Mode As eDetector) As String
        ' Builds "SENS:DETn:FUNC " followed by the detector mnemonic, where n is the trace number.
        Dim Command As String = "SENS:DET" & NumFormat(Trace) & ":FUNC "
        Select Case Mode
            Case eDetector.AutoPeak
                Command &= "APE"
            Case eDetector.Negative
                Command &= "NEG"
            Case eDetector.Peak
                ' The Peak member maps to the positive-peak mnemonic POS.
                Command &= "POS"
            Case eDetector.Sample
                Command &= "SAMP"
            Case eDetector.RMS
                Command &= "RMS"
            Case eDetector.Average
                Command &= "AVER"
            Case eDetector.QuasiPeak
                Command &= "QPE"
        End Select
        Return Command
    End Function

#End Region


#Region "Gated Spectrum"

    ' Gated spectrum
    Public Shared Function Gate(ByVal IsOn As Boolean) As String
        Return "SWE:EGAT " & OnOff(IsOn)
    End Function
    Public Shared Function GateTiming(ByVal Delay As Double, ByVal Length As Double) As String
        Dim command As String = "SWE:EGAT:HOLD " & NumFormat(Delay, "s")
        ' The semicolon with no leading colon keeps the SWE:EGAT path, so LENG is read as
        ' SWE:EGAT:LENG.
        command &= ";LENG " & NumFormat(Length, "s")
        Return command
    End Function

#End Region


#Region "Trigger"

    ' Trigger Source
    Public Shared Function Trigger(ByVal TriggerSource As eTriggerSource) As String
        Return "TRIG:SEQ:SOUR " & eTriggerSourceToString(TriggerSource)
    End Function

    ''' <summary>
    ''' Offset is compensated within the instrument
    ''' </summary>
    Public Shared Function TriggerOffset(ByVal Offset As Double) As String
        ' The offset goes in as a trigger holdoff time in seconds.
        Return "TRIG:HOLD " & NumFormat(Offset, "s")
    End Function

#End Region


#Region "IQ Output"

    ' IQ-System
    Public Shared Function IQSystem(ByVal IsOn As Boolean) As String
        Return "TRAC:IQ:STAT " & OnOff(IsOn)
    End Function
    ' Balanced Inputs
    Public Shared Function IQBalanced(ByVal IsOn As Boolean) As String
        Return "INP:IQ:BAL:STAT " & OnOff(IsOn)
    End Function

    ' Dither
    Public Shared Function IQDither(ByVal IsOn As Boolean) As String
        Return "IQ:DITH:STAT " & OnOff(IsOn)
    End Function

    ' Low Pass Bypass Filter
    Public Shared Function IQLowPass(ByVal IsOn As Boolean) As String
        Return "IQ:LPAS:STAT " & OnOff(IsOn)
    End Function

    ' Wideband path (FSW)
    Public Shared Function IQWidebandPath(ByVal IsOnOffNA As Types.eOnOffNA) As String
        Dim param As String

        param = OnOff(IsOnOffNA)
        ' NA gives an empty parameter, and the whole command is then returned empty so the caller
        ' can skip sending it.
        If String.IsNullOrEmpty(param) Then Return String.Empty

        Return "TRAC:IQ:WBAN:STAT " & param
    End Function

    ' Always use RBW for IQ trace
    Public Shared Function IQConfig(ByVal Instrument As eInstrument, ByVal InstOpts As String, ByVal Config As sIQConfigElement) As String
        ' Builds one TRAC:IQ:SET command with seven comma-separated parameters in this fixed
        ' order: filter, bandwidth, sample rate, trigger source, slope, pre-trigger samples,
        ' sample count.
        Dim paramlist As List(Of String)

        paramlist = New List(Of String)

        paramlist.Add(eFilterTypeToString(Config.FilterType))
        ' The bandwidth comes from IQRBW, so a Config.RBW of 0 gets replaced with the supported
        ' value nearest above 1.5 times the sample rate.
        paramlist.Add(NumFormat(IQRBW(Instrument, InstOpts, Config.RBW, Config.SampleRate)) & "Hz")
        paramlist.Add(NumFormat(Config.SampleRate, "Hz"))
        paramlist.Add(eTriggerSourceToString(Config.TriggerSource))
        ' The trigger slope is always positive here; sIQConfigElement has no slope field.
        paramlist.Add("POS")
        paramlist.Add(NumFormat(Config.PreTriggerSamples))
        paramlist.Add(NumFormat(Config.Samples))

        Return "TRAC:IQ:SET " & Join(paramlist.ToArray, ",")
    End Function

    ' Binary format of the IQ Numbers
    Public Shared Function IQDataFormat(ByVal Value As eIQDataFormat) As String
        Return "TRAC:IQ:DATA:FORM " & eIQDataFormatToString(Value)
    End Function

    ' Measurement and Query of IQ data (to be used)
    ' Since FSQ: no longer needed, added for compatibility versions
    Public Shared Function IQMeasAndQuery() As String
        Return "TRAC:IQ:DATA?"
    End Function

    ' Query of IQ data
    ' calib path needs extra time
    ' FSVR: only singles can be done now, after a measurement, data can be printed via :DATA? only once. We need to query everything to fetch data
    Public Shared Function IQQueryData(ByVal RFPath As Boolean, ByVal Offset As Integer, ByVal Length As Integer) As String
        ' True reads from the RF path memory; False uses the AIQ form of the same query. Offset
        ' and Length are the first sample and the number of samples to read.
        If RFPath Then
            Return "TRAC:IQ:DATA:MEM? " & NumFormat(Offset) & "," & NumFormat(Length)
        Else
            Return "TRAC:IQ:DATA:MEM:AIQ? " & NumFormat(Offset) & "," & NumFormat(Length)
        End If
    End Function

#End Region

    
#Region "Markers"

    ' Use delta markers for compatibility with old Firmware version
    Public Shared Function Marker(ByVal MarkerNumber As Integer, ByVal MarkerMode As eMarkerMode, ByVal TraceNumber As Integer) As String
        ' Switches the marker on and assigns it to a trace in one string; Delta mode uses the DELT
        ' header instead of MARK.
        Dim firstpart As String
        Dim paramlist As List(Of String)

        paramlist = New List(Of String)

        If MarkerMode = eMarkerMode.Normal Then
            firstpart = "CALC:MARK" & NumFormat(MarkerNumber)
        Else
            firstpart = "CALC:DELT" & NumFormat(MarkerNumber)
        End If

        paramlist.Add(firstpart & ":STATE ON")
        paramlist.Add(firstpart & ":TRAC " & NumFormat(TraceNumber))

        ' Marker 1 in normal mode on trace 2 gives "CALC:MARK1:STATE ON;:CALC:MARK1:TRAC 2", where
        ' ";:" starts each command again from the root.
        Return Join(paramlist.ToArray(), ";:")
    End Function

    Public Shared Function MarkerPosPeak(ByVal MarkerNumber As Integer, ByVal MarkerMode As eMarkerMode) As String
        Dim firstpart As String

        If MarkerMode = eMarkerMode.Normal Then
            firstpart = "CALC:MARK" & NumFormat(MarkerNumber)
        Else
            firstpart = "CALC:DELT" & NumFormat(MarkerNumber)
        End If

        ' The bare semicolon keeps the marker path, so Y? reads the level at the marker after it
        ' moves to the peak.
        Return firstpart & ":MAX;Y?"
    End Function
    Public Shared Function MarkerNegPeak(ByVal MarkerNumber As Integer, ByVal MarkerMode As eMarkerMode) As String
        Dim firstpart As String

        If MarkerMode = eMarkerMode.Normal Then
            firstpart = "CALC:MARK" & NumFormat(MarkerNumber)
        Else
            firstpart = "CALC:DELT" & NumFormat(MarkerNumber)
        End If

        Return firstpart & ":MIN;Y?"
    End Function

    ''' <summary>
    ''' normally used to query the frequency of the marker maximum
    ''' </summary>
    Public Shared Function MarkerXValue(ByVal MarkerNumber As Integer, ByVal MarkerMode As eMarkerMode) As String
        Dim firstpart As String

        If MarkerMode = eMarkerMode.Normal Then
            firstpart = "CALC:MARK" & NumFormat(MarkerNumber)
        Else
            firstpart = "CALC:DELT" & NumFormat(MarkerNumber)
        End If

        ' Returns only the query for the marker X value; it does not move the marker first.
        Return firstpart & ":X?"
    End Function

#End Region

#Region "Time Domain Power (FSx)"


    ' Switch on all powers    
    Public Shared Function TimeDomainPowerOn(ByVal RMS As Boolean, ByVal Peak As Boolean, ByVal Mean As Boolean, ByVal StdDev As Boolean) As String
        ' Each of the four settings ends in ";:", and the last two characters are then cut off;
        ' there are always four parts, so the string never comes out too short. These commands
        ' always address marker 1.
        Dim command As String = String.Empty
        command &= "CALC:MARK1:FUNC:SUMM:RMS:STAT " & OnOff(RMS) & ";:"
        command &= "CALC:MARK1:FUNC:SUMM:PPE:STAT " & OnOff(Peak) & ";:"
        command &= "CALC:MARK1:FUNC:SUMM:MEAN:STAT " & OnOff(Mean) & ";:"
        command &= "CALC:MARK1:FUNC:SUMM:SDEV:STAT " & OnOff(StdDev) & ";:"
        Return command.Substring(0, command.Length - 2)
    End Function
    Public Shared Function TimeDomainPowerLimits(ByVal Left As Double, ByVal Right As Double) As String
        Return "CALC:MARK:X:SLIM ON;:CALC:MARK:X:SLIM:LEFT " & NumFormat(Left, "s") & ";:CALC:MARK:X:SLIM:RIGHT " & NumFormat(Right, "s")
    End Function
    Public Shared Function TimeDomainPowerQuery(ByVal RMS As Boolean, ByVal Peak As Boolean, ByVal Mean As Boolean, ByVal StdDev As Boolean) As String
        ' At least one flag must be true: with none set, the string is empty and Substring gets a
        ' length of -2 and throws.
        Dim command As String = String.Empty
        If RMS Then command &= "CALC:MARK:FUNC:SUMM:RMS:RES?;:"
        If Peak Then command &= "CALC:MARK:FUNC:SUMM:PPE:RES?;:"
        If Mean Then command &= "CALC:MARK:FUNC:SUMM:MEAN:RES?;:"
        If StdDev Then command &= "CALC:MARK:FUNC:SUMM:SDEV:RES?;:"
        ' Removes the final ";:" so the chained queries end cleanly, for example RMS and Mean give
        ' "CALC:MARK:FUNC:SUMM:RMS:RES?;:CALC:MARK:FUNC:SUMM:MEAN:RES?".
        Return command.Substring(0, command.Length - 2)
    End Function
    Public Shared Function TimeDomainPowerQueryRMS() As String
        Return "CALC:MARK:FUNC:SUMM:RMS:RES?"
    End Function
    Public Shared Function TimeDomainPowerQueryPeak() As String
        Return "CALC:MARK:FUNC:SUMM:PPE:RES?"
    End Function
    Public Shared Function TimeDomainPowerQueryMean() As String
        Return "CALC:MARK:FUNC:SUMM:MEAN:RES?"
    End Function
    Public Shared Function TimeDomainPowerQueryStdDev() As String
        Return "CALC:MARK:FUNC:SUMM:SDEV:RES?"
    End Function

    ' first: query data
    Public Shared Function QueryTrace(ByVal Number As Integer) As String
        ' Same query as TraceQuery(Integer), but the number is formatted with ToString and Trim
        ' instead of NumFormat.
        Return "TRACE:DATA? TRACE" & Number.ToString.Trim
    End Function

    ' Used for Calibration measurements (ListMode is not suitable for RFCAL resolutions)
    Public Shared Function ListModeSet(ByVal RMS As Boolean, ByVal Peak As Boolean, ByVal Mean As Boolean, _
                                        ByVal TriggerSource As eTriggerSource, ByVal TriggerSlope As eTriggerSlope, ByVal TriggerOffset As Double, ByVal GateLength As Double) As String
        Dim command As String = String.Empty

        ' Parameters follow in the order the instrument expects, which differs from this method's
        ' own parameter order.
        command &= "SENS:LIST:POW:SET "

        ' Peak is written before RMS, so callers must not assume the argument order.
        command &= OnOff(Peak) & ","
        command &= OnOff(RMS) & ","
        command &= OnOff(Mean) & ","
        command &= eTriggerSourceToString(TriggerSource) & ","
        command &= eTriggerSlopeToString(TriggerSlope) & ","
        command &= NumFormat(TriggerOffset, "s") & ","
        command &= NumFormat(GateLength, "s")

        Return command
    End Function
    Public Shared Function ListModeLoadList(ByRef Command As String) As String
        ' Command is expected to be the point list from ListModeList; it is appended unchanged and
        ' is not modified despite ByRef.
        Return "SENS:LIST:POW " & Command
    End Function
    Public Shared Function ListModeLoadAndQuery(ByRef Command As String) As String
        ' The query form loads the list and returns results in one exchange, unlike
        ' ListModeLoadList followed by ListModeQueryResult.
        Return "SENS:LIST:POW? " & Command
    End Function
    Public Shared Function ListModeQueryResult() As String
        Return "SENS:LIST:POW:RES?"
    End Function

    ''' <summary>
    ''' Measurement points for list mode
    ''' Every list item contains:
    ''' FREQ, REFL[, RFAT[, EATT[, FILT[, RBW[, VBW[, MTIM[, HDEL]]]]]]]
    ''' HDEL always set to 0
    ''' </summary>
    Public Shared Function ListModeList(ByRef MeasPoints() As sListModeElement) As String
        Dim ParamList As List(Of String)
        Dim MeasList As New List(Of String)

        ParamList = New List(Of String)

        ' Every point adds nine values, and points are joined with the same comma as values, so
        ' two points make one flat list of 18 values.
        For Each measpoint As sListModeElement In MeasPoints
            ' The one ParamList is reused for every point; clearing it is safe because Join has
            ' already copied the previous point into a string.
            ParamList.Clear()
            ParamList.Add(NumFormat(measpoint.Frequency, "Hz"))
            ParamList.Add(NumFormatNoKMG(measpoint.RefLevel, "dBm"))
            ParamList.Add(NumFormatNoKMG(measpoint.RFAtt, "dB"))
            ' IIf evaluates both branches, so the dB formatting also runs when the value is -1,
            ' but only OFF is used.
            ParamList.Add(CStr(IIf(measpoint.ElecAtt = -1, "OFF", NumFormatNoKMG(measpoint.ElecAtt, "dB"))))
            ParamList.Add(eFilterTypeToString(measpoint.FilterType))
            ParamList.Add(NumFormat(measpoint.RBW, "Hz"))
            ParamList.Add(NumFormat(measpoint.VBW, "Hz"))
            ParamList.Add(NumFormat(measpoint.MeasTime, "s"))
            ' The hold delay is always sent as zero.
            ParamList.Add("0")

            MeasList.Add(Join(ParamList.ToArray(), ","))
        Next

        Return Join(MeasList.ToArray(), ",")
    End Function

#End Region

    
#Region "VSA - general"

    ' Instrument Mode
    Public Shared Function VSAOn(ByRef IsOn As Boolean) As String
        ' True selects the DDEM instrument mode and False returns to spectrum analysis (SAN); the
        ' Object returned by IIf is converted to String implicitly.
        Return IIf(IsOn, "INST DDEM", "INST SAN")
    End Function

#End Region


#Region "GSM Measurement Concept"

    ' Switch on GSM Concept
    Public Shared Function GSMOn(ByRef IsOn As Boolean) As String
        ' Same pattern as VSAOn, using the MGSM mode in place of DDEM.
        Return IIf(IsOn, "INST MGSM", "INST SAN")
    End Function
    ' Select GSM Modulation (GMSK or EDGE)
    Public Shared Function GSMModulation(ByRef Mode As eGSMModulation) As String
        Return "CONF:MTYP " & eGSMModulationToString(Mode)
    End Function
    ' Select GSM Measurement mode
    Public Shared Function GSMMeasMode(ByRef Mode As eGSMMeasMode) As String
        ' The converter already returns the whole CONF:BURS command, so nothing is added.
        Return eGSMMeasModeToString(Mode)
    End Function
    ' Apply external trigger SYNC command
    Public Shared Function GSMExtTrigger(ByVal TriggerOffset As Double) As String
        ' Formats the offset with SCPINum and a literal "s" instead of NumFormat.
        Return "TRIG:SYNC:ADJ:EXT " & ValToString.SCPINum(TriggerOffset) & "s"
    End Function

    'Get precycled Autolevel Time
    Public Shared Function GSMReadAutoLevelTime() As String
        Return "READ:AUTO:LEVTime?"
    End Function

    Public Shared Function GSMFetchPhaseFreqError() As String
        Dim paramlist As New List(Of String)

        paramlist.Add("FETC:BURS:PERR:PEAK:MAX?")
        paramlist.Add("FETC:BURS:PERR:PEAK:AVER?")
        paramlist.Add("FETC:BURS:PERR:RMS:MAX?")
        paramlist.Add("FETC:BURS:PERR:RMS:AVER?")
        paramlist.Add("FETC:BURS:FERR:MAX?")
        paramlist.Add("FETC:BURS:FERR:AVER?")
        paramlist.Add("FETC:BURS:IQOF:MAX?")
        paramlist.Add("FETC:BURS:IQOF:AVER?")
        paramlist.Add("FETC:BURS:IQIM:MAX?")
        paramlist.Add("FETC:BURS:IQIM:AVER?")

        ' Chains ten fetch queries with ";:" so one request returns peak and RMS phase error,
        ' frequency error, IQ offset and IQ imbalance, each as maximum then average, in this
        ' order.
        Return Join(paramlist.ToArray, ";:")
    End Function

#End Region

End Class
End Namespace
