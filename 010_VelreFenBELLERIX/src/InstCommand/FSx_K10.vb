' Builds text command and query strings for a measurement instrument, and reads back its
' modulation summary answer. The Shared functions only return strings, or numbers for the two
' angle conversions; the caller sends the strings and reads the replies. A typical path is to send
' MeasMode for an eMeasMode and optionally set slots, statistic count, capture time and
' synchronization. The caller then sends the DemodSummary query and passes the comma-separated
' reply to the sDemodResults constructor, whose indexer reads one field per eDemodResults value.
' Reg and Unreg wrap key and value text in a CONF:DSP command followed by a start-and-wait
' sequence, and the Shared functions share no field.
Namespace InstCommand
''' <summary>
''' All members are Shared functions or nested types, so the class is used without an instance.
''' Commands are built by string concatenation, with numeric arguments formatted by NumFormat.
''' </summary>
Public Class FSx_K10
    Inherits cShortCutServices
#Region "Enums"

#Region "Demodulation Results"
    ''' <summary>
    ''' Holds one reply to the DemodSummary query, split into its comma-separated fields. The fields
    ''' stay as text and are converted to Double only when a result is read. It keeps no other
    ''' state, so the same instance can be read any number of times.
    ''' </summary>
    Public Structure sDemodResults
        ''' <summary>
        ''' Field i of the reply, in reply order, with eDemodResults values used directly as
        ''' indices. It stays Nothing when the structure comes from its default parameterless
        ''' constructor, and reading any result then throws a NullReferenceException.
        ''' </summary>
        Private InstrumentAnswer() As String

        ''' <summary>
        ''' Splits the whole reply once on commas. No field count is checked here, so a short reply
        ''' is only noticed when a missing index is read.
        ''' </summary>
        Sub New(ByVal ModSumAllAnswer As String)
            InstrumentAnswer = StringOp.Manipulation.SplitFast(ModSumAllAnswer, ",")
        End Sub

        ''' <summary>
        ''' Returns the value read through Result as text, with a display format chosen from the
        ''' kind of measurement, so callers get units without knowing the field layout. For example,
        ''' PhaseError_RMS_Average (17) reads field 17 and is formatted with ePredefFormats.Degree.
        ''' BurstPower_Peak (42) reads field 42 and gets ePredefFormats.dBm.
        ''' </summary>
        ReadOnly Property ResultAsString(ByVal ResultToQuery As eDemodResults) As String
            Get
                Dim Val As Double
                Dim fmt As StringOp.ePredefFormats

                ' The number is fetched through the indexer first, so ResultAsString and Result
                ' always read the same field for the same key.
                Val = Me.Result(ResultToQuery)

                ' Formats are grouped by measurement kind, not by statistic. EVM, magnitude error,
                ' IQ offset and IQ imbalance entries use Percentage, and phase error uses Degree.
                ' Origin offset suppression and amplitude droop use dB, frequency error uses Hz
                ' and burst power uses dBm. A new eDemodResults member needs a case here as well
                ' as in Result.
                Select Case ResultToQuery
                    Case eDemodResults.EVM_RMS_Current
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.EVM_RMS_Average
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.EVM_RMS_Peak
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.EVM_RMS_StdDev
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.EVM_Peak_Current
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.EVM_Peak_Average
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.EVM_Peak_Peak
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.EVM_Peak_StdDev
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagError_RMS_Current
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagError_RMS_Average
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagError_RMS_Peak
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagError_RMS_StdDev
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagErrorPeak_Current
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagErrorPeak_Average
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagErrorPeak_Peak
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagErrorPeak_StdDev
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.PhaseError_RMS_Current
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.PhaseError_RMS_Average
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.PhaseError_RMS_Peak
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.PhaseError_RMS_StdDev
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.PhaseError_Peak_Current
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.PhaseError_Peak_Average
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.PhaseError_Peak_Peak
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.PhaseError_Peak_StdDev
                        fmt = StringOp.ePredefFormats.Degree
                    Case eDemodResults.OrigOffsSuppression_Current
                        fmt = StringOp.ePredefFormats.dB
                    Case eDemodResults.OrigOffsSuppression_Average
                        fmt = StringOp.ePredefFormats.dB
                    Case eDemodResults.OrigOffsSuppression_Peak
                        fmt = StringOp.ePredefFormats.dB
                    Case eDemodResults.OrigOffsSuppression_StdDev
                        fmt = StringOp.ePredefFormats.dB
                    Case eDemodResults.IQOffset_Current
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.IQOffset_Average
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.IQOffset_Peak
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.IQOffset_StdDev
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.IQImbalance_Current
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.IQImbalance_Average
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.IQImbalance_Peak
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.IQImbalance_StdDev
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.FrequencyError_Current
                        fmt = StringOp.ePredefFormats.Hz
                    Case eDemodResults.FrequencyError_Average
                        fmt = StringOp.ePredefFormats.Hz
                    Case eDemodResults.FrequencyError_Peak
                        fmt = StringOp.ePredefFormats.Hz
                    Case eDemodResults.FrequencyError_StdDev
                        fmt = StringOp.ePredefFormats.Hz
                    Case eDemodResults.BurstPower_Current
                        fmt = StringOp.ePredefFormats.dBm
                    Case eDemodResults.BurstPower_Average
                        fmt = StringOp.ePredefFormats.dBm
                    Case eDemodResults.BurstPower_Peak
                        fmt = StringOp.ePredefFormats.dBm
                    Case eDemodResults.BurstPower_StdDev
                        fmt = StringOp.ePredefFormats.dBm
                    Case eDemodResults.AmpDroop_Current
                        fmt = StringOp.ePredefFormats.dB
                    Case eDemodResults.AmpDroop_Average
                        fmt = StringOp.ePredefFormats.dB
                    Case eDemodResults.AmpDroop_Peak
                        fmt = StringOp.ePredefFormats.dB
                    Case eDemodResults.AmpDroop_StdDev
                        fmt = StringOp.ePredefFormats.dB
                    ' The three 95-percentile results follow the grouping of their RMS
                    ' counterparts: EVM and magnitude error use Percentage, and phase error uses
                    ' Degree.
                    Case eDemodResults.EVM_95Percentile
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.MagError_95Percentile
                        fmt = StringOp.ePredefFormats.Percentage
                    Case eDemodResults.PhaseError_95Percentile
                        fmt = StringOp.ePredefFormats.Degree
                    Case Else
                        StringOp.ValToString.Convert(Val, StringOp.ePredefFormats.None)
                End Select

                ' The conversion to text happens once, after the format is chosen, so the cases
                ' above only set fmt.
                Return StringOp.ValToString.Convert(Val, fmt)

            End Get
        End Property

        ''' <summary>
        ''' Default indexer, so a result is read as results(eDemodResults.X) on an instance. Each
        ''' case reads the field whose position equals the enum value and parses it with Val. A
        ''' value with no case leaves the Select without returning, and the property then yields the
        ''' default Double, 0.
        ''' </summary>
        Default ReadOnly Property Result(ByVal ResultToQuery As eDemodResults) As Double
            Get
                ' The mapping is positional: enum value n reads InstrumentAnswer(n) for fields 0
                ' to 50. A reply with fewer than 51 fields throws IndexOutOfRangeException for any
                ' field it lacks. Reordering either eDemodResults or the reply changes every
                ' lookup at once.
                Select Case ResultToQuery
                    Case eDemodResults.EVM_RMS_Current
                        ' Val reads the leading number in the text and stops at the first
                        ' character it cannot parse, returning 0 if there is none. It always uses
                        ' a period as the decimal separator, whatever the current culture, so a
                        ' field such as 1.23E-2 yields 0.0123.
                        Return Val(InstrumentAnswer(0))
                    Case eDemodResults.EVM_RMS_Average
                        Return Val(InstrumentAnswer(1))
                    Case eDemodResults.EVM_RMS_Peak
                        Return Val(InstrumentAnswer(2))
                    Case eDemodResults.EVM_RMS_StdDev
                        Return Val(InstrumentAnswer(3))
                    Case eDemodResults.EVM_Peak_Current
                        Return Val(InstrumentAnswer(4))
                    Case eDemodResults.EVM_Peak_Average
                        Return Val(InstrumentAnswer(5))
                    Case eDemodResults.EVM_Peak_Peak
                        Return Val(InstrumentAnswer(6))
                    Case eDemodResults.EVM_Peak_StdDev
                        Return Val(InstrumentAnswer(7))
                    Case eDemodResults.MagError_RMS_Current
                        Return Val(InstrumentAnswer(8))
                    Case eDemodResults.MagError_RMS_Average
                        Return Val(InstrumentAnswer(9))
                    Case eDemodResults.MagError_RMS_Peak
                        Return Val(InstrumentAnswer(10))
                    Case eDemodResults.MagError_RMS_StdDev
                        Return Val(InstrumentAnswer(11))
                    Case eDemodResults.MagErrorPeak_Current
                        Return Val(InstrumentAnswer(12))
                    Case eDemodResults.MagErrorPeak_Average
                        Return Val(InstrumentAnswer(13))
                    Case eDemodResults.MagErrorPeak_Peak
                        Return Val(InstrumentAnswer(14))
                    Case eDemodResults.MagErrorPeak_StdDev
                        Return Val(InstrumentAnswer(15))
                    Case eDemodResults.PhaseError_RMS_Current
                        Return Val(InstrumentAnswer(16))
                    Case eDemodResults.PhaseError_RMS_Average
                        Return Val(InstrumentAnswer(17))
                    Case eDemodResults.PhaseError_RMS_Peak
                        Return Val(InstrumentAnswer(18))
                    Case eDemodResults.PhaseError_RMS_StdDev
                        Return Val(InstrumentAnswer(19))
                    Case eDemodResults.PhaseError_Peak_Current
                        Return Val(InstrumentAnswer(20))
                    Case eDemodResults.PhaseError_Peak_Average
                        Return Val(InstrumentAnswer(21))
                    Case eDemodResults.PhaseError_Peak_Peak
                        Return Val(InstrumentAnswer(22))
                    Case eDemodResults.PhaseError_Peak_StdDev
                        Return Val(InstrumentAnswer(23))
                    Case eDemodResults.OrigOffsSuppression_Current
                        Return Val(InstrumentAnswer(24))
                    Case eDemodResults.OrigOffsSuppression_Average
                        Return Val(InstrumentAnswer(25))
                    Case eDemodResults.OrigOffsSuppression_Peak
                        Return Val(InstrumentAnswer(26))
                    Case eDemodResults.OrigOffsSuppression_StdDev
                        Return Val(InstrumentAnswer(27))
                    Case eDemodResults.IQOffset_Current
                        Return Val(InstrumentAnswer(28))
                    Case eDemodResults.IQOffset_Average
                        Return Val(InstrumentAnswer(29))
                    Case eDemodResults.IQOffset_Peak
                        Return Val(InstrumentAnswer(30))
                    Case eDemodResults.IQOffset_StdDev
                        Return Val(InstrumentAnswer(31))
                    Case eDemodResults.IQImbalance_Current
                        Return Val(InstrumentAnswer(32))
                    Case eDemodResults.IQImbalance_Average
                        Return Val(InstrumentAnswer(33))
                    Case eDemodResults.IQImbalance_Peak
                        Return Val(InstrumentAnswer(34))
                    Case eDemodResults.IQImbalance_StdDev
                        Return Val(InstrumentAnswer(35))
                    Case eDemodResults.FrequencyError_Current
                        Return Val(InstrumentAnswer(36))
                    Case eDemodResults.FrequencyError_Average
                        Return Val(InstrumentAnswer(37))
                    Case eDemodResults.FrequencyError_Peak
                        Return Val(InstrumentAnswer(38))
                    Case eDemodResults.FrequencyError_StdDev
                        Return Val(InstrumentAnswer(39))
                    Case eDemodResults.BurstPower_Current
                        Return Val(InstrumentAnswer(40))
                    Case eDemodResults.BurstPower_Average
                        Return Val(InstrumentAnswer(41))
                    Case eDemodResults.BurstPower_Peak
                        Return Val(InstrumentAnswer(42))
                    Case eDemodResults.BurstPower_StdDev
                        Return Val(InstrumentAnswer(43))
                    Case eDemodResults.AmpDroop_Current
                        Return Val(InstrumentAnswer(44))
                    Case eDemodResults.AmpDroop_Average
                        Return Val(InstrumentAnswer(45))
                    Case eDemodResults.AmpDroop_Peak
                        Return Val(InstrumentAnswer(46))
                    Case eDemodResults.AmpDroop_StdDev
                        Return Val(InstrumentAnswer(47))
                    Case eDemodResults.EVM_95Percentile
                        Return Val(InstrumentAnswer(48))
                    Case eDemodResults.MagError_95Percentile
                        Return Val(InstrumentAnswer(49))
                    Case eDemodResults.PhaseError_95Percentile
                        ' This is the highest index read; any fields after it in the reply stay in
                        ' the array but are never used.
                        Return Val(InstrumentAnswer(50))
                End Select
            End Get
        End Property

    End Structure

    ''' <summary>
    ''' The explicit values 0 to 50 are the field positions in the DemodSummary reply used by
    ''' sDemodResults.Result, so they must stay in reply order. Results come in groups of four per
    ''' measurement (current, average, peak, standard deviation), followed by three single
    ''' 95-percentile entries. DemodResult maps a subset of these members to single-value queries.
    ''' </summary>
    Public Enum eDemodResults As Integer
        <System.ComponentModel.Description("EVM, RMS, Current")> EVM_RMS_Current = 0
        <System.ComponentModel.Description("EVM, RMS, Average")> EVM_RMS_Average = 1
        <System.ComponentModel.Description("EVM, RMS, Peak")> EVM_RMS_Peak = 2
        <System.ComponentModel.Description("EVM, RMS, Standard Deviation")> EVM_RMS_StdDev = 3

        <System.ComponentModel.Description("EVM, Peak, Current")> EVM_Peak_Current = 4
        <System.ComponentModel.Description("EVM, Peak, Average")> EVM_Peak_Average = 5
        <System.ComponentModel.Description("EVM, Peak, Peak")> EVM_Peak_Peak = 6
        <System.ComponentModel.Description("EVM, Peak, Standard Deviation")> EVM_Peak_StdDev = 7

        <System.ComponentModel.Description("Magniture Error, RMS, Current")> MagError_RMS_Current = 8
        <System.ComponentModel.Description("Magniture Error, RMS, Average")> MagError_RMS_Average = 9
        <System.ComponentModel.Description("Magniture Error, RMS, Peak")> MagError_RMS_Peak = 10
        <System.ComponentModel.Description("Magniture Error, RMS, Standard Deviation")> MagError_RMS_StdDev = 11

        <System.ComponentModel.Description("Magniture Error, Peak, Current")> MagErrorPeak_Current = 12
        <System.ComponentModel.Description("Magniture Error, Peak, Average")> MagErrorPeak_Average = 13
        <System.ComponentModel.Description("Magniture Error, Peak, Peak")> MagErrorPeak_Peak = 14
        <System.ComponentModel.Description("Magniture Error, Peak, Standard Deviation")> MagErrorPeak_StdDev = 15

        <System.ComponentModel.Description("Phase Error, RMS, Current")> PhaseError_RMS_Current = 16
        <System.ComponentModel.Description("Phase Error, RMS, Average")> PhaseError_RMS_Average = 17
        <System.ComponentModel.Description("Phase Error, RMS, Peak")> PhaseError_RMS_Peak = 18
        <System.ComponentModel.Description("Phase Error, RMS, Standard Deviation")> PhaseError_RMS_StdDev = 19

        <System.ComponentModel.Description("Phase Error, Peak, Current")> PhaseError_Peak_Current = 20
        <System.ComponentModel.Description("Phase Error, Peak, Average")> PhaseError_Peak_Average = 21
        <System.ComponentModel.Description("Phase Error, Peak, Peak")> PhaseError_Peak_Peak = 22
        <System.ComponentModel.Description("Phase Error, Peak, Standard Deviation")> PhaseError_Peak_StdDev = 23

        <System.ComponentModel.Description("Origin Offset Suppression, Current")> OrigOffsSuppression_Current = 24
        <System.ComponentModel.Description("Origin Offset Suppression, Average")> OrigOffsSuppression_Average = 25
        <System.ComponentModel.Description("Origin Offset Suppression, Peak")> OrigOffsSuppression_Peak = 26
        <System.ComponentModel.Description("Origin Offset Suppression, Standard Deviation")> OrigOffsSuppression_StdDev = 27

        <System.ComponentModel.Description("IQ Offset, Current")> IQOffset_Current = 28
        <System.ComponentModel.Description("IQ Offset, Average")> IQOffset_Average = 29
        <System.ComponentModel.Description("IQ Offset, Peak")> IQOffset_Peak = 30
        <System.ComponentModel.Description("IQ Offset, Standard Deviation")> IQOffset_StdDev = 31

        <System.ComponentModel.Description("IQ Imbalance, Current")> IQImbalance_Current = 32
        <System.ComponentModel.Description("IQ Imbalance, Average")> IQImbalance_Average = 33
        <System.ComponentModel.Description("IQ Imbalance, Peak")> IQImbalance_Peak = 34
        <System.ComponentModel.Description("IQ Imbalance, Standard Deviation")> IQImbalance_StdDev = 35

        <System.ComponentModel.Description("Frequency Error, Current")> FrequencyError_Current = 36
        <System.ComponentModel.Description("Frequency Error, Average")> FrequencyError_Average = 37
        <System.ComponentModel.Description("Frequency Error, Peak")> FrequencyError_Peak = 38
        <System.ComponentModel.Description("Frequency Error, Standard Deviation")> FrequencyError_StdDev = 39

        <System.ComponentModel.Description("Burst Power, Current")> BurstPower_Current = 40
        <System.ComponentModel.Description("Burst Power, Average")> BurstPower_Average = 41
        <System.ComponentModel.Description("Burst Power, Peak")> BurstPower_Peak = 42
        <System.ComponentModel.Description("Burst Power, Standard Deviation")> BurstPower_StdDev = 43

        <System.ComponentModel.Description("Amplitude Droop, Current")> AmpDroop_Current = 44
        <System.ComponentModel.Description("Amplitude Droop, Average")> AmpDroop_Average = 45
        <System.ComponentModel.Description("Amplitude Droop, Peak")> AmpDroop_Peak = 46
        <System.ComponentModel.Description("Amplitude Droop, Standard Deviation")> AmpDroop_StdDev = 47

        <System.ComponentModel.Description("EVM, 95%-ile")> EVM_95Percentile = 48
        <System.ComponentModel.Description("Magniture Error, 95%-ile")> MagError_95Percentile = 49
        <System.ComponentModel.Description("Phase Error, 95%-ile")> PhaseError_95Percentile = 50
    End Enum

    ''' <summary>
    ''' Members have no explicit values, so they number 0 to 19 in declaration order. WindowType and
    ''' MeasMode translate each member into instrument text, and some members share the same text in
    ''' one or both of them.
    ''' </summary>
    Public Enum eMeasMode As Integer
        <System.ComponentModel.Description("PvT, Full")> PvT_Full
        <System.ComponentModel.Description("PvT, Rise & Fall")> PvT_RiseAndFall
        <System.ComponentModel.Description("PvT, Rising")> PvT_Rising
        <System.ComponentModel.Description("PvT, Falling")> PvT_Falling
        <System.ComponentModel.Description("PvT, Top HighRes")> PvT_Top
        <System.ComponentModel.Description("Power vs Slot")> Power_vs_Slot
        <System.ComponentModel.Description("Modulation Table")> Mod_Table
        <System.ComponentModel.Description("EVM vs Time")> Mod_EVMVsTime
        <System.ComponentModel.Description("Mag Error vs Time")> Mod_MagErrorVsTime
        <System.ComponentModel.Description("Mag Capture")> MagCapture
        <System.ComponentModel.Description("Phase Error vs Time")> Mod_PhaseErrorVsTime
        <System.ComponentModel.Description("Constellation")> Mod_Constellation
        <System.ComponentModel.Description("Trigger to Sync Graph")> TriggerToSync_Graph
        <System.ComponentModel.Description("Trigger to Sync Table")> TriggerToSync_Table
        <System.ComponentModel.Description("Modulation Spectrum Graph")> Spec_Mod_Graph
        <System.ComponentModel.Description("Modulation Spectrum List")> Spec_Mod_List
        <System.ComponentModel.Description("Wide Modulation Spectrum")> Spec_Wide_Mod
        <System.ComponentModel.Description("Transient Spectrum Graph")> Spec_Trans_Graph
        <System.ComponentModel.Description("Transient Spectrum List")> Spec_Trans_List
        <System.ComponentModel.Description("Wide Transient Spectrum")> Spec_Wide_Trans

    End Enum
#End Region

    ''' <summary>
    ''' Translated to command text by Synchronization(Sync); the numeric values 0 to 3 themselves
    ''' are never sent.
    ''' </summary>
    Public Enum eSynchronization As Integer
        <System.ComponentModel.Description("Burst+TSC")> ALL
        <System.ComponentModel.Description("TSC")> TSC
        <System.ComponentModel.Description("Burst")> BURSt
        <System.ComponentModel.Description("None")> NONE

    End Enum

#Region "Registry Keys"
    ''' <summary>
    ''' Reg and Unreg send Key.ToString, which for an enum is the member name, so these names are
    ''' the literal keys the instrument receives and renaming a member changes the key sent. Neither
    ''' the Description text nor the implicit numeric values appear in any command built here.
    ''' </summary>
    Public Enum eRegistryKeys As Integer
        <System.ComponentModel.Description("Message History: WriteMessageHistoryToFile: 7225: Global activation of writing of the message history xml log file. Here used as a password.")> WriteMessageHistoryToFile
        <System.ComponentModel.Description("Message History: WriteMessageHistoryToFileAfterEveryMessageAdd: 0 = Do not write a log file after adding a new message to the message history.")> WriteMessageHistoryToFileAfterEveryMessageAdd
        <System.ComponentModel.Description("Message History: MessageHistoryFullLogFileName: String containing the file name including the path for the message history log file. The filename should have the extension '.xml'. ")> MessageHistoryFullLogFileName
        <System.ComponentModel.Description("Message History: MessageHistoryBufferDepth: value = Depth of message history, i.e. length of message history buffer, value>0.")> MessageHistoryBufferDepth
        <System.ComponentModel.Description("Message History: MessageHistoryRemoteLogIPAndPort: IP address and port of remote PC, e.g. '127.0.0.1:11000'.")> MessageHistoryRemoteLogIPAndPort
        <System.ComponentModel.Description("Fast linear decision")> FastLinDecision
        <System.ComponentModel.Description("Detector algorithm (L)")> DetectorAlgorithm
        <System.ComponentModel.Description("Replace standard bits (-1 means according to user)")> ReplaceStdBits
        <System.ComponentModel.Description("umber of capture buffers to dump")> DumpCaptureBuffers
        <System.ComponentModel.Description("Minimum synchronization threshold")> IQCThreshold
        <System.ComponentModel.Description("Activate meas filter for GMSK (bool)")> GMSKMeasFilter
        <System.ComponentModel.Description("Sender Sequence: Bits are parse from the SenderSeq string into the SenderSeq vector")> SenderSeqFile
        <System.ComponentModel.Description("Sender Sequence: Mey errors in sender sequence")> MaxSeqErrors
        <System.ComponentModel.Description("FuzzySearchMagSymbolsSlot, e.g 3.0.")> FuzzySearchMagSymbolsSlot
        <System.ComponentModel.Description("FuzzySearchMagSymbolsExtern, e,g 2.0.")> FuzzySearchMagSymbolsPower
        <System.ComponentModel.Description("SyncFoundThreshold, e.g. 0.999.")> SyncFoundThreshold
        <System.ComponentModel.Description("ShowSyncFound (bool)")> ShowSyncFound
        <System.ComponentModel.Description("Demod trace display (a value < 1 will result in DisplayOv = DemodTraceOv)")> DisplayOvDemodTrace
        <System.ComponentModel.Description("DA estimator: The default value is chosen such that it is ignored. Set a value >= 0 to use it. See 'DataAidedEstimation9x9Implementation.cpp'.")> NofIterationsDA
        <System.ComponentModel.Description("DA estimator: BetaBound, e.g. -5.75646273248512")> BetaBound
        <System.ComponentModel.Description("PhaseErrorVsTimeGridMax, e.g. 10.0.")> PhaseErrorVsTimeGridMax
        <System.ComponentModel.Description("PhaseErrorVsTimeGridMin, e.g. -10.0.")> PhaseErrorVsTimeGridMin
        <System.ComponentModel.Description("PhaseErrorVsTimeGridStep, e.g. 2.0.")> PhaseErrorVsTimeGridStep
        <System.ComponentModel.Description("MagErrorVsTimeGridMax, e.g. 10.0.")> MagErrorVsTimeGridMax
        <System.ComponentModel.Description("MagErrorVsTimeGridMin, e.g. -10.0.")> MagErrorVsTimeGridMin
        <System.ComponentModel.Description("MagErrorVsTimeGridStep, e.g. 2.0.")> MagErrorVsTimeGridStep
        <System.ComponentModel.Description("EVMVsTimeGridMin, e.g. 5.0.")> EVMVsTimeGridMin
        <System.ComponentModel.Description("EVMVsTimeGridStep, e.g. 0.5.")> EVMVsTimeGridStep
        <System.ComponentModel.Description("WarningOnStatisticCountDoneMismatch (bool)")> WarningOnStatisticCountDoneMismatch
        <System.ComponentModel.Description("AutoFrameConfigMinConfidence, e.g. 0.99.")> AutoFrameConfigMinConfidence
        <System.ComponentModel.Description("UseDFE_NSR (bool)")> UseDFE_NSR
        <System.ComponentModel.Description("UseDFE_HSR (bool)")> UseDFE_HSR
        <System.ComponentModel.Description("Constellation of rotated symbols (bool)")> RotatedConstellation
        <System.ComponentModel.Description("FuzzySearchMagSymbolsLoop, e.g. 5.0.")> FuzzySearchMagSymbolsLoop
        <System.ComponentModel.Description("ValidateCaptureBuffer (bool)")> ValidateCaptureBuffer
        <System.ComponentModel.Description("Debug: ignore freq. est from the 9x9 estimator (bool)")> Ignore9x9FreqValue
        <System.ComponentModel.Description("UseMulticarrierFilter (bool)")> UseMulticarrierFilter
        <System.ComponentModel.Description("MCDecimationFilterCoeffsFile")> MCDecimationFilterCoeffsFile
        <System.ComponentModel.Description("MCUpsamplingFilterCoeffsFile")> MCUpsamplingFilterCoeffsFile
        <System.ComponentModel.Description("SyncMode, e.g. -1")> SyncMode
        <System.ComponentModel.Description("Ref Level")> RefLevel
        <System.ComponentModel.Description("XML report writing: MaxNofReportFiles, e.g. 5")> MaxNofReportFiles
        <System.ComponentModel.Description("XML report writing: MaxNofReportFilesDueToLimitFail, e.g. 5 ")> MaxNofReportFilesDueToLimitFail
        <System.ComponentModel.Description("XML report writing: ReportDirectory, e.g. 'C:\\'")> ReportDirectory
    End Enum
