Option Strict On

Namespace GSMEnum

    ''' <summary>
    ''' Display texts and selection lists for the GSM enumerations: for each enumeration E,
    ''' E_ToString gives the text of one value (String.Empty for a value it does not list),
    ''' E_AllValues the listed values and E_AllStrings their texts, index-aligned.
    ''' </summary>
    Public Interface IEnumServices

        ''' <summary>
        ''' Members are numbered from 0 in list order, so for every enumeration the index of a value
        ''' in E_AllValues equals its numeric value, and the text at the same index of E_AllStrings
        ''' is what E_ToString returns. For example, EAnswer_AllValues holds Okay (0) and Fatal (1),
        ''' and EAnswer_AllStrings holds "Okay" and "Fatal".
        ''' </summary>
        Function EAnswer_ToString(ByVal value As EAnswer) As String
        Function EAnswer_AllValues() As EAnswer()
        Function EAnswer_AllStrings() As String()

        Function EAntenna_ToString(ByVal value As EAntenna) As String
        Function EAntenna_AllValues() As EAntenna()
        Function EAntenna_AllStrings() As String()

        Function EAveragingMethod_ToString(ByVal value As EAveragingMethod) As String
        Function EAveragingMethod_AllValues() As EAveragingMethod()
        Function EAveragingMethod_AllStrings() As String()

        ''' <summary>
        ''' An alias is the same value as the member it names, so
        ''' EBurstType_ToString(EBurstType.VAMOS_TCH) receives 0 and gives "Normal (NB)".
        ''' AccessExtGMSK (9) has no text, so it gives String.Empty and is absent from both lists,
        ''' which hold the nine values 0 to 8.
        ''' </summary>
        Function EBurstType_ToString(ByVal value As EBurstType) As String
        Function EBurstType_AllValues() As EBurstType()
        Function EBurstType_AllStrings() As String()

        ''' <summary>
        ''' Curve equals FSP, so it reads back as "FSP", and both lists have two entries.
        ''' </summary>
        Function ECompatibleMode_ToString(ByVal value As ECompatibleMode) As String
        Function ECompatibleMode_AllValues() As ECompatibleMode()
        Function ECompatibleMode_AllStrings() As String()

        Function EConditions_ToString(ByVal value As EConditions) As String
        Function EConditions_AllValues() As EConditions()
        Function EConditions_AllStrings() As String()

        ''' <summary>
        ''' Only e0P4 is listed, so each list has a single entry and any other number cast to this
        ''' type gives String.Empty.
        ''' </summary>
        Function ECutOffFreqOfInterpolationFilter_ToString(ByVal value As ECutOffFreqOfInterpolationFilter) As String
        Function ECutOffFreqOfInterpolationFilter_AllValues() As ECutOffFreqOfInterpolationFilter()
        Function ECutOffFreqOfInterpolationFilter_AllStrings() As String()

        Function EDeviceType_ToString(ByVal value As EDeviceType) As String
        Function EDeviceType_AllValues() As EDeviceType()
        Function EDeviceType_AllStrings() As String()

        Function EFilter_ToString(ByVal value As EFilter) As String
        Function EFilter_AllValues() As EFilter()
        Function EFilter_AllStrings() As String()

        Function EFrameMode_ToString(ByVal value As EFrameMode) As String
        Function EFrameMode_AllValues() As EFrameMode()
        Function EFrameMode_AllStrings() As String()

        ''' <summary>
        ''' EFrequencyBand has no aliases, so its fourteen values 0 to 13 match the fourteen texts
        ''' one to one, from "T-GSM 380" to "PCS 1900".
        ''' </summary>
        Function EFrequencyBand_ToString(ByVal value As EFrequencyBand) As String
        Function EFrequencyBand_AllValues() As EFrequencyBand()
        Function EFrequencyBand_AllStrings() As String()

        ''' <summary>
        ''' The many alias names resolve to just four values, so the lists have four entries, and
        ''' R50, Imp_50 and Zfifty all read back as "50 Ohm".
        ''' </summary>
        Function EInputImpedance_ToString(ByVal value As EInputImpedance) As String
        Function EInputImpedance_AllValues() As EInputImpedance()
        Function EInputImpedance_AllStrings() As String()

        Function EIQPath_ToString(ByVal value As EIQPath) As String
        Function EIQPath_AllValues() As EIQPath()
        Function EIQPath_AllStrings() As String()

        Function ELimitCheckType_ToString(ByVal value As ELimitCheckType) As String
        Function ELimitCheckType_AllValues() As ELimitCheckType()
        Function ELimitCheckType_AllStrings() As String()

        Function ELimitLineType_ToString(ByVal value As ELimitLineType) As String
        Function ELimitLineType_AllValues() As ELimitLineType()
        Function ELimitLineType_AllStrings() As String()

        ''' <summary>
        ''' FORWARD_LINK is UPLINK, and REVERSE_LINK and TX are both DOWNLINK, so the lists keep two
        ''' entries and TX reads back as "Downlink".
        ''' </summary>
        Function ELinkDirection_ToString(ByVal value As ELinkDirection) As String
        Function ELinkDirection_AllValues() As ELinkDirection()
        Function ELinkDirection_AllStrings() As String()

        ''' <summary>
        ''' The member is written [ERROR] because Error is a Visual Basic keyword; its text is
        ''' "Error" at index 6.
        ''' </summary>
        Function EMessageType_ToString(ByVal value As EMessageType) As String
        Function EMessageType_AllValues() As EMessageType()
        Function EMessageType_AllStrings() As String()

        Function EMode_ToString(ByVal value As EMode) As String
        Function EMode_AllValues() As EMode()
        Function EMode_AllStrings() As String()

        Function EModPath_ToString(ByVal value As EModPath) As String
        Function EModPath_AllValues() As EModPath()
        Function EModPath_AllStrings() As String()

        ''' <summary>
        ''' AQPSK (5) has no text, so the lists hold five entries and its ToString gives
        ''' String.Empty. The M_ and the short aliases map to listed values, so PSK16 reads back as
        ''' "16QAM".
        ''' </summary>
        Function EModulation_ToString(ByVal value As EModulation) As String
        Function EModulation_AllValues() As EModulation()
        Function EModulation_AllStrings() As String()

        Function EOnOff_ToString(ByVal value As EOnOff) As String
        Function EOnOff_AllValues() As EOnOff()
        Function EOnOff_AllStrings() As String()

        ''' <summary>
        ''' Texts repeat between the base-station and mobile-station ranges: BS1 (0) and MS1 (12)
        ''' both read "1", so a text alone does not identify a class without its index. The PC_
        ''' aliases read back as micro and pico texts, so PC_5 reads as "M1".
        ''' </summary>
        Function EPowerClass_ToString(ByVal value As EPowerClass) As String
        Function EPowerClass_AllValues() As EPowerClass()
        Function EPowerClass_AllStrings() As String()

        Function EPowerVsTimeBurstViewMode_ToString(ByVal value As EPowerVsTimeBurstViewMode) As String
        Function EPowerVsTimeBurstViewMode_AllValues() As EPowerVsTimeBurstViewMode()
        Function EPowerVsTimeBurstViewMode_AllStrings() As String()

        Function EPowerVsTimeFilter_ToString(ByVal value As EPowerVsTimeFilter) As String
        Function EPowerVsTimeFilter_AllValues() As EPowerVsTimeFilter()
        Function EPowerVsTimeFilter_AllStrings() As String()

        ''' <summary>
        ''' TailingRiseFall (17) and LeadingRiseFall (18) have no text, so they give String.Empty
        ''' and the lists stop at ATT2NDRIGHT with 17 entries. Aliases read back as the member they
        ''' equal, so Pre6dB reads as "1st Attenuated Left".
        ''' </summary>
        Function EPowerVsTimeLimitSegment_ToString(ByVal value As EPowerVsTimeLimitSegment) As String
        Function EPowerVsTimeLimitSegment_AllValues() As EPowerVsTimeLimitSegment()
        Function EPowerVsTimeLimitSegment_AllStrings() As String()

        Function EReferencePowerMode_ToString(ByVal value As EReferencePowerMode) As String
        Function EReferencePowerMode_AllValues() As EReferencePowerMode()
        Function EReferencePowerMode_AllStrings() As String()

        Function ESignalSource_ToString(ByVal value As ESignalSource) As String
        Function ESignalSource_AllValues() As ESignalSource()
        Function ESignalSource_AllStrings() As String()

        Function ESpectrumDomain_ToString(ByVal value As ESpectrumDomain) As String
        Function ESpectrumDomain_AllValues() As ESpectrumDomain()
        Function ESpectrumDomain_AllStrings() As String()

        Function EStopCondition_ToString(ByVal value As EStopCondition) As String
        Function EStopCondition_AllValues() As EStopCondition()
        Function EStopCondition_AllStrings() As String()

        Function ESweepMode_ToString(ByVal value As ESweepMode) As String
        Function ESweepMode_AllValues() As ESweepMode()
        Function ESweepMode_AllStrings() As String()

        ''' <summary>
        ''' Rate_13kSps equals HSR and so reads back as "Higher 325 kHz".
        ''' </summary>
        Function ESymbolRate_ToString(ByVal value As ESymbolRate) As String
        Function ESymbolRate_AllValues() As ESymbolRate()
        Function ESymbolRate_AllStrings() As String()

        Function ESynchronization_ToString(ByVal value As ESynchronization) As String
        Function ESynchronization_AllValues() As ESynchronization()
        Function ESynchronization_AllStrings() As String()

        Function ETimeslotLengths_ToString(ByVal value As ETimeslotLengths) As String
        Function ETimeslotLengths_AllValues() As ETimeslotLengths()
        Function ETimeslotLengths_AllStrings() As String()

        Function ETraceOperationMode_ToString(ByVal value As ETraceOperationMode) As String
        Function ETraceOperationMode_AllValues() As ETraceOperationMode()
        Function ETraceOperationMode_AllStrings() As String()

        Function ETriggerMode_ToString(ByVal value As ETriggerMode) As String
        Function ETriggerMode_AllValues() As ETriggerMode()
        Function ETriggerMode_AllStrings() As String()

        Function ETriggerPolarity_ToString(ByVal value As ETriggerPolarity) As String
        Function ETriggerPolarity_AllValues() As ETriggerPolarity()
        Function ETriggerPolarity_AllStrings() As String()

        ''' <summary>
        ''' The values run from TSC0 to TSC7 (0 to 7), then TS0 to TS2 (8 to 10), then STANDARD,
        ''' CTS, COMPACT and USER, so ETSC_AllValues(11) is STANDARD and the list has 15 entries.
        ''' </summary>
        Function ETSC_ToString(ByVal value As ETSC) As String
        Function ETSC_AllValues() As ETSC()
        Function ETSC_AllStrings() As String()

        Function ETXGate_ToString(ByVal value As ETXGate) As String
        Function ETXGate_AllValues() As ETXGate()
        Function ETXGate_AllStrings() As String()

        Function EWindowType_ToString(ByVal value As EWindowType) As String
        Function EWindowType_AllValues() As EWindowType()
        Function EWindowType_AllStrings() As String()

    End Interface

End Namespace
