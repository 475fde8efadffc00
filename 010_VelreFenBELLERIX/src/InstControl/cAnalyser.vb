' Derives what a signal analyzer can do from its instrument type and the options it reports:
' bandwidth lists for zero span and IQ traces, mechanical and electronic attenuator steps, the
' wideband path and preamplifier gain. cAnalyzerProperties answers each question with a Select on
' InstrumentType. For some bandwidth choices it reads the option code list MyOPTs, and for
' attenuator and preamp answers it reads the sOptioning flags in Options. sOptioning turns a
' comma-separated option answer into those flags, keyed by instrument, so one option code can mean
' different hardware on different models. Several properties build on others: ElecAttAvailable
' reads ElecAtts, and PreampAvailable and PreampGains read PreampGain.
Imports VelreFen.BELLERIX.Types
Imports VelreFen.BELLERIX.InstCommand

Namespace InstControl
''' <summary>
''' Helper class which combines instrument options and instrument type and returns the properties of the instrument.
''' </summary>
''' <remarks></remarks>
Partial Public Class cAnalyzerProperties

    Private Const BW_DontCare As eIQBandwidth = eIQBandwidth.BW_Auto
    Const kHz As Integer = 1000
    ''' <summary>
    ''' MHz is 1,000,000, so the largest list value used below, 80 * MHz, is 80,000,000 and still
    ''' fits an Integer.
    ''' </summary>
    Const MHz As Integer = 1000 * kHz

    Private MyInstrument As eInstrument
    Private MyOPTs As List(Of String)
    'OptioningAttributes which are relevant
    Private Options As sOptioning

    ''' <summary>
    ''' Resolves the instrument type from the identification string with
    ''' InstrumentID.InstrumentFromIDN, then takes the same path as a caller passing the type
    ''' directly.
    ''' </summary>
    Public Sub New(ByVal IDN As String, ByVal OPT As String)
        Me.New(InstrumentID.InstrumentFromIDN(IDN), OPT)
    End Sub

    Public Sub New(ByVal Instrument As eInstrument, ByVal OptionListFromInstrument As String)
        ' Splits the option answer on commas, so "B22,B25" becomes two elements; the string must
        ' not be Nothing because Split is called on it directly.
        Me.New(Instrument, OptionListFromInstrument.Split(","c))
    End Sub

    ''' <summary>
    ''' True for Nothing or a zero-length string; a string made only of spaces counts as not empty.
    ''' </summary>
    Private Function ElementIsEmptyString(ByVal Element As String) As Boolean
        If IsNothing(Element) Then Return True
        If String.IsNullOrEmpty(Element) Then Return True
        Return False
    End Function

    Public ReadOnly Property InstrumentType() As eInstrument
        Get
            Return MyInstrument
        End Get
    End Property

    ''' <summary>
    ''' A wideband path is reported only for an FSQ listing B72 or an FSW listing B160; every other
    ''' type answers False whatever its options.
    ''' </summary>
    Public ReadOnly Property WBPathAvailable() As Boolean
        Get
            Select Case InstrumentType
                Case eInstrument.FSQ
                    If MyOPTs.Contains("B72") Then Return True
                    Return False
                Case eInstrument.FSW
                    If MyOPTs.Contains("B160") Then Return True
                    Return False
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns resolution bandwidths in Hz, each list in ascending order, so the last element is
    ''' the widest bandwidth the type offers in zero span.
    ''' </summary>
    Public ReadOnly Property ZeroSpanBWList() As Integer()
        Get
            'Some instruments do not provide to control the RBW in ZeroSpan, so the list is shortened.
            Select Case InstrumentType
                Case eInstrument.FSP
                    Return New Integer() {10, 30, 100, 300, 1000, 3 * kHz, 10 * kHz, 30 * kHz, 100 * kHz, 300 * kHz, MHz, 3 * MHz, 10 * MHz}
                Case eInstrument.FSU
                    ' FSU: ZeroSpan Detector cannot be RMS, average is fine
                    Return New Integer() {10, 20, 30, 50, 100, 200, 300, 500, kHz, 2 * kHz, 3 * kHz, 5 * kHz, _
                          10 * kHz, 20 * kHz, 30 * kHz, 50 * kHz, 100 * kHz, 200 * kHz, 300 * kHz, 500 * kHz, _
                          MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz, 20 * MHz, 50 * MHz}
                Case eInstrument.FSG
                    ' Values such as 0.01 * MHz are Double and are narrowed to Integer when the
                    ' array is built, here to 10,000 Hz.
                    Return New Integer() {10, 20, 30, 50, 100, 200, 300, 500, 1000, 2000, 3000, 5000, _
                                0.01 * MHz, 0.02 * MHz, 0.03 * MHz, 0.05 * MHz, 0.1 * MHz, 0.2 * MHz, 0.3 * MHz, 0.5 * MHz, _
                                MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz}
                Case eInstrument.FSV
                    Dim TempList As New List(Of Integer)
                    TempList.AddRange({1, 2, 3, 5, 10, 20, 30, 50, 100, 200, 300, 500, 1000, _
                                              2 * kHz, 3 * kHz, 5 * kHz, _
                                         10 * kHz, 20 * kHz, 30 * kHz, 50 * kHz, 100 * kHz, 200 * kHz, 300 * kHz, 500 * kHz, _
                                         MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz})
                    ' B70 appends 20, 28 and 40 MHz after the 10 MHz maximum of the base list, so
                    ' the result stays ascending.
                    If MyOPTs.Contains("B70") Then
                        TempList.AddRange({20 * MHz, 28 * MHz, 40 * MHz})
                    End If
                    Return TempList.ToArray
                Case eInstrument.FSVR
                    Return New Integer() {1, 2, 3, 5, 10, 20, 30, 50, 100, 200, 300, 500, 1 * kHz, _
                                              2 * kHz, 3 * kHz, 5 * kHz, _
                                         10 * kHz, 20 * kHz, 30 * kHz, 50 * kHz, 100 * kHz, 200 * kHz, 300 * kHz, 500 * kHz, _
                                         MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz, 20 * MHz, 28 * MHz, 40 * MHz}
                Case eInstrument.FSW
                    Dim TempList As New List(Of Integer)
                    TempList.AddRange({100, 200, 300, 500, 1000, _
                                        2 * kHz, 3 * kHz, 5 * kHz, _
                                        10 * kHz, 20 * kHz, 30 * kHz, 50 * kHz, 100 * kHz, 200 * kHz, 300 * kHz, 500 * kHz, _
                                        MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz})
                    ' With B8, six steps from 20 MHz to 80 MHz follow the 10 MHz base maximum;
                    ' without it the FSW list runs from 100 Hz to 10 MHz.
                    If MyOPTs.Contains("B8") Then
                        TempList.AddRange({20 * MHz, 28 * MHz, 30 * MHz, 40 * MHz, 50 * MHz, 80 * MHz})
                    End If
                    Return TempList.ToArray
                ' Types not matched above, such as FSUP, FSQ or FSL, get this general list from 10
                ' Hz to 50 MHz.
                Case Else
                    Return New Integer() {10, 20, 30, 50, 100, 200, 300, 500, _
                            kHz, 2 * kHz, 3 * kHz, 5 * kHz, _
                            10 * kHz, 20 * kHz, 30 * kHz, 50 * kHz, 100 * kHz, 200 * kHz, 300 * kHz, 500 * kHz, _
                                MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz, 20 * MHz, 50 * MHz}
            End Select

        End Get
    End Property
    ''' <summary>
    ''' Returns IQ trace bandwidths in Hz; a single 0 element is the answer for FSV, FSVR, FSW and
    ''' any unmatched type.
    ''' </summary>
    Public ReadOnly Property TraceIQBWList() As Integer()

        Get
            Select Case InstrumentType

                Case eInstrument.FSP
                    Return New Integer() {0.3 * MHz, 1 * MHz, 3 * MHz, 10 * MHz}
                ' Without B73 the FSU stops at 10 MHz; with it, 20 and 50 MHz are added, matching
                ' the FSUP, FSQ and FSG lists.
                Case eInstrument.FSU
                    ' FSU-B73 IQ Data for 20MHz and 50MHz BW, for LTE Path
                    If Not MyOPTs.Contains("B73") Then
                        Return New Integer() {0.3 * MHz, 1 * MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz}
                    Else
                        Return New Integer() {0.3 * MHz, 1 * MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz, 20 * MHz, 50 * MHz}
                    End If
                Case eInstrument.FSUP
                    Return New Integer() {0.3 * MHz, 1 * MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz, 20 * MHz, 50 * MHz}
                Case eInstrument.FSQ
                    Return New Integer() {0.3 * MHz, 1 * MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz, 20 * MHz, 50 * MHz}
                Case eInstrument.FSG
                    Return New Integer() {0.3 * MHz, 1 * MHz, 2 * MHz, 3 * MHz, 5 * MHz, 10 * MHz, 20 * MHz, 50 * MHz}
                Case eInstrument.FMU
                    Return New Integer() {3 * MHz}
                Case eInstrument.FSV
                    Return New Integer() {0}
                Case eInstrument.FSVR
                    Return New Integer() {0}
                Case eInstrument.FSW
                    Return New Integer() {0}
                Case Else
                    Return New Integer() {0}
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Builds the mechanical attenuator steps from start, increment and stop values, for example 0,
    ''' 10 and 70 for FSV and FSVR; unmatched types get a single 0.
    ''' </summary>
    Public ReadOnly Property MechAtts() As Integer()
        Get
            Select Case InstrumentType
                Case eInstrument.FSV, eInstrument.FSVR
                    Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 10, 70)
                Case eInstrument.FSQ
                    Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 5, 75)
                Case eInstrument.FSUP
                    Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 5, 75)
                Case eInstrument.FSG
                    Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 5, 75)
                Case eInstrument.FSW
                    Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 1, 79)
                Case Else
                    Return New Integer() {0}
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Treats the single-element {0} answer of ElecAtts as the marker for no electronic attenuator,
    ''' so {0} or an empty array gives False and any other array gives True.
    ''' </summary>
    Public ReadOnly Property ElecAttAvailable() As Boolean
        Get
            Select Case ElecAtts.Length
                Case 0
                    Return False
                Case 1
                    If ElecAtts(0) = 0 Then
                        Return False
                    End If
                    Return True
                Case Else
                    Return True
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Each Case returns steps only when its option flag is set; an unset flag leaves the Select
    ''' and reaches the shared {0} return at the end. FSL needs no flag.
    ''' </summary>
    Public ReadOnly Property ElecAtts() As Integer()
        Get
            Select Case InstrumentType
                Case eInstrument.FSP
                    If Options.FSP_B25 Then
                        Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 5, 30)
                    Else
                    End If
                Case eInstrument.FSV, eInstrument.FSVR
                    If Options.FSV_B25 = True Then
                        Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 1, 25)
                    Else
                    End If
                Case eInstrument.FSW
                    If Options.FSW_B25 Then
                        Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 1, 30)
                    Else
                    End If
                Case eInstrument.FSU
                    If Options.FSU_B25 Then
                        Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 5, 30)
                    Else

                    End If
                ' FSQ and FSG read FSU_B25 because sOptioning sets that flag for an FSQ reporting
                ' B25 as well as for an FSU.
                Case eInstrument.FSQ, eInstrument.FSG
                    If Options.FSU_B25 Then
                        Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 5, 30)
                    Else
                    End If

                Case eInstrument.FSL
                    Return SignalGen.SimpleSignal.Linear_StartIncrementStop_Int(0, 5, 30)
            End Select
            Return New Integer() {0}
        End Get
    End Property

    ''' <summary>
    ''' Depends on PreampGain returning 0 when no preamp flag is set.
    ''' </summary>
    Public ReadOnly Property PreampAvailable() As Boolean
        Get
            If PreampGain = 0 Then
                Return False
            Else
                Return True
            End If

        End Get
    End Property
    ''' <summary>
    ''' Answers the gain of preamp. If instrument has no preamp, always 0 is answered.
    ''' </summary>
    ''' <param name="State"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>return also 0 if Unknown state</remarks>
    Public ReadOnly Property PreampGain(ByVal State As eOnOffNA) As Integer
        Get
            ' NA and OFF give 0, and ON returns the option-derived gain from the parameterless
            ' PreampGain. A value outside these three leaves the Select, and the getter yields
            ' Integer's default of 0.
            Select Case State
                Case eOnOffNA.NA, eOnOffNA.OFF

                    Return 0
                Case eOnOffNA.ON
                    Return Me.PreampGain
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the selectable gains, with 0 meaning off: an FSU with B24 yields {0, 30}, and one
    ''' without any preamp flag yields just {0}.
    ''' </summary>
    Public ReadOnly Property PreampGains() As Integer()
        Get
            If Not PreampAvailable Then Return New Integer() {0}
            Return New Integer() {0, PreampGain}
        End Get
    End Property

    ''' <summary>
    ''' The first set flag in this order decides the gain, so an FSU reporting both B23 and B24
    ''' answers 20 from FSU_B23, not 30. The answer comes from the flags in Options, not from
    ''' InstrumentType.
    ''' </summary>
    Public ReadOnly Property PreampGain() As Integer
        Get
            If Options.FSQ_B23 Then
                Return 20
            ElseIf Options.FSP_B25 Then
                Return 20
            ElseIf Options.FSU_B23 Then
                Return 20
            ElseIf Options.FSU_B24 Then
                Return 30
            ElseIf Options.FSU_B25 Then
                Return 20
            ElseIf Options.FSV_B22 Then
                Return 10
            ElseIf Options.FSL_B22 Then
                Return 20
            ElseIf Options.FSW_B24 Then
                Return 15
            End If
            Return 0
        End Get
    End Property
