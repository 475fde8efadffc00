' Builds complex I/Q multi-tone signals from integer tone indices, amplitudes and phases. Signals
' are made either by summing sines and cosines sample by sample (GenTones) or by writing each tone
' into an FFT bin and transforming (GenTonesFFT). The bandwidth-based helpers turn Samples times
' UsedBW into a symmetric range of tone indices and draw the phases from a Random seeded with
' Seed, so a given seed repeats the same signal. NoiseWithCrestFactor first keeps the best of
' several seeded phase sets. It then changes one tone phase at a time until the crest factor is
' within CrestOptMaxError of the target or CrestOptRuns passes are done. cUrnModel draws items
' without replacement, and SimpleSignal holds static builders for constant, ramp, sine and random
' arrays.
Imports VelreFen.BELLERIX.DSP
Imports VelreFen.BELLERIX.Math

Namespace SignalGen
Public Class cMultiTone
    ''' <summary>
    ''' Gen2Tone and the bandwidth GenTones replace this with a Seed-seeded instance, but
    ''' NoiseWithCrestFactor draws its tone positions from it without reseeding, so those draws
    ''' continue from whatever state earlier calls left.
    ''' </summary>
    Private RndGen As Random = New Random()
    ''' <summary>
    ''' The 4096 initializer is overwritten by both constructors, and the parameterless one sets 0,
    ''' so Samples must be set before generating because every generator sizes its output as
    ''' Samples.
    ''' </summary>
    Private MySamples As Integer = 4096
    ''' <summary>
    ''' The tick count is integer-divided by Integer.MaxValue, so one unit of this seed is about 215
    ''' seconds of ticks and instances created within that span share the same default seed.
    ''' </summary>
    Private MySeed As Integer = CInt(DateTime.Now.Ticks \ Integer.MaxValue)
    ''' <summary>
    ''' Number of seeded phase sets tried before optimizing; NoiseWithCrestFactor treats 0 as 1.
    ''' </summary>
    Private MyCrestOptPreRuns As Integer = 5
    ''' <summary>
    ''' Compared with equality after Runs has already been incremented, so 0 or a negative value
    ''' never ends the loop on its own and only reaching the target stops it.
    ''' </summary>
    Private MyCrestOptRuns As Integer = 1000
    ''' <summary>
    ''' Absolute tolerance on the distance between the achieved crest factor and the target.
    ''' </summary>
    Private MyCrestOptMaxError As Double = 0.01R
    ''' <summary>
    ''' Divides 2π into the step of the PureRandom phase sweep; with 5 the trial phases start at -π
    ''' and advance by about 1.257 rad up to π.
    ''' </summary>
    Private MyCrestOptPhaseCounts As Integer = 5
    Private MyCrestOptimizationAlgorithm As eCrestOptimizationAlgorithm = eCrestOptimizationAlgorithm.PureRandom

    ''' <summary>
    ''' PureRandom sweeps trial phases for a randomly chosen tone, while SearchForPeakLevel computes
    ''' one phase from the signal value at its peak sample.
    ''' </summary>
    Public Enum eCrestOptimizationAlgorithm
        PureRandom = 0
        SearchForPeakLevel = 1
    End Enum

    Property Samples() As Integer
        Get
            Return MySamples
        End Get
        Set(ByVal Value As Integer)
            MySamples = Value
        End Set
    End Property

    Property Seed() As Integer
        Get
            Return MySeed
        End Get
        Set(ByVal Value As Integer)
            MySeed = Value
        End Set
    End Property

    Property CrestOptPreRuns() As Integer
        Get
            Return MyCrestOptPreRuns
        End Get
        Set(ByVal Value As Integer)
            MyCrestOptPreRuns = Value
        End Set
    End Property

    Property CrestOptRuns() As Integer
        Get
            Return MyCrestOptRuns
        End Get
        Set(ByVal Value As Integer)
            MyCrestOptRuns = Value
        End Set
    End Property

    Property CrestOptMaxError() As Double
        Get
            Return MyCrestOptMaxError
        End Get
        Set(ByVal Value As Double)
            MyCrestOptMaxError = Value
        End Set
    End Property

    Property CrestOptPhaseCounts() As Integer
        Get
            Return MyCrestOptPhaseCounts
        End Get
        Set(ByVal Value As Integer)
            MyCrestOptPhaseCounts = Value
        End Set
    End Property

    ''' <summary>
    ''' The algorithm to be applied for crest optimimzation
    ''' </summary>
    ''' <value>The crest optimimzation algorithm</value>
    property CrestOptAlgorithm() as eCrestOptimizationAlgorithm
        get
            Return MyCrestOptimizationAlgorithm
        End Get
        set(Byval Value as eCrestOptimizationAlgorithm)
            MyCrestOptimizationAlgorithm = Value
        End Set
    End Property

    Public Sub New()
        Samples = 0
    End Sub

    Public Sub New(ByVal Samples As Integer)
        Me.Samples = Samples
    End Sub

    ''' <summary>
    ''' Produces two unit-amplitude tones at +Idx and -Idx with seeded random phases using the
    ''' direct Single summation, and returns Idx.
    ''' </summary>
    Function Gen2Tone(ByVal UsedBW As Double, ByRef I() As Single, ByRef Q() As Single) As Integer
        Dim Phase(), Amp() As Double
        Dim ToneList() As Integer
        Dim Idx As Integer
        ReDim ToneList(1), Amp(1), Phase(1)
        ' Example: Samples 4096 and UsedBW 0.1 give 204.8, which CInt rounds to 205, so the tones
        ' sit at +205 and -205.
        Idx = CInt(Samples * UsedBW / 2R)
        ' Reseeding from Seed makes repeated calls with the same seed produce identical phases.
        RndGen = New Random(Seed)
        ToneList(0) = Idx : Amp(0) = 1R : Phase(0) = 2R * RndGen.NextDouble() * System.Math.PI
        ToneList(1) = -Idx : Amp(1) = 1R : Phase(1) = 2R * RndGen.NextDouble * System.Math.PI
        Me.GenTones(ToneList, Amp, Phase, I, Q)
        Return Idx
    End Function

    ''' <summary>
    ''' Same as the Single overload; for the same Seed both produce the same tone phases, differing
    ''' only in output precision.
    ''' </summary>
    Function Gen2Tone(ByVal UsedBW As Double, ByRef I() As Double, ByRef Q() As Double) As Integer
        Dim Phase(), Amp() As Double
        Dim ToneList() As Integer
        Dim Idx As Integer
        ReDim ToneList(1), Amp(1), Phase(1)
        Idx = CInt(Samples * UsedBW / 2R)
        RndGen = New Random(Seed)
        ToneList(0) = Idx : Amp(0) = 1R : Phase(0) = 2R * RndGen.NextDouble() * System.Math.PI
        ToneList(1) = -Idx : Amp(1) = 1R : Phase(1) = 2R * RndGen.NextDouble * System.Math.PI
        Me.GenTones(ToneList, Amp, Phase, I, Q)
        Return Idx
    End Function

    ''' <summary>
    ''' Creates a multi-tone
    ''' </summary>
    ''' <param name="UsedBW">The Used BW in normalized frequency</param>
    ''' <param name="Nodc">If True no DC is created</param>
    ''' <param name="I">Output I phase array</param>
    ''' <param name="Q">Output Q phase array</param>
    ''' <remarks>The phase of each tone is randomly choosen from a uniform distribution and the amplitude for each tone is 1.0</remarks>
    Public Sub GenTones(ByVal UsedBW As Double, ByVal NoDC As Boolean, ByRef I() As Double, ByRef Q() As Double)
        GenTones(UsedBW, 0R, NoDC, I, Q)
    End Sub

    ''' <summary>
    ''' Builds unit-amplitude tones from -pcount to -loweridx and from loweridx to pcount, leaving a
    ''' notch around DC. Example: Samples 4096, UsedBW 0.1, NotchBW 0.01 give pcount 205 and
    ''' loweridx 20, so tones -205..-20 and 20..205.
    ''' </summary>
    Public Sub GenTones(ByVal UsedBW As Double, ByVal NotchBW As Double, ByVal NoDC As Boolean, ByRef I() As Double, ByRef Q() As Double)
        Dim tones As New List(Of Integer)
        Dim amp As List(Of Double) = New List(Of Double)
        Dim phase As List(Of Double) = New List(Of Double)
        Dim pcount As Integer
        Dim loweridx As Integer
        Dim found As Boolean

        ' Reseeded so the same Seed and bandwidths reproduce the same phases.
        RndGen = New Random(Seed)
        pcount = CInt(Samples * UsedBW / 2)
        loweridx = CInt(Samples * NotchBW / 2)
        ' A notch wider than the band falls back to a tenth of the band, e.g. pcount 205 gives
        ' loweridx 20.
        If loweridx > pcount Then
            loweridx = pcount \ 10
        End If
        'negative...
        For toneidx As Integer = -pcount To -loweridx
            found = True
            ' The negative loop reaches index 0 only when loweridx is 0, so this is where DC is
            ' added unless NoDC is set.
            If toneidx = 0 And NoDC Then found = False
            ' Phases are drawn negative tones first, so changing the loop order changes which
            ' phase each tone gets for a given seed.
            If found Then tones.Add(toneidx) : amp.Add(1.0R) : phase.Add(2 * RndGen.NextDouble * System.Math.PI)
        Next toneidx
        'positive...
        For toneidx As Integer = loweridx To pcount
            found = True
            ' With loweridx 0 the negative loop already handled index 0, so it is skipped here to
            ' avoid a duplicate DC tone; with NotchBW 0, pcount 205 yields 411 tones, or 410 with
            ' NoDC.
            If toneidx = 0 And (NoDC Or loweridx = 0) Then found = False
            If found Then tones.Add(toneidx) : amp.Add(1.0R) : phase.Add(2 * RndGen.NextDouble * System.Math.PI)
        Next toneidx

        Me.GenTones(tones.ToArray, amp.ToArray, phase.ToArray, I, Q)
    End Sub

    ''' <summary>
    ''' Convenience overload that discards the achieved crest factor and the run count.
    ''' </summary>
    Function NoiseWithCrestFactor(ByVal UsedBW As Double, ByVal CrestTarget As Double, ByVal NoDC As Boolean, ByRef I() As Double, ByRef Q() As Double) As Boolean
        Dim FinalCrest As Double
        Dim Runs As Integer
        Return NoiseWithCrestFactor(UsedBW, CrestTarget, NoDC, I, Q, FinalCrest, Runs)
    End Function

    Function NoiseWithCrestFactor(ByVal UsedBW As Double, ByVal CrestTarget As Double, ByVal NoDC As Boolean, ByRef I() As Double, ByRef Q() As Double, ByRef FinalCrestFactor As Double, ByRef Runs As Integer) As Boolean
        Dim CrestReached As Boolean = False
        Dim AngleTarget As Double
        Dim toffs, goffs, rndofs As Integer
        Dim TonesInBins As Integer
        Dim CrestTest As Double
        Dim BestSeed As Integer
        Dim fftidx As New List(Of Integer)
        Dim amps As New List(Of Double)
        Dim phases As New List(Of Double)
        Dim phase As Double
        Dim gen As New cMultiTone(Samples)
        Dim rnd As Random
        Dim maxidx As Integer
        Dim peakidx As Integer
        Dim reprealvar, repimagvar As Double
        Dim remrealvar, remimagvar As Double
        Dim origphase, origAngle As Double
        Dim fix As Boolean

        'store tones in iphase and qphase
        'get the best seed looking for max crest
        TonesInBins = CInt(IIf(CrestOptPreRuns = 0, 1, CrestOptPreRuns))
        BestSeed = 1
        ' Starting at Double.MaxValue makes the first pre-run always accepted; the <= comparison
        ' lets a later seed win a tie.
        FinalCrestFactor = Double.MaxValue
        For seedidx As Integer = 1 To TonesInBins
            ' Each pre-run gets a distinct seed derived from Seed, e.g. Seed 100 with 5 pre-runs
            ' tries 201 through 205.
            rndofs = (Seed * 2 + seedidx) Mod Integer.MaxValue
            ' InitRndLists hands back new lists built from that seed, replacing the ones held
            ' here.
            InitRndLists(UsedBW, rndofs, NoDC, fftidx, amps, phases)
            ' gen is a separate instance with the same Samples; GenTonesFFT reads only Samples, so
            ' gen's other settings do not affect the result.
            gen.GenTonesFFT(fftidx.ToArray, amps.ToArray, phases.ToArray, I, Q)
            CrestTest = ArrayMath.CrestFactor(I, Q)
            If System.Math.Abs(CrestTarget - CrestTest) <= System.Math.Abs(CrestTarget - FinalCrestFactor) Then
                FinalCrestFactor = CrestTest : BestSeed = seedidx
            End If
        Next seedidx

        ' create the optimum crest tone
        fftidx.Clear() : amps.Clear() : phases.Clear()
        ' Rebuilds the winning set with the same seed formula; the loop below must keep
        ' InitRndLists' range, DC skip and draw order so the phases match the best pre-run.
        rndofs = (Seed * 2 + BestSeed) Mod Integer.MaxValue
        rnd = New Random(rndofs)
        'negative...
        For toneidx As Integer = CInt(-Samples * UsedBW / 2) To CInt(Samples * UsedBW / 2)
            If toneidx = 0 And NoDC Then Continue For
            fftidx.Add(toneidx) : amps.Add(1.0R) : phases.Add(2 * System.Math.PI * rnd.NextDouble)
        Next toneidx
        gen.GenTonesFFT(fftidx.ToArray, amps.ToArray, phases.ToArray, I, Q)
        ' Recomputed from the rebuilt lists, so it equals the best pre-run value.
        FinalCrestFactor = ArrayMath.CrestFactor(I, Q)

        'optimize list for crest factor
        Runs = 0 : toffs = -1 : goffs = 1
        Do
            ' Picks one tone position per pass, with the upper bound exclusive; tones may be
            ' picked repeatedly.
            maxidx = RndGen.Next(0, fftidx.Count)
            'lower crest
            reprealvar = Double.NaN
            origphase = phases(maxidx)
            ' True when the signal is too peaky, telling SearchForPeakLevel to set the tone
            ' against the rest of the signal rather than with it.
            If FinalCrestFactor > CrestTarget Then fix = True Else fix = False
            Select Case CrestOptAlgorithm
                Case eCrestOptimizationAlgorithm.PureRandom
                    ' All phases are tested and the phase with the lowest crest is applied
                    For phase = -System.Math.PI To System.Math.PI Step 2 * System.Math.PI / CrestOptPhaseCounts
                        phases(maxidx) = phase
                        gen.GenTonesFFT(fftidx.ToArray, amps.ToArray, phases.ToArray, I, Q)
                        CrestTest = ArrayMath.CrestFactor(I, Q)
                        ' Only strict improvements count, and FinalCrestFactor is updated within
                        ' the sweep, so reprealvar ends as the best trial phase.
                        If System.Math.Abs(CrestTest - CrestTarget) < System.Math.Abs(FinalCrestFactor - CrestTarget) Then
                            FinalCrestFactor = CrestTest
                            reprealvar = phase
                        End If
                    Next phase
                    If Not Double.IsNaN(reprealvar) Then
                        phases(maxidx) = reprealvar
                    Else
                        phases(maxidx) = origphase
                    End If
                Case eCrestOptimizationAlgorithm.SearchForPeakLevel
                    ' Lets consider only the first angle at peaklevel
                    ArrayMath.MaxAmp(I, Q, peakidx)

                    'Store I and Q at maxlevel and check for pi-phase shift
                    reprealvar = I(peakidx)
                    repimagvar = Q(peakidx)

                    ' set amp to 0.0
                    amps(maxidx) = 0

                    ' fft calc
                    gen.GenTonesFFT(fftidx.ToArray, amps.ToArray, phases.ToArray, I, Q)

                    ' set amp to its original level
                    amps(maxidx) = 1.0R
                    remrealvar = I(peakidx)
                    remimagvar = Q(peakidx)
                    'checking the phase... must result in pi
                    origAngle = System.Math.Atan2(remimagvar, remrealvar)
                    'shift to 0.....2pi
                    If origAngle < 0 Then origAngle = -origAngle Else origAngle = 2.0R * System.Math.PI - origAngle

                    ' get the target angle .....-pi .... pi
                    If fix Then
                        ' Shifting by π makes the tone oppose the rest of the signal at the peak,
                        ' lowering the peak; otherwise it is aligned to raise it.
                        AngleTarget = origAngle - System.Math.PI
                    Else
                        AngleTarget = origAngle
                    End If

                    ' get the needed phase
                    phase = AngleTarget - 2.0R * System.Math.PI * (peakidx / Samples) * fftidx(maxidx)
                    ' Write back the phase 
                    phases(maxidx) = phase

                    ' recalculate 
                    gen.GenTonesFFT(fftidx.ToArray, amps.ToArray, phases.ToArray, I, Q)
                    CrestTest = ArrayMath.CrestFactor(I, Q)

                    ' Check for improvements
                    If System.Math.Abs(CrestTest - CrestTarget) < System.Math.Abs(FinalCrestFactor - CrestTarget) Then
                        ' Keep the new phase only if it brings the crest closer to the target.
                        phases(maxidx) = phase : FinalCrestFactor = CrestTest
                    Else
                        phases(maxidx) = origphase
                        gen.GenTonesFFT(fftidx.ToArray, amps.ToArray, phases.ToArray, I, Q)
                    End If

                    ' Check needed to calculate the phase, must result in a change of abs(I,Q) at Index
                    ArrayMath.Abs(I(peakidx), Q(peakidx))
            End Select
            'quick finish
            If System.Math.Abs(CrestTarget - FinalCrestFactor) <= CrestOptMaxError Then CrestReached = True
            Runs += 1
        Loop Until Runs = CrestOptRuns Or CrestReached

        'very good result, take it
        'recalculate the last result
        gen.GenTonesFFT(fftidx.ToArray, amps.ToArray, phases.ToArray, I, Q)
        Return CrestReached
    End Function


    ''' <summary>
    ''' Create a multi-tone
    ''' </summary>
    ''' <param name="ToneList">The tones to generate</param>
    ''' <param name="Amp">The amplitudes</param>
    ''' <param name="Phase">The phases</param>
    ''' <param name="I">Output I Phase</param>
    ''' <param name="Q">Output Q Phase</param>
    ''' <remarks>Can be used to create signals with crest optimized phases</remarks>
    Public Sub GenTones(ByVal ToneList() As Integer, ByVal Amp() As Double, ByVal Phase() As Double, ByRef I() As Double, ByRef Q() As Double)
        ' Direct synthesis costing tones times Samples operations. Each tone adds
        ' sqrt(Amp)·(sin(arg), -cos(arg)) to (I, Q), which is -j·sqrt(Amp)·exp(j·arg), so positive
        ' and negative indices rotate in opposite directions.
        Dim ArgOfTone As Double
        Dim Xv(), NormFreq, QuadrAmp As Double
        ' ReDim without Preserve hands the caller fresh zeroed arrays, so tones accumulate from
        ' zero.
        ReDim Xv(Samples - 1), I(Samples - 1), Q(Samples - 1)
        NormFreq = 2 * System.Math.PI / Samples
        For x As Integer = 0 To Samples - 1
            Xv(x) = x * NormFreq
        Next x
        ' Amp and Phase are indexed in step with ToneList and must be at least as long.
        For tone As Integer = LBound(ToneList) To UBound(ToneList)
            ArgOfTone = ToneList(tone) * NormFreq
            ' The amplitude is needed in times
            QuadrAmp = System.Math.Sqrt(Amp(tone))
            For x As Integer = 0 To Samples - 1
                ' Create the current I and Q values
                Dim arg As Double = ArgOfTone * x + Phase(tone)
                I(x) += QuadrAmp * System.Math.Sin(arg)
                Q(x) -= QuadrAmp * System.Math.Cos(arg)
            Next x
        Next tone
    End Sub

    ''' <summary>
    ''' Same math as the Double overload, with each term rounded to Single before it is accumulated.
    ''' </summary>
    Public Sub GenTones(ByVal ToneList() As Integer, ByVal Amp() As Double, ByVal Phase() As Double, ByRef I() As Single, ByRef Q() As Single)
        Dim ArgOfTone As Double
        Dim Xv(), NormFreq, QuadrAmp As Double
        ReDim Xv(Samples - 1), I(Samples - 1), Q(Samples - 1)
        NormFreq = 2 * System.Math.PI / Samples
        For x As Integer = 0 To Samples - 1
            Xv(x) = x * NormFreq
        Next x
        For tone As Integer = LBound(ToneList) To UBound(ToneList)
            ArgOfTone = ToneList(tone) * NormFreq
            ' The amplitude is needed in times
            QuadrAmp = System.Math.Sqrt(Amp(tone))
            For x As Integer = 0 To Samples - 1
                ' Create the current I and Q values
                Dim arg As Double = ArgOfTone * x + Phase(tone)
                I(x) += CSng(QuadrAmp * System.Math.Sin(arg))
                Q(x) -= CSng(QuadrAmp * System.Math.Cos(arg))
            Next x
        Next tone
    End Sub

    ''' <summary>
    ''' Writes Amp·exp(-j·Phase) into each tone's bin and transforms with Fourier.FFT. A repeated
    ''' tone index overwrites its bin instead of adding to it.
    ''' </summary>
    Sub GenTonesFFT(ByVal ToneList() As Integer, ByVal Amp() As Double, ByVal Phase() As Double, ByRef I() As Single, ByRef Q() As Single)
        Dim Index As Integer
        ReDim Preserve I(Samples - 1), Q(Samples - 1)
        ' The bins are reset through Generics.Init so tones from an earlier call do not remain.
        Generics.Init(I, 0.0F) : Generics.Init(Q, 0.0F)
        For Tone As Integer = 0 To ToneList.Length - 1
            ' Negative tones wrap to the upper half, e.g. Samples 4096 and tone -205 map to bin
            ' 3891; indices must lie in -Samples..Samples-1.
            If ToneList(Tone) < 0 Then Index = Samples + ToneList(Tone) Else Index = ToneList(Tone)
            I(Index) = CSng(Amp(Tone) * System.Math.Cos(-Phase(Tone)))
            Q(Index) = CSng(Amp(Tone) * System.Math.Sin(-Phase(Tone)))
        Next Tone
        Fourier.FFT(I, Q)
    End Sub

    ''' <summary>
    ''' Double counterpart of the Single FFT synthesis, with identical bin placement.
    ''' </summary>
    Sub GenTonesFFT(ByVal ToneList() As Integer, ByVal Amp() As Double, ByVal Phase() As Double, ByRef I() As Double, ByRef Q() As Double)
        Dim Index As Integer
        ReDim Preserve I(Samples - 1), Q(Samples - 1)
        Generics.Init(I, 0.0R) : Generics.Init(Q, 0.0R)
        For Tone As Integer = 0 To ToneList.Length - 1
            If ToneList(Tone) < 0 Then Index = Samples + ToneList(Tone) Else Index = ToneList(Tone)
            I(Index) = Amp(Tone) * System.Math.Cos(-Phase(Tone))
            Q(Index) = Amp(Tone) * System.Math.Sin(-Phase(Tone))
        Next Tone
        Fourier.FFT(I, Q)
    End Sub

    ''' <summary>
    ''' Fills new lists with unit levels and phases from a Random seeded by InitSeed, so equal seeds
    ''' give equal phases. Example: Samples 4096 and UsedBW 0.1 give tones -205..205, which is 411
    ''' entries or 410 with NoDC.
    ''' </summary>
    Public Sub InitRndLists(ByVal UsedBW As Double, ByVal InitSeed As Integer, ByVal NoDC As Boolean, ByRef FFTIdx As List(Of Integer), ByRef Levels As List(Of Double), ByRef Phases As List(Of Double))
        Dim toffs As Integer
        FFTIdx = New List(Of Integer) : Levels = New List(Of Double) : Phases = New List(Of Double)
        FFTIdx.Clear() : Levels.Clear() : Phases.Clear()
        Dim TempRnd As New Random(InitSeed)
        ' CInt rounds symmetrically, so the lower bound is the negative of the upper one.
        toffs = CInt(-Samples * UsedBW / 2)
        'negative...
        For i As Integer = toffs To CInt(Samples * UsedBW / 2)
            If i = 0 And NoDC Then Continue For
            FFTIdx.Add(i) : Levels.Add(1.0R) : Phases.Add(2 * System.Math.PI * TempRnd.NextDouble)
        Next i
    End Sub

