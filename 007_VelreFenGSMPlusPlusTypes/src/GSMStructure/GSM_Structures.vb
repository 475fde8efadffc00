'******************************************************************************
'*
'* DESCRIPTION: GSM structure types named in IStructConstructors, and
'*              SMultiCarrierConfig. All members are public fields, so callers
'*              can ReDim and assign nested arrays through ByRef parameters.
'*
'******************************************************************************

Namespace GSMStructure

#Region "Structures used by the limit generators and screen preparers"

    ''' <summary>
    ''' One point of a spectrum limit mask: offset from the carrier (Hz, signed side), resolution
    ''' bandwidth (Hz), number of sweeps and limit (dB).
    ''' </summary>
    Public Structure SModTransSpectrumAtom
        ''' <summary>
        ''' This is a signed offset in Hz: negative values lie on the left side and positive values
        ''' on the right, matching the generator's EnableLeftLimit and EnableRightLimit. SortList
        ''' orders a list ascending by this field, which puts left points first.
        ''' </summary>
        Public FrequencyOffset As Single
        Public RBW As Single
        ''' <summary>
        ''' Holds the sweep count for this point; the generator receives these counts as
        ''' AvgCountForStdDefine50 and AvgCountForStdDefine200 instead of the standard's 50 and 200.
        ''' </summary>
        Public Sweeps As Integer
        Public Limit As Single

        ''' <summary>
        ''' Fields are set in parameter order, so New SModTransSpectrumAtom(-400000, 30000, 200,
        ''' -60) is a point 400 kHz left of the carrier with a 30 kHz RBW, 200 sweeps and a -60 dB
        ''' limit.
        ''' </summary>
        Public Sub New(ByVal FrequencyOffset As Single, ByVal RBW As Single, ByVal Sweeps As Integer, ByVal Limit As Single)
            Me.FrequencyOffset = FrequencyOffset
            Me.RBW = RBW
            Me.Sweeps = Sweeps
            Me.Limit = Limit
        End Sub
    End Structure

    ''' <summary>
    ''' The limit generator takes this structure as input: MultiCarrierBTS flags a multi-carrier
    ''' base station, and NumberOfActiveCarriers holds a carrier count.
    ''' </summary>
    Public Structure SMultiCarrierConfig
        Public MultiCarrierBTS As Boolean
        Public NumberOfActiveCarriers As Integer
    End Structure

    ''' <summary>
    ''' One time slot. PCL -1 means the level is derived from the measured power; DynamicPCL
    ''' counts 2 dB steps and PCLAttenuation is in dB.
    ''' </summary>
    Public Structure SBurstParameters
        Public BurstState As Boolean
        Public BurstType As GSMEnum.EBurstType
        Public Modulation As GSMEnum.EModulation
        Public Filter As GSMEnum.EFilter
        Public SymbolRate As GSMEnum.ESymbolRate
        Public PCL As Integer
        ''' <summary>
        ''' This is a step count, not dB: DynamicPCL 3 stands for 3 × 2 = 6 dB, while PCLAttenuation
        ''' already holds dB.
        ''' </summary>
        Public DynamicPCL As Integer
        Public PCLAttenuation As Double
    End Structure

    Public Structure SFrameConfiguration
        ''' <summary>
        ''' Slots is Nothing in a new structure until a caller ReDims it through a ByRef parameter;
        ''' the generator documents its MeasureSlot as 1..7.
        ''' </summary>
        Public Slots() As SBurstParameters
        Public EqualTimeslotLength As Boolean
    End Structure

    ''' <summary>
    ''' One straight segment of a power-vs-time mask (times in s, levels in dB or dBm).
    ''' MinDelta is the smallest margin found to the trace (NaN: nothing compared yet) and
    ''' MinDeltaPos its sample index (-1: the check was skipped).
    ''' </summary>
    Public Structure SLimitSegment
        Public PowerVsTimeLimitSegment As GSMEnum.EPowerVsTimeLimitSegment
        Public Type As GSMEnum.ELimitLineType
        Public XStart As Single
        Public XStop As Single
        Public YStart As Single
        Public YStop As Single
        Public SlotIndex As Integer
        Public MinDelta As Single
        Public MinDeltaPos As Integer

        ''' <summary>
        ''' Fields not set here keep their zero defaults, so MinDeltaPos starts at 0 rather than -1
        ''' and Type starts as UPPER. MinDelta starts as NaN, and any &lt; or &gt; test against NaN
        ''' is False, so a minimum search that only compares never replaces it. A segment made
        ''' without this constructor has MinDelta 0 instead.
        ''' </summary>
        Public Sub New(ByVal SlotIndex As Integer)
            Me.SlotIndex = SlotIndex
            Me.MinDelta = Single.NaN
        End Sub
    End Structure

    ''' <summary>
    ''' x/y polyline; a NaN pair breaks the line.
    ''' </summary>
    Public Structure SLimitLine
        ''' <summary>
        ''' xValues and yValues are read as pairs at the same index. With NaN at index 2 of both
        ''' arrays, x = {0, 1, NaN, 2, 3} draws two separate pieces.
        ''' </summary>
        Public xValues() As Single
        Public yValues() As Single
    End Structure

    Public Structure SLimitCheckedScalarValues
        ''' <summary>
        ''' Values and LimitCheckPasseds are index-aligned, with one pass flag for each value.
        ''' </summary>
        Public Values() As Single
        Public LimitCheckPasseds() As Boolean
    End Structure

    Public Structure SLimitCheckedScalarResult
        Public Absolute As SLimitCheckedScalarValues
        Public Relative As SLimitCheckedScalarValues
        ''' <summary>
        ''' Besides the Absolute and Relative values, DeltaToLimts keeps a separate array of
        ''' margins, and each of the three arrays is sized on its own.
        ''' </summary>
        Public DeltaToLimts() As Single
    End Structure

    Public Structure SScrnModAndTransSpectrumList
        ''' <summary>
        ''' This is the overall flag; per-value flags sit inside Lower and Upper.
        ''' </summary>
        Public LimitCheckPassed As Boolean
        Public OffsetFrequencies() As Single
        Public Lower As SLimitCheckedScalarResult
        Public Upper As SLimitCheckedScalarResult
    End Structure

    Public Structure SLimitCheckedTrace
        Public Trace() As Single
        Public LimitCheckPassed As Boolean
    End Structure

    ''' <summary>
    ''' Current, Average and MaxHold each carry their own trace and pass flag. An evenly spaced axis
    ''' described by xStart and xStep puts sample i at xStart + i × xStep, so xStart -1800000 and
    ''' xStep 1000 place sample 3 at -1797000.
    ''' </summary>
    Public Structure SLimitCheckedAllTraces
        Public Current As SLimitCheckedTrace
        Public Average As SLimitCheckedTrace
        Public MaxHold As SLimitCheckedTrace
        Public xStart As Single
        Public xStep As Single
        Public xValues() As Single
    End Structure

    ''' <summary>
    ''' Each numeric bound has a separate String field, so assigning Minimum, Maximum or PerDivision
    ''' leaves MinimumString, MaximumString and PerDivisionString unchanged.
    ''' </summary>
    Public Structure SGridAxis
        Public CaptionString As String
        Public Minimum As Double
        Public Maximum As Double
        Public PerDivision As Double
        Public MinimumString As String
        Public MaximumString As String
        Public PerDivisionString As String
    End Structure

    Public Structure SGrid
        Public xGridAxis As SGridAxis
        Public yGridAxis As SGridAxis
    End Structure

    Public Structure SScrnModAndTransSpectrumFreqDom
        Public LimitCheckPassed As Boolean
        Public LimitCheckedAllTraces As SLimitCheckedAllTraces
        Public UpperLimitLine As SLimitLine
        Public Grid As SGrid
    End Structure

    Public Structure SLimitCheckedSlotPower
        Public Value As Single
        Public LimitCheckPassed As Boolean
    End Structure

    ''' <summary>
    ''' SlotPower holds a value and a pass flag for each entry, and the Lower and Upper flags are
    ''' kept apart from the overall LimitCheckPassed.
    ''' </summary>
    Public Structure SScrnPowerVsTimeList
        Public LimitCheckPassed As Boolean
        Public LimitCheckPassedLower As Boolean
        Public LimitCheckPassedUpper As Boolean
        Public SlotPower() As SLimitCheckedSlotPower
    End Structure

#End Region

#Region "Structures only named in IStructConstructors"

    ''' <summary>
    ''' Each structure from here to the end of the region declares exactly one public field.
    ''' </summary>
    Public Structure SACPLowerUpper
        Public Lower As Single
    End Structure

    Public Structure SComplexFloat
        Public Re As Single
    End Structure

    Public Structure SComplexInteger
        Public Re As Integer
    End Structure

    Public Structure SComplexBigFloat
        Public Re As Double
    End Structure

    Public Structure SComplexBigInteger
        Public Re As Long
    End Structure

    Public Structure SConfigConstellation
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigModAccuracy
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigModAndTransSpectrumFreqDom
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigModAndTransSpectrumList
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigPowerVsTimeGraph
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigPowerVsTimeList
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigTriggerToTSCGraph
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigTriggerToTSCList
        Public Enabled As Boolean
    End Structure

    Public Structure SConfigYVsX
        Public Enabled As Boolean
    End Structure

    Public Structure SDataRates
        Public SymbolRate As GSMEnum.ESymbolRate
    End Structure

    Public Structure SElectricalAttenuation
        Public Mode As GSMEnum.EMode
    End Structure

    Public Structure SEquipmentSupports
        Public Supported As Boolean
    End Structure

    Public Structure SHistogram
        Public xValues() As Single
    End Structure

    Public Structure SIndexRange
        Public StartIndex As Integer
    End Structure

    Public Structure SLimitCheckedOneTrace
        Public Trace As SLimitCheckedTrace
    End Structure

    Public Structure SLimitCheckedScalarValue
        Public Value As Single
    End Structure

    Public Structure SMessage
        Public MessageType As GSMEnum.EMessageType
    End Structure

    Public Structure SModAndTransSpectrumFreqDomBar
        Public FrequencyOffset As Single
    End Structure

    Public Structure SModAndTransSpectrumFreqDomBars
        Public Bars() As SModAndTransSpectrumFreqDomBar
    End Structure

    Public Structure SOvFactors
        Public ModSpectrum As Integer
    End Structure

    Public Structure SRange
        Public Minimum As Double
    End Structure

    Public Structure SScrnConstellation
        Public LimitCheckPassed As Boolean
    End Structure

    Public Structure SScrnModAccuracy
        Public LimitCheckPassed As Boolean
    End Structure

    Public Structure SScrnModAndTransSpectrumTimeDom
        Public LimitCheckPassed As Boolean
    End Structure

    Public Structure SScrnPowerVsTimeGraph
        Public LimitCheckPassed As Boolean
    End Structure

    Public Structure SScrnTriggerToTSCGraph
        Public LimitCheckPassed As Boolean
    End Structure

    Public Structure SScrnTriggerToTSCList
        Public LimitCheckPassed As Boolean
    End Structure

    Public Structure SScrnYVsX
        Public LimitCheckPassed As Boolean
    End Structure

    Public Structure SSlotLengths
        Public TimeslotLengths() As GSMEnum.ETimeslotLengths
    End Structure

    Public Structure SSlotPower
        Public Value As Single
    End Structure

    Public Structure SSlotScope
        Public FirstSlot As Integer
    End Structure

    Public Structure SVectorContainer
        Public Values() As Single
    End Structure

    Public Structure SxRange
        Public xStart As Single
    End Structure

    Public Structure SxRanges
        Public xStarts() As Single
    End Structure

    Public Structure SYIGFilter
        Public State As GSMEnum.EOnOff
    End Structure

#End Region

End Namespace
