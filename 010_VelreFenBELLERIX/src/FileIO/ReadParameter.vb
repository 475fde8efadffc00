' Works out where reading of a sample file starts and how many values to read, in bytes for binary
' files and in values for ASCII files. Both methods take the same steps in order: start from the
' full count, skip leading values, set the second-half start, then cap the count. A value of -1
' turns skipping or capping off.
Namespace FileIO
Public Class ReadParameter


    '''<param name="FileSize">Length of the File</param>
    Public Shared Sub GetReadParam_Binary(ByVal FileSize As Long, ByVal BytePerVal As Int16, ByVal IQMode As Boolean, ByVal IgnoreStart As Int32, ByVal OnlyRead As Int32, ByRef SeekStart As Int32, ByRef ArrSize As Int32, Optional ByRef SecPartStart As Int32 = -1)
        Dim UnitPerSample As Int32
        If IQMode Then
            UnitPerSample = 2
        Else
            UnitPerSample = 1
        End If

        ' Integer division drops trailing bytes, e.g. FileSize 1000, BytePerVal 2, IQ gives 1000 \
        ' 4 = 250 samples.
        ArrSize = FileSize \ (UnitPerSample * BytePerVal)
        SeekStart = 0

        'Ignore the First Values
        If Not IgnoreStart = -1 AndAlso Not ArrSize <= IgnoreStart Then
            ' The skip applies only when fewer values are skipped than exist, e.g. IgnoreStart 10
            ' gives ArrSize 240 and SeekStart 10*2*2 = 40 bytes.
            ArrSize = ArrSize - IgnoreStart
            SeekStart = SeekStart + UnitPerSample * IgnoreStart * BytePerVal
        End If

        'Jump to Second Part of the File in Tracesplit Format
        SecPartStart = SeekStart + FileSize \ 2

        ' The cap comes after SecPartStart is set, so OnlyRead never moves it: 40 + 1000 \ 2 =
        ' 540.
        If Not OnlyRead = -1 AndAlso Not ArrSize <= OnlyRead Then
            ArrSize = OnlyRead
        End If

    End Sub

    Public Shared Sub GetReadParam_ASCII(ByVal IQValues As Int32, ByVal FormatDescription As cFormatDescription, ByRef SeekStart As Int32, ByRef ValuesToRead As Int32, Optional ByRef SecPartStart As Int32 = -1)

        ValuesToRead = IQValues

        SeekStart = 0

        'Ignore the First Values
        If Not FormatDescription.IgnoreStart = -1 AndAlso ValuesToRead > FormatDescription.IgnoreStart Then
            ValuesToRead = ValuesToRead - FormatDescription.IgnoreStart
            ' Here SeekStart counts values, not bytes.
            SeekStart = SeekStart + FormatDescription.IgnoreStart
        End If

        'Jump to Second Part of the File in Tracesplit Format
        SecPartStart = SeekStart + IQValues \ 2

        If Not FormatDescription.ValuesToRead = -1 AndAlso ValuesToRead > FormatDescription.ValuesToRead Then
            ValuesToRead = FormatDescription.ValuesToRead
        End If
    End Sub

End Class
End Namespace