End Class



Partial Public Structure sOptioning

    ''' <summary>
    ''' One flag per model and option code; the FSV_ flags also cover FSVR, and FSU_B25 also covers
    ''' FSQ, as set in the constructor.
    ''' </summary>
    Public FSL_B22 As Boolean
    Public FSP_B25 As Boolean
    Public FSU_B23 As Boolean
    Public FSU_B24 As Boolean
    Public FSU_B25 As Boolean
    Public FSQ_B23 As Boolean
    Public FSV_B22 As Boolean
    Public FSV_B25 As Boolean
    Public FSV_B29 As Boolean
    Public FSW_B24 As Boolean
    Public FSW_B25 As Boolean

    Private MyInstrument As eInstrument
    ''' <summary>
    ''' Holds the raw option answer exactly as passed, even when it is empty.
    ''' </summary>
    Private MyOPTsAnswer As String

    ''' <summary>
    ''' An empty or Nothing answer leaves all flags False and MyInstrument at its default, though
    ''' the raw answer is still stored. Otherwise each line tests one option code against one model,
    ''' so an option reported by a model not named here, such as B25 on an FSL, sets nothing.
    ''' </summary>
    Public Sub New(ByVal Instrument As eInstrument, ByVal InstOPT As String)
        MyOPTsAnswer = InstOPT
        If Not String.IsNullOrEmpty(InstOPT) Then
            MyInstrument = Instrument

            Dim options As List(Of String) = GetOptionList(InstOPT)

            ' And evaluates both sides, so Contains runs even when the model does not match; the
            ' outcome is the same as with a short-circuit test.
            If options.Contains("B22") And Instrument = eInstrument.FSL Then Me.FSL_B22 = True
            If options.Contains("B25") And Instrument = eInstrument.FSP Then Me.FSP_B25 = True
            If options.Contains("B23") And Instrument = eInstrument.FSQ Then Me.FSQ_B23 = True
            ' An FSQ with B25 is recorded in FSU_B25, the flag cAnalyzerProperties checks for FSQ
            ' and FSG.
            If options.Contains("B25") And Instrument = eInstrument.FSQ Then Me.FSU_B25 = True
            If options.Contains("B23") And Instrument = eInstrument.FSU Then Me.FSU_B23 = True
            If options.Contains("B24") And Instrument = eInstrument.FSU Then Me.FSU_B24 = True
            If options.Contains("B25") And Instrument = eInstrument.FSU Then Me.FSU_B25 = True
            If options.Contains("B22") And Instrument = eInstrument.FSV Then Me.FSV_B22 = True
            If options.Contains("B25") And Instrument = eInstrument.FSV Then Me.FSV_B25 = True
            If options.Contains("B29") And Instrument = eInstrument.FSV Then Me.FSV_B29 = True
            ' FSVR shares the FSV flags, so code reading FSV_B22 or FSV_B25 serves both models.
            If options.Contains("B22") And Instrument = eInstrument.FSVR Then Me.FSV_B22 = True
            If options.Contains("B25") And Instrument = eInstrument.FSVR Then Me.FSV_B25 = True
            If options.Contains("B29") And Instrument = eInstrument.FSVR Then Me.FSV_B29 = True
            If options.Contains("B24") And Instrument = eInstrument.FSW Then Me.FSW_B24 = True
            If options.Contains("B25") And Instrument = eInstrument.FSW Then Me.FSW_B25 = True
        End If
    End Sub

    Public ReadOnly Property OPTsAnswer() As String
        Get
            Return MyOPTsAnswer
        End Get
    End Property

    ''' <summary>
    ''' Answers all options as index list like B23, B24, wfar1pa
    ''' </summary>
    ''' <param name="InstOPTAnswer"></param>
    ''' <returns></returns>
    ''' <remarks>Keeps only unique entries. Removes from the List the string InstrumentIDOptions.</remarks>
    Public Function GetOptionList(ByVal InstOPTAnswer As String) As List(Of String)
        ' Splits the answer on commas with StringOp.Manipulation.SplitFast, hands the list to
        ' ClearInstIDFromOptionList, and returns that same list object.
        Dim retval As New List(Of String)

        retval.AddRange(StringOp.Manipulation.SplitFast(InstOPTAnswer, ","))

        ClearInstIDFromOptionList(retval)
        Return retval

    End Function
    ''' <summary>
    ''' True when any preamplifier flag is set, where FSV_B22 also covers FSVR and FSU_B25 also
    ''' covers FSQ; FSV_B25, FSV_B29 and FSW_B25 do not count.
    ''' </summary>
    Public ReadOnly Property PreampPresent() As Boolean
        Get
            If Me.FSL_B22 Then
                Return True
            ElseIf Me.FSP_B25 Then
                Return True
            ElseIf Me.FSQ_B23 Then
                Return True
            ElseIf Me.FSU_B25 Then
                Return True
            ElseIf Me.FSU_B23 Then
                Return True
            ElseIf Me.FSU_B24 Then
                Return True
            ElseIf Me.FSV_B22 Then
                Return True
            ElseIf Me.FSW_B24 Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True when any B25 electronic attenuator flag is set; FSU_B25 also reflects an FSQ with B25.
    ''' </summary>
    Public ReadOnly Property ElecAttPresent() As Boolean
        Get
            If Me.FSP_B25 Then
                Return True
            ElseIf Me.FSU_B25 Then
                Return True
            ElseIf Me.FSV_B25 Then
                Return True
            ElseIf Me.FSW_B25 Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Clears every option flag but keeps MyInstrument and the raw answer in MyOPTsAnswer; as a
    ''' structure method, it changes only the instance it is called on.
    ''' </summary>
    Public Sub CleanOptions()
        FSL_B22 = False
        FSP_B25 = False
        FSQ_B23 = False
        FSU_B23 = False
        FSU_B24 = False
        FSU_B25 = False
        FSV_B22 = False
        FSV_B25 = False
        FSV_B29 = False
        FSW_B24 = False
        FSW_B25 = False
    End Sub

    ''' <summary>
    ''' True for Nothing, for an empty string, or for "0" once surrounding spaces are trimmed, so "
    ''' 0 " counts as empty. "   " does not, because it trims to an empty string, which is compared
    ''' only with "0".
    ''' </summary>
    Private Function OptionIsEmpty(ByVal Value As String) As Boolean
        If String.IsNullOrEmpty(Value) Then
            Return True
        End If

        If (Value.Trim) = "0" Then
            Return True
        End If

        Return False
    End Function


End Structure
End Namespace
