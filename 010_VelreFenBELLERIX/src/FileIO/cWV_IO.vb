' Reads and writes waveform files made of a text header of brace-enclosed tags, then interleaved
' 16-bit I/Q samples, then a closing "}". OpenWV must run before LoadWVData: it records the file
' name, fills the properties from the header tags and stores the byte offset of the first sample,
' which LoadWVData seeks to. SaveWV may derive RMS and peak levels through CalcIQParams. It then
' writes the header via WriteWVHeader, which for SMU includes CreateMarkerList, and finally the
' samples in the encoding selected by TargetARB.
Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.VisualBasic

Namespace FileIO

    Public Class cWV_IO

        ''' <summary>
        ''' SMIQB60 gets offset-binary samples, while AMIQ and SMU get signed samples. Only SMU gets
        ''' the level-offset and marker-list tags and the ": #" data prefix; the other two get type
        ''' "WV" and the ": 0,#" prefix.
        ''' </summary>
        Public Enum eARBGenerator
            SMIQB60
            AMIQ
            SMU
        End Enum

        ''' <summary>
        ''' One marker span for CreateMarkerList. Index picks marker list 1 to 4, and any other
        ''' value is ignored. OnAt and OffAt are sample positions where the marker goes high and
        ''' low. Negative positions count back from the end, and positions past the last sample are
        ''' clamped to it.
        ''' </summary>
        Public Structure sMarkerControl
            Public Index As Integer
            Public OnAt As Integer
            Public OffAt As Integer

            Public Sub New(Index As Integer, OnAt As Integer, OffAt As Integer)
                Me.Index = Index
                Me.OnAt = OnAt
                Me.OffAt = OffAt
            End Sub
        End Structure

        ''' <summary>
        ''' Holds values parsed by OpenWV. While OpenWV parses, WaveformStartPos is a character
        ''' index; it ends as the byte offset of the first sample. IQPairCount comes from the
        ''' WAVEFORM tag length.
        ''' </summary>
        Private Structure sIntProps
            Friend DateTime As DateTime
            Friend WaveformStartPos As Integer
            Friend IQPairCount As Long
        End Structure

#Region " Class Variables "

        Private IntProps As sIntProps

        Private MyFileName As String = String.Empty
        Private MyComment As String = String.Empty
        Private MyCopyright As String = String.Empty
        Private MyClock As Double = 10000000
        Private MyTargetARB As eARBGenerator = eARBGenerator.SMU
        Private MyIncludeWVLevelTags As Boolean = True
        Private MyMarkerList() As sMarkerControl = {}

        ''' <summary>
        ''' These three are filled only by OpenWV, from the SAMPLES and LEVEL OFFS tags; SaveWV does
        ''' not update them.
        ''' </summary>
        Private MySamples As Long = 0
        Private MyRMSOffset As Double = 0
        Private MyPeakOffset As Double = 0
        Private MyCrypted As Boolean = False

#End Region

#Region " Class Constructor "

        ''' <summary>
        ''' DateTime is stamped with the current time here, so a saved file carries the object's
        ''' creation time unless DateTime is set before SaveWV.
        ''' </summary>
        Public Sub New()
            With Me
                .Clock = 10000000
                .Comment = "generated via .NET"
                .Copyright = "--NO COPYRIGHT--"
                .DateTime = Now
                .TargetARB = eARBGenerator.SMU
            End With
        End Sub

#End Region