End Class

''' <summary>
''' An urn that returns stored items in random order without replacement; drawing removes the item.
''' </summary>
Public Class cUrnModel(Of T)
    Private Urn As List(Of T)
    ''' <summary>
    ''' Only the Seed setter creates this, so Seed must be assigned, directly or through
    ''' New(NewSeed), before drawing from a non-empty urn.
    ''' </summary>
    Private Random As Random
    ''' <summary>
    ''' Reported by Seed until a seed is assigned.
    ''' </summary>
    Private MySeed As Integer = -1

    Public ReadOnly Property Count() As Integer
        Get
            If IsNothing(Urn) Then Return 0
            Return Urn.Count
        End Get
    End Property

    Public Property Seed() As Integer
        Get
            Return MySeed
        End Get
        Set(value As Integer)
            ' Setting Seed restarts the sequence, so the same seed and contents give the same draw
            ' order.
            MySeed = value
            Random = New System.Random(MySeed)
        End Set
    End Property

    Public Sub New()
        Me.Clear()
    End Sub

    Public Sub New(ByVal NewSeed As Integer)
        Me.Clear()
        Me.Seed = NewSeed
    End Sub

    Public Sub Clear()
        Urn = New List(Of T)
    End Sub

    ''' <summary>
    ''' Duplicates are kept, and each copy is drawn separately.
    ''' </summary>
    Public Sub AddToUrn(ByVal Item As T)
        Urn.Add(Item)
    End Sub

    Public Function Contains(ByVal Item As T) As Boolean
        If IsNothing(Urn) Then Return False
        If Urn.Count = 0 Then Return False
        Return Urn.Contains(Item)
    End Function

    Public Function GetFromUrn() As T
        Dim ndx As Integer
        Dim retval As T
        ' An empty urn returns the default of T, e.g. 0 for Integer, which cannot be told apart
        ' from a stored default value.
        If IsNothing(Urn) Then Return Nothing
        If Urn.Count = 0 Then Return Nothing
        ' The upper bound is exclusive, and RemoveAt shifts the later items, so each draw is
        ' linear in the urn size.
        ndx = Random.Next(0, Urn.Count)
        retval = Urn(ndx)
        Urn.RemoveAt(ndx)
        Return retval
    End Function

End Class


''' <summary>
''' Static builders for constant, ramp, sine, cosine and random arrays; Size 0 yields an empty
''' array.
''' </summary>
Public Class SimpleSignal

    Public Shared Function ConstantSingle(ByVal Size As Integer, ByVal Value As Single) As Single()
        Dim Signal(Size - 1) As Single
        ' just fill it with the value
        For Index As Integer = 0 To Signal.Length - 1
            Signal(Index) = Value
        Next Index
        Return Signal
    End Function

    Public Shared Function ConstantDouble(ByVal Size As Integer, ByVal Value As Double) As Double()
        Dim Signal(Size - 1) As Double
        ' just fill it with the value
        For Index As Integer = 0 To Signal.Length - 1
            Signal(Index) = Value
        Next Index
        Return Signal
    End Function

    ''' <summary>
    ''' Creates a linear array
    ''' </summary>
    ''' <param name="Size">Size of the array</param>
    ''' <returns>Int64 array</returns>
    ''' <remarks></remarks>
    Public Shared Function Linear(ByVal Size As Integer) As Long()
        ' Returns 0, 1, ..., Size-1.
        Return Linear(Size, 0, 1)
    End Function

    ''' <summary>
    ''' Creates a linear array
    ''' </summary>
    ''' <param name="Size">Arraysize</param>
    ''' <param name="InitValue">Value of first element</param>
    ''' <param name="Increment">Step size</param>
    ''' <returns>Int64 array</returns>
    ''' <remarks></remarks>
    Public Shared Function Linear(ByVal Size As Integer, ByVal InitValue As Integer, ByVal Increment As Integer) As Long()
        Dim Signal(Size - 1) As Long
        ' Values are accumulated as Integer and only widened to Long when stored.
        Dim Val As Integer = InitValue
        For Index As Integer = 0 To Signal.Length - 1
            Signal(Index) = Val
            Val += Increment
        Next Index
        Return Signal
    End Function

    ''' <summary>
    ''' Create a linear array
    ''' </summary>
    ''' <param name="StartVal">Start value</param>
    ''' <param name="Increment">Increment</param>
    ''' <param name="StopVal">Stop value</param>
    ''' <returns></returns>
    ''' <remarks>As an example Linear_StartIncrementStop(-30,5,30) would return an array containing (-30,-25,-20,-15,-10,-5,0,5,10,15,20,25,30)</remarks>
    Public Shared Function Linear_StartIncrementStop_Int(ByVal StartVal As Integer, ByVal Increment As Integer, ByVal StopVal As Integer) As Integer()
        Dim el As New List(Of Integer)
        Dim val As Integer = StartVal
        ' A negative Increment counts down, e.g. (10,-5,0) gives 10,5,0; a step pointing away from
        ' StopVal gives an empty array.
        For val = StartVal To StopVal Step Increment
            el.Add(val)
        Next
        Return el.ToArray
    End Function


    ''' <summary>
    ''' Create a linear array
    ''' </summary>
    Public Shared Function Linear_StartIncrementStop(ByVal StartVal As Double, ByVal Increment As Double, ByVal StopVal As Double) As Double()
        Dim el As New List(Of Double)
        Dim val As Double = StartVal
        ' Add the first ;-) to avoid round problems
        el.Add(val)
        ' Values come from repeated addition, so error builds up; e.g. (0,0.1,1) ends at
        ' 0.9999999999999999 because adding 0.1 again passes 1.
        Do While val + Increment <= StopVal
            val += Increment : el.Add(val)
        Loop
        Return el.ToArray
    End Function

    Public Shared Function Linear_SizeStartIncrement(ByVal Size As Integer, ByVal InitValue As Double, ByVal Increment As Double) As Double()
        Dim Signal(Size - 1) As Double
        Dim Val As Double = InitValue
        For Index As Integer = 0 To Signal.Length - 1
            Signal(Index) = Val
            Val += Increment
        Next Index
        Return Signal
    End Function

    Public Shared Function Linear_SizeStartIncrement_Single(ByVal Size As Integer, ByVal InitValue As Double, ByVal Increment As Double) As Single()
        Dim Signal(Size - 1) As Single
        Dim Val As Double = InitValue
        For Index As Integer = 0 To Signal.Length - 1
            ' Accumulation stays in Double and only each stored value is rounded to Single, so
            ' rounding does not build up.
            Signal(Index) = CSng(Val)
            Val += Increment
        Next Index
        Return Signal
    End Function

    ''' <summary>
    ''' Creates a linear array
    ''' </summary>
    ''' <param name="StartValue">Start value</param>
    ''' <param name="StopValue">End vlaue</param>
    ''' <returns>Linear array like 1,2,3 ...</returns>
    Public Shared Function Linear(ByVal StartValue As Integer, ByVal StopValue As Integer) As Integer()
        Dim Value As Integer
        ' Both ends are included, e.g. Linear(3,6) gives 3,4,5,6; StartValue = StopValue + 1 gives
        ' an empty array.
        Dim retval(StopValue - StartValue) As Integer
        Value = StartValue
        For idx As Integer = 0 To retval.GetUpperBound(0)
            retval(idx) = Value : Value += 1
        Next idx
        Return retval
    End Function

    Public Shared Function Linear_StartElementsStepping(ByVal Start As Single, ByVal Elements As Integer, ByVal StepSize As Single) As Single()
        Dim Val As Single
        Dim retval(Elements - 1) As Single
        Val = Start
        For Idx As Integer = 0 To retval.GetUpperBound(0)
            ' Accumulates in Single, so rounding error grows along the array.
            retval(Idx) = Val : Val += StepSize
        Next Idx
        Return retval
    End Function

    Public Shared Function Linear_StartElementsStepping(ByVal Start As Double, ByVal Elements As Integer, ByVal StepSize As Double) As Double()
        Dim Val As Double
        Dim retval(Elements - 1) As Double
        Val = Start
        For Idx As Integer = 0 To retval.GetUpperBound(0)
            retval(Idx) = Val : Val += StepSize
        Next Idx
        Return retval
    End Function

    ''' <summary>
    ''' Creates a linear array
    ''' </summary>
    ''' <param name="StartValue">Start value</param>
    ''' <param name="Stepping">Step size</param>
    ''' <param name="StopValue">End value</param>
    Public Shared Function Linear_StartSteppingStop(ByVal StartValue As Double, ByVal Stepping As Double, ByVal StopValue As Double) As Double()
        ' Avoid div by 0
        If Stepping = 0.0R Then Return New Double() {StartValue}
        Dim i As Integer = 0
        Dim Seq As New List(Of Double)
        Seq.Add(StartValue)
        ' Each value is computed as StartValue + i·Stepping without accumulation, and the value is
        ' added after the check, so the last element can pass StopValue; e.g. (0,0.3,1) gives
        ' 0,0.3,0.6,0.9 and about 1.2.
        While StartValue + i * Stepping < StopValue
            i += 1
            Seq.Add(StartValue + i * Stepping)
        End While
        Return Seq.ToArray
    End Function

    Public Shared Function Sin(ByVal Length As Integer, ByVal Periods As Double) As Double()
        Dim FreqIter As Double
        Dim retval(Length - 1) As Double
        ' Periods full cycles over Length samples, e.g. Length 8 and Periods 2 step by π/2;
        ' non-integer Periods are allowed.
        FreqIter = 2.0R * System.Math.PI * Periods / Length
        For Idx As Integer = 0 To retval.GetUpperBound(0)
            retval(Idx) = System.Math.Sin(Idx * FreqIter)
        Next Idx
        Return retval
    End Function

    Public Shared Function Cos(ByVal Length As Integer, ByVal Periods As Double) As Double()
        Dim FreqIter As Double
        Dim retval(Length - 1) As Double
        FreqIter = 2.0R * System.Math.PI * Periods / Length
        For Idx As Integer = 0 To retval.GetUpperBound(0)
            retval(Idx) = System.Math.Cos(Idx * FreqIter)
        Next Idx
        Return retval
    End Function

    ''' <summary>
    ''' Gives back a random variable with a normal distribution
    ''' </summary>
    ''' <returns>The random variable</returns>
    Public Shared Function NormalDistribution() As Double
        Dim x1 As Double
        Dim x2 As Double
        Dim w As Double
        ' Polar method: points outside the unit circle are rejected and the accepted pair is
        ' turned into a standard normal value, using only the first coordinate.
        Do
            ' Rnd uses Visual Basic's shared generator, so results depend on any Randomize or Rnd
            ' calls elsewhere.
            x1 = Rnd()
            x2 = Rnd()
            w = (2.0R * x1 - 1.0R) * (2.0R * x1 - 1.0R) + (2.0R * x2 - 1.0R) * (2.0R * x2 - 1.0R)
        Loop While w > 1.0R
        Dim w2 As Double = System.Math.Sqrt((-2.0R * System.Math.Log(w)) / w)
        NormalDistribution = (2.0R * x1 - 1.0R) * w2
    End Function
    ''' <summary>
    ''' Gives back a random variable with a normal distribution
    ''' </summary>
    ''' <param name="RndGen">The RandomGenerator to use</param>
    ''' <returns>The random variable</returns>
    Public Shared Function NormalDistribution(ByRef RndGen As System.Random) As Double
        Dim x1 As Double
        Dim x2 As Double
        Dim w As Double
        Do
            x1 = RndGen.NextDouble
            x2 = RndGen.NextDouble
            w = (2.0R * x1 - 1.0R) * (2.0R * x1 - 1.0R) + (2.0R * x2 - 1.0R) * (2.0R * x2 - 1.0R)
        Loop While w > 1.0R
        Dim w2 As Double = System.Math.Sqrt((-2.0R * System.Math.Log(w)) / w)
        NormalDistribution = (2.0R * x1 - 1.0R) * w2
    End Function
    Public Shared Function NormalDistribution(ByVal Mean As Double, ByVal Sigma As Double) As Double
        ' Scales and shifts a standard normal value, e.g. Mean 10 and Sigma 2 give 10 + 2z.
        Return NormalDistribution() * Sigma + Mean
    End Function
    Public Shared Function NormalDistribution(ByRef RndGen As System.Random, ByVal Mean As Double, ByVal Sigma As Double) As Double
        Return NormalDistribution(RndGen) * Sigma + Mean
    End Function

    ''' <summary>
    ''' Creates a random value
    ''' </summary>
    ''' <param name="Min">Minimum value</param>
    ''' <param name="Max">Maximum value</param>
    ''' <returns>Random value</returns>
    ''' <remarks></remarks>
    Public Shared Function Random(ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' CInt rounds, so Max itself can be returned and both end values are about half as likely
        ' as inner ones; e.g. for 0..10 a draw above 9.5 becomes 10.
        Return CInt(Min + Rnd() * (Max - Min))
    End Function
    Public Shared Function Random(ByVal Min As Single, ByVal Max As Single) As Single
        Return Min + Rnd() * (Max - Min)
    End Function
    Public Shared Function Random(ByVal Min As Double, ByVal Max As Double) As Double
        Return Min + Rnd() * (Max - Min)
    End Function
    Public Shared Function Random(ByRef RndGen As System.Random, ByVal Min As Double, ByVal Max As Double) As Double
        Return Min + RndGen.NextDouble * (Max - Min)
    End Function

    ''' <summary>
    ''' Each value lies in [0,1).
    ''' </summary>
    Public Shared Function Random(ByVal Size As Integer) As Single()
        Dim retval(Size - 1) As Single
        For Idx As Integer = 0 To retval.GetUpperBound(0)
            retval(Idx) = Rnd()
        Next Idx
        Return retval
    End Function

    Public Shared Function Random(ByVal Size As Integer, ByVal Min As Single, ByVal Max As Single) As Single()
        Dim retval(Size - 1) As Single
        Dim Diff As Single = (Max - Min)
        For Idx As Integer = 0 To retval.GetUpperBound(0)
            retval(Idx) = CSng(Min + Rnd() * Diff)
        Next Idx
        Return retval
    End Function

    ''' <summary>
    ''' Creats arrays containing a randomly distributed series of values.
    ''' </summary>
    ''' <param name="Size">Size of output array.</param>
    ''' <param name="Seed">Seed of the random generator.</param>
    ''' <param name="Min">Minimum value</param>
    ''' <param name="Max">Maximum value (included)</param>
    ''' <returns>A random distributed array.</returns>
    Public Shared Function Random(ByVal Size As Integer, ByVal Seed As Integer, ByVal Min As Single, ByVal Max As Single) As Single()
        Return Random(Size, Seed, Min, Max, False)
    End Function

    ''' <summary>
    ''' Creats arrays containing a randomly distributed series of values.
    ''' </summary>
    ''' <param name="Size">Size of output array.</param>
    ''' <param name="Seed">Seed of the random generator.</param>
    ''' <param name="Min">Minimum value</param>
    ''' <param name="Max">Maximum value (included)</param>
    ''' <returns>A random distributed array.</returns>
    Public Shared Function Random(ByVal Size As Integer, ByVal Seed As Integer, ByVal Min As Single, ByVal Max As Single, ByVal EnsureMaxMin As Boolean) As Single()
        ' The System.Random seeded with Seed makes the output reproducible, unlike the overloads
        ' that use Rnd.
        Dim i As Integer
        Dim retval(Size - 1) As Single
        Dim Rnd As New System.Random(Seed)
        Dim Diff As Single = (Max - Min)
        For i = 0 To retval.GetUpperBound(0)
            retval(i) = CSng(Min + Rnd.NextDouble() * Diff)
        Next i
        If EnsureMaxMin Then
            Dim maxval As Single = ArrayMath.Max(retval)
            Dim minval As Single = ArrayMath.Min(retval)
            'Y1+(X-X1)(Y2-Y1)/(X2-X1)
            Dim slope As Single = (Max - Min) / (maxval - minval)
            Dim yoffs As Single = Max - slope * maxval
            ArrayMath.ApplyPolyEquationInplace(retval, {yoffs, slope})
        End If
        Return retval
    End Function

End Class
End Namespace
