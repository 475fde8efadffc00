' Builds SCPI command and query strings for signal generators with RF and baseband paths. Nothing
' is sent here; callers pass the returned text to an instrument link. Each public builder picks
' its header prefix through RFSource, RFOutput or BBSource, which map path B to the numbered SOUR2
' or OUTP2 node and every other value to the unnumbered node. It then appends a keyword and a
' value formatted by OnOff, NumFormat, NumFormatNoKMG or ValToString.SCPINum. A builder that does
' not handle a given source or enum value returns an empty string rather than throwing, so callers
' must check for it.
Imports VelreFen.BELLERIX.StringOp

Namespace InstCommand
  Public Class SMx
    Inherits cShortCutServices

    ''' <summary>
    ''' Mapped in IQModulatorGain to the keywords AUTO, DBM3, DB0, DB3 and DB6, in declaration
    ''' order.
    ''' </summary>
    Public Enum eIQModulatorGain
      Auto
      Minus3dB
      Zero
      Plus3dB
      Plus6dB
    End Enum

    ''' <summary>
    ''' Off sends only the state OFF; each of the other three switches the state on and then picks
    ''' FAST, QHIG or UCOR as the mode.
    ''' </summary>
    Public Enum eIQOptimization
      Off
      Fast
      HighQuality
      UserDefined
    End Enum

    ''' <summary>
    ''' Target is sent as the SLOW mode and is the only value that also writes a crest factor
    ''' target.
    ''' </summary>
    Public Enum eCrestCalculation
      Off
      Chirp
      Target
    End Enum

    Private NoState As Integer

    Public Shared Function Preset() As String
      Return "SYST:PRES"
    End Function

    Public Shared Function DisplayUpdate(ByVal IsOn As Boolean) As String
      Return "SYST:DISP:UPD " & OnOff(IsOn)
    End Function

    Public Shared Function RFState(ByVal Output As eRFOutput, ByVal IsOn As Boolean) As String
      Return RFOutput(Output) & ":STAT " & OnOff(IsOn)
    End Function

    Public Shared Function Frequency(ByVal RFOutput As eRFOutput, ByVal RFFrequency As Double) As String
      Return RFSource(RFOutput) & ":FREQ " & NumFormat(RFFrequency, "Hz")
    End Function

    Public Shared Function Level(ByVal RFOutput As eRFOutput, ByVal RFLevel As Double) As String
      Return RFSource(RFOutput) & ":POW " & NumFormatNoKMG(RFLevel, "dBm")
    End Function

    ''' <summary>
    ''' Query overload: instead of setting the level it returns a POW? query whose parameter is the
    ''' text Keyword produces for the given value.
    ''' </summary>
    Public Shared Function Level(ByVal RFOutput As eRFOutput, ByVal SCPIKeyword As eSCPIKeyword) As String
      Return RFSource(RFOutput) & ":POW? " & Keyword(SCPIKeyword)
    End Function

    Public Shared Function LevelOffset(ByVal RFOutput As eRFOutput, ByVal Offset As Double) As String
      Return RFSource(RFOutput) & ":POW:LEV:OFFS " & NumFormatNoKMG(Offset, "dB")
    End Function

    Public Shared Function LevelGetPEP(ByVal RFOutput As eRFOutput) As String
      Return RFSource(RFOutput) & ":POW:PEP?"
    End Function

    Public Shared Function IQModulation(ByVal Source As eBBSource, ByVal IsOn As Boolean) As String
      ' Paths A and B use their own baseband node, SMIQ uses a fixed SOUR:IQ header without the BB
      ' layer, and any other source yields an empty string.
      Select Case Source
        Case eBBSource.A, eBBSource.B
          Return BBSource(Source) & ":IQ:STAT " & OnOff(IsOn)
        Case eBBSource.SMIQ
          Return "SOUR:IQ:STAT " & OnOff(IsOn)
      End Select
      Return String.Empty
    End Function

    Public Shared Function BasebandFrequencyOffset(ByVal Source As eBBSource, ByVal Offset As Double) As String
      ' SCPINum output is always followed by HZ, so Offset must already be in hertz.
      Return BBSource(Source) & ":BB:FOFF " & ValToString.SCPINum(Offset) & "HZ"
    End Function

    Public Shared Function IQModulatorGain(ByVal Source As eBBSource, ByVal Gain As SMx.eIQModulatorGain) As String
      Select Case Gain
        Case eIQModulatorGain.Auto
          Return BBSource(Source) & ":BB:IQG AUTO"
        Case eIQModulatorGain.Minus3dB
          Return BBSource(Source) & ":BB:IQG DBM3"
        Case eIQModulatorGain.Zero
          Return BBSource(Source) & ":BB:IQG DB0"
        Case eIQModulatorGain.Plus3dB
          Return BBSource(Source) & ":BB:IQG DB3"
        Case eIQModulatorGain.Plus6dB
          Return BBSource(Source) & ":BB:IQG DB6"
      End Select
      Return String.Empty
    End Function

    Public Shared Function IQOptimization(ByVal Source As eBBSource, ByVal Mode As SMx.eIQOptimization) As String
      Select Case Mode
        Case eIQOptimization.Off
          Return BBSource(Source) & ":BB:IMP:OPT:STAT OFF"
        Case eIQOptimization.Fast
          ' Two commands joined by a semicolon: the state is switched on first, then the mode is
          ' set with the full prefix repeated.
          Return BBSource(Source) & ":BB:IMP:OPT:STAT ON;" & _
                 BBSource(Source) & ":BB:IMP:OPT:MODE FAST"
        Case eIQOptimization.HighQuality
          Return BBSource(Source) & ":BB:IMP:OPT:STAT ON;" & _
                 BBSource(Source) & ":BB:IMP:OPT:MODE QHIG"
        Case eIQOptimization.UserDefined
          Return BBSource(Source) & ":BB:IMP:OPT:STAT ON;" & _
                 BBSource(Source) & ":BB:IMP:OPT:MODE UCOR"
      End Select
      Return String.Empty
    End Function

    Public Shared Function ImpairmentIQState(ByVal Source As eBBSource, ByVal IsOn As Boolean) As String
      Return BBSource(Source) & ":IQ:IMP:STAT " & OnOff(IsOn)
    End Function

    Public Shared Function ImpairmentBBState(ByVal Source As eBBSource, ByVal IsOn As Boolean) As String
      Return BBSource(Source) & ":BB:IMP:STAT " & OnOff(IsOn)
    End Function

    Public Shared Function ImpairmentIQOffset(ByVal Source As eBBSource, ByVal I As Double, ByVal Q As Double) As String
      Return BBSource(Source) & ":IQ:IMP:LEAK:I " & _
             ValToString.SCPINum(I) & "PCT;" & _
             "Q " & ValToString.SCPINum(Q) & "PCT"
    End Function

    Public Shared Function ImpairmentBBOffset(ByVal Source As eBBSource, ByVal I As Double, ByVal Q As Double) As String
      Return BBSource(Source) & ":BB:IMP:LEAK:I " & _
             ValToString.SCPINum(I) & "PCT;" & _
             "Q " & ValToString.SCPINum(Q) & "PCT"
    End Function

    Public Shared Function GSM(ByVal Source As eBBSource, ByVal IsOn As Boolean) As String
      Select Case Source
        Case eBBSource.A, eBBSource.B
          Return BBSource(Source) & ":BB:GSM:STAT " & OnOff(IsOn)
        Case eBBSource.SMIQ
          Return "SOUR:GSM:STAT " & OnOff(IsOn)
      End Select
      Return String.Empty
    End Function

    Public Shared Function GSMTriggerDelay(ByVal Source As eBBSource, ByVal Marker As Integer, ByVal Delay As Double) As String
      Select Case Source
        Case eBBSource.A, eBBSource.B
          ' The SCPINum text of Marker becomes the numeric suffix of OUTP, selecting which marker
          ' output gets the delay; SMIQ has no equivalent and gets an empty string.
          Return BBSource(Source) & ":BB:GSM:TRIG:OUTP" & ValToString.SCPINum(Marker) & ":DEL " & ValToString.SCPINum(Delay)
        Case eBBSource.SMIQ
          Return String.Empty
      End Select
      Return String.Empty
    End Function

    Public Shared Function MultiCarrier(ByVal Source As eBBSource, ByVal IsOn As Boolean) As String
      Select Case Source
        Case eBBSource.A, eBBSource.B
          Return BBSource(Source) & ":BB:MCCW:STAT " & OnOff(IsOn)
      End Select
      Return String.Empty
    End Function

    Public Shared Function MultiCarrierConfig(ByVal Source As eBBSource, ByVal Carriers As Integer, ByVal Spacing As Double) As String
      Select Case Source
        Case eBBSource.A, eBBSource.B
          ' SPAC after the semicolon resolves under the CARR node, so the carrier count and the
          ' spacing are set in one message.
          Return BBSource(Source) & ":BB:MCCW:CARR:COUN " & NumFormat(Carriers) & ";" & _
                 "SPAC " & NumFormat(Spacing, "Hz")
      End Select
      Return String.Empty
    End Function

    Public Shared Function MultiCarrierCrestCalc(ByVal Source As eBBSource, ByVal Mode As SMx.eCrestCalculation, ByVal Target As Double) As String
      Dim Result As String = String.Empty

      Select Case Source
        Case eBBSource.A, eBBSource.B
          ' The mode is always sent. The dB target follows only for Target and is prefixed with ;:
          ' so the second command restarts from the root and carries its full path.
          Result = BBSource(Source) & ":BB:MCCW:CFAC:MODE " & eCrestCalculationToString(Mode)
          If Mode = eCrestCalculation.Target Then
            Result &= ";:" & BBSource(Source) & ":BB:MCCW:CFAC " & NumFormatNoKMG(Target, "dB")
          End If
        Case Else
          Result = String.Empty
      End Select

      Return Result
    End Function

    Public Shared Function ARBSelectFile(ByVal Source As eBBSource, ByVal FileName As String) As String
      Select Case Source
        Case eBBSource.A, eBBSource.B
          ' The file name is wrapped in single quotes; SMIQ uses a bare ARB header without a
          ' source prefix.
          Return BBSource(Source) & ":BB:ARB:WAV:SEL '" & FileName & "'"
        Case eBBSource.SMIQ
          Return "ARB:WAV:SEL '" & FileName & "'"
      End Select
      Return String.Empty
    End Function

    Public Shared Function ARBState(ByVal Source As eBBSource, ByVal IsOn As Boolean) As String
      Select Case Source
        Case eBBSource.A, eBBSource.B
          Return BBSource(Source) & ":BB:ARB:STAT " & OnOff(IsOn)
        Case eBBSource.SMIQ
          Return "ARB:STAT " & OnOff(IsOn)
      End Select
      Return String.Empty
    End Function

    Public Shared Function ARBClockRate(ByVal Source As eBBSource, ByVal ClockRate As Double) As String
      ' Unlike the other ARB builders, this one does not check the source, so SMIQ gets the SOUR
      ' prefix just like path A.
      Return BBSource(Source) & ":BB:ARB:CLOCK " & NumFormat(ClockRate, "Hz")
    End Function

    ''' <summary>
    ''' Any value other than B, including A, selects the unnumbered SOUR node.
    ''' </summary>
    Public Shared Function RFSource(ByVal SourceToUse As eRFOutput) As String
      Return IIf(SourceToUse = eRFOutput.B, "SOUR2", "SOUR")
    End Function

    Public Shared Function RFOutput(ByVal SourceToUse As eRFOutput) As String
      Return IIf(SourceToUse = eRFOutput.B, "OUTP2", "OUTP")
    End Function

    ''' <summary>
    ''' SMIQ and A both map to SOUR; only B selects SOUR2.
    ''' </summary>
    Public Shared Function BBSource(ByVal SourceToUse As eBBSource) As String
      Return IIf(SourceToUse = eBBSource.B, "SOUR2", "SOUR")
    End Function

    ''' <summary>
    ''' Every RF output other than A maps to baseband B.
    ''' </summary>
    Public Shared Function RFtoBBSource(ByVal RFSource As eRFOutput) As eBBSource
      If RFSource = eRFOutput.A Then
        Return eBBSource.A
      Else
        Return eBBSource.B
      End If
    End Function

    ''' <summary>
    ''' Target is sent as SLOW rather than a keyword named after it, and an unlisted value yields an
    ''' empty mode string.
    ''' </summary>
    Private Shared Function eCrestCalculationToString(ByVal Value As SMx.eCrestCalculation) As String
      Select Case Value
        Case eCrestCalculation.Off
          Return "OFF"
        Case eCrestCalculation.Chirp
          Return "CHIR"
        Case eCrestCalculation.Target
          Return "SLOW"
      End Select
      Return String.Empty
    End Function

  End Class

End Namespace