#Region " Public Properties "

        Public ReadOnly Property FileName() As String
            Get
                Return MyFileName
            End Get
        End Property

        Public Property Comment() As String
            Get
                Return MyComment
            End Get
            Set(ByVal Value As String)
                MyComment = Value

            End Set
        End Property

        Public Property Copyright() As String
            Get
                Return MyCopyright
            End Get
            Set(ByVal Value As String)
                MyCopyright = Value
            End Set
        End Property

        Public Property DateTime() As DateTime
            Get
                Return IntProps.DateTime
            End Get
            Set(ByVal Value As DateTime)
                IntProps.DateTime = Value
            End Set
        End Property

        Public Property Clock() As Double
            Get
                Return MyClock
            End Get
            Set(ByVal Value As Double)
                MyClock = Value
            End Set
        End Property

        Public Property TargetARB() As eARBGenerator
            Get
                Return MyTargetARB
            End Get
            Set(ByVal Value As eARBGenerator)
                MyTargetARB = Value
            End Set
        End Property

        Public Property IncludeWVLevelTags() As Boolean
            Get
                Return MyIncludeWVLevelTags
            End Get
            Set(ByVal Value As Boolean)
                MyIncludeWVLevelTags = Value
            End Set
        End Property

        Public Property MarkerList() As sMarkerControl()
            Get
                Return MyMarkerList
            End Get
            Set(ByVal Value As sMarkerControl())
                MyMarkerList = Value
            End Set
        End Property

        Public ReadOnly Property Samples() As Long
            Get
                Return MySamples
            End Get
        End Property

        Public ReadOnly Property RMSOffset() As Double
            Get
                Return MyRMSOffset
            End Get
        End Property

        Public ReadOnly Property PeakOffset() As Double
            Get
                Return MyPeakOffset
            End Get
        End Property

        Public ReadOnly Property WaveformStartPos() As Integer
            Get
                WaveformStartPos = IntProps.WaveformStartPos
            End Get
        End Property

        ''' <summary>
        ''' True when the waveform tag is WWAVEFORM, IWAVEFORM or UWAVEFORM rather than plain
        ''' WAVEFORM.
        ''' </summary>
        Public ReadOnly Property Crypted() As Boolean
            Get
                Return MyCrypted
            End Get
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Throws if the file is missing, clearing FileName first, or if no waveform tag is found;
        ''' otherwise it returns True. The text is decoded in 1000-character blocks only until
        ''' GetWVType sees a waveform tag, so the sample data is mostly not read here.
        ''' </summary>
        Public Function OpenWV(FileName As String) As Boolean
            If Not IO.File.Exists(FileName) Then
                MyFileName = String.Empty
                Throw New Exception("Waveform file <" & FileName & "> does not exist!")
            End If

            MyFileName = FileName
            Dim WVStream As New IO.StreamReader(FileName)

            Dim sHeader As New Text.StringBuilder
            Dim WVType As String = String.Empty
            Do
                Dim TempStream(1000) As Char
                Dim ReadCount As Integer = WVStream.ReadBlock(TempStream, 0, 1000)
                sHeader.Append(TempStream, 0, ReadCount)

            Loop Until GetWVType(sHeader, WVType) Or WVStream.EndOfStream

            ' The tag can end near a block boundary, so 20 more characters are appended to bring
            ' the colon and "#" that follow the length into the buffer.
            If Not WVStream.EndOfStream Then
                ' For measurement reasons (exception handling) additional reading till the WAVEFORM header is found!!
                Dim TempStream(20) As Char
                WVStream.ReadBlock(TempStream, 0, 20)
                sHeader.Append(TempStream)
            End If

            ' These are character indexes into text decoded by StreamReader, which uses UTF-8 by
            ' default. The data start below is turned into the byte offset that LoadWVData seeks to.
            IntProps.WaveformStartPos = sHeader.ToString.IndexOf("{" & WVType & "WAVEFORM")
            ' GetWVType can also stop at the end of the stream without finding a tag; that case
            ' lands here as -1.
            If IntProps.WaveformStartPos = -1 Then Throw New Exception("The file <" & FileName & "> is not a valid WV file (WAVEFORM tag not found)")

            MyCrypted = False
            If WVType.Length > 0 Then MyCrypted = True

            ' The WaveformStartPos property reads IntProps, so this search starts at the tag. The
            ' colon after the length digits ends the parsed header: "...{WAVEFORM-401" is kept,
            ' and ": #" is not.
            IntProps.WaveformStartPos = sHeader.ToString.IndexOf(":", WaveformStartPos)
            Dim HeaderString As String = sHeader.ToString.Substring(0, WaveformStartPos)


            ' Headers written by WriteWVHeader have no line breaks, so the one-line case splits on
            ' "}" instead. For example, "{TYPE: SMU-WV,0}{COMMENT: x}{WAVEFORM-401" gives "{TYPE:
            ' SMU-WV,0", "{COMMENT: x" and "{WAVEFORM-401".
            Dim HeaderLines() As String = HeaderString.Split(New Char() {Chr(10)})
            If HeaderLines.Length = 1 Then
                HeaderLines = sHeader.ToString.Substring(0, WaveformStartPos).Split(New Char() {"}"c})
            End If
            ' The samples start after the "#" that follows the colon (": #" for SMU, ": 0,#" for
            ' the other targets).
            IntProps.WaveformStartPos = WVStream.CurrentEncoding.GetByteCount(sHeader.ToString(0, sHeader.ToString.IndexOf("#", WaveformStartPos) + 1))

            ' The braces are stripped so that each line begins with its tag name for the
            ' StartsWith tests below.
            For q As Integer = 0 To HeaderLines.GetUpperBound(0)
                If HeaderLines(q).StartsWith("{") Then
                    HeaderLines(q) = HeaderLines(q).Substring(1, HeaderLines(q).Length - 1)
                End If

                If HeaderLines(q).EndsWith("}") Then
                    HeaderLines(q) = HeaderLines(q).Substring(0, HeaderLines(q).Length - 1)
                End If
            Next

            For Each Line As String In HeaderLines
                ' Each Substring offset is the tag length plus one, for the colon; the texts also
                ' skip the one space written after it.
                If Line.StartsWith("COMMENT") Then MyComment = Line.Substring(9)
                If Line.StartsWith("COPYRIGHT") Then MyCopyright = Line.Substring(11)
                If Line.StartsWith("DATE") Then
                    Try
                        ' DATE is written as "yyyy-MM-dd;HH-mm-ss" and parsed with that pattern. If
                        ' parsing fails, the current time is used.
                        If Not DateTime.TryParseExact(Line.Substring(5).Trim, "yyyy-MM-dd;HH-mm-ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, IntProps.DateTime) Then IntProps.DateTime = Now
                    Catch ex As Exception
                        IntProps.DateTime = Now
                    End Try
                End If
                ' Val skips the leading space and stops at the first non-numeric character, so
                ' "CLOCK: 10000000" gives 10000000.
                If Line.StartsWith("CLOCK") Then MyClock = Val(Line.Substring(6))

                If Line.StartsWith("SAMPLES") Then MySamples = Val(Line.Substring(8))

                ' The value is "rms,peak". If the second value is missing, PeakOffset keeps its
                ' previous value.
                If Line.StartsWith("LEVEL OFFS") Then
                    Dim ValueSplit() As String = Line.Substring(11).Split(","c)
                    MyRMSOffset = Val(ValueSplit(0))
                    If ValueSplit.Length > 1 Then MyPeakOffset = Val(ValueSplit(1))
                End If

                ' Fraction is the text after "WAVEFORM-". The count covers the data prefix plus
                ' four bytes per I/Q pair, so both 401 (prefix "#") and 403 (prefix "0,#") give (n
                ' - 1) \ 4 = 100 pairs.
                If Line.Contains("WAVEFORM") Then
                    Dim Fraction As String = Line.Substring(Line.IndexOf("WAVEFORM") + 9)

                    IntProps.IQPairCount = (CLng(Val(Fraction)) - 1) \ 4
                    If Line.Contains("WWAVEFORM") Or Line.Contains("UWAVEFORM") Then
                        MyCrypted = True
                    End If

                End If

            Next
            WVStream.Close()
            Return True
        End Function


        ''' <summary>
        ''' Reads interleaved little-endian Int16 I/Q pairs, optionally skipping IgnoreStart pairs
        ''' and keeping at most OnlyRead pairs. It returns the number of pairs read. With no pairs,
        ''' both arrays become Nothing and 0 is returned.
        ''' </summary>
        Public Function LoadWVData(ByRef I() As Int16, ByRef Q() As Int16, Optional ByVal IgnoreStart As Integer = -1, Optional ByVal OnlyRead As Integer = -1) As Integer
            Dim SampleCount As Integer

            Dim WVFileStream As IO.FileStream = IO.File.Open(MyFileName, IO.FileMode.Open, IO.FileAccess.Read)
            Dim WVStreamRead As New IO.BinaryReader(WVFileStream)

            ' The trailing "}" byte is excluded. Example: 100 pairs leave 401 bytes past the
            ' start, so MaxSize is 400 and ArrSize is 100. IgnoreStart 10 moves the seek 40 bytes
            ' further and leaves 90 pairs, and OnlyRead 50 then caps that at 50.
            Dim MaxSize As Long = WVFileStream.Length - WaveformStartPos - 1
            Dim SeekStart As Integer, ArrSize As Integer
            GetReadPara(MaxSize, 2, True, IgnoreStart, OnlyRead, SeekStart, ArrSize)
            SeekStart += WaveformStartPos
            SampleCount = ArrSize

            If ArrSize > 0 Then
                ReDim I(0 To ArrSize - 1)
                ReDim Q(0 To ArrSize - 1)

                WVStreamRead.BaseStream.Seek(SeekStart, IO.SeekOrigin.Begin)
                For Idx As Integer = 0 To I.GetUpperBound(0)
                    I(Idx) = WVStreamRead.ReadInt16
                    Q(Idx) = WVStreamRead.ReadInt16
                Next
            Else
                I = Nothing
                Q = Nothing
            End If
            WVStreamRead.Close()
            WVFileStream.Close()
            Return SampleCount
        End Function

        ''' <summary>
        ''' Passes zero levels, so the levels are computed from the data when IncludeWVLevelTags is
        ''' set.
        ''' </summary>
        Public Function SaveWV(FileName As String, ByRef I() As Double, ByRef Q() As Double) As Boolean
            Return SaveWV(FileName, I, Q, 0, 0)
        End Function

        Public Function SaveWV(FileName As String, ByRef I() As Double, ByRef Q() As Double, RMSValue As Double, PeakValue As Double) As Boolean
            Dim NewWVBW As New IO.BinaryWriter(IO.File.Open(FileName, IO.FileMode.Create))
            If RMSValue = 0 And IncludeWVLevelTags Then
                CalcIQParams(I, Q, RMSValue, PeakValue)
            End If
            WriteWVHeader(NewWVBW, RMSValue, PeakValue, I.Length)

            If TargetARB = cWV_IO.eARBGenerator.SMIQB60 Then
                For Idx As Integer = 0 To I.GetUpperBound(0)
                    WriteValue_SMIQFormat(NewWVBW, I(Idx))
                    WriteValue_SMIQFormat(NewWVBW, Q(Idx))
                Next
            Else
                For Idx As Integer = 0 To I.GetUpperBound(0)
                    WriteValue_SMUFormat(NewWVBW, I(Idx))
                    WriteValue_SMUFormat(NewWVBW, Q(Idx))
                Next
            End If

            WriteToStream(NewWVBW, "}")

            NewWVBW.Flush()
            NewWVBW.Close()
            Return True
        End Function

        ''' <summary>
        ''' Same layout as the Double overload; the Single samples are widened to Double by the
        ''' value writers.
        ''' </summary>
        Public Function SaveWV(FileName As String, ByRef I() As Single, ByRef Q() As Single, Optional ByVal RMSValue As Double = 0, Optional ByVal PeakValue As Double = 0) As Boolean
            Dim NewWVBW As New IO.BinaryWriter(IO.File.Open(FileName, IO.FileMode.Create))

            If RMSValue = 0 And IncludeWVLevelTags Then
                CalcIQParams(I, Q, RMSValue, PeakValue)
            End If
            WriteWVHeader(NewWVBW, RMSValue, PeakValue, I.Length)


            If TargetARB = cWV_IO.eARBGenerator.SMIQB60 Then
                For Idx As Integer = 0 To I.GetUpperBound(0)
                    WriteValue_SMIQFormat(NewWVBW, I(Idx))
                    WriteValue_SMIQFormat(NewWVBW, Q(Idx))
                Next
            Else
                For Idx As Integer = 0 To I.GetUpperBound(0)
                    WriteValue_SMUFormat(NewWVBW, I(Idx))
                    WriteValue_SMUFormat(NewWVBW, Q(Idx))
                Next
            End If

            WriteToStream(NewWVBW, "}")

            NewWVBW.Flush()
            NewWVBW.Close()
            Return True
        End Function

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Maps a value of about ±1 to offset binary as UInt16(Floor(32768 + Value * 32000 + 0.5)).
        ''' For example, 0.5 gives 48768, 1.0 gives 64768 and -1.0 gives 768. Values beyond about
        ''' ±1.024 leave the UInt16 range, and the conversion throws.
        ''' </summary>
        Private Sub WriteValue_SMIQFormat(ByRef WVStream As IO.BinaryWriter, Value As Double)
            'we have a double value with a dyn range of +/- 1
            'first we change the number to +/- 32000 around 32768, round it up and calc the normalization
            Dim ByteDat() As Byte = BitConverter.GetBytes(CType(System.Math.Floor(32768 + (Value * 32000) + 0.5), UInt16))
            ' On a little-endian machine ByteDat(0) is the low byte. The mask clears its bits 4
            ' and 5, so 0.001 (32800, low byte 32) is written as 32768.
            ByteDat(0) = ByteDat(0) And 207
            WVStream.Write(ByteDat)
        End Sub

        ''' <summary>
        ''' Floor(x + 0.5) rounds halves upward: 0.5 gives 16384, and -0.5 gives -16383. From about
        ''' 1.000015 upward, the result exceeds 32767 and the Int16 conversion throws.
        ''' </summary>
        Private Sub WriteValue_SMUFormat(ByRef WVStream As IO.BinaryWriter, Value As Double)
            Value = System.Math.Floor((Value * 32767) + 0.5)        'Math.Floor adjusts the value to away from zero for negativ numbers !
            WVStream.Write(CType(Value, Int16))
        End Sub


        ''' <summary>
        ''' Writes the tags back to back with no separators, which is why OpenWV falls back to
        ''' splitting on "}". Level offsets use two decimals, or "0.00" when level tags are off, and
        ''' they appear only for SMU.
        ''' </summary>
        Private Sub WriteWVHeader(ByRef WVStream As IO.BinaryWriter, RMSValue As Double, PeakValue As Double, IQLength As Integer)
            Dim RMSOffset As String, PeakOffset As String
            If Not IncludeWVLevelTags Then
                RMSOffset = "0.00"
                PeakOffset = "0.00"
            Else
                RMSOffset = VelreFen.BELLERIX.StringOp.StringToVal.FormatRegIndep(RMSValue, "0.00")
                PeakOffset = VelreFen.BELLERIX.StringOp.StringToVal.FormatRegIndep(PeakValue, "0.00")
            End If

            Dim WVTarget As String
            Select Case TargetARB
                Case eARBGenerator.SMIQB60
                    WVTarget = "WV"
                Case eARBGenerator.SMU
                    WVTarget = "SMU-WV"
                Case eARBGenerator.AMIQ
                    WVTarget = "WV"
                Case Else
                    WVTarget = "WV"
            End Select

            ' Writes "{TYPE: SMU-WV,0}" or "{TYPE: WV,0}"
            WriteToStream(WVStream, "{TYPE: " & WVTarget & ",0}")
            ' Writes "{COMMENT: dpsk_test}"
            WriteToStream(WVStream, "{COMMENT: " & Comment & "}")
            '{DATE: 2002-11-27;10-18-10}
            WriteToStream(WVStream, "{DATE: " & DateTime.ToString("yyyy-MM-dd;HH-mm-ss") & "}")
            ' Str always uses "." as the decimal separator, and Trim drops its leading sign space.
            ' For example, Clock 10000000 gives "{CLOCK: 10000000}".
            WriteToStream(WVStream, "{CLOCK: " & Str(Clock).Trim & "}")
            WriteToStream(WVStream, "{SAMPLES: " & Str(IQLength).Trim & "}")

            If TargetARB = eARBGenerator.SMU Then
                WriteToStream(WVStream, "{LEVEL OFFS: " & RMSOffset & "," & PeakOffset & "}")
                ' Here Writes "{MARKER_LIST... and the corresponding data
                WriteToStream(WVStream, CreateMarkerList(IQLength - 1))
            End If
            ' The count is 4 bytes per I/Q pair plus the prefix written after ": " ("#" is 1
            ' character, "0,#" is 3). For 100 pairs this gives 401 or 403, and OpenWV turns either
            ' back into 100.
            If TargetARB = eARBGenerator.SMU Then
                WriteToStream(WVStream, "{WAVEFORM-" & Str(IQLength * 4 + 1).Trim & ": #")
            Else
                WriteToStream(WVStream, "{WAVEFORM-" & Str(IQLength * 4 + 3).Trim & ": 0,#")
            End If
        End Sub


        ''' <summary>
        ''' Builds one "{MARKER LIST n: pos:level;...}" tag for each marker 1 to 4 that has entries,
        ''' and concatenates them. With no entries it returns a default list that is high from 0 to
        ''' 10, e.g. "{MARKER LIST 1: 0:1;10:0;999:0}" for LastIndex 999. If entries exist but none
        ''' has Index 1 to 4, it returns an empty string.
        ''' </summary>
        Private Function CreateMarkerList(LastIndex As Integer) As String
            CreateMarkerList = "{MARKER LIST 1: 0:1;" & (10).ToString.Trim & ":0;" & LastIndex.ToString.Trim & ":0}"
            Dim LastSplitChar As Boolean = False
            ' Check if there are no markers
            If IsNothing(MarkerList) Then Exit Function
            If MarkerList.Length = 0 Then Exit Function

            ' Markers are sorted ........
            Dim cPart As New List(Of String)
            For cMarkerIndex As Integer = 1 To 4

                Dim lResult As Integer = -1
                Dim lMarkerList As New List(Of String)
                Dim TempToSortList As New List(Of sMarkerControl)

                For lCount As Integer = 0 To MarkerList.GetUpperBound(0)
                    If MarkerList(lCount).Index = cMarkerIndex Then
                        TempToSortList.Add(MarkerList(lCount))
                    End If
                Next
                Dim ToCreate() As sMarkerControl = TempToSortList.ToArray

                If ToCreate.Length > 0 Then
                    For lCount As Integer = 0 To ToCreate.GetUpperBound(0)
                        ' lResult is the level written at 0 and at LastIndex. It is 1 when an
                        ' entry wraps (negative OnAt with positive OffAt); otherwise it is decided
                        ' after sorting, from whether the first entry starts at 0.
                        If ToCreate(lCount).OnAt < 0 And ToCreate(lCount).OffAt > 0 Then lResult = 1
                    Next
                    Dim cDiffMin As Integer = Integer.MaxValue
                    Dim IsCyclic As Boolean = False
                    Dim cDiff As Integer
                    Dim AntiBounce As Integer
                    For cCount As Integer = 0 To ToCreate.GetUpperBound(0)
                        cDiff = ToCreate(cCount).OffAt - ToCreate(cCount).OnAt
                        If cDiff < cDiffMin Then
                            cDiffMin = cDiff
                        End If
                        IsCyclic = True
                    Next


                    ' Negative positions are shifted by LastIndex - 1, so with LastIndex 999, OnAt
                    ' -50 becomes 948.
                    For X As Integer = 0 To ToCreate.GetUpperBound(0)
                        If ToCreate(X).OnAt < 0 Then ToCreate(X).OnAt += LastIndex - 1
                        If ToCreate(X).OffAt < 0 Then ToCreate(X).OffAt += LastIndex - 1
                        If ToCreate(X).OnAt > LastIndex Then ToCreate(X).OnAt = LastIndex
                        If ToCreate(X).OffAt > LastIndex Then ToCreate(X).OffAt = LastIndex
                    Next

                    ' Sorting is by OnAt only, and Array.Sort is not stable, so entries with equal
                    ' OnAt may end up in either order.
                    Array.Sort(ToCreate, New Comparison(Of sMarkerControl)(AddressOf sMarkerControlSorter))

                    If lResult = -1 Then
                        If ToCreate(0).OnAt = 0 Then
                            lResult = 1
                        Else
                            lResult = 0
                        End If
                    End If

                    ' Example with LastIndex 999 and entries (1,100,200) and (1,500,600): lResult
                    ' is 0, giving "0:0;100:1;200:0;500:1;600:0;999:0". A wrapped entry
                    ' (1,-50,100) instead gives "0:1;100:0;948:1;999:1".
                    If ToCreate(0).OnAt <> 0 And ToCreate(0).OffAt <> 0 Then
                        lMarkerList.Add("0:" & lResult.ToString.Trim)
                    End If
                    For cCount As Integer = 0 To ToCreate.GetUpperBound(0)
                        ' When OffAt comes before OnAt, the pair is written in position order,
                        ' with the low edge first.
                        If ToCreate(cCount).OffAt > ToCreate(cCount).OnAt Then
                            lMarkerList.Add(ToCreate(cCount).OnAt.ToString.Trim & ":1;" & ToCreate(cCount).OffAt.ToString.Trim & ":0")
                        Else
                            lMarkerList.Add(ToCreate(cCount).OffAt.ToString.Trim & ":0;" & ToCreate(cCount).OnAt.ToString.Trim & ":1")
                        End If
                    Next
                    If ToCreate(ToCreate.GetUpperBound(0)).OnAt <> LastIndex And ToCreate(ToCreate.GetUpperBound(0)).OffAt <> LastIndex Then
                        lMarkerList.Add(LastIndex.ToString.Trim & ":" & lResult.ToString.Trim)
                    End If

                    If IsCyclic Then
                        AntiBounce = cDiffMin \ 100
                        If AntiBounce < 10 Then AntiBounce = 10
                    Else
                        AntiBounce = 10
                    End If
                    cPart.Add("{MARKER LIST " & cMarkerIndex.ToString.Trim & ": " & Join(lMarkerList.ToArray, ";") & "}")
                End If
            Next
            CreateMarkerList = Join(cPart.ToArray, String.Empty)
        End Function

        Private Function sMarkerControlSorter(ByVal X As sMarkerControl, ByVal Y As sMarkerControl) As Integer
            Return X.OnAt.CompareTo(Y.OnAt)
        End Function

        Private Sub CalcIQParams(ByRef I() As Double, ByRef Q() As Double, ByRef RMS As Double, ByRef Peak As Double)
            Dim TempVal As Double = 0
            Peak = Double.MinValue
            For Idx As Integer = 0 To I.Length - 1
                TempVal = (I(Idx) * I(Idx)) + (Q(Idx) * Q(Idx))
                RMS += TempVal
                If TempVal > Peak Then Peak = TempVal
            Next
            RMS = (-20) * System.Math.Log(System.Math.Sqrt(RMS / I.Length), 10)
            Peak = (-20) * System.Math.Log(System.Math.Sqrt(Peak), 10)
        End Sub

        ''' <summary>
        ''' Same computation as the Double overload, for Single samples.
        ''' </summary>
        Private Sub CalcIQParams(ByRef I() As Single, ByRef Q() As Single, ByRef RMS As Double, ByRef Peak As Double)
            Dim TempVal As Double = 0
            Peak = Double.MinValue
            For Idx As Integer = 0 To I.Length - 1
                TempVal = (I(Idx) * I(Idx)) + (Q(Idx) * Q(Idx))
                RMS += TempVal
                If TempVal > Peak Then Peak = TempVal
            Next
            RMS = (-20) * System.Math.Log(System.Math.Sqrt(RMS / I.Length), 10)
            Peak = (-20) * System.Math.Log(System.Math.Sqrt(Peak), 10)
        End Sub


        ''' <summary>
        ''' Write(Char()) writes only the encoded characters, with no length prefix as Write(String)
        ''' would add, so the header stays plain text. BinaryWriter's default encoding is UTF-8.
        ''' </summary>
        Private Sub WriteToStream(ByRef Stream As IO.BinaryWriter, ByRef Text As String)
            Stream.Write(Text.ToCharArray)
        End Sub

        ''' <summary>
        ''' Turns a byte length into an element count and a start offset. One element is BytePerVal
        ''' bytes, doubled when IQMode is set. IgnoreStart is applied only when ArrSize exceeds it;
        ''' otherwise reading starts at 0. SecPartStart is set to SeekStart plus half of FileSize.
        ''' </summary>
        Private Sub GetReadPara(FileSize As Long, BytePerVal As Short, IQMode As Boolean, IgnoreStart As Integer, OnlyRead As Integer, ByRef SeekStart As Integer, ByRef ArrSize As Integer, Optional ByRef SecPartStart As Integer = -1)
            Dim BytesPerVal As Integer
            If IQMode Then BytesPerVal = 2 Else BytesPerVal = 1
            ArrSize = FileSize \ (BytesPerVal * BytePerVal)
            SeekStart = 0
            If IgnoreStart <> -1 AndAlso ArrSize > IgnoreStart Then
                ArrSize = ArrSize - IgnoreStart
                SeekStart = SeekStart + BytesPerVal * IgnoreStart * BytePerVal
            End If

            SecPartStart = CInt(SeekStart + FileSize \ 2)

            If OnlyRead <> -1 AndAlso ArrSize > OnlyRead Then ArrSize = OnlyRead

        End Sub

        ''' <summary>
        ''' Checks for "{WAVEFORM-", "{WWAVEFORM-" and then "{IWAVEFORM-", setting WVType to "", "W"
        ''' or "I" for the first one found. OpenWV builds its tag search from WVType and marks the
        ''' file crypted when WVType is not empty.
        ''' </summary>
        Private Function GetWVType(ByRef Header As Text.StringBuilder, ByRef WVType As String) As Boolean
            Dim mHeader As String = Header.ToString
            If mHeader.Contains("{WAVEFORM-") Then
                WVType = ""
                Return True
            End If
            If mHeader.Contains("{WWAVEFORM-") Then
                WVType = "W"
                Return True
            End If
            If mHeader.Contains("{IWAVEFORM-") Then
                WVType = "I"
                Return True
            End If
            mHeader = Nothing
            WVType = String.Empty
            Return False
        End Function

#End Region

    End Class


End Namespace
