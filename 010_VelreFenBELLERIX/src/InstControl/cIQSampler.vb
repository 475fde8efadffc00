Imports System.Math
Imports VelreFen.BELLERIX.InstCommand
Imports VelreFen.BELLERIX.Pattern
Imports VelreFen.BELLERIX.Math

Namespace InstControl

    Public Class cIQSampler

        Private FSxCmd As New VelreFen.BELLERIX.InstCommand.FSx

        Private Enum eAutoLevelConditions
            Passed
            Overrange
            Underrange
            NoSignal
            Unsensitive
            OvldUnld
        End Enum

#Region "Structs"
        ''' <summary>
        ''' Capture settings read by PrepareIQ and ConfRFFrontEnd. The cValueEx members are created
        ''' in the constructor's family branch, so their limits exist only after construction, and
        ''' any member a branch does not assign stays unassigned.
        ''' </summary>
        Private Structure sIQSampler
            ' RF ans sweep related
            Dim SampleClock As cValueEx(Of Double)
            Dim SampleTime As cValueEx(Of Double)
            Dim PreTrigTime As cValueEx(Of Double)
            Dim RBW As eIQBandwidth
            ' Baseband related
            Dim IQDataSource As seSampleSource
            Dim BBDither As Boolean
            Dim BBLowPass As Boolean
            Dim BBBalanced As Boolean
            Dim BBImp50Ohm As Boolean
            Dim DigIQSourceClock As Double
            Dim DigIQFullScale As Double
            Dim DigIQExtraSamples As Integer
            ' Trigger related
            Dim TriggerMode As seTriggerMode
            Dim TriggerLevel As Double
            Dim TriggerOffset As Double
            ' Swap IQ related
            Dim SwapIQ As Boolean
        End Structure

        ''' <summary>
        ''' Front-end settings. ConfRFFrontEnd sends RFFrequency, RFAtt and RFLevel on the RF path
        ''' and BBLevel on the baseband path.
        ''' </summary>
        Private Structure sRFFrontEnd
            Dim RFFrequency As cValueEx(Of Double)
            Dim RFLevel As Double
            Dim BBLevel As cValueEx(Of Long)
            Dim RFRefOscSourceInt As Boolean
            Dim RFAtt As cValueEx(Of Long)
            ' FSL's e-att
            Dim EAttAuto As Boolean
            Dim EAttState As Boolean
            Dim EAttVal As Integer
            ' FSV's YIG
            Dim YIGAuto As Boolean
            Dim YIGState As Boolean
            Dim ExtAtt As Double
        End Structure

        ''' <summary>
        ''' All per-instance state. Firmware and the two model fields come from the constructor's ID
        ''' parsing, and the nested structures are filled by the constructor and the property
        ''' setters.
        ''' </summary>
        Private Structure stIntProps
            Dim Firmware As String
            Dim SamplerModel As eInstrument
            Dim SamplerModelID As Integer
            Dim IQSampler As sIQSampler
            Dim RFFrontEnd As sRFFrontEnd
            Dim InstDisplayUpdate As Boolean
        End Structure
#End Region

#Region "Events"
        ''' <summary>
        ''' Raised by the validated setters instead of throwing. Parameter is a display name and
        ''' Reason is the VerboseValid text for the rejected value, which is then discarded.
        ''' </summary>
        Public Event ConfigError(ByVal Parameter As String, ByVal Reason As String)
        ''' <summary>
        ''' Raised only when IQDataSource is assigned a value different from the current one, and
        ''' only after the new value is stored, so handlers already read the new source.
        ''' </summary>
        Public Event Source_Changed()
