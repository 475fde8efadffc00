' Measures a frequency response by stepping a signal generator and a spectrum analyzer together
' over a list of frequencies. Sweep builds that list from a cSweepControl and opens each
' instrument only if it is not already open. It then presets both, and for each frequency tunes
' both, triggers one sweep and reads the analyzer's RMS marker summary. Each point is appended to
' the two public lists together and announced through NewData, while progress and errors go out
' through the Message event.
Namespace InstControl
Public Class cFreRes

    Public Event Message(ByVal Text As String)
    Public Event NewData(ByVal Frequency As Double, ByVal Attenuation As Double)

    ''' <summary>
    ''' Index i of MeasFrequencies pairs with index i of MeasAttenuation; both grow together, one
    ''' entry per measured point.
    ''' </summary>
    Public MeasFrequencies As New List(Of Double)
    Public MeasAttenuation As New List(Of Double)

    ''' <summary>
    ''' Returns True only after the whole frequency list was measured. A failed connection jumps to
    ''' Quick_Exit and the equal start and stop case exits early, and both leave the default False.
    ''' Both instruments stay as the loop set them, with the generator RF output still on.
    ''' </summary>
    Public Function Sweep(ByRef Generator As cVIF,
                          ByRef Analyzer As cVIF,
                          ByRef SweepControl As cSweepControl) As Boolean

        ' Fresh lists replace the old ones, so results of an earlier call are dropped, while a
        ' caller still holding the former lists keeps the old data.
        MeasFrequencies = New List(Of Double)
        MeasAttenuation = New List(Of Double)

        ' Step_ takes its size from FrequencySteps and its sign from the sweep direction, e.g. 1
        ' GHz down to 100 MHz with 10 MHz steps gives -10 MHz.
        Dim Step_ As Double

        With SweepControl
            'Generate an amplitude vector
            Step_ = IIf(.FrequencyStop > .FrequencyStart, .FrequencySteps, -.FrequencySteps)

            ' Equal start and stop exits before connecting in Linear mode, leaving both
            ' lists empty.
            If .SweepMode = cSweepControl.eSweepMode.Linear AndAlso .FrequencyStart = .FrequencyStop Then
                Exit Function
            End If
        End With

        Dim FreArray As New List(Of Double)

        If SweepControl.SweepMode = cSweepControl.eSweepMode.Linear Then
            Dim Temp As Double
            ' With the defaults, 100 MHz to 1 GHz in 10 MHz steps, the loop adds 91 frequencies,
            ' both ends included.
            For Temp = SweepControl.FrequencyStart To SweepControl.FrequencyStop Step Step_
                FreArray.Add(Temp)
            Next
        Else
            ' List mode uses FrequencyList in its stored order and ignores start, stop and steps;
            ' an empty list measures nothing but still returns True.
            FreArray.AddRange(SweepControl.FrequencyList)
        End If

        'Open the siggen
        If Generator.IsOpen = False Then
            ' Opening is skipped for an instrument that is already open, so sessions passed in
            ' already connected are reused as they are.
            If Not Generator.OpenDevice(SweepControl.GeneratorID) Then
                LogError("Could not connect to generator (at <" & SweepControl.GeneratorID & ">)")
                GoTo Quick_Exit
            Else
                Log("Connected to generator @ <" & SweepControl.GeneratorID & "> (" & Generator.ReadString("*IDN?"))
            End If
        End If

        'Open the analyzer
        If Analyzer.IsOpen = False Then
            If Not Analyzer.OpenDevice(SweepControl.AnalyzerID) Then
                LogError("Could not connect to analyzer (at <" & SweepControl.AnalyzerID & ">)")
                GoTo Quick_Exit
            Else
                Log("Connected to analyzer @ <" & SweepControl.AnalyzerID & "> (" & Analyzer.ReadString("*IDN?"))
            End If
        End If

        'Setting up the siggen
        With Generator
            .WriteString(InstCommand.SMx.Preset())
            .WriteString(InstCommand.SMx.DisplayUpdate(SweepControl.DisplayUpdate))
            .WriteString(InstCommand.SMx.Level(InstCommand.eRFOutput.A, SweepControl.Level))
            .WriteString(InstCommand.SMx.RFState(InstCommand.eRFOutput.A, True))
        End With

        'Setting up the analyzer
        With Analyzer
            .WriteString(InstCommand.FSx.Preset())
            .WriteString(InstCommand.FSx.DisplayUpdate(SweepControl.DisplayUpdate))
            .WriteString(InstCommand.FSx.Level(SweepControl.Level))
            .WriteString(InstCommand.FSx.Sweeping(False))
            .WriteString(InstCommand.FSx.Span(0))
            .WriteString(InstCommand.FSx.SweepTime(SweepControl.SweepTime))

            ' Turns on the RMS summary marker whose result is read after each sweep.
            .WriteString("CALC:MARK:FUNC:SUMM:RMS:STAT ON")
        End With

        Dim Result As Double

        For i As Integer = 0 To FreArray.Count - 1
            Generator.WriteString(InstCommand.SMx.Frequency(InstCommand.eRFOutput.A, FreArray(i)))

            Analyzer.WriteString(InstCommand.FSx.Frequency(FreArray(i)))
            ' Status is cleared and one sweep started, and the call waits for operation complete
            ' before the RMS result is read, so the reading belongs to the frequency just set.
            Analyzer.WriteString("*CLS;:INIT:IMM", cVIF.eVIFSyncMethod.QueryOPC)
            Result = Analyzer.ReadDouble("CALC:MARK:FUNC:SUMM:RMS:RES?")

            MeasFrequencies.Add(FreArray(i))
            ' Stores Level minus the RMS reading, as NewData reports. Example: -10 dBm
            ' sent and -13 dBm read gives 3.
            MeasAttenuation.Add(SweepControl.Level - Result)

            RaiseEvent NewData(FreArray(i), SweepControl.Level - Result)
        Next
        Return True


Quick_Exit:
    End Function

    ''' <summary>
    ''' Error text gets a leading "!!" and goes out through the same Message event as normal log
    ''' lines.
    ''' </summary>
    Private Sub LogError(ByVal Text As String)
        Log("!!" & Text)
    End Sub

    Private Sub GeneratorErrorHandler(ByVal Command As String, ByVal ErrorInfo() As String)

        LogError("Generator command <" & Command & "> caused error(s):")

        For Each ErrorText As String In ErrorInfo
            LogError("  -> " & ErrorText)
        Next

    End Sub

    Private Sub AnalyzerErrorHandler(ByVal Command As String, ByVal ErrorInfo() As String)

        LogError("Analyzer command <" & Command & "> caused error(s):")

        For Each ErrorText As String In ErrorInfo
            LogError("  -> " & ErrorText)
        Next

    End Sub

    Private Sub Log(ByVal Text As String)
        RaiseEvent Message(Text)
    End Sub


End Class
End Namespace
