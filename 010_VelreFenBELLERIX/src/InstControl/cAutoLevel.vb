Imports VelreFen.BELLERIX.Math
Imports VelreFen.BELLERIX.StringOp

Namespace InstControl
''' <summary>
''' Levels the analyzer with repeated zero-span sweeps. Each pass classifies the signal, applies one
''' correction and sweeps again, until no check asks for action. SetInstrumentLink must be called
''' first, because every step talks to Inst.
''' </summary>
Public Class cAutoLevel

    '################### Private Vars ###################

    Private Inst As cVIF
    Public Event DebugMessage(ByVal Text As String)

    ''' <summary>
    ''' Stored per pass in ConditionStack. OptMixerLevel looks for MixerLevel in the two previous
    ''' passes to detect repeated attenuation corrections.
    ''' </summary>
    Private Enum eAutoLevelConditions
        Passed = 0
        NoSignal = 1
        Unsensitive = 2
        Overrange = 3
        Underrange = 4
        OvldUnld = 5
        MixerLevel = 6
    End Enum

    ''' <summary>
    ''' Each sweep increments IterationCount, and the loop gives up once the count exceeds this
    ''' value, so at most 13 sweeps are taken.
    ''' </summary>
    Const MAX_RECURSION_DEPTH As Int16 = 12                   'Maximum number of iterations for Autolevel process
    ''' <summary>
    ''' With 12 this is 12 \ 3 - 1 = 2, giving slots 0..2. All three stacks are indexed with
    ''' IterationCount Mod 3 and hold only the last three passes. The constant must stay at 9 or
    ''' above to keep three slots.
    ''' </summary>
    Private ConditionStack(MAX_RECURSION_DEPTH \ 3 - 1) As eAutoLevelConditions
    Private AttenuationValueStack(MAX_RECURSION_DEPTH \ 3 - 1) As Int16
    Private AttenuationErrorStack(MAX_RECURSION_DEPTH \ 3 - 1) As Double

    ''' <summary>
    ''' Holds both the caller's setup and the results of the latest pass. RefLevel and MecAtt are
    ''' only ever filled from the instrument read-back.
    ''' </summary>
    Private Structure stIntProps

        Dim Debug As Boolean
        Dim RFFreq As Double
        Dim RBW As Long
        Dim AutoLevelTime As Double
        Dim SamplerModel As eInstrument
        Dim SamplerModelID As Int32
        Dim Threshold_Upper As Double
        Dim Threshold_Lower As Double
        Dim MaxRefLevel As Double
        Dim UnSensitivityLimit As Double
        Dim OptMixer As Int32
        Dim RefLevel As Double
        Dim MecAtt As Int32

        Dim DANLevel As Double
        Dim SignalPeakLevel As Double
        Dim RMSLevel As Double
        Dim CrestFactor As Double

        Dim IterationCount As Int32
        Dim LowClickMode As Boolean
        Dim ZeroAttAllowed As Boolean

    End Structure

    Private IntProp As stIntProps

    '################### Properties ###################

    Public Property Debug() As Boolean
        Get
            Return IntProp.Debug
        End Get
        Set(ByVal value As Boolean)
            IntProp.Debug = value
        End Set
    End Property
    ''' <summary>
    ''' Number of sweeps taken by the last AutoLevel call, counted in AquireAutolevelTraceData.
    ''' </summary>
    Public ReadOnly Property InterationCount() As Int32
        Get
            Return IntProp.IterationCount
        End Get
    End Property

    Public Property RFFreq() As Double
        Get
            Return IntProp.RFFreq
        End Get
        Set(ByVal value As Double)
            IntProp.RFFreq = value
        End Set
    End Property

    Public Property RBW() As Long
        Get
            Return IntProp.RBW
        End Get
        Set(ByVal value As Long)
            IntProp.RBW = value
        End Set
    End Property

    Public Property AutoLevelTime() As Double
        Get
            Return IntProp.AutoLevelTime
        End Get
        Set(ByVal value As Double)
            IntProp.AutoLevelTime = value
        End Set
    End Property

    ''' <summary>
    ''' dB the peak may rise above the reference level before Overrange is declared.
    ''' </summary>
    Public Property Threshold_Upper() As Double
        Get
            Return IntProp.Threshold_Upper
        End Get
        Set(ByVal value As Double)
            IntProp.Threshold_Upper = value
        End Set
    End Property

    ''' <summary>
    ''' dB the peak may fall below the reference level before Underrange is declared.
    ''' </summary>
    Public Property Threshold_Lower() As Double
        Get
            Return IntProp.Threshold_Lower
        End Get
        Set(ByVal value As Double)
            IntProp.Threshold_Lower = value
        End Set
    End Property

    ''' <summary>
    ''' Largest gap in dB between peak and reference level that is still accepted. Beyond it, the
    ''' reference level is lowered by this amount per pass.
    ''' </summary>
    Public Property UnSensitivityLimit() As Double
        Get
            Return IntProp.UnSensitivityLimit
        End Get
        Set(ByVal value As Double)
            IntProp.UnSensitivityLimit = value
        End Set
    End Property

    ''' <summary>
    ''' OptMixerLevel overwrites this with the midpoint of the instrument's optimum mixer range, so
    ''' a value set here does not survive a leveling pass.
    ''' </summary>
    Public Property OptMixer() As Int32
        Get
            Return IntProp.OptMixer
        End Get
        Set(ByVal value As Int32)
            IntProp.OptMixer = value
        End Set
    End Property

    Public ReadOnly Property RefLevel() As Double
        Get
            Return IntProp.RefLevel
        End Get
    End Property

    Public ReadOnly Property MecAtt() As Int32
        Get
            Return IntProp.MecAtt
        End Get
    End Property

    Public ReadOnly Property CrestFactor() As Double
        Get
            Return IntProp.CrestFactor
        End Get
    End Property

    '################### Constructor ###################

    Public Sub New()

        With Me

            ' Defaults: 100 ms sweeps, peak allowed 3 dB over or 5 dB under the reference level,
            ' RF overload above a +30 dBm peak. MaxRefLevel has no setter.
            .AutoLevelTime = 0.1
            .Debug = False
            .Threshold_Upper = 3
            .Threshold_Lower = 5
            IntProp.MaxRefLevel = 30
            .UnSensitivityLimit = 60
            .OptMixer = -10

        End With

    End Sub

    '################### Public Methods ###################

    Public Sub SetInstrumentLink(ByRef Instrument As cVIF)

        Inst = Instrument

    End Sub

    ''' <summary>
    ''' Returns True only when a pass ends with no condition needing action; otherwise Status names
    ''' the reason. RefLevel and MecAtt are read back from the instrument even on failure.
    ''' </summary>
    Public Function AutoLevel(ByRef Status As String,
                              Optional ByRef LowClickMode As Boolean = True,
                              Optional ByRef ZeroAttAllowed As Boolean = False) As Boolean

        'Reads the Autolevel Setup from the members in the class.

        'The autolevel routine sets the FSx to zero span, the requested center frequency, the requested RBW and uses detector rms for trace 1 and peak for trace 2.
        'In the current implementation, both detectors use the same sweeptime.

        'The Instrument setup is read by reading the members of the class.

        'A sweep will be triggered ('INIT:IMM) and both traces are read.
        'When no other condition needs an action, 'STAT:QUES:POW:COND? is queried to check wether the instument is in OVLD/UNLD condition.

        Dim PeakVsTime() As Single = {}                          'Array for y values of peak detector trace after completion of average cycles
        Dim RMSVsTime() As Single = {}                           'Array for y values of rms detector trace after completion of average cycles

        'Set the parameters
        IntProp.ZeroAttAllowed = ZeroAttAllowed
        IntProp.LowClickMode = LowClickMode
        Status = ""
        ' Reset so that the recursion limit and the Mod 3 ring slots start fresh for each call.
        IntProp.IterationCount = 0

        'Determine Instrument Limitations here
        IntProp.SamplerModel = IdentifyInstrument(Inst)

        ' Adjust RBW if necessary here (for faster zero span sweeps):
        If IntProp.RBW > GetMaxZeroSpanRbw(IntProp.SamplerModel) Then
            ' The capped value stays in the RBW property after the call.
            IntProp.RBW = GetMaxZeroSpanRbw(IntProp.SamplerModel)
        End If

        ' Also reads back the reference level and attenuation, so the first comparisons use the
        ' instrument's current values.
        PrepareForAuto()
        'sweep once and read data
        AquireAutolevelTraceData(PeakVsTime, RMSVsTime)

        'Do the magic, repeatedly...
        Dim RecursionDepth As Int16 = 0
        ' IntProp.RefLevel and IntProp.MecAtt are fields passed ByRef, so the loop updates them in
        ' place.
        Dim Passed As Boolean = AutoLevelLoop(RMSVsTime, PeakVsTime, IntProp.RefLevel, IntProp.MecAtt, Status)

        If Debug Then RaiseEvent DebugMessage("***Auto leveling finished***")

        QueryInstrumentSetup()

        Return Passed

    End Function


    ''' <summary>
    ''' Sets Level halfway between the lowest and highest point of one peak-detector trace.
    ''' </summary>
    Public Function AutoPowerTriggerLevel(ByRef Level As Double) As Boolean

        Dim PeakVsTime() As Single = {}                          'Array for y values of peak detector trace after completion of average cycles
        Dim RMSVsTime() As Single = {}                           'Array for y values of rms detector trace after completion of average cycles

        'Self Initiate
        PrepareForAuto()
        'sweep once and read data
        AquireAutolevelTraceData(RMSVsTime, PeakVsTime)

        Dim Max As Single = ArrayMath.Max(PeakVsTime)       'Maximum datapoint
        Dim Min As Single = ArrayMath.Min(PeakVsTime)       'Minimum datapoint

        ' Example: Min -60 dBm and Max -20 dBm give -40 dBm.
        Level = Min + (Max - Min) / 2
        Return True

    End Function

    '################### Private Methods ###################


    Private Function PrepareForAuto() As Boolean

        'This function sets up the frequency, span, rbw and sweeptime for the analyzer
        'it also sets the analyzer to single run, for Autolevel
        'Furthermore the trace modes for the realtime detector (trace1) and peak detector (trace2) are set.
        'Finally, we query the settings from the analyzer.

        'Since the autolevel process is a recursive process, the setup need not be done from scratch each time.

        'Enable Display Update in debug mode
        If IntProp.Debug Then Inst.WriteString("SYST:DISP:UPD ON")

        ' Set sweep frequency and span to zero
        Inst.WriteString("FREQ:CENT " & Str$(IntProp.RFFreq) & "Hz")
        Inst.WriteString("FREQ:SPAN 0Hz")
        ' Set resolution bandwidth
        Inst.WriteString("SENS:BAND:RES " & IntProp.RBW & "Hz")
        ' Set sweep time for the autolevel sweep
        Inst.WriteString("SENS:SWE:TIME " & Str$(IntProp.AutoLevelTime) & "s")
        ' Set trace modes
        Inst.WriteString("DISP:TRAC1:MODE WRIT")
        ' Trace 2 max-holds the positive peak while trace 1 rewrites RMS each sweep.
        ' AquireAutolevelTraceData reads TRACE1 as RMS and TRACE2 as peak, so this pairing must
        ' stay.
        Inst.WriteString("DISP:TRAC2:MODE MAXH")
        Inst.WriteString("SENS:DET1:FUNC RMS")
        Inst.WriteString("SENS:DET2:FUNC POS")
        ' Traces arrive as 32-bit reals, matching the Single arrays they are read into.
        Inst.WriteString("FORM REAL,32")
        ' Single-sweep mode, so each INIT:IMM starts exactly one sweep per pass.
        Inst.WriteString("INIT:CONT OFF")

        QueryInstrumentSetup()

    End Function


    ''' <summary>
    ''' Runs the checks in fixed priority, and the first that fires decides the action. It stops on
    ''' pass, NO SIGNAL, RF overload, unreadable data, or the iteration limit.
    ''' </summary>
    Private Function AutoLevelLoop(ByRef PeakVsTime() As System.Single,
                                   ByRef RMSVsTime() As System.Single,
                                   ByRef RefLevel As Double,
                                   ByRef RFAtt As Int32,
                                   ByRef Status As String) As Boolean

        'This Function gathers data from the setup FSx and will return a new reference level and mechanical attenuation
        'It will also check for signal conditions and repeat itself until no further action is needed.

        Dim OVLD_UNLD_String As String = ""
        Dim Retry As Boolean = False
        Dim SignalEvaluation As eAutoLevelConditions                                            'Signal condition of this recursion depth

        ' Bounds the recursion depth, since every retry adds one sweep to IterationCount.
        If IntProp.IterationCount > MAX_RECURSION_DEPTH Then
            Status = "Maximum Number of Recursions reached!"
            AutoLevelLoop = False
            Exit Function
        End If

        Dim Passed As Boolean = False

        'Output some info
        If Debug Then RaiseEvent DebugMessage("****************************************")

        'Check if datasets have any content
        If IsNothing(PeakVsTime) Or IsNothing(RMSVsTime) Then
            Status = "Unable to read data from instrument"
            AutoLevelLoop = False
            Exit Function
        End If

        ' The noise floor estimate depends on the current attenuation, so it is recomputed every
        ' pass.
        IntProp.DANLevel = GetDANL(IntProp.SamplerModel,
                                   IntProp.SamplerModelID,
                                   IntProp.RFFreq,
                                   IntProp.RBW,
                                   IntProp.MecAtt)

        'Apply some math to the rms and peak datasets
        IntProp.SignalPeakLevel = ArrayMath.Max(PeakVsTime)
        IntProp.RMSLevel = UnitConversion.RMSOfdBm(RMSVsTime)
        ' Crest factor in dB: for example, peak -10 dBm and RMS -16 dBm give 6 dB.
        IntProp.CrestFactor = IntProp.SignalPeakLevel - IntProp.RMSLevel

        If Debug Then
            RaiseEvent DebugMessage("Noise Level : " & ValToString.SCPINum(IntProp.DANLevel, "0.00") & "dBm")

            'Output results of last trace...
            RaiseEvent DebugMessage("Peak Level  : " & ValToString.SCPINum(IntProp.SignalPeakLevel, "0.00") & "dBm")
            RaiseEvent DebugMessage("RMS Level   : " & ValToString.SCPINum(IntProp.RMSLevel, "0.00") & "dBm")
            RaiseEvent DebugMessage("CrestFactor : " & ValToString.SCPINum(IntProp.CrestFactor, "0.0") & "dB")
        End If

        Dim AutoLevelAction As Boolean = False
        'No Action taken so far... IDLEING
        SignalEvaluation = eAutoLevelConditions.Passed

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Check if analyzer is OVRANGE
        If Not AutoLevelAction Then
            ' Example: RefLevel 0 dBm with Threshold_Upper 3 flags any peak above +3 dBm.
            If IntProp.SignalPeakLevel > RefLevel + IntProp.Threshold_Upper Then
                SignalEvaluation = eAutoLevelConditions.Overrange
                AutoLevelAction = True
                If Debug Then RaiseEvent DebugMessage("!!!Overrange")
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Check if analyzer is UNDERRANGE
        If Not AutoLevelAction Then
            ' Example: RefLevel 0 dBm with Threshold_Lower 5 flags any peak below -5 dBm.
            If IntProp.SignalPeakLevel < RefLevel - IntProp.Threshold_Lower Then
                SignalEvaluation = eAutoLevelConditions.Underrange
                AutoLevelAction = True
                If Debug Then RaiseEvent DebugMessage("!!!Underrange")
            End If
        End If

        'Check if rf attenuation has the best setting for the optimum level at the mixer level
        If Not AutoLevelAction Then
            ' OptMixerLevel may rewrite RFAtt by reference with the best attenuation, which the
            ' MixerLevel action then sends.
            If OptMixerLevel(IntProp.RMSLevel, RFAtt) = False Then
                SignalEvaluation = eAutoLevelConditions.MixerLevel
                AutoLevelAction = True
                If Debug Then RaiseEvent DebugMessage("!!!Mixer level out of tolerance")
            End If
            ' Records the attenuation after OptMixerLevel ran, i.e. the value about to be set.
            ' OptMixerLevel compares it two passes later.
            AttenuationValueStack(IntProp.IterationCount Mod 3) = RFAtt
        End If

        'Check if there is a signal on the analyzer
        If Not AutoLevelAction Then
            ' RMS must be at least 3 dB above the estimated noise floor.
            If IntProp.RMSLevel < IntProp.DANLevel + 3 Then '3dB are an obscure limit here!
                SignalEvaluation = eAutoLevelConditions.NoSignal
                AutoLevelAction = True
                If Debug Then RaiseEvent DebugMessage("!!!No signal")
            End If
        End If

        'Check if the signal is in sensible range (if it is too far off, don't attempt to scale the analyzer in steps < 60dB)
        If Not AutoLevelAction Then
            If System.Math.Abs(IntProp.SignalPeakLevel - RefLevel) > IntProp.UnSensitivityLimit Then
                SignalEvaluation = eAutoLevelConditions.Unsensitive
                AutoLevelAction = True
                If Debug Then RaiseEvent DebugMessage("!!!Unsensitive")
            End If
        End If

        'Finally check if analyzer is OVLD/UNLD
        'Since this check is time consuming, it is performed last
        If Not AutoLevelAction Then
            'Check OVLD/UNLD condition
            Inst.Read("STAT:QUES:POW:COND?", OVLD_UNLD_String)

            ' Tests bits 0 and 2 (mask 5). Val gives 0 for an empty or non-numeric reply, which
            ' counts as no overload.
            If (CInt(Val(OVLD_UNLD_String)) And 5) <> 0 Then
                SignalEvaluation = eAutoLevelConditions.OvldUnld
                AutoLevelAction = True
                If Debug Then RaiseEvent DebugMessage("!!!OVLD")
            End If
        End If

        'Stack the Signal conditions for checking for overshooting
        ConditionStack(IntProp.IterationCount Mod 3) = SignalEvaluation

        ' Checked after classification, so a peak above MaxRefLevel ends the run whatever
        ' condition was found.
        If IntProp.SignalPeakLevel > IntProp.MaxRefLevel Then
            'RF Overload, we can't change anything now... even if it MIGHT work on a mechanical instrument
            Status = "RF overload"
            AutoLevelLoop = False
            Exit Function
        End If

        '''''''''''''''''
        'ACTION SUB-ROUTINE
        '''''''''''''''''

        'Take action for autoleveling
        Dim ReadBackLevel As Single

        ' Every action case keeps Retry True and resweeps. Only Passed reaches Case Else.
        Retry = True
        Select Case SignalEvaluation

            Case eAutoLevelConditions.Overrange

                RefLevel = IntProp.SignalPeakLevel
                ' Attenuation is coupled while the new reference level is set, so the instrument
                ' picks a matching attenuation. Coupling is released afterwards so MixerLevel
                ' passes can set INP:ATT by hand.
                Inst.WriteString("INP:ATT:AUTO ON")
                '...set the new reference level,...
                Inst.WriteString("DISP:TRAC:Y:RLEV " & ValToString.SCPINum(RefLevel, "0.00") & "dBm")
                Inst.Read("DISP:TRAC:Y:RLEV?", ReadBackLevel)
                '...ensure correct setting...
                If System.Math.Abs(RefLevel - ReadBackLevel) > 0.1 Then
                    ' Re-sent once if the read-back differs by more than 0.1 dB. It is not
                    ' verified again.
                    Inst.WriteString("DISP:TRAC:Y:RLEV " & ValToString.SCPINum(RefLevel, "0.00") & "dBm")
                End If
                Inst.WriteString("INP:ATT:AUTO OFF")

            Case eAutoLevelConditions.Underrange

                'Underrange is handled before any mixer level attenuation optimization,
                'so we can drop the RF attenuator to its minimum level here.
                RefLevel = IntProp.SignalPeakLevel + 3
                '...set the new reference level,...
                Inst.WriteString("DISP:TRAC:Y:RLEV " & ValToString.SCPINum(RefLevel, "0.00") & "dBm")

            Case eAutoLevelConditions.MixerLevel

                ' RFAtt already holds the value chosen by OptMixerLevel.
                Inst.WriteString("INP:ATT " & ValToString.SCPINum(RFAtt) & "dB")

            Case eAutoLevelConditions.NoSignal

                'We are out of luck
                Status = "NO SIGNAL"
                AutoLevelLoop = False
                Exit Function

            Case eAutoLevelConditions.Unsensitive

                ' Example: 0 dBm with the default limit of 60 becomes -60 dBm.
                RefLevel = RefLevel - IntProp.UnSensitivityLimit
                Inst.WriteString("DISP:TRAC:Y:RLEV " & ValToString.SCPINum(RefLevel, "0.00") & "dBm")

            Case eAutoLevelConditions.OvldUnld

                ' Jumps to MaxRefLevel (30 dBm by default) and leaves automatic attenuation on.
                RefLevel = IntProp.MaxRefLevel
                Inst.WriteString("DISP:TRAC:Y:RLEV " & ValToString.SCPINum(RefLevel, "0.00") & "dBm")
                Inst.WriteString("INP:ATT:AUTO ON")


            Case Else

                Retry = False

        End Select

        'Self-invocation of Subroutine on condition
        If Retry Then

            'Update the Instrument state, for good measure
            QueryInstrumentSetup()

            'Get new trace data from analyzer
            AquireAutolevelTraceData(RMSVsTime, PeakVsTime)

            ' Depth is bounded by the iteration check above. RefLevel and RFAtt still refer to the
            ' IntProp fields, so the read-back above is what the next pass compares against.
            Return AutoLevelLoop(PeakVsTime, RMSVsTime, RefLevel, RFAtt, Status)

        Else
            'Exit condition

            Passed = True
            Return Passed

        End If

    End Function


    ''' <summary>
    ''' Each call counts one sweep in IterationCount, the counter behind both the recursion limit
    ''' and the Mod 3 slots.
    ''' </summary>
    Private Function AquireAutolevelTraceData(ByRef RMSData() As Single,
                                              ByRef PeakData() As Single) As Boolean

        'This function is triggering a SINGLE sweep.
        'After completion, the function will query both traces from the instrument and save them in 2 arrays.

        Inst.WriteString("*CLS")
        Inst.WriteString("INIT:IMM", cVIF.eVIFSyncMethod.WAI)
        'Before reading trace data, force synchronization with the FSx to avoid timing related data mix-ups
        Inst.ReadFloatArray("TRAC? TRACE1", RMSData, True)
        Inst.ReadFloatArray("TRAC? TRACE2", PeakData, True)

        'Increment recursion depth
        IntProp.IterationCount = IntProp.IterationCount + 1

    End Function


    ''' <summary>
    ''' Picks the attenuator step closest to RMSLevel minus OptMixer. Returns True when RFAtt
    ''' already holds it, or when repeated corrections are judged settled. Otherwise it writes the
    ''' new value into RFAtt and returns False.
    ''' </summary>
    Private Function OptMixerLevel(ByVal RMSLevel As Double,
                                   ByRef RFAtt As Int32) As Boolean

        Dim RFAttenuatorList As Int32()
        Dim MixerLevelError As Double

        'We want the minimum attenuation
        'That would be the -60dB level

        'Better:
        'We want the level with the minmum mixer level error
        'Reference: the mixer level at -5dBm mixer input power

        '1) OptMixer is Zero

        'In that case, we assume lower distortions and better SINAD if we
        'use the lowest possible level at the mixer input

        '2) OptMixer not zero

        'In that case set the mixer level to the closest suited level


        'Calculate the mixer level from rms level and att
        Dim CurMixerLevel As Double = RMSLevel - RFAtt

        'Get a list of all achievable attenuations
        RFAttenuatorList = GetRFAttenuationValueList(IntProp.SamplerModel, False)

        'Position of 'default' attenuator setting
        ' = half of available attenuation
        ' = (max att + min att) / 2
        OptMixer = (GetOptMixerLevel(IntProp.SamplerModel, MinMax.Max) +
                    GetOptMixerLevel(IntProp.SamplerModel, MinMax.Min)) / 2

        'Ideal mixer level
        ' = rms level - optimum mixer level
        Dim IdealMixerLevel As Double = RMSLevel - OptMixer

        'Find the attenuator setting which has the smallest error difference
        Dim AttCount As Int32
        ' Starts at the largest Double so the first list entry always wins. The strict < keeps the
        ' earliest entry on ties, and an empty list leaves BestAtt at 0. Example: OptMixer -10 and
        ' RMS 0 dBm give an IdealMixerLevel of 10, so the 10 dB step is chosen.
        MixerLevelError = Double.MaxValue
        Dim BestAtt As Int32

        'Iterate over all available attenuation values
        For AttCount = 0 To RFAttenuatorList.Length - 1

            'Test if the np. error is improved
            If (System.Math.Abs(RFAttenuatorList(AttCount) -
                IdealMixerLevel) < MixerLevelError) Then
                'np. error has improved... save it
                MixerLevelError = System.Math.Abs(RFAttenuatorList(AttCount) - IdealMixerLevel)
                'save the att setting as best attenuator setting to test
                BestAtt = RFAttenuatorList(AttCount)

            End If

        Next

        ' Stored per pass so that the non-low-click path can compare two passes back.
        AttenuationErrorStack(IntProp.IterationCount Mod 3) = MixerLevelError

        'Test if we have already the correct attenutor setting, then
        'we have done our optimization and we are happy with it...
        'no need to do further optimizations here, just continue the EXIT path
        If RFAtt = BestAtt Then Return True

        'We have to set a new level anyway... but let's look out for some loopholes,
        'which might bring us stuck in eternal mixerlevel correction loops

        'Test if we have a definite satisfying 'optimum***' solution
        If IntProp.IterationCount >= 2 Then
            ' Two MixerLevel passes in a row, returning to the attenuation set two passes ago,
            ' means the loop is alternating between two steps. LowClickMode accepts the current
            ' setting. Otherwise it is accepted only if the error two passes back was larger than
            ' last pass.
            If ConditionStack((IntProp.IterationCount - 2) Mod 3) = eAutoLevelConditions.MixerLevel And
               ConditionStack((IntProp.IterationCount - 1) Mod 3) = eAutoLevelConditions.MixerLevel Then
                'OK, we have more than 3 cycles and we have to adjust the mixer level twice 'in a row'
                If AttenuationValueStack((IntProp.IterationCount - 2) Mod 3) = BestAtt Then
                    If IntProp.LowClickMode Then
                        'Search for lowest attenuation possible
                        Return True
                    Else
                        'Search for the smallest error possible
                        If AttenuationErrorStack((IntProp.IterationCount - 2) Mod 3) >
                            AttenuationErrorStack((IntProp.IterationCount - 1) Mod 3) Then
                            'Current mixererror is yielded from the last iteration
                            Return True
                        End If
                    End If
                End If

            End If
        End If

        'Set the desired attenuation value in the instrument

        RFAtt = BestAtt

        Return False

    End Function

    ''' <summary>
    ''' Makes the instrument authoritative, so RefLevel and MecAtt reflect what it reports, not what
    ''' was requested.
    ''' </summary>
    Private Sub QueryInstrumentSetup()

        'Query FSx data and set members here
        Inst.Read("DISP:TRAC:Y:RLEV?", IntProp.RefLevel)
        Inst.Read("INP:ATT?", IntProp.MecAtt)

        If Debug Then RaiseEvent DebugMessage("Ref Level   : " & ValToString.SCPINum(IntProp.RefLevel, "0.00") & "dBm")
        If Debug Then RaiseEvent DebugMessage("Mec Att     : " & ValToString.SCPINum(IntProp.MecAtt, "0") & "dB")

    End Sub

End Class 'Autolevel
End Namespace