#End Region

        ''' <summary>
        ''' Wraps the source enum with text conversions. ValueList and StringList are parallel
        ''' arrays in the same order, so index 1 gives Baseband and "Baseband (BB)".
        ''' </summary>
        Public Structure seSampleSource
            Enum eSampleSource As Byte
                RF = 0
                Baseband = 1
                DigIQ = 2
            End Enum
            Public Value As eSampleSource
            Public Sub SetFromString(ByVal Text As String)
                Value = StringToVal(Text)
            End Sub
            ''' <summary>
            ''' Matches the text case-insensitively against either the display name or the numeric
            ''' code, so "digital iq" and "2" both give DigIQ, while "Baseband" alone matches
            ''' neither form. Text that matches nothing leaves the loop without a Return, so the
            ''' function yields 0, which is RF.
            ''' </summary>
            Shared Function StringToVal(ByVal Text As String) As eSampleSource
                For Each Val As eSampleSource In [Enum].GetValues(GetType(eSampleSource))
                    If UCase(Text) = ToString(Val).ToUpper Then Return Val
                    If UCase(Text) = CByte(Val).ToString.Trim Then Return Val
                Next
            End Function
            Function ToString() As String
                Return ToString(Value)
            End Function
            ''' <summary>
            ''' These display names are also what StringToVal compares against, so changing one
            ''' changes which text parses back to that value.
            ''' </summary>
            Shared Function ToString(ByVal Value As seSampleSource.eSampleSource) As String
                Select Case Value
                    Case seSampleSource.eSampleSource.RF : Return "RF"
                    Case seSampleSource.eSampleSource.Baseband : Return "Baseband (BB)"
                    Case seSampleSource.eSampleSource.DigIQ : Return "Digital IQ"
                    Case Else : Return ""
                End Select
            End Function
            Shared Function ValueList() As Byte()
                Return New Byte() {eSampleSource.RF, eSampleSource.Baseband, eSampleSource.DigIQ}
            End Function
            Shared Function StringList() As String()
                Return New String() {ToString(eSampleSource.RF), ToString(eSampleSource.Baseband), ToString(eSampleSource.DigIQ)}
            End Function
        End Structure

        ''' <summary>
        ''' Trigger mode with mnemonic, verbose and numeric forms. ValueList, StringList and
        ''' VerboseStringList share one order; for example, index 2 is IFP and "IF Power" in all
        ''' three.
        ''' </summary>
        Public Structure seTriggerMode
            Enum eTriggerMode As Integer
                IMM = 0
                EXT = 1
                IFP = 2
                RFP = 3
            End Enum
            Public Value As eTriggerMode
            Public Sub FromString(ByVal Text As String)
                ' An empty string keeps the current mode instead of resetting it to IMM.
                If Text = "" Then Exit Sub
                Value = ToVal(Text)
            End Sub
            ''' <summary>
            ''' Case-insensitive. An unknown mnemonic leaves the Select without a Return, so the
            ''' function yields 0, which is IMM.
            ''' </summary>
            Shared Function ToVal(ByVal Text As String) As eTriggerMode
                Select Case UCase(Text)
                    Case "IMM" : Return eTriggerMode.IMM
                    Case "EXT" : Return eTriggerMode.EXT
                    Case "IFP" : Return eTriggerMode.IFP
                    Case "RFP" : Return eTriggerMode.RFP
                End Select
            End Function
            Function ToString() As String
                Return ToString(Value)
            End Function
            Shared Function ToString(ByVal Value As eTriggerMode) As String
                Select Case Value
                    Case eTriggerMode.IMM : Return "IMM"
                    Case eTriggerMode.EXT : Return "EXT"
                    Case eTriggerMode.IFP : Return "IFP"
                    Case eTriggerMode.RFP : Return "RFP"
                    Case Else : Return ""
                End Select
            End Function
            Shared Function ToVerboseString(ByVal Value As eTriggerMode) As String
                Select Case Value
                    Case eTriggerMode.IMM : Return "Free Run"
                    Case eTriggerMode.EXT : Return "External"
                    Case eTriggerMode.IFP : Return "IF Power"
                    Case eTriggerMode.RFP : Return "RF Power"
                    Case Else : Return ""
                End Select
            End Function
            Shared Function ValueList() As Long()
                Return New Long() {eTriggerMode.IMM, eTriggerMode.EXT, eTriggerMode.IFP, eTriggerMode.RFP}
            End Function
            Shared Function StringList() As String()
                Return New String() {"IMM", "EXT", "IFP", "RFP"}
            End Function
            Shared Function VerboseStringList() As String()
                Return New String() {"Free Run", "External", "IF Power", "RF Power"}
            End Function
        End Structure

        ''' <summary>
        ''' Single value-type field holding every setting. Because it is a field and not a property,
        ''' nested assignments such as IntProp.IQSampler.RBW = ... change it in place.
        ''' </summary>
        Private IntProp As stIntProps

#Region "Properties"
        ''' <summary>
        ''' The model of the sampler
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' This property is ReadOnly because the Instrument model must be fixed
        ''' </remarks>
        Public ReadOnly Property SamplerModel() As eInstrument
            Get
                Return IntProp.SamplerModel
            End Get
        End Property
        ''' <summary>
        ''' Exposes the cValueEx that holds BBLevel, so callers can read its allowed list. Only the
        ''' first family branch of the constructor assigns it.
        ''' </summary>
        Public ReadOnly Property BBRefList() As cValueEx(Of Long)
            Get
                Return IntProp.RFFrontEnd.BBLevel
            End Get
        End Property
        ''' <summary>
        ''' Exposes the attenuation cValueEx. Depending on family, its allowed list steps by 5, 10
        ''' or 1.
        ''' </summary>
        Public ReadOnly Property RFAttList() As cValueEx(Of Long)
            Get
                Return IntProp.RFFrontEnd.RFAtt
            End Get
        End Property
        ''' <summary>
        ''' If true, instruments will update their panel in real time.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' This property is related to the LOCAL/REMOTE indication in the graphical user interface. If set to TRUE, the 
        ''' operator can see the instrument front panel working and monitor parameters or settings. 
        ''' If FALSE, the GUI is set to REMOTE, and the operator can see only the panel as it was when the remote control
        ''' took place.
        ''' </remarks>
        Public Property InstDisplayUpdate() As Boolean
            Get
                Return IntProp.InstDisplayUpdate
            End Get
            Set(ByVal Value As Boolean)
                IntProp.InstDisplayUpdate = Value
            End Set
        End Property
        ''' <summary>
        ''' Represents the RF center frequency of the sampler, in Hertz.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' For IQ sampling, this value is only informative, because the Sample Clock is used to keep the sampler at the 
        ''' selected frequency. 
        ''' </remarks>
        Public Property RFFrequency() As Double
            Get
                Return IntProp.RFFrontEnd.RFFrequency.Val
            End Get
            Set(ByVal Value As Double)
                ' A value is stored only when cValueEx reports OK; otherwise ConfigError fires and
                ' the previous value stays. The same pattern guards SampleClock, SampleTime,
                ' PreTriggerTime and RFAtt.
                If IntProp.RFFrontEnd.RFFrequency.IsValid(Value) = cValueEx(Of Double).eValidResult.OK Then
                    IntProp.RFFrontEnd.RFFrequency.Val = Value
                Else
                    RaiseEvent ConfigError("RF Frequency", IntProp.RFFrontEnd.RFFrequency.VerboseValid(Value))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Represents the Sample Clock frequency, in Hertz.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' This value represents the number of times the sample process is done by the sampler. Higher numbers give higher
        ''' frequency resolution.
        ''' </remarks>
        Public Property SampleClock() As Double
            Get
                Return IntProp.IQSampler.SampleClock.Val
            End Get
            Set(ByVal Value As Double)
                If IntProp.IQSampler.SampleClock.IsValid(Value) = cValueEx(Of Double).eValidResult.OK Then
                    IntProp.IQSampler.SampleClock.Val = Value
                Else
                    RaiseEvent ConfigError("IQ Sampling Frequency", IntProp.IQSampler.SampleClock.VerboseValid(Value))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Represents the sampling time.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' Higher time represents longer analysis time with more restricted frequency resolution near the borders of 
        ''' the window.
        ''' </remarks>
        Public Property SampleTime() As Double
            Get
                Return IntProp.IQSampler.SampleTime.Val
            End Get
            Set(ByVal Value As Double)
                If IntProp.IQSampler.SampleTime.IsValid(Value) = cValueEx(Of Double).eValidResult.OK Then
                    IntProp.IQSampler.SampleTime.Val = Value
                Else
                    RaiseEvent ConfigError("IQ Sampling Time", IntProp.IQSampler.SampleTime.VerboseValid(Value))
                End If
            End Set
        End Property
        Public Property Bandwidth() As InstCommand.eIQBandwidth
            Get
                Return IntProp.IQSampler.RBW
            End Get
            Set(ByVal Value As InstCommand.eIQBandwidth)
                IntProp.IQSampler.RBW = Value
            End Set
        End Property
        ''' <summary>
        ''' Represents the IQ sampling trigger mode.
        ''' </summary>
        ''' <value>
        ''' Possible values are:
        ''' Free Run : (IMMediate) samples are acquired without expecting a specific event.
        ''' External : External trigger.
        ''' IF Power : samples are taken when the signal passes through the threshold defined by the Trigger Level
        '''            rising (and the Trigger Offset if defined) 
        ''' RF Power : Samples are taken if the RF level is above the defined Trigger Level in the SPAN defined for 
        '''            sampling (Sample or Sweep Time)
        ''' </value>
        ''' <remarks>
        ''' Trigger Mode is used to acquire samples based on the criteria that exists in the signal itself. 
        ''' </remarks>
        Public Property TriggerMode() As seTriggerMode.eTriggerMode
            Get
                Return IntProp.IQSampler.TriggerMode.Value
            End Get
            Set(ByVal Value As seTriggerMode.eTriggerMode)
                IntProp.IQSampler.TriggerMode.Value = Value
            End Set
        End Property
        Public Property PreTriggerTime() As Double
            Get
                Return IntProp.IQSampler.PreTrigTime.Val
            End Get
            Set(ByVal Value As Double)
                If IntProp.IQSampler.PreTrigTime.IsValid(Value) = cValueEx(Of Double).eValidResult.OK Then
                    IntProp.IQSampler.PreTrigTime.Val = Value
                Else
                    Dim sReason As String = IntProp.IQSampler.PreTrigTime.VerboseValid(Value)
                    RaiseEvent ConfigError("IQ Pre-trigger", sReason)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Reference level of the spectrum
        ''' </summary>
        ''' <value>Reference level value</value>
        ''' <remarks>
        ''' This property is defined in the instrument as a float value, and usually in the range of -135 dBm to +30 dBm
        ''' This range will vary from instrument to instrument and on the selected units.
        ''' </remarks>
        Public Property RFLevel() As Double
            Get
                Return IntProp.RFFrontEnd.RFLevel
            End Get
            Set(ByVal Value As Double)
                IntProp.RFFrontEnd.RFLevel = Value
            End Set
        End Property
        ''' <summary>
        ''' Unlike RFAtt, this setter writes Val without calling IsValid, so an off-list level is
        ''' stored and later converted to volts by ConfRFFrontEnd.
        ''' </summary>
        Public Property BBLevel() As Long
            Get
                Return IntProp.RFFrontEnd.BBLevel.Val
            End Get
            Set(ByVal Value As Long)
                IntProp.RFFrontEnd.BBLevel.Val = Value
            End Set
        End Property
        Public Property RFAtt() As Long
            Get
                Return IntProp.RFFrontEnd.RFAtt.Val
            End Get
            Set(ByVal Value As Long)
                If IntProp.RFFrontEnd.RFAtt.IsValid(Value) = cValueEx(Of Long).eValidResult.OK Then
                    IntProp.RFFrontEnd.RFAtt.Val = Value
                Else
                    Dim sReason As String = IntProp.RFFrontEnd.RFAtt.VerboseValid(Value)
                    RaiseEvent ConfigError("RF Attenuation", sReason)
                End If
            End Set
        End Property
        Public Property IQDataSource() As seSampleSource.eSampleSource
            Get
                Return IntProp.IQSampler.IQDataSource.Value
            End Get
            Set(ByVal Value As seSampleSource.eSampleSource)
                ' The comparison is made before the store, so assigning the current source again
                ' raises nothing.
                Dim bChanged As Boolean = IIf( _
                        Value <> IntProp.IQSampler.IQDataSource.Value, True, False)
                IntProp.IQSampler.IQDataSource.Value = Value
                If bChanged Then RaiseEvent Source_Changed()
            End Set
        End Property
        Public Property BBDither() As Boolean
            Get
                Return IntProp.IQSampler.BBDither
            End Get
            Set(ByVal Value As Boolean)
                IntProp.IQSampler.BBDither = Value
            End Set
        End Property
        Public Property BBLowPass() As Boolean
            Get
                Return IntProp.IQSampler.BBLowPass
            End Get
            Set(ByVal Value As Boolean)
                IntProp.IQSampler.BBLowPass = Value
            End Set
        End Property
        Public Property BBBalanced() As Boolean
            Get
                Return IntProp.IQSampler.BBBalanced
            End Get
            Set(ByVal Value As Boolean)
                IntProp.IQSampler.BBBalanced = Value
            End Set
        End Property
        Public Property BBImp50Ohm() As Boolean
            Get
                Return IntProp.IQSampler.BBImp50Ohm
            End Get
            Set(ByVal Value As Boolean)
                IntProp.IQSampler.BBImp50Ohm = Value
            End Set
        End Property
        Public Property DigIQSourceClock() As Double
            Get
                Return IntProp.IQSampler.DigIQSourceClock
            End Get
            Set(ByVal Value As Double)
                IntProp.IQSampler.DigIQSourceClock = Value
            End Set
        End Property
        Public Property DigIQFullScale() As Double
            Get
                Return IntProp.IQSampler.DigIQFullScale
            End Get
            Set(ByVal Value As Double)
                IntProp.IQSampler.DigIQFullScale = Value
            End Set
        End Property
        Public Property DigIQExtraSamples() As Integer
            Get
                Return IntProp.IQSampler.DigIQExtraSamples
            End Get
            Set(ByVal Value As Integer)
                IntProp.IQSampler.DigIQExtraSamples = Value
            End Set
        End Property
#End Region

#Region "Initialization Functions"
        ''' <summary>
        ''' Selects 32-bit float binary transfer, which matches the Single arrays that MeasureIQ
        ''' fills. Returns True whatever the writes return, so a failed write cannot be detected
        ''' here.
        ''' </summary>
        Public Function Initialize(ByRef Connection As cVIF) As Boolean
            With Connection
                ' The display mode is taken from InstDisplayUpdate, so set that property first.
                ' Changing it later reaches the instrument only when Initialize runs again.
                .WriteString(InstCommand.FSx.DisplayUpdate(InstDisplayUpdate))
                .WriteString(InstCommand.FSx.DataFormat(InstCommand.FSx.eDataFormat.REAL32))
            End With
            Return True
        End Function
