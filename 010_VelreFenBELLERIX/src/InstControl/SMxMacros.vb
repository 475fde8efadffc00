' Works with a connected generator through a cVIF link to find which digital standard is running
' on a baseband path, copy its waveform to a local file, read background information entries, and
' build a binary data list file. A shared table of standards is filled once by the shared
' constructor and probed in order by GetActiveStandard. StoreRunningStandardAsWV relies on that
' result to choose between reading the selected ARB file, creating a waveform file on the
' instrument, or returning an error. GetDataListContent only assembles bytes and does not talk to
' an instrument.
Imports VelreFen.BELLERIX.InstCommand
Imports VelreFen.BELLERIX.StringOp

Namespace InstControl

    Public Class SMxMacros
        ''' <summary>
        ''' One row of the probe table: the SCPI subsystem name used in BB:&lt;name&gt;:STAT? and
        ''' WAV:CRE, a display name used in error messages, and whether that standard can write a
        ''' waveform file.
        ''' </summary>
        Public Structure sDigStandard
            Dim SubSystemName As String
            Dim LongName As String
            Dim CanCreateWV As Boolean

            Public Sub New(ByVal NewSubSystemName As String, ByVal NewLongName As String, ByVal NewCanCreateWV As Boolean)
                SubSystemName = NewSubSystemName
                LongName = NewLongName
                CanCreateWV = NewCanCreateWV
            End Sub
        End Structure

        Private Shared DigStandards As New System.Collections.Generic.List(Of sDigStandard)

        ''' <summary>
        ''' Order matters, because GetActiveStandard stops at the first entry whose state reads 1,
        ''' so earlier entries win if several report active.
        ''' </summary>
        Shared Sub New()
            DigStandards.Add(New sDigStandard("GSM", "GSM", False))
            DigStandards.Add(New sDigStandard("BTO", "Bluetooth", True))
            DigStandards.Add(New sDigStandard("TETR", "TETRA", True))
            DigStandards.Add(New sDigStandard("W3GP", "3GPP", True))
            DigStandards.Add(New sDigStandard("C2K", "CDMA2000", True))
            DigStandards.Add(New sDigStandard("TDSC", "TD-SCDMA", True))
            DigStandards.Add(New sDigStandard("EVDO", "1xEV-DO", True))
            DigStandards.Add(New sDigStandard("WLAN", "802.11a/b/g", True))
            DigStandards.Add(New sDigStandard("WLNN", "802.11", True))
            DigStandards.Add(New sDigStandard("WIM", "802.16 WIMAX", True))
            DigStandards.Add(New sDigStandard("EUTR", "EUTRA/LTE", True))
            DigStandards.Add(New sDigStandard("DVB", "DVB", True))
            DigStandards.Add(New sDigStandard("ARB", "ARB", True))
            DigStandards.Add(New sDigStandard("MCCW", "Multi-carrier CW", False))
        End Sub

        Public Shared Function GetActiveStandard(ByRef InstLink As cVIF, ByVal Path As eBBSource, ByRef ActiveStandard As sDigStandard) As Boolean
            Dim OldTimeOut As Integer
            Dim Tester As String

            ' The short timeout keeps each STAT? probe quick; the saved value is put back on both
            ' return paths.
            OldTimeOut = InstLink.TimeOut
            InstLink.TimeOut = 20
            For Each DigStandard As sDigStandard In DigStandards
                Tester = SMx.BBSource(Path) & ":BB:" & DigStandard.SubSystemName & ":STAT?"
                ' ActiveStandard is overwritten only on a match; when the function returns False
                ' it keeps whatever the caller passed in.
                If InstLink.ReadInteger(Tester) = 1 Then
                    ActiveStandard = DigStandard
                    InstLink.TimeOut = OldTimeOut
                    Return True
                End If
            Next
            InstLink.TimeOut = OldTimeOut
            Return False
        End Function

        ''' <summary>
        ''' Reports failure by returning an Exception instead of throwing it, and returns Nothing
        ''' once the file has been read to LocalFileName.
        ''' </summary>
        Public Shared Function StoreRunningStandardAsWV(ByRef InstLink As cVIF, ByVal InstrumentType As eInstrument, ByVal Path As eBBSource, ByVal LocalFileName As String) As Exception
            Dim ActiveStandard As New sDigStandard
            Dim RemoteFilename As String

            ' This default remote name is used only when a standard creates a new waveform; the
            ' ARB case replaces it with the file already selected on the instrument.
            RemoteFilename = InstrumentSpecific.UserRoot(InstrumentType) & "WV_current.wv"
            If Not (GetActiveStandard(InstLink, Path, ActiveStandard)) Then
                Return New Exception("No digital standard is active. Please active the ARB by using any digital standard.")
            End If

            Select Case ActiveStandard.SubSystemName
                Case "GSM"
                    Return New Exception("GSM is running in real-time, so no WV file can be generated.")
                Case "MCCW"
                    Return New Exception("Multicarrier CW does not support WV file export. Please use the Noise Generator inside the FS-K130PC.")
                Case "ARB"
                    RemoteFilename = InstLink.ReadString(SMx.BBSource(Path) & ":BB:ARB:WAV:SEL?")
                Case Else
                    If ActiveStandard.CanCreateWV Then
                        ' STBPoll is passed as the sync method so the creation is synchronized
                        ' before MMEM:DATA? reads the file below.
                        InstLink.WriteString(SMx.BBSource(Path) & ":BB:" & ActiveStandard.SubSystemName & ":WAV:CRE '" & RemoteFilename & "'", cVIF.eVIFSyncMethod.STBPoll)
                    Else
                        Return New Exception(ActiveStandard.LongName & " does not support WV file export. Please use the Noise Generator inside the FS-K130PC.")
                    End If
            End Select
            InstLink.ReadToFile("MMEM:DATA? '" & RemoteFilename & "'", LocalFileName)

            Return Nothing
        End Function

        Public Shared Function BGInfoList(ByRef InstLink As cVIF) As System.Collections.Generic.Dictionary(Of String, String)
            Dim BGINumbers() As String
            Dim BGINum As String = "1"
            Dim Result As New System.Collections.Generic.Dictionary(Of String, String)

            ' The catalog is a comma-separated list of entry names. Each name is queried and
            ' stored as a key, so a name repeated in the catalog makes Dictionary.Add throw.
            BGINumbers = InstLink.ReadString("DIAG" & BGINum & ":BGIN:CAT?").Split(","c)
            For i As Integer = 0 To BGINumbers.GetUpperBound(0)
                Result.Add(BGINumbers(i), InstLink.ReadString("DIAG" & BGINum & ":BGIN? '" & BGINumbers(i) & "'"))
            Next

            Return Result
        End Function

        ''' <summary>
        ''' Builds a data list file from ASCII header tags, then the bits packed into bytes, then a
        ''' closing brace.
        ''' </summary>
        Public Shared Function GetDataListContent(ByRef Bits() As Boolean, ByVal Comment As String) As Byte()
            Dim Result As New System.Collections.Generic.List(Of Byte)
            Dim Enc As New System.Text.ASCIIEncoding
            ' Rounds up to whole bytes. For example, 12 bits gives 12 \ 8 = 1, and because 1 * 8
            ' differs from 12, ByteCount becomes 2.
            Dim ByteCount As Integer = Bits.Length \ 8
            Dim BitOffset As Integer = 0
            Dim BitArrayAsList As System.Collections.Generic.List(Of Boolean)

            If ByteCount * 8 <> Bits.Length Then
                ByteCount += 1
            End If

            Result.AddRange(Enc.GetBytes("{TYPE: SMU-DL,0}"))
            Result.AddRange(Enc.GetBytes("{COMMENT: " & Comment & "}"))
            Result.AddRange(Enc.GetBytes("{COPYRIGHT: Rohde&Schwarz GmbH & Co. KG}"))
            Result.AddRange(Enc.GetBytes("{DATE: " & Now().ToString("yyyy-MM-dd;HH-mm-ss") & "}"))
            Result.AddRange(Enc.GetBytes("{DATA BITLENGTH: " & Bits.Length.ToString.Trim & "}"))
            ' The announced length is ByteCount plus one, so for 12 bits this tag reads DATA
            ' LIST-3.
            Result.AddRange(Enc.GetBytes("{DATA LIST-" & (ByteCount + 1).ToString.Trim & ": #"))

            ' Writes every byte except the last. The last, possibly partial, byte is built below
            ' from the remaining bits followed by False padding, then reversed like the full bytes.
            For i As Integer = 0 To ByteCount - 1 - 1
                Result.Add(Converter.BitLevelConverter.GetByte(Generics.GetArrayPart(Bits, BitOffset, 8, True)))
                BitOffset += 8
            Next

            BitArrayAsList = New System.Collections.Generic.List(Of Boolean)
            ' For 12 bits, BitOffset is 8 here, so 4 bits are taken. The loop below then adds four
            ' False bits for positions 12 to 15 to fill the byte before it is reversed.
            BitArrayAsList.AddRange(Generics.GetArrayPart(Bits, BitOffset, Bits.Length - BitOffset, False))
            For BitFiller As Integer = Bits.Length To ByteCount * 8 - 1
                BitArrayAsList.Add(False)
            Next
            BitArrayAsList.Reverse()
            Result.Add(Converter.BitLevelConverter.GetByte(BitArrayAsList.ToArray))
            Result.AddRange(Enc.GetBytes("}"))

            Return Result.ToArray
        End Function
    End Class

End Namespace
