' Sets out a contract for getting initialized instances of the GSMStructure types. Callers obtain
' each value through a parameterless Init function on an implementer instead of building it
' directly. The interface holds no state and needs no call order, so the functions can be called
' independently and in any sequence.
Namespace GSMStructure
    ''' <summary>
    ''' Each of the 55 members takes no arguments and returns a value of exactly the type named
    ''' after its Init prefix. Which fields are set, and whether each call yields a fresh value, is
    ''' left to the implementing class.
    ''' </summary>
    Public Interface IStructConstructors

        ''' <summary>
        ''' Members are in alphabetical order of the returned type name, ignoring case, so a new
        ''' factory should be placed by name. Adding any member forces every implementer to supply
        ''' it.
        ''' </summary>
        Function InitSACPLowerUpper() As SACPLowerUpper
        Function InitSBurstParameters() As SBurstParameters
        Function InitSComplexBigFloat() As SComplexBigFloat
        Function InitSComplexBigInteger() As SComplexBigInteger
        Function InitSComplexFloat() As SComplexFloat
        Function InitSComplexInteger() As SComplexInteger
        ''' <summary>
        ''' Each Config function from here through InitSConfigYVsX has a Scrn counterpart further
        ''' down with the same suffix. ModAndTransSpectrumTimeDom is the exception: it has only a
        ''' Scrn variant.
        ''' </summary>
        Function InitSConfigConstellation() As SConfigConstellation
        Function InitSConfigModAccuracy() As SConfigModAccuracy
        Function InitSConfigModAndTransSpectrumFreqDom() As SConfigModAndTransSpectrumFreqDom
        Function InitSConfigModAndTransSpectrumList() As SConfigModAndTransSpectrumList
        Function InitSConfigPowerVsTimeGraph() As SConfigPowerVsTimeGraph
        Function InitSConfigPowerVsTimeList() As SConfigPowerVsTimeList
        Function InitSConfigTriggerToTSCGraph() As SConfigTriggerToTSCGraph
        Function InitSConfigTriggerToTSCList() As SConfigTriggerToTSCList
        Function InitSConfigYVsX() As SConfigYVsX
        Function InitSDataRates() As SDataRates
        Function InitSElectricalAttenuation() As SElectricalAttenuation
        Function InitSEquipmentSupports() As SEquipmentSupports
        Function InitSFrameConfiguration() As SFrameConfiguration
        Function InitSGrid() As SGrid
        Function InitSGridAxis() As SGridAxis
        Function InitSHistogram() As SHistogram
        Function InitSIndexRange() As SIndexRange
        Function InitSLimitCheckedAllTraces() As SLimitCheckedAllTraces
        Function InitSLimitCheckedOneTrace() As SLimitCheckedOneTrace
        Function InitSLimitCheckedScalarResult() As SLimitCheckedScalarResult
        Function InitSLimitCheckedScalarValue() As SLimitCheckedScalarValue
        Function InitSLimitCheckedScalarValues() As SLimitCheckedScalarValues
        Function InitSLimitCheckedSlotPower() As SLimitCheckedSlotPower
        Function InitSLimitCheckedTrace() As SLimitCheckedTrace
        Function InitSLimitLine() As SLimitLine
        Function InitSLimitSegment() As SLimitSegment
        Function InitSMessage() As SMessage
        Function InitSModAndTransSpectrumFreqDomBar() As SModAndTransSpectrumFreqDomBar
        Function InitSModAndTransSpectrumFreqDomBars() As SModAndTransSpectrumFreqDomBars
        Function InitSModTransSpectrumAtom() As SModTransSpectrumAtom
        Function InitSOvFactors() As SOvFactors
        Function InitSRange() As SRange
        Function InitSScrnConstellation() As SScrnConstellation
        Function InitSScrnModAccuracy() As SScrnModAccuracy
        Function InitSScrnModAndTransSpectrumFreqDom() As SScrnModAndTransSpectrumFreqDom
        Function InitSScrnModAndTransSpectrumList() As SScrnModAndTransSpectrumList
        Function InitSScrnModAndTransSpectrumTimeDom() As SScrnModAndTransSpectrumTimeDom
        Function InitSScrnPowerVsTimeGraph() As SScrnPowerVsTimeGraph
        Function InitSScrnPowerVsTimeList() As SScrnPowerVsTimeList
        Function InitSScrnTriggerToTSCGraph() As SScrnTriggerToTSCGraph
        Function InitSScrnTriggerToTSCList() As SScrnTriggerToTSCList
        Function InitSScrnYVsX() As SScrnYVsX
        Function InitSSlotLengths() As SSlotLengths
        Function InitSSlotPower() As SSlotPower
        Function InitSSlotScope() As SSlotScope
        Function InitSVectorContainer() As SVectorContainer
        ''' <summary>
        ''' InitSxRange and InitSRange return different types despite their similar names, so one
        ''' cannot stand in for the other.
        ''' </summary>
        Function InitSxRange() As SxRange
        Function InitSxRanges() As SxRanges
        Function InitSYIGFilter() As SYIGFilter

    End Interface
End Namespace
