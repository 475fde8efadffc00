Namespace FileIO
Public Class cIBNFormat
    Public Structure sIBNHeader
        Public Samples As UInt32
        Public SymbolRate As Double
        Public OSRate As Int32
        Public Symbols As UInt32
        Public SampleRate As Double
        Public ScrambleFlag As UInt32
        Public IQPeak, IPeak, QPeak As Single
        Public IQPeakPos, IPeakPos, QPeakPos As UInt32
    End Structure

    Public Shared Function LoadIBNFile(ByVal FileName As String, ByRef I() As Single, ByRef Q() As Single, ByRef Info As sIBNHeader) As Int32
        Dim s As System.IO.FileStream
        Dim ort As System.IO.BinaryReader
        s = System.IO.File.Open(FileName, IO.FileMode.Open, IO.FileAccess.Read)
        ort = New System.IO.BinaryReader(s)

        Dim HdSize As Int32
        Dim FileSize As Int32 = FileLen(FileName)
        HdSize = ort.ReadInt32
        FileSize -= 4

        'FileSize  
        Info.Samples = ort.ReadUInt32
        FileSize -= 4
        HdSize -= 4

        'IBN
        ort.ReadInt32()
        FileSize -= 4
        HdSize -= 4

        Info.SymbolRate = ort.ReadDouble
        FileSize -= 8
        HdSize -= 8

        Info.OSRate = ort.ReadUInt32
        FileSize -= 4
        HdSize -= 4

        Info.Symbols = ort.ReadUInt32
        FileSize -= 4
        HdSize -= 4

        Info.SampleRate = ort.ReadDouble
        FileSize -= 8
        HdSize -= 8
        'ScrambleFlag
        Info.ScrambleFlag = ort.ReadUInt32

        FileSize -= 4
        HdSize -= 4

        ' At this point HdSize is the header length minus the 36 bytes read after the length
        ' field, so the loop skips the header length minus 40 bytes. That is no bytes for a
        ' 40-byte header and the 24 peak bytes for a 64-byte one, so the peaks are never loaded
        ' into Info.
        For n As Int32 = 1 To HdSize - 4
            ort.ReadByte()
            FileSize -= 1
        Next
        ' The remaining bytes are split into I/Q pairs. For example, an 864-byte file with a
        ' 64-byte header gives 864-40-24=800, and 800\8=100 samples per channel.
        FileSize = FileSize \ 8  'Zwei  Float á 4 Byte

        ' The sample count comes from the file size, not the Samples header field. A result of
        ' zero leaves both arrays Nothing and returns 0.
        If FileSize > 0 Then
            ReDim I(FileSize - 1)
            ReDim Q(FileSize - 1)
            For n As Int32 = 0 To I.GetUpperBound(0)
                I(n) = ort.ReadSingle
            Next
            For n As Int32 = 0 To Q.GetUpperBound(0)
                Q(n) = ort.ReadSingle
            Next
        Else
            I = Nothing
            Q = Nothing
        End If
        ort.Close()
        s.Close()
        Return FileSize
    End Function

    Public Shared Sub SaveIBNFile(ByVal FileName As String, ByRef I() As Single, ByRef Q() As Single, ByRef Info As sIBNHeader, ByVal UseExtendedHeader As Boolean, ByVal FillInfoHeader As Boolean, ByVal CalcExtendedHeader As Boolean)
        Dim s As System.IO.FileStream
        Dim ort As System.IO.BinaryWriter
        Dim HdLen As UInt32
        ' CreateNew throws if the file already exists, so nothing is ever overwritten.
        s = System.IO.File.Open(FileName, IO.FileMode.CreateNew, IO.FileAccess.Write)
        ort = New System.IO.BinaryWriter(s)

        Dim FileSize As Int32 = FileLen(FileName)
        If FillInfoHeader Then
            Info.ScrambleFlag = 0
            Info.Samples = I.Length
            If Info.OSRate = 0 Then Info.OSRate = 1
            ' An OSRate of 0 is treated as 1 before both divisions. Symbols is converted to UInt32
            ' with rounding, e.g. 1001 samples with OSRate 4 gives 250.25, stored as 250.
            Info.Symbols = Info.Samples / Info.OSRate
            Info.SymbolRate = Info.SampleRate / Info.OSRate
        End If
        Dim Peak As Single
        Dim MaxPos As Int32
        If CalcExtendedHeader Then
            'Calculate ExtendedHeader
            Peak = VelreFen.BELLERIX.Math.ArrayMath.Max(I, MaxPos)
            Info.IPeak = Peak
            Info.IPeakPos = MaxPos
            Peak = VelreFen.BELLERIX.Math.ArrayMath.Max(Q, MaxPos)
            Info.QPeak = Peak
            Info.QPeakPos = MaxPos
            Peak = VelreFen.BELLERIX.Math.ArrayMath.MaxAmp(I, Q, MaxPos)
            Info.IQPeak = Peak
            Info.IQPeakPos = MaxPos
        End If
        'HdLen (Extendet Head and Ibn) = 40Byte
        'HdLen (no Extendet Head and Ibn)= 16Byte
        'HdLen (Extendet MetaInfo) = 24Byte
        HdLen = IIf(UseExtendedHeader = False, 40, 64)
        ' The written length, 40 or 64, matches the bytes that follow, and the loader relies on it
        ' to skip the extra fields.
        ort.Write(HdLen)
        'FileSize
        ort.Write(Info.Samples)
        'IBN code
        ort.Write(New Byte() {&H52, &H26, &H53, 0})
        ort.Write(Info.SymbolRate)
        ' Written as unsigned to match the loader's ReadUInt32.
        ort.Write(CUInt(Info.OSRate))
        ort.Write(Info.Symbols)
        ort.Write(Info.SampleRate)
        ort.Write(Info.ScrambleFlag)
        ' Without CalcExtendedHeader, the peak fields are written as the caller left them in Info.
        If UseExtendedHeader Then
            ort.Write(Info.IQPeak)
            ort.Write(Info.IPeak)
            ort.Write(Info.QPeak)
            ort.Write(Info.IQPeakPos)
            ort.Write(Info.IPeakPos)
            ort.Write(Info.QPeakPos)
        End If

        For n As Int32 = 0 To I.GetUpperBound(0)
            ort.Write(I(n))
        Next
        For n As Int32 = 0 To Q.GetUpperBound(0)
            ort.Write(Q(n))
        Next
        ort.Close()
        s.Close()
    End Sub

End Class
End Namespace
