Option Strict On
'******************************************************************************
'*
'* DESCRIPTION: GSM enumeration types served by CEnumServices.
'*
'******************************************************************************

Namespace GSMEnum

    ' Members are numbered from 0 in the order of <E>_AllValues in CEnumServices; the comment
    ' gives the text <E>_ToString returns. Names after the listed members are those other parts
    ' use: an alias (Name = MEMBER) is the same value; a new member takes the next value and has
    ' no text in CEnumServices. EFrequencyBand takes no alias: CGSMMethods.New adds each of its
    ' values to a dictionary, and GetValues would return an alias as a second entry.

    Public Enum EAnswer
        Okay = 0 ' Okay
        Fatal = 1 ' Fatal
    End Enum

    Public Enum EAntenna
        CONDUCTED = 0 ' Conducted
        RADIATED = 1 ' Radiated
    End Enum

    Public Enum EAveragingMethod
        AVERAGE = 0 ' Average
        MAXIMUM = 1 ' Maximum
    End Enum

    Public Enum EBurstType
        NORMAL = 0 ' Normal (NB)
        HIGHERSYMBOLRATE = 1 ' Higher Symbol Rate (HB)
        SYNCHRONIZATION = 2 ' Synchronization (SB)
        FREQUENCYCORRECTION = 3 ' Freq. Correction (FC)
        DUMMY = 4 ' Dummy (DB)
        ACCESS = 5 ' Access (AB)
        ALLDATANSR = 6 ' All Data NSR (NData)
        ALLDATAHSR = 7 ' All Data HSR (HData)
        DONTCARE = 8 ' Don't Care (X)
        AccessExtGMSK = 9 ' new (008; ACCESS is tested before it)
        TCH_SDCCH_PACCH = NORMAL ' 006
        VAMOS_TCH = NORMAL ' 006
        Extended = HIGHERSYMBOLRATE ' 008
        SCHextended = SYNCHRONIZATION ' 008
        NormalNSB = ALLDATANSR ' 008
    End Enum

    Public Enum ECompatibleMode
        FSV = 0 ' FSV
        FSP = 1 ' FSP
        Curve = FSP ' 009
    End Enum

    Public Enum EConditions
        NORMAL = 0 ' Normal
        EXTREME = 1 ' Extreme
    End Enum

    Public Enum ECutOffFreqOfInterpolationFilter
        e0P4 = 0 ' 0.4
    End Enum

    Public Enum EDeviceType
        BTSNORMAL = 0 ' BTS Normal
        BTSMICRO = 1 ' BTS Micro
        BTSPICO = 2 ' BTS Pico
        MSNORMAL = 3 ' MS Normal
        MSSMALL = 4 ' MS Small
    End Enum

    Public Enum EFilter
        GMSKPULSE = 0 ' GMSK Pulse
        LINGMSKPULSE = 1 ' Linearised GMSK Pulse
        NARROWPULSE = 2 ' Narrow Pulse
        WIDEPULSE = 3 ' Wide Pulse
        Narrow = NARROWPULSE ' 008
        GSM_Narrowband_filter = NARROWPULSE ' 006
        Wide = WIDEPULSE ' 008
        Wideband_Filter = WIDEPULSE ' 006
    End Enum

    Public Enum EFrameMode
        FRAMED = 0 ' Framed
        UNFRAMED = 1 ' Unframed
    End Enum

    Public Enum EFrequencyBand
        TGSM380 = 0 ' T-GSM 380
        TGSM410 = 1 ' T-GSM 410
        GSM450 = 2 ' GSM 450
        GSM480 = 3 ' GSM 480
        GSM710 = 4 ' GSM 710
        GSM750 = 5 ' GSM 750
        TGSM810 = 6 ' T-GSM 810
        GSM850 = 7 ' GSM 850
        PGSM900 = 8 ' P-GSM 900
        EGSM900 = 9 ' E-GSM 900
        RGSM900 = 10 ' R-GSM 900
        TGSM900 = 11 ' T-GSM 900
        DCS1800 = 12 ' DCS 1800
        PCS1900 = 13 ' PCS 1900
    End Enum

    Public Enum EInputImpedance
        e50OHM = 0 ' 50 Ohm
        e75OHM = 1 ' 75 Ohm
        e1KOHM = 2 ' 1 kOhm
        e1MOHM = 3 ' 1 MOhm
        R50 = e50OHM ' 001 GSMConstants
        R75 = e75OHM ' 001 GSMConstants
        k1 = e1KOHM ' 001 GSMConstants
        M1 = e1MOHM ' 001 GSMConstants
        I50Ohm = e50OHM ' 002 GSMConstants
        I75Ohm = e75OHM ' 002 GSMConstants
        I1kOhm = e1KOHM ' 002 GSMConstants
        I1MOhm = e1MOHM ' 002 GSMConstants
        _50Ohm = e50OHM ' 003 GSMConstants
        _75Ohm = e75OHM ' 003 GSMConstants
        _1000Ohm = e1KOHM ' 003 GSMConstants
        _10E5Ohm = e1MOHM ' 003 GSMConstants
        Imp_50 = e50OHM ' 004 GSMConstants
        Imp_75 = e75OHM ' 004 GSMConstants
        Imp_1k = e1KOHM ' 004 GSMConstants
        Imp_1M = e1MOHM ' 004 GSMConstants
        Impedance_50Ohm = e50OHM ' 005 GSMConstants
        Impedance_75Ohm = e75OHM ' 005 GSMConstants
        Impedance_1kOhm = e1KOHM ' 005 GSMConstants
        Impedance_1MOhm = e1MOHM ' 005 GSMConstants
        G50 = e50OHM ' 008 GSMConstants
        G75 = e75OHM ' 008 GSMConstants
        G1K = e1KOHM ' 008 GSMConstants
        G1M = e1MOHM ' 008 GSMConstants
        Zfifty = e50OHM ' 009 GSMConstants
        Zseventyfive = e75OHM ' 009 GSMConstants
        Zhighvol = e1KOHM ' 009 GSMConstants
        Zopen = e1MOHM ' 009 GSMConstants
    End Enum

    Public Enum EIQPath
        IQ = 0 ' I+j*Q
        IONLY = 1 ' I only (low IF)
        QONLY = 2 ' Q only (low IF)
    End Enum

    Public Enum ELimitCheckType
        EVMRMS_CURRENT = 0 ' EVM RMS(Current)
        EVMRMS_AVERAGE = 1 ' EVM RMS(Average)
        EVMRMS_MAXHOLD = 2 ' EVM RMS(MaxHold)
        EVMRMS_STDDEV = 3 ' EVM RMS(StdDev)
        EVMPEAK_CURRENT = 4 ' EVM Peak(Current)
        EVMPEAK_AVERAGE = 5 ' EVM Peak(Average)
        EVMPEAK_MAXHOLD = 6 ' EVM Peak(MaxHold)
        EVMPEAK_STDDEV = 7 ' EVM Peak(StdDev)
        EVM95_CURRENT = 8 ' EVM 95(Current)
        EVM95_AVERAGE = 9 ' EVM 95(Average)
        EVM95_MAXHOLD = 10 ' EVM 95(MaxHold)
        EVM95_STDDEV = 11 ' EVM 95(StdDev)
        PHASEERRORRMS_CURRENT = 12 ' Phase Error RMS(Current)
        PHASEERRORRMS_AVERAGE = 13 ' Phase Error RMS(Average)
        PHASEERRORRMS_MAXHOLD = 14 ' Phase Error RMS(MaxHold)
        PHASEERRORRMS_STDDEV = 15 ' Phase Error RMS(StdDev)
        PHASEERRORPEAK_CURRENT = 16 ' Phase Error Peak(Current)
        PHASEERRORPEAK_AVERAGE = 17 ' Phase Error Peak(Average)
        PHASEERRORPEAK_MAXHOLD = 18 ' Phase Error Peak(MaxHold)
        PHASEERRORPEAK_STDDEV = 19 ' Phase Error Peak(StdDev)
        PHASEERROR95_CURRENT = 20 ' Phase Error 95(Current)
        PHASEERROR95_AVERAGE = 21 ' Phase Error 95(Average)
        PHASEERROR95_MAXHOLD = 22 ' Phase Error 95(MaxHold)
        PHASEERROR95_STDDEV = 23 ' Phase Error 95(StdDev)
        MAGERRORRMS_CURRENT = 24 ' Magnitude Error RMS(Current)
        MAGERRORRMS_AVERAGE = 25 ' Magnitude Error RMS(Average)
        MAGERRORRMS_MAXHOLD = 26 ' Magnitude Error RMS(MaxHold)
        MAGERRORRMS_STDDEV = 27 ' Magnitude Error RMS(StdDev)
        MAGERRORPEAK_CURRENT = 28 ' Magnitude Error Peak(Current)
        MAGERRORPEAK_AVERAGE = 29 ' Magnitude Error Peak(Average)
        MAGERRORPEAK_MAXHOLD = 30 ' Magnitude Error Peak(MaxHold)
        MAGERRORPEAK_STDDEV = 31 ' Magnitude Error Peak(StdDev)
        MAGERROR95_CURRENT = 32 ' Magnitude Error 95(Current)
        MAGERROR95_AVERAGE = 33 ' Magnitude Error 95(Average)
        MAGERROR95_MAXHOLD = 34 ' Magnitude Error 95(MaxHold)
        MAGERROR95_STDDEV = 35 ' Magnitude Error 95(StdDev)
        ORIGINOFFSETSUPPRESSION_CURRENT = 36 ' Origin Offset Suppression(Current)
        ORIGINOFFSETSUPPRESSION_AVERAGE = 37 ' Origin Offset Suppression(Average)
        ORIGINOFFSETSUPPRESSION_MAXHOLD = 38 ' Origin Offset Suppression(MaxHold)
        ORIGINOFFSETSUPPRESSION_STDDEV = 39 ' Origin Offset Suppression(StdDev)
        IQOFFSET_CURRENT = 40 ' IQ Offset(Current)
        IQOFFSET_AVERAGE = 41 ' IQ Offset(Average)
        IQOFFSET_MAXHOLD = 42 ' IQ Offset(MaxHold)
        IQOFFSET_STDDEV = 43 ' IQ Offset(StdDev)
        IQIMBALANCE_CURRENT = 44 ' IQ Imbalance(Current)
        IQIMBALANCE_AVERAGE = 45 ' IQ Imbalance(Average)
        IQIMBALANCE_MAXHOLD = 46 ' IQ Imbalance(MaxHold)
        IQIMBALANCE_STDDEV = 47 ' IQ Imbalance(StdDev)
        FREQUENCYERROR_CURRENT = 48 ' Frequency Error(Current)
        FREQUENCYERROR_AVERAGE = 49 ' Frequency Error(Average)
        FREQUENCYERROR_MAXHOLD = 50 ' Frequency Error(MaxHold)
        FREQUENCYERROR_STDDEV = 51 ' Frequency Error(StdDev)
        BURSTPOWER_CURRENT = 52 ' Burst Power(Current)
        BURSTPOWER_AVERAGE = 53 ' Burst Power(Average)
        BURSTPOWER_MAXHOLD = 54 ' Burst Power(MaxHold)
        BURSTPOWER_STDDEV = 55 ' Burst Power(StdDev)
        AMPLITUDEDROOP_CURRENT = 56 ' Amplitude Droop(Current)
        AMPLITUDEDROOP_AVERAGE = 57 ' Amplitude Droop(Average)
        AMPLITUDEDROOP_MAXHOLD = 58 ' Amplitude Droop(MaxHold)
        AMPLITUDEDROOP_STDDEV = 59 ' Amplitude Droop(StdDev)
    End Enum

    Public Enum ELimitLineType
        UPPER = 0 ' Upper
        LOWER = 1 ' Lower
        eLimitLine = UPPER ' 002
        eLimitFloor = LOWER ' 002
    End Enum

    Public Enum ELinkDirection
        DOWNLINK = 0 ' Downlink
        UPLINK = 1 ' Uplink
        FORWARD_LINK = UPLINK ' 001: mobile-station tables
        REVERSE_LINK = DOWNLINK ' 001: base-station rule
        TX = DOWNLINK ' 006: base-station rules
    End Enum

    Public Enum EMessageType
        NONE = 0 ' None
        NOERROR = 1 ' No Error
        DEBUG = 2 ' Debug
        MESSAGE = 3 ' Message
        INFORMATION = 4 ' Information
        WARNING = 5 ' Warning
        [ERROR] = 6 ' Error
        FATAL = 7 ' Fatal
    End Enum

    Public Enum EMode
        AUTO = 0 ' Auto
        MANUAL = 1 ' Manual
    End Enum

    Public Enum EModPath
        GMSK = 0 ' GMSK
        PSK = 1 ' PSK
        QAM = 2 ' QAM
    End Enum

    Public Enum EModulation
        GMSK = 0 ' GMSK
        QPSK = 1 ' QPSK
        e8PSK = 2 ' 8PSK
        e16QAM = 3 ' 16QAM
        e32QAM = 4 ' 32QAM
        AQPSK = 5 ' new (006, 008)
        M_GMSK = GMSK ' 006
        M_QPSK = QPSK ' 006
        M_8PSK = e8PSK ' 006
        BPSK8PSK = e8PSK ' 008
        M_16QAM = e16QAM ' 006
        PSK16 = e16QAM ' 008
        M_32QAM = e32QAM ' 006
        QAM32 = e32QAM ' 008
        M_AQPSK = AQPSK ' 006
    End Enum

    Public Enum EOnOff
        [ON] = 0 ' On
        OFF = 1 ' Off
    End Enum

    Public Enum EPowerClass
        BS1 = 0 ' 1
        BS2 = 1 ' 2
        BS3 = 2 ' 3
        BS4 = 3 ' 4
        BS5 = 4 ' 5
        BS6 = 5 ' 6
        BS7 = 6 ' 7
        BS8 = 7 ' 8
        BSM1 = 8 ' M1
        BSM2 = 9 ' M2
        BSM3 = 10 ' M3
        BSP1 = 11 ' P1
        MS1 = 12 ' 1
        MS2 = 13 ' 2
        MS3 = 14 ' 3
        MS4 = 15 ' 4
        MS5 = 16 ' 5
        MSE1 = 17 ' E1
        MSE2 = 18 ' E2
        MSE3 = 19 ' E3
        PC_5 = BSM1 ' 006: micro/pico relaxation
        PC_4_5 = BSM2 ' 006
        PC_7 = BSM3 ' 006
        PC_Secondary = BSP1 ' 006
    End Enum

    Public Enum EPowerVsTimeBurstViewMode
        FULL = 0 ' Full
        RISEANDFALL = 1 ' Rise & Fall
        TOP = 2 ' Top
        RISE = 3 ' Rise
        FALL = 4 ' Fall
    End Enum

    Public Enum EPowerVsTimeFilter
        e500KHZGAUSS = 0 ' 500 kHz Gauss
        e1MHZGAUSS = 1 ' 1 MHz Gauss
    End Enum

    Public Enum EPowerVsTimeLimitSegment
        MAIN = 0 ' Main
        NOTCHLEFT = 1 ' Notch Left
        NOTCHRIGHT = 2 ' Notch Right
        OVERSHOOT = 3 ' Overshoot
        TAIL = 4 ' Tail
        GUARDLEFT = 5 ' Guard Left
        GUARDRIGHT = 6 ' Guard Right
        RAMPLEFT = 7 ' Ramp Left
        RAMPRIGHT = 8 ' Ramp Right
        HIGHLEFT = 9 ' High Left
        HIGHRIGHT = 10 ' High Right
        LOWLEFT = 11 ' Low Left
        LOWRIGHT = 12 ' Low Right
        ATT1STLEFT = 13 ' 1st Attenuated Left
        ATT1STRIGHT = 14 ' 1st Attenuated Right
        ATT2NDLEFT = 15 ' 2nd Attenuated Left
        ATT2NDRIGHT = 16 ' 2nd Attenuated Right
        TailingRiseFall = 17 ' new (008: upper limit at the first edge)
        LeadingRiseFall = 18 ' new (008: upper limit at the last edge)
        UsefulPart = MAIN ' 008
        Guard1 = GUARDLEFT ' 008
        Guard2 = GUARDRIGHT ' 008
        Pre = HIGHLEFT ' 008
        Post = HIGHRIGHT ' 008
        Pre6dB = ATT1STLEFT ' 008
        Post6dB = ATT1STRIGHT ' 008
        Pre30dB = ATT2NDLEFT ' 008
        Post30dB = ATT2NDRIGHT ' 008
        PreRamp = RAMPLEFT ' 008
        PostRamp = RAMPRIGHT ' 008
        TailingEdge = LOWLEFT ' 008
        LeadingEdge = LOWRIGHT ' 008
        TailingStep = NOTCHLEFT ' 008
        LeadingStep = NOTCHRIGHT ' 008
    End Enum

    Public Enum EReferencePowerMode
        CURRENT = 0 ' Current
        AVERAGE = 1 ' Average
        DATACOMPENSATED = 2 ' Data Compensated
    End Enum

    Public Enum ESignalSource
        RFINPUT = 0 ' RF Input
        BASEBANDANALOG = 1 ' Baseband analog
        BASEBANDDIGITAL = 2 ' Baseband digital
        IQDATAFILE = 3 ' IQ Data File
    End Enum

    Public Enum ESpectrumDomain
        MAGNITUDE = 0 ' Magnitude
        POWER = 1 ' Power
    End Enum

    Public Enum EStopCondition
        NONE = 0 ' None
        ONLIMITFAILURE = 1 ' On Limit Failure
    End Enum

    Public Enum ESweepMode
        [SINGLE] = 0 ' Single
        CONTINUOUS = 1 ' Continuous
    End Enum

    Public Enum ESymbolRate
        NSR = 0 ' Normal 270.833 kHz
        HSR = 1 ' Higher 325 kHz
        Rate_13kSps = HSR ' 006
    End Enum

    Public Enum ESynchronization
        BURST = 0 ' Burst
        BURSTANDTSC = 1 ' Burst + TSC
        TSC = 2 ' TSC
    End Enum

    Public Enum ETimeslotLengths
        EQUAL = 0 ' Equal
        [LONG] = 1 ' Long
        [SHORT] = 2 ' Short
    End Enum

    Public Enum ETraceOperationMode
        CURRENT = 0 ' Current
        AVERAGE = 1 ' Average
        MAXIMUM = 2 ' Maximum
        MINIMUM = 3 ' Minimum
        SIGNEDABSMAXIMUM = 4 ' Signed Abs Maximum
        SIGNEDABSMINIMUM = 5 ' Signed Abs Minimum
    End Enum

    Public Enum ETriggerMode
        FREERUN = 0 ' Free Run
        EXTERNAL = 1 ' External
        POWER = 2 ' Power
    End Enum

    Public Enum ETriggerPolarity
        POSITIVE = 0 ' Positive
        NEGATIVE = 1 ' Negative
    End Enum

    Public Enum ETSC
        TSC0 = 0 ' TSC 0
        TSC1 = 1 ' TSC 1
        TSC2 = 2 ' TSC 2
        TSC3 = 3 ' TSC 3
        TSC4 = 4 ' TSC 4
        TSC5 = 5 ' TSC 5
        TSC6 = 6 ' TSC 6
        TSC7 = 7 ' TSC 7
        TS0 = 8 ' TS 0
        TS1 = 9 ' TS 1
        TS2 = 10 ' TS 2
        STANDARD = 11 ' Standard
        CTS = 12 ' CTS
        COMPACT = 13 ' Compact
        USER = 14 ' User
    End Enum

    Public Enum ETXGate
        e10PERCENTTO90PERCENT = 0 ' 10% - 90%
        e50PERCENTTO90PERCENT = 1 ' 50% - 90%
    End Enum

    Public Enum EWindowType
        RECTANGULAR = 0 ' Rectangular
        GAUSS = 1 ' Gauss
        CHEBYSHEV = 2 ' Chebyshev
        FLATTOP = 3 ' Flat Top
        HAMMING = 4 ' Hamming
        HANNING = 5 ' Hanning
        BLACKMANHARRIS = 6 ' Blackman-Harris
    End Enum

End Namespace