#End Region

#Region "Instrument Configuration Functions"
        ''' <summary>
        ''' Pushes input-path settings for the current IQDataSource, with RBW sent first for every
        ''' source. DigIQ sends nothing here, because PrepareIQ selects the digital input and sets
        ''' its rate and range.
        ''' </summary>
        Public Sub ConfRFFrontEnd(ByRef Inst As cVIF)
            With Inst
                .WriteString(InstCommand.FSx.RBW(IntProp.IQSampler.RBW))
                Select Case IntProp.IQSampler.IQDataSource.Value
                    Case seSampleSource.eSampleSource.RF
                        .WriteString("INP:SEL RF")
                        .WriteString(InstCommand.FSx.Frequency(IntProp.RFFrontEnd.RFFrequency.Val))
                        .WriteString(InstCommand.FSx.ZeroSpan())
                        ' Automatic attenuation is switched off before the manual value is
                        ' written, so that value is the one kept.
                        .WriteString(InstCommand.FSx.AttenuatorAuto(False))
                        ' Str puts a leading space before non-negative numbers, so 10 is sent as "
                        ' 10" after the header.
                        .WriteString("INP:ATT " & Str(IntProp.RFFrontEnd.RFAtt.Val))
                        .WriteString(InstCommand.FSx.Level(IntProp.RFFrontEnd.RFLevel))
                    Case seSampleSource.eSampleSource.Baseband
                        .WriteString("INP:SEL AIQ")
                        .WriteString(InstCommand.FSx.ZeroSpan())
                        ' The range is BBLevel in dBm turned into a peak voltage by BBLeveldBmToV;
                        ' for example, 10 dBm is sent as a 1 V range.
                        .WriteString("VOLT:IQ:RANG " & StringOp.ValToString.SCPINum(BBLeveldBmToV(IntProp.RFFrontEnd.BBLevel.Val)) & "V")
                        .WriteString(InstCommand.FSx.IQBalanced(IntProp.IQSampler.BBBalanced))
                        .WriteString(InstCommand.FSx.IQDither(IntProp.IQSampler.BBDither))
                        ' True selects "LOW" input impedance and False selects "HIGH".
                        .WriteString("INP:IQ:IMP " & IIf(IntProp.IQSampler.BBImp50Ohm, "LOW", "HIGH"))
                        .WriteString(InstCommand.FSx.IQLowPass(IntProp.IQSampler.BBLowPass))
                    Case seSampleSource.eSampleSource.DigIQ
                End Select
            End With
        End Sub
#End Region

#Region "Measurements"
        ''' <summary>
        ''' Runs a full capture: configure, read, then switch IQ mode off. The result comes from
        ''' MeasureIQ alone, PrepareIQ's result is ignored, and DeactivateIQ also runs after a
        ''' failed read, though not after an exception.
        ''' </summary>
        Public Function Measure(ByRef Connection As cVIF, ByRef I() As Single, ByRef Q() As Single) As Boolean
            PrepareIQ(Connection)
            Measure = MeasureIQ(Connection, I, Q)
            DeactivateIQ(Connection)
        End Function

        Public Function PrepareIQ(ByRef Connection As cVIF) As Boolean
            Dim IQConfig As InstCommand.FSx.sIQConfigElement
            ' Digital input puts a fixed RBW and sample rate into the configuration block and
            ' derives counts from DigIQSourceClock; other sources use Bandwidth and SampleClock.
            ' Pre-trigger counts are stored negated: with a clock of 81.6 MHz and PreTriggerTime
            ' 1e-6 s, the product is -81.6 before conversion to the field's type.
            If IntProp.IQSampler.IQDataSource.Value = seSampleSource.eSampleSource.DigIQ Then
                IQConfig.FilterType = InstCommand.FSx.eFilterType.Normal
                IQConfig.RBW = 1000000
                IQConfig.SampleRate = 81600000
                IQConfig.PreTriggerSamples = -DigIQSourceClock * PreTriggerTime
                ' Count is clock times duration plus DigIQExtraSamples; for example, 10 MHz × 1 ms
                ' gives 10000, plus 0 by default.
                IQConfig.Samples = CInt(DigIQSourceClock * SampleTime) + DigIQExtraSamples
            Else
                IQConfig.FilterType = InstCommand.FSx.eFilterType.Normal
                IQConfig.RBW = Bandwidth
                IQConfig.SampleRate = SampleClock
                IQConfig.PreTriggerSamples = -SampleClock * PreTriggerTime
                ' For example, 81.6 MHz × 2 ms gives 163200 samples.
                IQConfig.Samples = SampleClock * SampleTime
            End If

            With Connection
                ' The result is the AND of the IQ-on write and the configuration write, which uses
                ' the QueryOPC synchronisation. The digital-input commands below are sent after
                ' the configuration and do not affect the result.
                PrepareIQ = .WriteString(InstCommand.FSx.IQSystem(True))
                PrepareIQ = .WriteString(InstCommand.FSx.IQConfig(IntProp.SamplerModel, "", IQConfig), cVIF.eVIFSyncMethod.QueryOPC) And PrepareIQ
                If IntProp.IQSampler.IQDataSource.Value = seSampleSource.eSampleSource.DigIQ Then
                    .WriteString("INP:SEL DIQ")
                    .WriteString("INP:DIQ:SRAT " & StringOp.ValToString.SCPINum(IntProp.IQSampler.DigIQSourceClock) & "Hz")
                    .WriteString("INP:DIQ:RANG " & StringOp.ValToString.SCPINum(IntProp.IQSampler.DigIQFullScale) & "V")
                End If
            End With
        End Function

        Public Function MeasureIQ(ByRef Connection As cVIF, ByRef I() As Single, ByRef Q() As Single) As Boolean
            Return Connection.ReadIQ(InstCommand.FSx.IQMeasAndQuery(), I, Q)
        End Function

        ''' <summary>
        ''' Counterpart of the IQSystem(True) write in PrepareIQ; returns the write's result.
        ''' </summary>
        Public Function DeactivateIQ(ByRef Connection As cVIF) As Boolean
            Return Connection.WriteString(InstCommand.FSx.IQSystem(False))
        End Function

        ''' <summary>
        ''' Reports status conditions as text, for the RF source only; Baseband and DigIQ return an
        ''' empty array without touching the connection. With bDoMeasurement, the sweep time is
        ''' saved, *CLS clears status, and a sweep runs at minimum time before the registers are
        ''' read; the saved time is restored afterwards.
        ''' </summary>
        Public Function IsQuestionable(ByRef Connection As cVIF, ByVal bDoMeasurement As Boolean) As String()
            Dim IFQues, IOQues As Integer
            Dim sTemp As New ArrayList
            Dim SweepTime As Double

            If IntProp.IQSampler.IQDataSource.Value = seSampleSource.eSampleSource.RF Then
                With Connection
                    If bDoMeasurement Then
                        SweepTime = .ReadDouble("SENS:SWE:TIME?")
                        .WriteString("SENS:SWE:TIME MIN")
                        .WriteString("*CLS")
                        .WriteString(InstCommand.FSx.Sweep(), cVIF.eVIFSyncMethod.WAI)
                    End If
                    ' These are condition registers, so the bits show the state at the moment of
                    ' reading, not latched events.
                    .Read("STAT:QUES:POW:COND?", IOQues)
                    .Read("STAT:QUES:FREQ:COND?", IFQues)
                    If bDoMeasurement Then
                        .WriteString(InstCommand.FSx.SweepTime(SweepTime))
                    End If
                End With

                ' Each bit is tested on its own, so several texts can appear. A power value of 5
                ' (bits 0 and 2) gives "Overload" and "IF Overload", and a frequency value of 2
                ' adds "LO Unlocked".
                If (IOQues And 1) <> 0 Then sTemp.Add("Overload")
                If (IOQues And 2) <> 0 Then sTemp.Add("Underload")
                If (IOQues And 4) <> 0 Then sTemp.Add("IF Overload")
                If (IFQues And 1) <> 0 Then sTemp.Add("Oven Cold")
                If (IFQues And 2) <> 0 Then sTemp.Add("LO Unlocked")
                Return CType(sTemp.ToArray(GetType(String)), String())
            End If
            Return New String() {}
        End Function

        ''' <summary>
        ''' Shortcut that always runs the measuring sweep first.
        ''' </summary>
        Public Function IsQuestionable(ByRef Connection As cVIF) As String()
            Return IsQuestionable(Connection, True)
        End Function
