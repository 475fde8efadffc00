' Finds how many IQ samples the instrument accepts at a given sample rate by sending IQ
' configurations and watching for SCPI errors. AttachToInstrument must be called first, because
' every step writes through the stored cVIF. During the search, the error query mode is switched
' to polling and ErrorRecorder is hooked to the error event, so any error sets ErrorOccured; both
' are restored in a Finally block. The count is found by doubling and then bisection. It is then
' checked with a real REAL32 acquisition when that would take at most 10 s.
Imports VelreFen.BELLERIX.Types
Namespace InstControl
''' <summary>
''' Description: Provides the functionality to support through the device services specific For IQ Sampling.
'''                   
''' </summary>
Public Class cIQSamplerServices
    Private Ana As cVIF
    Private ErrorOccured As Boolean

    Public Sub AttachToInstrument(ByRef Instrument As cVIF)
        Ana = Instrument
    End Sub

    ''' <summary>
    ''' Any reported error, whatever its text, marks the last written configuration as rejected.
    ''' </summary>
    Private Sub ErrorRecorder(ByVal Command As String, ByVal Errors As String())
        'Catch and ignore errors
        ErrorOccured = True
    End Sub

    Public Function GetMaximumIQSamplingDepth(ByVal InstrumentType As eInstrument, ByVal InstOpts As String, ByVal SampleRate As Double) As Long
        ' Returns a long without an error, in case of Error a -1 is returned.
        ' maximum IQ DepthRange 

        Dim ActualErrorMode As cVIF.eErrorQueryMode
        Dim retVal As Long
        Dim IQConfig As InstCommand.FSx.sIQConfigElement

        IQConfig.FilterType = InstCommand.FSx.eFilterType.Normal
        IQConfig.RBW = 10 * 1000 * 1000
        IQConfig.TriggerSource = InstCommand.FSx.eTriggerSource.Immediate
        IQConfig.PreTriggerSamples = 0
        IQConfig.SampleRate = SampleRate

        ' always use 100ns sampling
        IQConfig.Samples = 8    'samples (start Samples)

        ActualErrorMode = Ana.ErrorQueryMode
        Ana.ErrorQueryMode = cVIF.eErrorQueryMode.PollSystError
        AddHandler Ana.VIFSCPIError, AddressOf ErrorRecorder

        Try
            ' Doubling from 8 writes 16, 32, 64 and so on until one count is rejected; with a
            ' limit of 1000, the writes stop at 1024.
            Do
                ErrorOccured = False
                IQConfig.Samples = IQConfig.Samples * 2
                Ana.WriteString(InstCommand.FSx.IQConfig(InstrumentType, InstOpts, IQConfig))
            Loop Until ErrorOccured

            ' Half the rejected count is the last accepted one, so the range in that example runs
            ' from accepted 512 to rejected 1024, and that rule holds through the bisection.
            Dim SampleStart As Long = CLng(IQConfig.Samples \ 2)
            Dim SampleStop As Long = IQConfig.Samples
            ' bissection search for maximum step size without error
            Do
                ' Each midpoint replaces whichever end it matches; the loop ends when the ends are
                ' adjacent, which in the example leaves SampleStart at 1000 and SampleStop at
                ' 1001.
                IQConfig.Samples = CInt(SampleStart + (SampleStop - SampleStart) \ 2)
                ErrorOccured = False
                Ana.WriteString(InstCommand.FSx.IQConfig(InstrumentType, InstOpts, IQConfig))
                If Not ErrorOccured Then
                    SampleStart = IQConfig.Samples
                Else
                    SampleStop = IQConfig.Samples
                End If
            Loop Until (SampleStop - SampleStart) < 2
            'Found
            retVal = SampleStart


            ErrorOccured = False
            ' Samples is set back to SampleStart, the largest accepted size.
            IQConfig.Samples = CInt(SampleStart)
            Ana.WriteString(InstCommand.FSx.IQConfig(InstrumentType, InstOpts, IQConfig))
            If (ErrorOccured = False) Then
                ErrorOccured = False
                Ana.WriteString(InstCommand.FSx.IQConfig(InstrumentType, InstOpts, IQConfig))
                If (ErrorOccured = False) Then
                    ' check if enough data can be transfered
                    Dim aquisitionTime As Double = SampleStart / SampleRate
                    ' For example, 2,000,000 samples at 100,000 samples per second takes 20 s, so
                    ' the depth is returned without the transfer check.
                    If (aquisitionTime > 10) Then
                        System.Console.WriteLine(aquisitionTime & " s aquisition time too high!")
                        Return SampleStart
                    End If
                    Dim answer As String = Space(100)
                    Ana.WriteString(InstCommand.FSx.IQConfig(InstrumentType, InstOpts, IQConfig))
                    Ana.WriteString(InstCommand.FSx.DataFormat(InstCommand.FSx.eDataFormat.REAL32))
                    answer = Ana.ReadString(InstCommand.FSx.IQMeasAndQuery())
                    Ana.WriteString(InstCommand.FSx.DataFormat(InstCommand.FSx.eDataFormat.REAL32))
                    ErrorOccured = False
                    ' The answer is a definite-length block: after "#", one digit gives the count
                    ' of length digits, so "#48000" means 8000 bytes, which at 8 bytes per I/Q
                    ' pair is 1000 samples. A mismatch gives -1, while a missing "#" or an error
                    ' on either re-write falls through to return SampleStart.
                    If (answer.Substring(0, 1) = "#") Then
                        Dim lengthOfLength As String = answer.Substring(1, 1)
                        Dim dataLength As Integer = CInt(answer.Substring(2, CInt(Val(lengthOfLength))))
                        If ((dataLength / 8) = SampleStart) Then
                            Return SampleStart
                        Else
                            Return -1
                        End If
                    End If
                End If
            End If
        Finally
            RemoveHandler Ana.VIFSCPIError, AddressOf ErrorRecorder
            Ana.ErrorQueryMode = ActualErrorMode
        End Try
        Return retVal
    End Function
End Class
End Namespace