#End Region

#End Region

    ''' <summary>
    ''' Query form: the reply to this string carries the synchronization mode currently set.
    ''' </summary>
    Public Shared Function Synchronization() As String
        Return "CONF:MS:SYNC:MODE?"
    End Function

    ''' <summary>
    ''' Setting form: the token for Sync is appended after the space. For example,
    ''' eSynchronization.BURSt gives CONF:MS:SYNC:MODE BURS, and eSynchronization.NONE gives
    ''' CONF:MS:SYNC:MODE NONe. An integer cast to eSynchronization outside 0 to 3 matches no case,
    ''' and the prefix is returned with nothing after the space.
    ''' </summary>
    Public Shared Function Synchronization(ByVal Sync As eSynchronization) As String
        Dim Cmd As String = "CONF:MS:SYNC:MODE "

        Select Case Sync
            Case eSynchronization.ALL
                Cmd += "ALL"
            Case eSynchronization.TSC
                Cmd += "TSC"
            Case eSynchronization.BURSt
                Cmd += "BURS"
            Case eSynchronization.NONE
                Cmd += "NONe"
        End Select

        Return Cmd

    End Function

    ''' <summary>
    ''' Maps a measurement mode to a short window-type token. The list and wide variants of each
    ''' spectrum measurement share one token, so the token alone cannot tell them apart.
    ''' PvT_RiseAndFall, PvT_Rising, PvT_Falling and PvT_Top have no case and get String.Empty, like
    ''' any other unmatched value, so callers have to check for an empty result.
    ''' </summary>
    Public Shared Function WindowType(ByVal Mode As eMeasMode) As String

        Select Case Mode
            Case eMeasMode.MagCapture
                Return "MCAP"
            Case eMeasMode.PvT_Full
                Return "PTF"
            Case eMeasMode.Power_vs_Slot
                Return "PST"
            Case eMeasMode.Mod_Table
                Return "MACC"
            Case eMeasMode.Mod_EVMVsTime
                Return "ETIM"
            Case eMeasMode.Mod_MagErrorVsTime
                Return "MERR"
            Case eMeasMode.Mod_PhaseErrorVsTime
                Return "PERR"
            Case eMeasMode.Mod_Constellation
                Return "CONS"
            Case eMeasMode.TriggerToSync_Graph
                Return "TGSG"
            Case eMeasMode.TriggerToSync_Table
                Return "TGST"
            Case eMeasMode.Spec_Mod_Graph
                Return "MSFD"
            Case eMeasMode.Spec_Mod_List, _
                eMeasMode.Spec_Wide_Mod
                Return "MST"
            Case eMeasMode.Spec_Trans_Graph
                Return "TSFD"
            Case eMeasMode.Spec_Trans_List, _
                 eMeasMode.Spec_Wide_Trans
                Return "TST"
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Returns the configure command, or commands, for Mode. Where two commands are needed they are
    ''' joined by ;: which in SCPI ends the first command and starts the next from the root of the
    ''' command tree, so both travel in one string. For example, PvT_Rising gives
    ''' CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL RIS.
    ''' </summary>
    Public Shared Function MeasMode(ByVal Mode As eMeasMode) As String

        Select Case Mode
            ' PvT_Full and Power_vs_Slot send the same full power-vs-time configuration. They
            ' differ only in the token WindowType returns, PTF versus PST.
            Case eMeasMode.PvT_Full, _
                 eMeasMode.Power_vs_Slot
                Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL FULL"
            Case eMeasMode.PvT_RiseAndFall
                Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL FRIS"
            Case eMeasMode.PvT_Rising
                Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL RIS"
            Case eMeasMode.PvT_Falling
                Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL FALL"
            Case eMeasMode.PvT_Top
                Return "CONF:BURS:PTEM:IMM;:CONF:BURS:PTEM:SEL TOP"
            Case eMeasMode.Mod_Table
                Return "CONF:BURS:MACC:IMM"
            Case eMeasMode.Mod_EVMVsTime
                Return "CONF:BURS:ETIM:IMM"
            Case eMeasMode.Mod_MagErrorVsTime
                Return "CONF:BURS:MERR:IMM"
            Case eMeasMode.Mod_PhaseErrorVsTime
                Return "CONF:BURS:PFER:IMM"
            Case eMeasMode.Mod_Constellation
                Return "CONF:BURS:CONS:IMM"
            ' Both trigger-to-sync views share one configuration; WindowType tells them apart as
            ' TGSG and TGST.
            Case eMeasMode.TriggerToSync_Graph, _
                 eMeasMode.TriggerToSync_Table
                Return "CONF:TRGS:IMM"
            Case eMeasMode.Spec_Mod_Graph
                ' The graph and list spectrum views start the same measurement and differ only in
                ' the SELect argument, FREQdomain or LIST. The wide variants use a separate WSP
                ' command with no SELect.
                Return "CONF:SPEC:MOD:IMM;:CONFigure:SPECtrum:SELect FREQdomain"
            Case eMeasMode.Spec_Mod_List
                Return "CONF:SPEC:MOD:IMM;:CONFigure:SPECtrum:SELect LIST"
            Case eMeasMode.Spec_Wide_Mod
                Return "CONF:WSP:MOD:IMM"
            Case eMeasMode.Spec_Trans_Graph
                Return "CONF:SPEC:SWIT:IMM;:CONFigure:SPECtrum:SELect FREQdomain"
            Case eMeasMode.Spec_Trans_List
                Return "CONF:SPEC:SWIT:IMM;:CONFigure:SPECtrum:SELect LIST"
            Case eMeasMode.Spec_Wide_Trans
                Return "CONF:WSP:SWIT:IMM"
            ' MagCapture has no case here, so like any unmatched value it returns String.Empty.
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Queries the whole modulation summary in one reply, which is the text the sDemodResults
    ''' constructor takes, with fields read in eDemodResults order.
    ''' </summary>
    Public Shared Function DemodSummary() As String
        Return "FETC:BURS:MACC:ALL?"
    End Function

    ''' <summary>
    ''' Builds a query for a single result instead of parsing the whole summary. Only 26 members
    ''' have a query: the eight EVM entries, the eight phase error entries, the four IQ offset and
    ''' four origin offset suppression entries, and frequency error average and standard deviation.
    ''' Every other member returns String.Empty.
    ''' </summary>
    Public Shared Function DemodResult(ByVal Result As eDemodResults) As String

        Select Case Result
            ' Statistics map to suffixes the same way in every query: Current to CURR, Average to
            ' AVER, Peak to MAX and StdDev to SDEV. The EVM queries omit the MACC level that the
            ' other queries include.
            Case eDemodResults.EVM_Peak_Average
                Return "FETC:BURS:PEAK:AVER?"
            Case eDemodResults.EVM_Peak_Current
                Return "FETC:BURS:PEAK:CURR?"
            Case eDemodResults.EVM_Peak_Peak
                Return "FETC:BURS:PEAK:MAX?"
            Case eDemodResults.EVM_Peak_StdDev
                Return "FETC:BURS:PEAK:SDEV?"
            Case eDemodResults.EVM_RMS_Average
                Return "FETC:BURS:RMS:AVER?"
            Case eDemodResults.EVM_RMS_Current
                Return "FETC:BURS:RMS:CURR?"
            Case eDemodResults.EVM_RMS_Peak
                Return "FETC:BURS:RMS:MAX?"
            Case eDemodResults.EVM_RMS_StdDev
                Return "FETC:BURS:RMS:SDEV?"
            Case eDemodResults.IQOffset_Current
                Return "FETC:BURS:MACC:IQOF:CURR?"
            Case eDemodResults.IQOffset_Average
                Return "FETC:BURS:MACC:IQOF:AVER?"
            Case eDemodResults.IQOffset_Peak
                Return "FETC:BURS:MACC:IQOF:MAX?"
            Case eDemodResults.IQOffset_StdDev
                Return "FETC:BURS:MACC:IQOF:SDEV?"
            Case eDemodResults.OrigOffsSuppression_Current
                Return "FETC:BURS:MACC:OSUP:CURR?"
            Case eDemodResults.OrigOffsSuppression_Average
                Return "FETC:BURS:MACC:OSUP:AVER?"
            Case eDemodResults.OrigOffsSuppression_Peak
                Return "FETC:BURS:MACC:OSUP:MAX?"
            Case eDemodResults.OrigOffsSuppression_StdDev
                Return "FETC:BURS:MACC:OSUP:SDEV?"
            Case eDemodResults.PhaseError_RMS_Average
                Return "FETC:BURS:MACC:PERR:RMS:AVER?"
            Case eDemodResults.PhaseError_RMS_Current
                Return "FETC:BURS:MACC:PERR:RMS:CURR?"
            Case eDemodResults.PhaseError_RMS_Peak
                Return "FETC:BURS:MACC:PERR:RMS:MAX?"
            Case eDemodResults.PhaseError_RMS_StdDev
                Return "FETC:BURS:MACC:PERR:RMS:SDEV?"
            Case eDemodResults.PhaseError_Peak_Average
                Return "FETC:BURS:MACC:PERR:PEAK:AVER?"
            Case eDemodResults.PhaseError_Peak_Current
                Return "FETC:BURS:MACC:PERR:PEAK:CURR?"
            Case eDemodResults.PhaseError_Peak_Peak
                Return "FETC:BURS:MACC:PERR:PEAK:MAX?"
            Case eDemodResults.PhaseError_Peak_StdDev
                Return "FETC:BURS:MACC:PERR:PEAK:SDEV?"
            Case eDemodResults.FrequencyError_Average
                Return "FETC:BURS:MACC:FREQ:AVER?"
            Case eDemodResults.FrequencyError_StdDev
                Return "FETC:BURS:MACC:FREQ:SDEV?"
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Slot is written with ToString and Trim, so slot 3 gives FETC:BURS:SPOW:SLOT3:ALL:AVER?. No
    ''' range check is made on Slot.
    ''' </summary>
    Public Shared Function QueryAverageSlotPower(ByVal Slot As Integer) As String
        Return "FETC:BURS:SPOW:SLOT" & Slot.ToString.Trim & ":ALL:AVER?"
    End Function

    ''' <summary>
    ''' Sets three slot parameters in one string, and the argument order differs from the command
    ''' order. NumberOfSlots goes to NOFS, SlotToMeasure to MEAS and SlotOffset to OFFS. The later
    ''' items start with a semicolon and no colon, so under SCPI rules they stay in the
    ''' CONF:CHAN:MSL branch; for example, ;MEAS acts as CONF:CHAN:MSL:MEAS.
    ''' </summary>
    Public Shared Function SlotConfig(ByVal NumberOfSlots As Integer, ByVal SlotOffset As Integer, ByVal SlotToMeasure As Integer) As String
        Return "CONF:CHAN:MSL:NOFS " & NumFormat(NumberOfSlots) & ";MEAS " & NumFormat(SlotToMeasure) & ";OFFS " & NumFormat(SlotOffset)
    End Function

    ''' <summary>
    ''' Reads back the MEAS value that SlotConfig sets from its SlotToMeasure argument.
    ''' </summary>
    Public Shared Function SlotToMeasure() As String
        Return "CONF:CHAN:MSL:MEAS?"
    End Function

    ''' <summary>
    ''' Reads back the OFFS value that SlotConfig sets from its SlotOffset argument.
    ''' </summary>
    Public Shared Function FirstSlotToMeasure() As String
        Return "CONF:CHAN:MSL:OFFS?"
    End Function

    ''' <summary>
    ''' Reads back the NOFS value that SlotConfig sets from its NumberOfSlots argument.
    ''' </summary>
    Public Shared Function NofSlotsToMeasure() As String
        Return "CONF:CHAN:MSL:NOFS?"
    End Function

    ''' <summary>
    ''' Slot is concatenated as a plain integer and IsOn becomes 1 or 0, so slot 2 switched on gives
    ''' CONF:MS:CHAN:SLOT2:STAT 1. IIf returns Object, which the &amp; operator turns into its text.
    ''' </summary>
    Public Shared Function SlotActive(ByVal Slot As Integer, ByVal IsOn As Boolean) As String
        Return "CONF:MS:CHAN:SLOT" & Slot & ":STAT " & IIf(IsOn, "1", "0")

    End Function

    ''' <summary>
    ''' Sets the sweep count through NumFormat; the parameterless overload below reads it back.
    ''' </summary>
    Public Shared Function StatisticCount(ByVal Count As Integer) As String
        Return "SENSe1:SWEep:COUNt " & NumFormat(Count)
    End Function

    Public Shared Function StatisticCount() As String
        Return "SENSe1:SWEep:COUNt?"
    End Function

    ''' <summary>
    ''' Time is passed to NumFormat together with the unit text s; the parameterless overload below
    ''' queries the current value.
    ''' </summary>
    Public Shared Function CaptureTime(ByVal Time As Double) As String
        Return "SWE:TIME " & NumFormat(Time, "s")
    End Function

    Public Shared Function CaptureTime() As String
        Return "SWE:TIME?"
    End Function

    ''' <summary>
    ''' Places Txt between single quotes after CONF:DSP without escaping, so Txt must not contain a
    ''' single quote itself. An empty Txt gives CONF:DSP followed by two quotes, which every Reg and
    ''' Unreg overload sends last.
    ''' </summary>
    Public Shared Function ConfigureDsp(ByVal Txt As String) As String
        Return "CONF:DSP '" & Txt & "'"
    End Function

    ''' <summary>
    ''' Sets a DSP registry key given by name, and the result holds four commands. The first is the
    ''' [REG] text, then INIT:IMM to start a measurement, then *WAI so later commands wait until
    ''' pending operations finish, and last an empty CONF:DSP. For Key SyncMode and Value -1 the
    ''' string is CONF:DSP '[REG][SyncMode][-1]';:INIT:IMM;*WAI;:CONF:DSP ''. Key and Value are
    ''' inserted exactly as given.
    ''' </summary>
    Public Shared Function Reg(ByVal Key As String, ByVal Value As String) As String
        Return ConfigureDsp("[REG][" + Key + "][" + Value + "]") & ";:INIT:IMM;*WAI;:" & ConfigureDsp(String.Empty)
    End Function

    ''' <summary>
    ''' Builds the same command as the string overload, with the key taken from the enum member
    ''' name. For example, eRegistryKeys.RefLevel is sent as [RefLevel].
    ''' </summary>
    Public Shared Function Reg(ByVal Key As eRegistryKeys, ByVal Value As String) As String
        Return ConfigureDsp("[REG][" + Key.ToString + "][" + Value + "]") & ";:INIT:IMM;*WAI;:" & ConfigureDsp(String.Empty)
    End Function

    ''' <summary>
    ''' Sends [CLEAR] in place of a key, inside the same start, wait and reset sequence that Reg
    ''' uses.
    ''' </summary>
    Public Shared Function Unreg() As String
        Return ConfigureDsp("[CLEAR]") & ";:INIT:IMM;*WAI;:" & ConfigureDsp(String.Empty)
    End Function

    ''' <summary>
    ''' Removes one key with [UNREG][Key]. The enum overload below sends the member name the same
    ''' way Reg does.
    ''' </summary>
    Public Shared Function Unreg(ByVal Key As String) As String
        Return ConfigureDsp("[UNREG][" + Key + "]") & ";:INIT:IMM;*WAI;:" & ConfigureDsp(String.Empty)
    End Function

    Public Shared Function Unreg(ByVal Key As eRegistryKeys) As String
        Return ConfigureDsp("[UNREG][" + Key.ToString + "]") & ";:INIT:IMM;*WAI;:" & ConfigureDsp(String.Empty)
    End Function

    ''' <summary>
    ''' Treats SCPIR as a 20·log10 amplitude ratio: dividing by 20 and raising 10 to that power
    ''' recovers the ratio, and Atan of the ratio gives an angle in radians. For SCPIR = 0 the ratio
    ''' is 1 and the result is Atan(1) ≈ 0.7854, which is π/4. For SCPIR = 20 the ratio is 10 and
    ''' the result is about 1.4711. Results lie between 0 and π/2.
    ''' </summary>
    Public Shared Function ScpirToAlpha(ByVal SCPIR As Double) As Double
        Dim Erg As Double
        Erg = System.Math.Atan(10 ^ (SCPIR / 20))
        Return Erg
    End Function

    ''' <summary>
    ''' Inverse of ScpirToAlpha: Tan turns the angle back into an amplitude ratio, and 20·Log10
    ''' turns that ratio into dB. For example, π/4 returns 0 up to rounding. Alpha is in radians;
    ''' Alpha = 0 gives Log10(0), which is negative infinity, and an Alpha with a negative tangent
    ''' gives NaN.
    ''' </summary>
    Public Shared Function AlphaToScpir(ByVal Alpha As Double) As Double
        Dim Erg As Double
        Erg = 20 * System.Math.Log10(System.Math.Tan(Alpha))
        Return Erg
    End Function

    ''' <summary>
    ''' Switches continuous automatic level setting on or off by sending 1 or 0; the parameterless
    ''' overload below queries the current state.
    ''' </summary>
    Public Shared Function AutoLevelContinuous(ByVal IsOn As Boolean) As String
        Return "CONF:MS:POW:AUTO " & IIf(IsOn, "1", "0")
    End Function

    Public Shared Function AutoLevelContinuous() As String
        Return "CONF:MS:POW:AUTO?"
    End Function
End Class

End Namespace