#End Region

        ''' <summary>
        ''' Parses the identification string into firmware and model, then sets the validation
        ''' limits for that family; InstrumentOptions is searched for option codes.
        ''' </summary>
        Sub New(ByVal InstrumentID As String, ByVal InstrumentOptions As String)
            ' A null or empty ID is replaced by a default. A leading manufacturer field is dropped
            ' up to the first comma, the text after the last comma becomes Firmware, and the
            ' firmware and serial fields are then cut off. The default traces to Firmware "100.0"
            ' and model text ending in code "3". The ID needs at least two commas after any
            ' manufacturer field, since Remove(-1) throws.
            If String.IsNullOrEmpty(InstrumentID) Then
                InstrumentID = "FSQ3,00000000/000,100.0"
            End If

            'If the ID starts with the manufacturer name, then remove it
            If InstrumentID.ToUpper.StartsWith("ROHDE") Then InstrumentID = InstrumentID.Remove(0, InstrumentID.IndexOf(",") + 1)
            ' Read the firmware
            IntProp.Firmware = InstrumentID.Substring(InstrumentID.LastIndexOf(",") + 1)
            ' ID START
            InstrumentID = InstrumentID.Remove(InstrumentID.LastIndexOf(","))
            ' REMOVE SN
            InstrumentID = InstrumentID.Remove(InstrumentID.LastIndexOf(","))

            ' Initializate build-in variables
            Dim dbValList As Double()
            Dim dlValList As Long()

            ' Zero is the default for every family; only the DigIQ sample count in PrepareIQ adds
            ' this value.
            IntProp.IQSampler.DigIQExtraSamples = 0
            ' The four family tests are separate Ifs, but each branch strips its three-letter
            ' prefix, so the numeric code left behind cannot match a later test. An unrecognised
            ' prefix leaves SamplerModel at the enum's zero value and every cValueEx member
            ' unassigned.
            If UCase(Left(InstrumentID, 3)) = "FSQ" Then

                IntProp.SamplerModel = eInstrument.FSQ
                InstrumentID = InstrumentID.Substring(3)
                ' The rest of the model text is the numeric code, so "3" and "-7" both parse; text
                ' that CInt cannot convert throws.
                IntProp.SamplerModelID = ParseModelCode(InstrumentID)

                ' A code not listed here leaves RFFrequency unassigned.
                Select Case IntProp.SamplerModelID
                    Case 3 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(3600000000.0, 20.0)
                    Case 8 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(8000000000.0, 20.0)
                    Case 32 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(31000000000.0, 20.0)
                    Case 26 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(26500000000.0, 20.0)
                    Case 40 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(40000000000.0, 20.0)
                End Select

                Dim utDigitalAttenuatorValueList() As Long = _
                    New Long() {0, 5, 10, 15, 20, 25, 30, 35, 40, _
                                45, 50, 55, 60, 65, 70, 75}
                dlValList = utDigitalAttenuatorValueList
                IntProp.RFFrontEnd.RFAtt = New cValueEx(Of Long)(dlValList)

                ' The clock limit depends on whether the options string contains this option code.
                ' InstrumentOptions must not be Nothing here, because Contains is called on it.
                If InstrumentOptions.Contains("B72") Then
                    IntProp.IQSampler.SampleClock = New cValueEx(Of Double)(326400000.0, 10000.0)
                Else
                    IntProp.IQSampler.SampleClock = New cValueEx(Of Double)(81600000.0, 10000.0)
                End If

                ' BBLevel is assigned only in this branch: levels from -20 to 25 in steps of 5,
                ' which BBLeveldBmToV turns into the baseband voltage range.
                With IntProp.RFFrontEnd
                    .BBLevel = New cValueEx(Of Long)(New Long() {-20, -15, -10, -5, 0, 5, 10, 15, 20, 25})
                End With

                IntProp.IQSampler.SampleTime = New cValueEx(Of Double)()
                IntProp.IQSampler.RBW = eIQBandwidth.BW_10MHz
                IntProp.IQSampler.PreTrigTime = New cValueEx(Of Double)(1.0, -1.0)
            End If
            'FSPxxD
            If UCase(Left(InstrumentID, 3)) = "FSP" Then

                IntProp.SamplerModel = eInstrument.FSP
                InstrumentID = InstrumentID.Substring(3)
                IntProp.SamplerModelID = ParseModelCode(InstrumentID)

                Select Case IntProp.SamplerModelID
                    Case 3 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(3000000000.0, 9000.0)
                    Case 7 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(8000000000.0, 9000.0)
                    Case 13 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(13000000000.0, 9000.0)
                    Case 30 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(30000000000.0, 9000.0)
                    Case 31 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(31000000000.0, 9000.0)
                    Case 40 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(40000000000.0, 9000.0)
                End Select

                Dim utDigitalAttenuatorValueList() As Long = _
            New Long() {0, 10, 20, 30, 40, 50, 60, 70}
                dlValList = utDigitalAttenuatorValueList
                IntProp.RFFrontEnd.RFAtt = New cValueEx(Of Long)(dlValList)

                ' The clock is limited to this list, in which each rate doubles the previous one,
                ' from 15625 Hz to 32 MHz.
                Dim utSampleClockValueList() As Double = _
                    New Double() {15625, 31250, 62500, 125000, 250000, 500000, _
                                  1000000, 2000000, 4000000, 8000000, 16000000, 32000000}
                dbValList = utSampleClockValueList

                IntProp.IQSampler.SampleClock = New cValueEx(Of Double)(dbValList)
                If InstrumentOptions.Contains("B70") Then
                    IntProp.IQSampler.SampleTime = New cValueEx(Of Double)()
                Else
                    IntProp.IQSampler.SampleTime = New cValueEx(Of Double)()
                End If

                IntProp.IQSampler.RBW = eIQBandwidth.BW_10MHz
                IntProp.IQSampler.PreTrigTime = New cValueEx(Of Double)(1.0, -1.0)
            End If

            'FSLx
            If UCase(Left(InstrumentID, 3)) = "FSL" Then
                IntProp.SamplerModel = eInstrument.FSL
                InstrumentID = InstrumentID.Substring(3)
                IntProp.SamplerModelID = ParseModelCode(InstrumentID)

                Select Case IntProp.SamplerModelID
                    Case 3 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(3000000000.0, 9000.0)
                    Case 6 : IntProp.RFFrontEnd.RFFrequency = New cValueEx(Of Double)(6000000000.0, 9000.0)
                End Select

                Dim utDigitalAttenuatorValueList() As Long = _
            New Long() {0, 10, 20, 30, 40, 50, 60, 70}
                dlValList = utDigitalAttenuatorValueList
                IntProp.RFFrontEnd.RFAtt = New cValueEx(Of Long)(dlValList)

                IntProp.IQSampler.SampleClock = New cValueEx(Of Double)(65830000.0, 10000.0)
                IntProp.IQSampler.SampleTime = New cValueEx(Of Double)()
                IntProp.IQSampler.RBW = eIQBandwidth.BW_10MHz
                IntProp.IQSampler.PreTrigTime = New cValueEx(Of Double)(1.0, -1.0)
            End If

            'FSVx
            If UCase(Left(InstrumentID, 3)) = "FSV" Then

                IntProp.SamplerModel = eInstrument.FSV
                InstrumentID = InstrumentID.Substring(3)
                IntProp.SamplerModelID = ParseModelCode(InstrumentID)

                ' Read upper frequency limit
                Dim diUpperFreq As Double

                'Default case for no opt
                diUpperFreq = 9000.0

                If InstrumentOptions.Contains("B29") Then
                    ' If B29 then use this limit
                    diUpperFreq = 10.0 'FIXED VALUE
                End If

                Select Case IntProp.SamplerModelID
                    Case 3
                        IntProp.RFFrontEnd.RFFrequency = _
                        New cValueEx(Of Double)(1000000000.0, 3600000000.0, diUpperFreq)
                    Case 7
                        IntProp.RFFrontEnd.RFFrequency = _
                        New cValueEx(Of Double)(1000000000.0, 7000000000.0, diUpperFreq)
                    Case 13
                        IntProp.RFFrontEnd.RFFrequency = _
                        New cValueEx(Of Double)(1000000000.0, 13600000000.0, diUpperFreq)
                    Case 30
                        IntProp.RFFrontEnd.RFFrequency = _
                        New cValueEx(Of Double)(1000000000.0, 30000000000.0, diUpperFreq)
                    Case 40
                        IntProp.RFFrontEnd.RFFrequency = _
                        New cValueEx(Of Double)(1000000000.0, 40000000000.0, diUpperFreq)
                End Select

                ' This family accepts every integer attenuation from 0 to 75, against steps of 5
                ' up to 75 in the first family and steps of 10 up to 70 in the other two.
                Dim utDigitalAttenuatorValueList() As Long = _
                    New Long() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, _
                                11, 12, 13, 14, 15, 16, 17, 18, 19, 20, _
                                21, 22, 23, 24, 25, 26, 27, 28, 29, 30, _
                                31, 32, 33, 34, 35, 36, 37, 38, 39, 40, _
                                41, 42, 43, 44, 45, 46, 47, 48, 49, 50, _
                                51, 52, 53, 54, 55, 56, 57, 58, 59, 60, _
                                61, 62, 63, 64, 65, 66, 67, 68, 69, 70, _
                                71, 72, 73, 74, 75}

                dlValList = utDigitalAttenuatorValueList
                IntProp.RFFrontEnd.RFAtt = New cValueEx(Of Long)(dlValList)
                ' The sample clock and time have no limits here. BBLevel is not assigned, so the
                ' baseband path cannot be used for an FSV.
                IntProp.IQSampler.SampleClock = New cValueEx(Of Double)()
                IntProp.IQSampler.SampleTime = New cValueEx(Of Double)()
                IntProp.IQSampler.PreTrigTime = New cValueEx(Of Double)(1.0, -1.0)
                IntProp.RFFrontEnd.YIGState = True
            End If
        End Sub

        Public Sub SetNewInstrument(ByVal ID As String, ByVal Options As String)

        End Sub

#Region "Auxiliar functions"
        ''' <summary>
        ''' Strips one leading "-" before CInt, so "-7" and "7" both give 7. An empty or non-numeric
        ''' string throws.
        ''' </summary>
        Private Function ParseModelCode(ByVal Code As String) As Integer
            If Code.StartsWith("-") Then
                Return CInt(Code.Substring(1))
            Else
                Return CInt(Code)
            End If
        End Function
        ''' <summary>
        ''' Converts a dBm level to a peak voltage across 50 Ω as V = sqrt(P × 50 × 2). For example,
        ''' 10 dBm is 0.01 W, and 0.01 × 100 = 1, giving 1 V; 0 dBm gives about 0.316 V.
        ''' </summary>
        Private Function BBLeveldBmToV(ByVal dBm As Double) As Double
            Return System.Math.Sqrt( _
                UnitConversion.ConvertPower(dBm, UnitConversion.ePower.dBm, UnitConversion.ePower.Watt) _
                 * 50 * 2.0)
        End Function
        Private Function TStr(ByVal Value As Double) As String
            Return Trim(Str(Value))
        End Function
#End Region

    End Class

End Namespace
