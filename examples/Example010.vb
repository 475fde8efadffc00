' 010 VelreFen.BELLERIX (math area): a caller reduces a trace, checks it against a limit, converts
' units, windows and transforms a test tone, gathers statistics and turns values into text and back.
Module Example010
    Public Sub Run()
        Console.WriteLine("== Example010 (BELLERIX math)")
        ' The ten values have their largest value, 9, at index 6. The same array feeds both the
        ' detector and the limit check.
        Dim Trace() As Single = {1, 5, 2, 8, 3, 3, 9, 0, 4, 4}
        Dim Peaks() As Single = VelreFen.BELLERIX.Math.ArrayMath.Detector(Trace, VelreFen.BELLERIX.CrossProjectDef.eDetector.Max, 4)
        Console.WriteLine("Max detector, width 4: {0}", String.Join(", ", Peaks))
        Dim Idx As Integer
        ' The limit segment runs from 0 to 9 at a constant level of 10, which spans all ten
        ' indices. Idx is filled by the call and names the index where the reported margin was
        ' found.
        Dim Margin As Single = VelreFen.BELLERIX.Math.LimitChecking.DistanceToLimit(Trace, 0, 1,
            New VelreFen.BELLERIX.Math.LimitChecking.sLimitSegment(0, 9, 10, 10), True, Idx)
        Console.WriteLine("Margin to upper limit 10: {0} at index {1}", Margin, Idx)
        ' As a cross-check for 50 ohm: 1 mW gives sqrt(0.001 x 50), about 0.2236 V, which is about
        ' 107 dBuV.
        Console.WriteLine("0 dBm = {0:F4} V = {1:F2} dBuV (50 Ohm)",
            VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(0, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm, VelreFen.BELLERIX.Math.UnitConversion.ePower.Volt),
            VelreFen.BELLERIX.Math.UnitConversion.ConvertPower(0, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBm, VelreFen.BELLERIX.Math.UnitConversion.ePower.dBuV))

        ' a tone in bin 3 of 16 samples, windowed and transformed
        Dim Tone As New VelreFen.BELLERIX.SignalGen.cMultiTone(16)
        ' Both arrays start as Nothing and receive the generated samples from GenTones.
        Dim I() As Double = Nothing, Q() As Double = Nothing
        ' Each of the three arrays holds one entry, for the single tone in bin 3, with 1 and 0 as
        ' its other two values.
        Tone.GenTones(New Integer() {3}, New Double() {1}, New Double() {0}, I, Q)
        Console.WriteLine("Tone crest factor: {0:F2} dB", VelreFen.BELLERIX.Math.ArrayMath.CrestFactor(I, Q))
        ' The window is built for 16 points, the same length as the generated tone, so it covers
        ' every sample.
        Dim Win As New VelreFen.BELLERIX.DSP.cWindow(VelreFen.BELLERIX.CrossProjectDef.eWindowType.Hamming, 16)
        Win.ApplyWindow(I, Q)
        VelreFen.BELLERIX.DSP.Fourier.FFT(I, Q)
        Dim Mag() As Double = VelreFen.BELLERIX.Math.ArrayMath.Abs(I, Q)
        Dim Bin As Integer
        ' The maximum value itself is thrown away. Only the index written to Bin is printed, and
        ' for a tone in bin 3 the window widens the peak but does not move it.
        VelreFen.BELLERIX.Math.ArrayMath.Max(Mag, Bin)
        Console.WriteLine("Hamming-windowed FFT peaks at bin {0}", Bin)

        ' The values are declared as base-10 logarithmic, so 0 and 10 dBm stand for 1 mW and 10
        ' mW. Averaged as power, that is 5.5 mW, about 7.4 dBm.
        Dim Stat As New VelreFen.BELLERIX.Math.Statistics.cSingleValueStatistics(VelreFen.BELLERIX.Math.Statistics.eValueType.LogBase10)
        Stat.Format = VelreFen.BELLERIX.StringOp.ePredefFormats.dBm
        ' The NaN entry is there so that it shows up in InvalidValueCount and not in the mean.
        Stat.AddValueRange(New Double() {0, 10, Double.NaN})
        Console.WriteLine("Power mean of 0 and 10 dBm: {0} ({1} valid, {2} invalid)",
            Stat.FormattedValue(VelreFen.BELLERIX.Math.Statistics.eAspects.Mean), Stat.ValueCount, Stat.InvalidValueCount)

        Console.WriteLine("30000 Hz -> {0}; ""2 kHz"" -> {1}; ""abc"" -> {2}",
            VelreFen.BELLERIX.StringOp.ValToString.Convert(30000, VelreFen.BELLERIX.StringOp.ePredefFormats.Hz),
            VelreFen.BELLERIX.StringOp.StringToVal.ToDouble("2 kHz", "Hz"),
            VelreFen.BELLERIX.StringOp.StringToVal.ToSingle("abc"))

        ' An I/Q recording written as IQ-TAR and read back
        Dim TarFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Example010.iq.tar")
        ' The recording has three samples at a clock of 1 MHz and an empty comment.
        VelreFen.BELLERIX.FileIO.cIQTAR.SaveIQData(TarFile, "Example010", 1000000.0, "", New Single() {1, 0, -1}, New Single() {0, 1, 0})
        Dim Recording As New VelreFen.BELLERIX.FileIO.cIQTAR(TarFile)
        Dim ReadI() As Single = Nothing, ReadQ() As Single = Nothing
        ' Channel numbers start at 1, which is why the first channel is asked for as 1.
        Recording.ExtractIQData(1, ReadI, ReadQ)
        Console.WriteLine("IQ-TAR: {0} channel at {1} Hz, I = {2}, Q = {3}", Recording.Channels, Recording.Clock,
            String.Join(" ", ReadI), String.Join(" ", ReadQ))
        ' The temporary archive is removed once its content has been printed.
        IO.File.Delete(TarFile)
    End Sub
End Module
