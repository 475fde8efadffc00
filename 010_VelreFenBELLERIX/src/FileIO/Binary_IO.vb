Imports System.IO
Imports System.Text
Imports VelreFen.BELLERIX.Converter

Namespace FileIO
''' <summary>
''' Only Shared members are declared, so the class is used without an instance. The public entry
''' points are the LoadBinaryData overloads, LoadBinaryDataAsDouble and the SaveBinaryData
''' overloads; the ReverseByteOrder, ReadValueFromStream and ReadVectorFromStream overloads are
''' private helpers.
''' </summary>
Public Class Binary_IO

    'Belegung der einzelnen Funktionen folgen:
    'LoadBinaryData(Vector) : seit Version 2.0
    'LoadBinaryData(Vector,ndacarray) : seit Version 4.0.5
    'LoadBinaryData x,y,z,I,Q : seit Version 7.10

#Region "Laden Binaerer Daten:"
    ''' <summary>Laden einer binären Datei abhängig von Formatbeschreibung (IQaufgelöst) </summary>
    ''' <param name="FormatDescription">In der Formatbeschreibung können folgende Parameter beeinflusst werden.
    ''' FileName, IgnoreStart, ValuesToRead, ByteOrder, BitOrderInByte, BinaryDataType, IQDataOrder
    ''' </param>
    ''' <param name="I">I-Inphase Daten</param>
    ''' <param name="Q">Q-Quadratur Daten</param>
    ''' <returns>Es werden die Anzahl der geladenen Elemente zurückgegeben: IQ-Wertepaar = 1</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FormatDescription As cFormatDescription, ByRef I() As Single, ByRef Q() As Single) As Integer

        ' Bytes per stored word, set from BinaryDataType just below. A data type outside the
        ' listed cases leaves the Int16 at its default 0, and that 0 is what GetReadParam_Binary
        ' then receives as the word width.
        Dim WordWidth As Int16
        ' StartPos, StopPos and ElementCount are all filled by GetReadParam_Binary. From there on
        ' StartPos is used as the byte offset of the first read, StopPos as the number of IQ pairs
        ' to load, and in the two block layouts ElementCount as the absolute byte offset of the
        ' second block.
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer

        ' There is one scratch variable per stored type. The ReadValueFromStream overload is
        ' chosen at compile time from the type of the variable passed ByRef, so every case must
        ' pass the variable whose type matches its word width, or the reader advances by the wrong
        ' number of bytes.
        Dim ByteValue As Byte
        Dim ShortValue As Int16
        Dim UShortValue As UInt16
        Dim IntegerValue As Integer
        Dim UIntegerValue As UInt32
        Dim Int64Value As Int64
        Dim UInt64Value As UInt64
        Dim SingleValue As Single
        Dim DoubleValue As Double

        Dim BinReader As BinaryReader
        ' ConvertFormat turns each integer word into a sample value. The floating-point cases
        ' below assign the read value directly and do not use it.
        Dim CF_Converter As New ConvertFormat

        ' The converter is given the whole format description before any conversion call, so its
        ' ToSingle results can depend on any setting in that description.
        CF_Converter.FormatDescription = FormatDescription

        ' Signed and unsigned types of one size share a width. The width alone locates data in the
        ' file; the exact type chosen later selects the reader overload and the converter
        ' overload.
        Select Case FormatDescription.BinaryDataType
            Case eBinaryDataType.Fixed_8Bit_UnSigned : WordWidth = 1
            Case eBinaryDataType.Fixed_16Bit_Signed, eBinaryDataType.Fixed_16Bit_UnSigned : WordWidth = 2
            Case eBinaryDataType.Fixed_32Bit_Signed, eBinaryDataType.Fixed_32Bit_UnSigned : WordWidth = 4
            Case eBinaryDataType.Fixed_64Bit_Signed, eBinaryDataType.Fixed_64Bit_UnSigned : WordWidth = 8
            ' The float types map to the same widths as the 32- and 64-bit integers: 4 and 8
            ' bytes.
            Case eBinaryDataType.Float_32Bit : WordWidth = 4
            Case eBinaryDataType.Float_64Bit : WordWidth = 8
        End Select


        Dim FStream As FileStream = File.Open(FormatDescription.FileName, FileMode.Open, FileAccess.Read)
        ' The reader wraps FStream; seeks below go through BinReader.BaseStream, which is this
        ' same FileStream, so the reader and the stream never disagree on position.
        BinReader = New BinaryReader(FStream)
        ' True is passed on the IQ loaders, while the single-type vector loaders pass False.
        ' IgnoreStart and ValuesToRead are handed on unchanged, so their units and any default
        ' meaning are defined by GetReadParam_Binary. For the two block layouts the single-line If
        ' that follows applies both statements: StartPos is halved and the halved value is
        ' subtracted from ElementCount; for example StartPos 8 with ElementCount 100 becomes 4 and
        ' 96.
        ReadParameter.GetReadParam_Binary(FStream.Length, WordWidth, True, FormatDescription.IgnoreStart, FormatDescription.ValuesToRead, StartPos, StopPos, ElementCount)
        ' Block orders skip IgnoreStart words in each block: I at IgnoreStart*W, Q at FileSize\2 + IgnoreStart*W.
        If FormatDescription.IQDataOrder = eIQDataOrder.DataOrderIIIQQQ OrElse FormatDescription.IQDataOrder = eIQDataOrder.DataOrderQQQIII Then StartPos \= 2 : ElementCount -= StartPos

        ' The result is StopPos exactly as GetReadParam_Binary produced it, counted in IQ pairs. A
        ' zero or negative value is still returned even though nothing is read.
        LoadBinaryData = StopPos
        If StopPos > 0 Then

            ReDim I(StopPos - 1)
            ' Q is sized exactly like I, which lets the Q loops in the block layouts use either
            ' array's upper bound.
            ReDim Q(StopPos - 1)
            ' Every layout starts at StartPos. For the block layouts this is the start of the
            ' first block only; the second block is reached by a later absolute seek.
            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)

            ' Cnt indexes the output arrays only; the file position advances by itself with each
            ' read.
            Dim Cnt As Integer

            Select Case FormatDescription.IQDataOrder
                Case eIQDataOrder.DataOrderIQIQIQ

                    Select Case FormatDescription.BinaryDataType
                        ' The 8-bit type is unsigned only; there is no signed 8-bit case, here or
                        ' in WordWidth above.
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ' A one-byte word has no byte order, and the Byte overload of
                                ' ReadValueFromStream gives the same byte whether or not
                                ' MotorolaOrder is set.
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToSingle(ByteValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToSingle(ByteValue)
                            Next

                        ' Each integer case reads into its own typed scratch variable and converts
                        ' it through CF_Converter, so the numeric mapping from stored integer to
                        ' sample value is defined entirely by ConvertFormat and the description it
                        ' was given.
                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToSingle(ShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(ShortValue)
                            Next

                        ' Unsigned 16-bit words go through the UInt16 overloads, so values above
                        ' 32767 reach the converter as unsigned values.
                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToSingle(UShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(IntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(IntegerValue)
                            Next

                        ' Unsigned 32-bit words are read as UInt32; the converter's UInt32
                        ' overload, not the Integer one, is called.
                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                            Next

                        ' The 64-bit cases advance the reader by 8 bytes per read, 16 bytes per IQ
                        ' pair.
                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToSingle(Int64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToSingle(Int64Value)
                            Next

                        ' Unsigned 64-bit words use the UInt64 reader and converter overloads.
                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToSingle(UInt64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToSingle(UInt64Value)
                            Next

                        ' Stored floats are assigned unchanged, without CF_Converter, so no
                        ' mapping from the format description is applied to floating-point files
                        ' on this path.
                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                            Next

                        ' The Double read for each sample is narrowed to Single on assignment into
                        ' the Single arrays, so precision beyond Single is lost in this overload;
                        ' the Double overload below keeps it.
                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                            Next

                    End Select
                ' Interleaved with Q first: the same two reads per pair, but the first word of
                ' each pair goes to Q(Cnt) and the second to I(Cnt).
                Case eIQDataOrder.DataOrderQIQIQI

                    ' Same data-type cases as the I-first layout; only the assignment targets of
                    ' the two reads are exchanged.
                    Select Case FormatDescription.BinaryDataType
                        ' For bytes as for wider words, the first byte of a pair is the Q sample.
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToSingle(ByteValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToSingle(ByteValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(ShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToSingle(ShortValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(UShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToSingle(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(IntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(IntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToSingle(Int64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToSingle(Int64Value)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToSingle(UInt64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToSingle(UInt64Value)
                            Next

                        ' As in the I-first layout, float words bypass the converter.
                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                            Next

                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                            Next

                    End Select

                Case eIQDataOrder.DataOrderIIIQQQ

                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToSingle(ByteValue)
                            Next
                            ' Absolute seek from the file start. At this point ElementCount serves
                            ' as a byte position, not a count; the adjustment after
                            ' GetReadParam_Binary is the only change made to it on this path.
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            ' Q was allocated with the same length as I, so the Q block also spans
                            ' StopPos words.
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToSingle(ByteValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToSingle(ShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(ShortValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToSingle(UShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(IntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(IntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToSingle(Int64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToSingle(Int64Value)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToSingle(UInt64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToSingle(UInt64Value)
                            Next

                        ' Float block layout: no converter on either block, the same as in the
                        ' interleaved float cases.
                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                            Next

                        ' The Double values of both blocks are narrowed into the Single arrays.
                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                            Next

                    End Select

                ' Block layout, Q block first: the first block fills Q and, after the same seek to
                ' ElementCount, the second block fills I.
                Case eIQDataOrder.DataOrderQQQIII

                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToSingle(ByteValue)
                            Next
                            ' The seek target is the same ElementCount offset as in the I-first
                            ' block layout; only the assignment of the blocks differs.
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            ' The second block goes into I, mirroring the I-first layout.
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToSingle(ByteValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(ShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToSingle(ShortValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToSingle(UShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToSingle(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(IntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(IntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToSingle(UIntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToSingle(Int64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToSingle(Int64Value)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToSingle(UInt64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToSingle(UInt64Value)
                            Next

                        ' Float words of both blocks are stored without conversion.
                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                            Next

                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                            Next

                    End Select

            End Select

        Else
            ' With no readable pairs, both outputs become Nothing rather than empty arrays, and
            ' the non-positive StopPos already assigned as the result is returned.
            I = Nothing
            Q = Nothing
        End If


        ' The reader and the stream are closed on the normal path only, after all reading is done;
        ' the reader is closed before the FileStream it wraps.
        BinReader.Close()
        FStream.Close()

    End Function

    ''' <summary>Laden einer binären Datei abhängig von Formatbeschreibung (IQaufgelöst) </summary>
    ''' <param name="FormatDescription">In der Formatbeschreibung können folgende Parameter beeinflusst werden.
    ''' FileName, IgnoreStart, ValuesToRead, ByteOrder, BitOrderInByte, BinaryDataType, IQDataOrder
    ''' </param>
    ''' <param name="I">I-Inphase Daten</param>
    ''' <param name="Q">Q-Quadratur Daten</param>
    ''' <returns>Es werden die Anzahl der geladenen Elemente zurückgegeben: IQ-Wertepaar = 1</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FormatDescription As cFormatDescription, ByRef I() As Double, ByRef Q() As Double) As Integer

        Dim WordWidth As Int16
        Dim StartPos As Integer
        Dim StopPos As Integer
        ' As in the Single overload, ElementCount is used as the byte offset of the second block
        ' in the block layouts.
        Dim ElementCount As Integer

        Dim ByteValue As Byte
        Dim ShortValue As Int16
        Dim UShortValue As UInt16
        Dim IntegerValue As Integer
        Dim UIntegerValue As UInt32
        Dim Int64Value As Int64
        Dim UInt64Value As UInt64
        Dim SingleValue As Single
        Dim DoubleValue As Double

        Dim BinReader As BinaryReader
        Dim CF_Converter As New ConvertFormat

        CF_Converter.FormatDescription = FormatDescription

        ' Same width table as the Single overload: 1, 2, 4 or 8 bytes per word.
        Select Case FormatDescription.BinaryDataType
            Case eBinaryDataType.Fixed_8Bit_UnSigned : WordWidth = 1
            Case eBinaryDataType.Fixed_16Bit_Signed, eBinaryDataType.Fixed_16Bit_UnSigned : WordWidth = 2
            Case eBinaryDataType.Fixed_32Bit_Signed, eBinaryDataType.Fixed_32Bit_UnSigned : WordWidth = 4
            Case eBinaryDataType.Fixed_64Bit_Signed, eBinaryDataType.Fixed_64Bit_UnSigned : WordWidth = 8
            Case eBinaryDataType.Float_32Bit : WordWidth = 4
            Case eBinaryDataType.Float_64Bit : WordWidth = 8
        End Select


        Dim FStream As FileStream = File.Open(FormatDescription.FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)
        ' True is passed here as in the Single overload, and the halving that follows turns
        ' ElementCount into the Q block offset for the block layouts; for example StartPos 8 and
        ' ElementCount 100 become 4 and 96.
        ReadParameter.GetReadParam_Binary(FStream.Length, WordWidth, True, FormatDescription.IgnoreStart, FormatDescription.ValuesToRead, StartPos, StopPos, ElementCount)
        ' Block orders skip IgnoreStart words in each block: I at IgnoreStart*W, Q at FileSize\2 + IgnoreStart*W.
        If FormatDescription.IQDataOrder = eIQDataOrder.DataOrderIIIQQQ OrElse FormatDescription.IQDataOrder = eIQDataOrder.DataOrderQQQIII Then StartPos \= 2 : ElementCount -= StartPos

        ' The returned count and the array lengths agree: StopPos pairs, or Nothing arrays when
        ' StopPos is not positive.
        LoadBinaryData = StopPos
        ' The positive-count check guards the ReDim, because ReDim I(StopPos - 1) with StopPos 0
        ' would give an empty array rather than Nothing.
        If StopPos > 0 Then

            ' Both outputs get StopPos elements; any array the caller passed in is replaced.
            ReDim I(StopPos - 1)
            ReDim Q(StopPos - 1)
            ' All four layouts start reading at StartPos.
            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)

            Dim Cnt As Integer

            ' Layout first, then type, as in the Single overload; an unlisted layout leaves both
            ' arrays at zero.
            Select Case FormatDescription.IQDataOrder
                Case eIQDataOrder.DataOrderIQIQIQ

                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            ' An 8-bit word reads the same in both byte orders.
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToDouble(ByteValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToDouble(ByteValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToDouble(ShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(ShortValue)
                            Next

                        ' Unsigned 16-bit words use the UInt16 reader and converter overloads.
                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToDouble(UShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(IntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(IntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToDouble(Int64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToDouble(Int64Value)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToDouble(UInt64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToDouble(UInt64Value)
                            Next

                        ' 32-bit floats widen exactly into the Double arrays; no converter call is
                        ' made.
                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                            Next

                        ' Float_64 words pass straight into the Double arrays, so this overload
                        ' keeps the full precision that the Single overload narrows away.
                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                            Next

                    End Select
                ' Q-first interleave: within each pair the first word goes to Q and the second to
                ' I.
                Case eIQDataOrder.DataOrderQIQIQI

                    ' Same type cases as the I-first layout, with the read targets exchanged.
                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToDouble(ByteValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToDouble(ByteValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(ShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToDouble(ShortValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(UShortValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToDouble(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(IntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(IntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToDouble(Int64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToDouble(Int64Value)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToDouble(UInt64Value)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToDouble(UInt64Value)
                            Next

                        ' 32-bit floats bypass the converter here as well.
                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                            Next

                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                            Next

                    End Select

                Case eIQDataOrder.DataOrderIIIQQQ

                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            ' The first block is StopPos words starting at StartPos.
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToDouble(ByteValue)
                            Next
                            ' Absolute seek to the Q block; ElementCount holds a byte offset at
                            ' this point.
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToDouble(ByteValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToDouble(ShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(ShortValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToDouble(UShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(IntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(IntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToDouble(Int64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToDouble(Int64Value)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToDouble(UInt64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToDouble(UInt64Value)
                            Next

                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                            Next

                        ' Doubles in both blocks are copied unconverted and at full precision.
                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                            Next

                    End Select

                Case eIQDataOrder.DataOrderQQQIII

                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                Q(Cnt) = CF_Converter.ToDouble(ByteValue)
                            Next
                            ' Same seek target as the I-first block layout; only which array each
                            ' block fills differs.
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            ' The second block fills I.
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ByteValue)
                                I(Cnt) = CF_Converter.ToDouble(ByteValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(ShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, ShortValue)
                                I(Cnt) = CF_Converter.ToDouble(ShortValue)
                            Next

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                Q(Cnt) = CF_Converter.ToDouble(UShortValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UShortValue)
                                I(Cnt) = CF_Converter.ToDouble(UShortValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(IntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, IntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(IntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                Q(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UIntegerValue)
                                I(Cnt) = CF_Converter.ToDouble(UIntegerValue)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                Q(Cnt) = CF_Converter.ToDouble(Int64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, Int64Value)
                                I(Cnt) = CF_Converter.ToDouble(Int64Value)
                            Next

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                Q(Cnt) = CF_Converter.ToDouble(UInt64Value)
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, UInt64Value)
                                I(Cnt) = CF_Converter.ToDouble(UInt64Value)
                            Next

                        Case eBinaryDataType.Float_32Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                Q(Cnt) = SingleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, SingleValue)
                                I(Cnt) = SingleValue
                            Next

                        Case eBinaryDataType.Float_64Bit
                            For Cnt = 0 To I.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                Q(Cnt) = DoubleValue
                            Next
                            BinReader.BaseStream.Seek(ElementCount, SeekOrigin.Begin)
                            For Cnt = 0 To Q.GetUpperBound(0)
                                ReadValueFromStream(BinReader, FormatDescription.ByteOrder, DoubleValue)
                                I(Cnt) = DoubleValue
                            Next

                    End Select

            End Select

        Else
            ' With no readable pairs the outputs become Nothing and the non-positive count is
            ' returned.
            I = Nothing
            Q = Nothing
        End If


        ' The reader closes first, then the stream; neither is closed if an exception occurs
        ' earlier.
        BinReader.Close()
        FStream.Close()

    End Function
    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAA zu 0xAA</summary>
    ''' <param name="Value">Byte zum Vertauschen</param>
    ''' <returns>umgesetztes Byte</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As Byte) As Byte
        ' A single byte has no byte order to change, so the value is returned as it is; the
        ' overload lets the Byte read and write paths call ReverseByteOrder the same way the wider
        ' types do.
        Return Value
    End Function
    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAA55 zu 0x55AA</summary>
    ''' <param name="Value">Word zum Vertauschen</param>
    ''' <returns>umgesetztes Word</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As Short) As Short

        ' Bytes holds the split value; its two elements are rearranged by Generics.Swap before
        ' being put back together.
        Dim Bytes() As Byte
        Dim WorkValue As Short

        ' BitConverter.GetBytes gives the bytes in the host's own byte order, and the value is
        ' later rebuilt with BitConverter in that same order.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' Rebuilding with the same host-order BitConverter that split the value means any change
        ' to the value comes from Generics.Swap alone. The return value of Swap is not used, so
        ' its effect on the Bytes array is what matters.
        WorkValue = BitConverter.ToInt16(Bytes, 0)
        Return WorkValue
    End Function
    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAA55 zu 0x55AA</summary>
    ''' <param name="Value">Word zum Vertauschen</param>
    ''' <returns>umgesetztes Word</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As UInt16) As UInt16

        ' Unsigned counterpart of the Short overload: split into host-order bytes, rearranged by
        ' Generics.Swap, rebuilt with ToUInt16.
        Dim Bytes() As Byte
        Dim WorkValue As UInt16

        ' Two bytes, the same as for Short; the sign does not affect the byte layout.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' The bytes are rebuilt as UInt16, so the result remains unsigned.
        WorkValue = BitConverter.ToUInt16(Bytes, 0)
        Return WorkValue
    End Function

    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAAFF0055 zu 0x55AAAAFF</summary>
    ''' <param name="Value">Integer-Value zum Vertauschen</param>
    ''' <returns>umgesetztes Integer-Value</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As Integer) As Integer

        ' Four-byte version of the same pattern. A file written with a non-Intel order goes
        ' through this once in SaveBinaryData and, when loaded with MotorolaOrder, through it once
        ' more in ReadValueFromStream.
        Dim Bytes() As Byte
        Dim WorkValue As Integer

        ' GetBytes of an Integer gives four bytes in host order.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' ToInt32 rebuilds from index 0 over all four rearranged bytes.
        WorkValue = BitConverter.ToInt32(Bytes, 0)
        Return WorkValue
    End Function

    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAAFF0055 zu 0x55AAAAFF</summary>
    ''' <param name="Value">UInteger-Value zum Vertauschen</param>
    ''' <returns>umgesetztes UInteger-Value</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As UInt32) As UInt32

        ' Unsigned 32-bit version; used by both the reader and the writers for
        ' Fixed_32Bit_UnSigned.
        Dim Bytes() As Byte
        Dim WorkValue As UInt32

        ' Four bytes in host order, as for Integer.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' Reassembled as UInt32, so no sign extension can occur.
        WorkValue = BitConverter.ToUInt32(Bytes, 0)
        Return WorkValue
    End Function
    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAAFF00551122BBEE zu 0xEE BB 22 11 55 00 FF AA</summary>
    ''' <param name="Value">Long-Value zum Vertauschen</param>
    ''' <returns>umgesetztes Long-Value</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As Long) As Long

        ' Eight-byte version used for Fixed_64Bit_Signed on both reading and writing.
        Dim Bytes() As Byte
        Dim WorkValue As Long

        ' GetBytes of a Long gives eight bytes in host order.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' ToInt64 reads all eight rearranged bytes from index 0.
        WorkValue = BitConverter.ToInt64(Bytes, 0)
        Return WorkValue
    End Function

    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAAFF00551122BBEE zu 0xEE BB 22 11 55 00 FF AA</summary>
    ''' <param name="Value">ULong-Value zum Vertauschen</param>
    ''' <returns>umgesetztes ULong-Value</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As UInt64) As UInt64

        ' Unsigned 64-bit version; eight bytes like Long.
        Dim Bytes() As Byte
        Dim WorkValue As UInt64

        ' Host-order split of the UInt64 value.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' Rebuilt as UInt64 from the rearranged bytes.
        WorkValue = BitConverter.ToUInt64(Bytes, 0)
        Return WorkValue
    End Function

    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAAFF0055 zu 0x55AAAAFF</summary>
    ''' <param name="Value">Single-Value zum Vertauschen</param>
    ''' <returns>umgesetztes Single-Value</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As Single) As Single

        ' For floats the bytes of the stored representation are rearranged, not the numeric value.
        ' The Single returned is a reinterpretation of those bytes and is only meaningful as a bit
        ' pattern to be written, or to be rearranged again on reading.
        Dim Bytes() As Byte
        Dim WorkValue As Single

        ' GetBytes of a Single gives its four representation bytes in host order.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' ToSingle reinterprets the rearranged bytes; the numeric result can differ completely
        ' from the input.
        WorkValue = BitConverter.ToSingle(Bytes, 0)
        Return WorkValue
    End Function

    ''' <summary>Setzt die Bytereihenfolge vom LSB zum MSB um (In C#-Art: Von 0xAAFF00551122BBEE zu 0xEE BB 22 11 55 00 FF AA</summary>
    ''' <param name="Value">Double-Value zum Vertauschen</param>
    ''' <returns>umgesetztes Double-Value</returns>
    Private Overloads Shared Function ReverseByteOrder(ByVal Value As Double) As Double

        ' Eight-byte float version, used by Float_64 on saving and by the Motorola branch of the
        ' Double reader.
        Dim Bytes() As Byte
        Dim WorkValue As Double

        ' The eight bytes of the Double representation in host order.
        Bytes = BitConverter.GetBytes(Value)
        '--------------------------------
        'Byte umsetzen   Bytes:{0} 1
        '-- Auf Portierbarkeit achten
        '--------------------------------
        Generics.Swap(Of Byte)(Bytes)
        ' Reinterpreted as a Double after rearrangement, like the Single overload.
        WorkValue = BitConverter.ToDouble(Bytes, 0)
        Return WorkValue
    End Function

    ''' <summary>Speichern einer binären Datei abhängig von Formatbeschreibung (IQaufgelöst)</summary>
    ''' <param name="FormatDescription">In der Formatbeschreibung können folgende Parameter beeinflusst werden.
    ''' FileName, IgnoreStart, ValuesToRead, ByteOrder, BitOrderInByte, BinaryDataType, IQDataOrder
    ''' </param>
    ''' <param name="I">-I-Inphase Daten</param>
    ''' <param name="Q">-Q-Quadratur Daten</param>
    Public Overloads Shared Function SaveBinaryData(ByVal FormatDescription As cFormatDescription, ByRef I() As Double, ByRef Q() As Double) As Boolean

        Dim BinWriter As BinaryWriter
        ' The converter maps each Double sample to the stored word type; the Float_64 cases write
        ' the Doubles without it.
        Dim CF_Converter As New ConvertFormat

        ' Only the single-file branch uses FStream; the two-file branch hands the writing to
        ' another overload.
        Dim FStream As FileStream

        ' Every file type other than Binary_2Files writes both components into one file;
        ' Binary_2Files is split into two separate single-array saves in the Else branch.
        If FormatDescription.IQFileType <> eIQFileTypes.Binary_2Files Then

            ' FileMode.Create truncates an existing file before anything is written, so the
            ' previous contents are gone even if writing later stops early.
            FStream = File.Open(FormatDescription.FileName, FileMode.Create)
            ' BinaryWriter stores every multi-byte value little-endian, which is why the Intel
            ' branches below write converted values unchanged.
            BinWriter = New BinaryWriter(FStream)

            ' The description must be set before any To... call so that the conversion follows its
            ' settings.
            CF_Converter.FormatDescription = FormatDescription

            ' Every loop below takes its bound from I. Q must have at least as many elements as I,
            ' and Q elements beyond I's length are not written.
            Select Case FormatDescription.IQDataOrder
                Case eIQDataOrder.DataOrderIQIQIQ

                    ' The data type chooses the converter method and so the stored width; a type
                    ' outside these cases writes nothing, yet the file is still created.
                    Select Case FormatDescription.BinaryDataType
                        ' One byte per sample, two bytes per pair.
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            ' Intel order writes the converted value directly. Every other
                            ' ByteOrder value takes the ReverseByteOrder branch, whereas the
                            ' reader reverses only for MotorolaOrder.
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                ' Pairs are written in index order from 0 to I's upper bound.
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToByte(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToByte(Q(Cnt)))
                                Next
                            Else
                                ' ReverseByteOrder on a Byte returns it unchanged, so both
                                ' branches of the 8-bit case write the same bytes.
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(Q(Cnt))))
                                Next
                            End If

                        ' 16-bit signed words: with 500 pairs the file holds 1000 words, 2000
                        ' bytes.
                        Case eBinaryDataType.Fixed_16Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                ' ToInt16 on the converter decides how each Double sample is
                                ' mapped to a 16-bit word.
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt16(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToInt16(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt16(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToUInt16(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(Q(Cnt))))
                                Next
                            End If

                        ' 32-bit signed words, 8 bytes per pair.
                        Case eBinaryDataType.Fixed_32Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt32(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToInt32(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt32(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToUInt32(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(Q(Cnt))))
                                Next
                            End If

                        ' 64-bit signed words, 16 bytes per pair.
                        Case eBinaryDataType.Fixed_64Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt64(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToInt64(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt64(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToUInt64(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(Q(Cnt))))
                                Next
                            End If

                        ' Float_32 goes through CF_Converter.ToSingle when saving, whereas the
                        ' loaders take stored floats without the converter.
                        Case eBinaryDataType.Float_32Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToSingle(I(Cnt)))
                                    BinWriter.Write(CF_Converter.ToSingle(Q(Cnt)))
                                Next
                            Else
                                ' Each float is rearranged by ReverseByteOrder before writing; the
                                ' written bytes are the rearranged representation.
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(I(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(Q(Cnt))))
                                Next
                            End If

                        ' Float_64 writes the Double samples directly; it is the only type with no
                        ' converter call when saving.
                        Case eBinaryDataType.Float_64Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    ' BinaryWriter.Write(Double) stores the 8 representation bytes
                                    ' little-endian.
                                    BinWriter.Write(I(Cnt))
                                    BinWriter.Write(Q(Cnt))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    ' The Double overload of ReverseByteOrder rearranges the 8
                                    ' bytes before writing.
                                    BinWriter.Write(ReverseByteOrder(I(Cnt)))
                                    BinWriter.Write(ReverseByteOrder(Q(Cnt)))
                                Next
                            End If
                    End Select

                    '------------------

                Case eIQDataOrder.DataOrderQIQIQI
                    ' Q-first interleave: per pair, Q is written before I, matching the read order
                    ' of the loader's DataOrderQIQIQI case.
                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                ' The bound still comes from I, even though Q is written first in
                                ' each pair.
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToByte(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToByte(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt16(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToInt16(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt16(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToUInt16(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt32(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToInt32(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt32(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToUInt32(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt64(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToInt64(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt64(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToUInt64(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(I(Cnt))))
                                Next
                            End If

                        ' Float_32 in Q-first order: converter first, then ReverseByteOrder when
                        ' the order is not Intel.
                        Case eBinaryDataType.Float_32Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToSingle(Q(Cnt)))
                                    BinWriter.Write(CF_Converter.ToSingle(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(Q(Cnt))))
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(I(Cnt))))
                                Next
                            End If

                        ' Raw Doubles, Q before I, with no converter call.
                        Case eBinaryDataType.Float_64Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(Q(Cnt))
                                    BinWriter.Write(I(Cnt))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(Q(Cnt)))
                                    BinWriter.Write(ReverseByteOrder(I(Cnt)))
                                Next
                            End If
                    End Select

                    '------------------

                Case eIQDataOrder.DataOrderIIIQQQ
                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToByte(I(Cnt)))
                                Next
                                ' The second pass writes Q with the same bound, so Q must have at
                                ' least as many elements as I.
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToByte(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt16(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt16(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt16(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt16(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt32(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt32(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt32(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt32(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt64(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt64(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(Q(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt64(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt64(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(Q(Cnt))))
                                Next
                            End If

                        ' Float_32 blocks are converted with ToSingle before writing.
                        Case eBinaryDataType.Float_32Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToSingle(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToSingle(Q(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(I(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(Q(Cnt))))
                                Next
                            End If

                        ' Both blocks are written as raw Doubles, 8 bytes per value.
                        Case eBinaryDataType.Float_64Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(I(Cnt))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(Q(Cnt))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(I(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(Q(Cnt)))
                                Next
                            End If
                    End Select

                    '------------------

                Case eIQDataOrder.DataOrderQQQIII
                    Select Case FormatDescription.BinaryDataType
                        Case eBinaryDataType.Fixed_8Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                ' The file starts with the Q samples, which the loader's
                                ' DataOrderQQQIII case reads into Q.
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToByte(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToByte(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_16Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt16(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt16(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_16Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt16(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt16(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_32Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt32(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt32(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_32Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt32(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt32(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_64Bit_Signed
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt64(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToInt64(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Fixed_64Bit_UnSigned
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt64(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToUInt64(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(I(Cnt))))
                                Next
                            End If

                        Case eBinaryDataType.Float_32Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToSingle(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(CF_Converter.ToSingle(I(Cnt)))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(Q(Cnt))))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(I(Cnt))))
                                Next
                            End If

                        ' Raw Double blocks, Q first.
                        Case eBinaryDataType.Float_64Bit
                            If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(Q(Cnt))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(I(Cnt))
                                Next
                            Else
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(Q(Cnt)))
                                Next
                                For Cnt As Integer = 0 To I.GetUpperBound(0)
                                    BinWriter.Write(ReverseByteOrder(I(Cnt)))
                                Next
                            End If
                    End Select

            End Select
            ' The writer is closed only after the layout Select. An IQDataOrder outside the four
            ' cases writes nothing, yet the empty file remains and True is returned.
            BinWriter.Close()
            FStream.Close()
            ' True is set only after both Close calls have returned.
            SaveBinaryData = True

        Else
            'Bei IQ_2Files I und Q sequenziell speichern
            Dim IQFile1 As cFormatDescription
            ' The second description is for the Q file.
            Dim IQFile2 As cFormatDescription

            ' Both halves start from CreateCopy of the caller's description, and only the returned
            ' objects are changed below.
            IQFile1 = FormatDescription.CreateCopy()
            IQFile2 = FormatDescription.CreateCopy()

            ' Both halves are marked Binary_1File. The single-array overload called below does not
            ' read IQFileType, so this setting does not change how those calls write.
            IQFile1.IQFileType = eIQFileTypes.Binary_1File
            IQFile2.IQFileType = eIQFileTypes.Binary_1File
            IQFile2.FileName = FormatDescription.FileNameSecondary

            If SaveBinaryData(IQFile1, I) AndAlso SaveBinaryData(IQFile2, Q) Then
                SaveBinaryData = True
            Else
                ' Reached only if one of the single-array saves reports False.
                SaveBinaryData = False

            End If

        End If

    End Function
    ''' <returns>True: Wenn kein Fehler aufgetreten ist</returns>
    Public Overloads Shared Function SaveBinaryData(ByVal FormatDescription As cFormatDescription, ByRef Values() As Double) As Boolean

        ' Writes one Double array as consecutive words of BinaryDataType, with no IQ arrangement,
        ' and returns True once the file is closed; failures surface as exceptions.
        Dim BinWriter As BinaryWriter
        Dim CF_Converter As New ConvertFormat

        ' FileMode.Create truncates an existing file. An empty Values array, with upper bound -1,
        ' leaves an empty file and still returns True.
        Dim FStream As FileStream = File.Open(FormatDescription.FileName, FileMode.Create)
        BinWriter = New BinaryWriter(FStream)

        ' The converter is configured before the first To... call, as in the IQ saver.
        CF_Converter.FormatDescription = FormatDescription

        ' The data type chooses both the converter method and the stored width: 1, 2, 4 or 8 bytes
        ' per value.
        Select Case FormatDescription.BinaryDataType
            ' One byte per value; the byte-order branch makes no difference here.
            Case eBinaryDataType.Fixed_8Bit_UnSigned
                ' Intel order keeps the BinaryWriter's little-endian output. Every other order
                ' value is passed through ReverseByteOrder before writing.
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToByte(Values(Cnt)))
                    Next
                Else
                    ' ReverseByteOrder leaves a Byte unchanged, so this loop writes the same bytes
                    ' as the Intel branch.
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToByte(Values(Cnt))))
                    Next
                End If

            ' 16-bit signed: 1000 values produce a 2000-byte file.
            Case eBinaryDataType.Fixed_16Bit_Signed
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToInt16(Values(Cnt)))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt16(Values(Cnt))))
                    Next
                End If

            Case eBinaryDataType.Fixed_16Bit_UnSigned
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToUInt16(Values(Cnt)))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt16(Values(Cnt))))
                    Next
                End If

            ' 32-bit signed values through the converter's ToInt32.
            Case eBinaryDataType.Fixed_32Bit_Signed
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToInt32(Values(Cnt)))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt32(Values(Cnt))))
                    Next
                End If

            Case eBinaryDataType.Fixed_32Bit_UnSigned
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToUInt32(Values(Cnt)))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt32(Values(Cnt))))
                    Next
                End If

            Case eBinaryDataType.Fixed_64Bit_Signed
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToInt64(Values(Cnt)))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToInt64(Values(Cnt))))
                    Next
                End If

            ' 64-bit unsigned through ToUInt64, 8 bytes each.
            Case eBinaryDataType.Fixed_64Bit_UnSigned
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToUInt64(Values(Cnt)))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToUInt64(Values(Cnt))))
                    Next
                End If

            ' Float_32 values are converted by ToSingle, then written or rearranged.
            Case eBinaryDataType.Float_32Bit
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(CF_Converter.ToSingle(Values(Cnt)))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(CF_Converter.ToSingle(Values(Cnt))))
                    Next
                End If

            ' Float_64 writes the Doubles unchanged, with no converter.
            Case eBinaryDataType.Float_64Bit
                If FormatDescription.ByteOrder = eByteOrder.IntelOrder Then
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        ' BinaryWriter.Write(Double) stores 8 bytes per value.
                        BinWriter.Write(Values(Cnt))
                    Next
                Else
                    For Cnt As Integer = 0 To Values.GetUpperBound(0)
                        BinWriter.Write(ReverseByteOrder(Values(Cnt)))
                    Next
                End If
        End Select

        ' The writer closes before the stream it wraps.
        BinWriter.Close()
        FStream.Close()
        ' True is the only value this overload returns; a failure shows up as an exception before
        ' this line.
        Return True

    End Function

    ''' <summary>
    ''' The value read goes back through the ByRef ValueRead, whose declared type selects this
    ''' overload. For one byte, ReverseByteOrder returns its input, so both branches yield the same
    ''' value.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As Byte)
        ' ByteOrder is compared only with MotorolaOrder; any other value takes the plain read.
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadByte())
        Else
            ValueRead = Stream.ReadByte()
        End If
    End Sub
    ''' <summary>
    ''' BinaryReader reads Int16 little-endian. For MotorolaOrder that result is then passed to
    ''' ReverseByteOrder; every other order keeps the little-endian value.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As Short)
        ' This check mirrors the writers only for the Intel and Motorola values; the writers
        ' reverse for every order other than Intel.
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadInt16())
        Else
            ValueRead = Stream.ReadInt16()
        End If
    End Sub
    ''' <summary>
    ''' Unsigned 16-bit reader: 2 bytes consumed, with the same Motorola test.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As UInt16)
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadUInt16())
        Else
            ValueRead = Stream.ReadUInt16()
        End If
    End Sub
    ''' <summary>
    ''' 4 bytes are consumed; the value is rearranged only for MotorolaOrder.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As Int32)
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadInt32())
        Else
            ValueRead = Stream.ReadInt32()
        End If
    End Sub
    ''' <summary>
    ''' Unsigned 32-bit reader; the UInt32 ReverseByteOrder overload keeps the value unsigned.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As UInt32)
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadUInt32())
        Else
            ValueRead = Stream.ReadUInt32()
        End If
    End Sub
    ''' <summary>
    ''' 8 bytes are consumed per call; used by the Fixed_64Bit_Signed cases.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As Int64)
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadInt64())
        Else
            ValueRead = Stream.ReadInt64()
        End If
    End Sub
    ''' <summary>
    ''' Unsigned 64-bit reader with the same two branches.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As UInt64)
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadUInt64())
        Else
            ValueRead = Stream.ReadUInt64()
        End If
    End Sub
    ''' <summary>
    ''' The four bytes are first read as a Single and then rearranged, so in the Motorola branch the
    ''' intermediate float only carries the bit pattern.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As Single)
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadSingle())
        Else
            ValueRead = Stream.ReadSingle()
        End If
    End Sub
    ''' <summary>
    ''' Double reader: 8 bytes read as a Double, then rearranged for Motorola order.
    ''' </summary>
    Private Overloads Shared Sub ReadValueFromStream(ByRef Stream As BinaryReader, ByRef ByteOrder As eByteOrder, ByRef ValueRead As Double)
        If ByteOrder = eByteOrder.MotorolaOrder Then
            ValueRead = ReverseByteOrder(Stream.ReadDouble())
        Else
            ValueRead = Stream.ReadDouble()
        End If
    End Sub

    ''' <summary>Daten-Block aus einem Stream in ein 'byte'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As Byte, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Asks for Count words in one ReadBytes call and stores them from FieldToWrite(StartPos)
        ' onward; the caller must have sized FieldToWrite for StartPos + Count elements.
        Dim WordSize As Integer
        ' Source holds the raw bytes of the whole block before they are split into words.
        Dim Source() As Byte

        ' WordWidth.Bytes gives the stride used to step through Source; here WordWidth is the
        ' type, not the local variable of the IQ loaders.
        WordSize = WordWidth.Bytes(GetType(Byte))
        ' Source is preallocated to the full block size, but the ReadBytes result replaces that
        ' array two lines below.
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        ' ReadBytes returns fewer bytes than requested near the end of the stream, and Source
        ' becomes that result, so the loop bound follows what was actually read.
        Source = Stream.ReadBytes(Count * WordSize)
        ' The integer division drops a trailing partial word. A short read fills fewer elements
        ' and leaves the rest of FieldToWrite unchanged.
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            ' GetArrayPart takes WordSize bytes at Pos, with True as the last argument for
            ' MotorolaOrder; for one-byte words, element 0 of that part is the value.
            FieldToWrite(StartPos + cnt) = Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False))(0)
            ' Pos moves by one word per element, so element cnt comes from bytes cnt × WordSize
            ' onward.
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'short'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As Int16, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Same procedure as the Byte version, with two-byte words decoded by BitConverter.
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(Int16))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        ' With Count 1000 this asks for 2000 bytes. If only 1501 remain, 750 values are stored at
        ' StartPos through StartPos + 749 and the last odd byte is dropped.
        Source = Stream.ReadBytes(Count * WordSize)
        ' The loop runs over the words actually read, not over Count.
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            ' BitConverter.ToInt16 decodes the extracted bytes in host order; for Motorola order
            ' GetArrayPart receives True, and the decoded value depends on how it arranges those
            ' bytes.
            FieldToWrite(StartPos + cnt) = BitConverter.ToInt16(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'ushort'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As UInt16, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Unsigned 16-bit counterpart; the same two-byte stride.
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(UInt16))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        Source = Stream.ReadBytes(Count * WordSize)
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            ' Decoded with ToUInt16 from the part GetArrayPart returns.
            FieldToWrite(StartPos + cnt) = BitConverter.ToUInt16(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'int'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As Int32, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Four-byte words: Count 250 asks for 1000 bytes, and words start at Pos 0, 4, 8 and so
        ' on.
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(Int32))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        ' A short read at the end of the file shortens the loop rather than throwing.
        Source = Stream.ReadBytes(Count * WordSize)
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            ' Each four-byte part is decoded with ToInt32 and stored at StartPos + cnt.
            FieldToWrite(StartPos + cnt) = BitConverter.ToInt32(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'uint'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As UInt32, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Unsigned 32-bit version of the same block read.
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(UInt32))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        Source = Stream.ReadBytes(Count * WordSize)
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            FieldToWrite(StartPos + cnt) = BitConverter.ToUInt32(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'dlong'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As Long, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Eight-byte words; Count 1000 asks for 8000 bytes in one call.
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(Int64))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        Source = Stream.ReadBytes(Count * WordSize)
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            ' ToInt64 decodes each eight-byte part.
            FieldToWrite(StartPos + cnt) = BitConverter.ToInt64(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'dulong'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As ULong, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Unsigned 64-bit version; the stride comes from WordWidth.Bytes for UInt64.
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(UInt64))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        Source = Stream.ReadBytes(Count * WordSize)
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            FieldToWrite(StartPos + cnt) = BitConverter.ToUInt64(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'float'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As Single, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        ' Float version: the bytes of each part are reinterpreted as a Single by BitConverter.
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(Single))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        Source = Stream.ReadBytes(Count * WordSize)
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            ' Byte arrangement through GetArrayPart happens before decoding, so no float value
            ' exists in the wrong byte order.
            FieldToWrite(StartPos + cnt) = BitConverter.ToSingle(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub
    ''' <summary>Daten-Block aus einem Stream in ein 'double'-Feld kopieren</summary>
    ''' <param name="Stream">Daten-Strom welcher geöffnet sein muss</param>
    ''' <param name="FieldToWrite">Daten-Feld in welches aus dem Stream gelesen wird</param>
    ''' <param name="StartPos">Start-Offset ab der ins Field gelesen wird</param>
    ''' <param name="Count">Anzahl der Werte welche kopiert werden sollen</param>
    ''' <param name="ByteOrder">Gibt die Reihenfolge der Bytes an (Intel oder Motorola )</param>
    Private Overloads Shared Sub ReadVectorFromStream(ByRef Stream As BinaryReader, ByRef FieldToWrite() As Double, ByRef StartPos As Integer, ByRef Count As Integer, ByRef ByteOrder As eByteOrder)
        Dim WordSize As Integer
        Dim Source() As Byte

        WordSize = WordWidth.Bytes(GetType(Double))
        ReDim Source(Count * WordSize - 1)
        Dim Pos As Integer = 0
        Source = Stream.ReadBytes(Count * WordSize)
        For cnt As Integer = 0 To (Source.Length \ WordSize) - 1
            ' Each element is written at StartPos + cnt, so consecutive blocks from the caller
            ' fill the array without gaps.
            FieldToWrite(StartPos + cnt) = BitConverter.ToDouble(Generics.GetArrayPart(Of Byte)(Source, Pos, WordSize, IIf(ByteOrder = eByteOrder.MotorolaOrder, True, False)), 0)
            Pos += WordSize
        Next
    End Sub

#Region "Laden Binaerer Daten: LoadBinaryData(...)"
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As Byte, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(Byte))
        ' MaxEntries is what the caller receives: StopPos from GetReadParam_Binary, counted in
        ' words, even when it is not positive and Vector is set to Nothing.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        ' ElementCount starts at -1 and is handed to GetReadParam_Binary, but this method does not
        ' use it afterwards.
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        ' Read-only open; the file must exist, and the length of this stream is what the read
        ' window is computed from.
        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        ' The count is taken before any reading, so it does not reflect a short read at the end of
        ' the file.
        MaxEntries = StopPos


        ' Only a positive word count reads anything.
        If StopPos > 0 Then
            ' Vector is reallocated to exactly StopPos words, replacing any array the caller
            ' passed in.
            ReDim Vector(StopPos - 1)

            ' Reading starts at StartPos as computed by GetReadParam_Binary; the IQ loaders' block
            ' adjustment is not applied here.
            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            ' Block loop: i steps by BlockSize, and each call reads Min(BlockSize, remaining)
            ' words; StopPos 2500 with BlockSize 1000 gives calls at 0, 1000 and 2000 for 1000,
            ' 1000 and 500 words. BlockSize must be positive, since with 0 the index never
            ' advances.
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ' The stream position carries over between calls, so each block continues where
                ' the previous one stopped.
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            ' No readable words: Vector becomes Nothing, and MaxEntries still returns the
            ' non-positive StopPos.
            Vector = Nothing
        End If

        ' Closed on the normal path only, reader first.
        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As Int16, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(Int16))
        ' Int16 version of the Byte loader; byte order matters here because each word spans two
        ' bytes.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        ' Counted in Int16 words, not bytes.
        MaxEntries = StopPos


        ' The same guard as the Byte loader: no positive count, no read and a Nothing vector.
        If StopPos > 0 Then
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ' Count is capped at the words left in Vector, so the last block never runs past
                ' its end.
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As UInt16, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(UInt16))
        ' Unsigned 16-bit loader; its width comes from WordWidth.Bytes for UInt16.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        ' The returned count is StopPos in UInt16 words.
        MaxEntries = StopPos


        If StopPos > 0 Then
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            ' Blocks of BlockSize words, the last one shorter if StopPos is not a multiple of
            ' BlockSize.
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As Integer, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(Int32))
        ' Integer loader; four bytes per word in the read window.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        MaxEntries = StopPos


        If StopPos > 0 Then
            ' Vector holds StopPos Integers after this line, overwriting the caller's array.
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            ' With the default BlockSize 1000, each call reads up to 4000 bytes.
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As UInt32, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(UInt32))
        ' Unsigned 32-bit loader, the same structure as the Integer version.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        MaxEntries = StopPos


        If StopPos > 0 Then
            ' The new array replaces whatever Vector held before.
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As Long, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(Int64))
        ' Long loader; eight-byte words.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        MaxEntries = StopPos


        If StopPos > 0 Then
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            ' Each block reads up to 8 × BlockSize bytes.
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As ULong, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(UInt64))
        ' ULong loader; the width comes from WordWidth.Bytes for UInt64.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        ' The count is in 64-bit words.
        MaxEntries = StopPos


        If StopPos > 0 Then
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As Single, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(Single))
        ' Single loader; floats are decoded from their bytes in ReadVectorFromStream.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        MaxEntries = StopPos


        If StopPos > 0 Then
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)
            ' Single words in blocks of BlockSize.
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function
    ''' <summary>Laden eines Daten-Vektors als dac-Array</summary>
    ''' <param name="FileName">Dateiname im binären Format (IQ-Samples)</param>
    ''' <param name="Vector">Vektor in den die Daten geladen werden sollen</param>
    ''' <param name="IgnoreStart">Anzahl der Bytes welche nicht gelesen werden sollen</param>
    ''' <param name="OnlyRead">Anzahl der Bytes welche gelesen werden sollen. Standardwert (-1) für alles</param>
    ''' <param name="ByteOrder">Reihenfolge der Bytes im Falle ByteSeize > 1</param>
    ''' <returns>Die Funktion gibt die Anzahl der Werte zurück welche für Vector zur Verfügung stehen.</returns>
    Public Overloads Shared Function LoadBinaryData(ByVal FileName As String, ByRef Vector() As Double, _
        Optional ByVal IgnoreStart As Integer = -1, _
        Optional ByVal OnlyRead As Integer = -1, _
        Optional ByVal ByteOrder As eByteOrder = eByteOrder.IntelOrder, _
        Optional ByVal BlockSize As Integer = 1000) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim WordSize As Int16 = WordWidth.Bytes(GetType(Double))
        ' Double loader; LoadBinaryDataAsDouble calls this one directly for Float_64 data.
        Dim MaxEntries As Integer
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim ElementCount As Integer = -1

        Dim BinReader As BinaryReader

        Dim FStream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read)
        BinReader = New BinaryReader(FStream)

        'Bereich in dem gelesen werden kann testen
        ReadParameter.GetReadParam_Binary(FStream.Length, WordSize, False, IgnoreStart, OnlyRead, StartPos, StopPos, ElementCount)
        MaxEntries = StopPos

        ' No positive count means Vector is set to Nothing below.
        If StopPos > 0 Then
            ReDim Vector(StopPos - 1)

            BinReader.BaseStream.Seek(StartPos, SeekOrigin.Begin)

            ' BlockSize must be positive here too, or i never advances.
            For i As Integer = 0 To Vector.GetUpperBound(0) Step BlockSize
                ReadVectorFromStream(BinReader, Vector, i, System.Math.Min(BlockSize, Vector.Length - i), ByteOrder)
            Next
        Else
            ' Nothing, not an empty array, marks an empty read window.
            Vector = Nothing
        End If

        BinReader.Close()
        FStream.Close()

        '-----------------------------------
        'Ergebnis zurückgeben
        '-----------------------------------
        Return MaxEntries
    End Function

#End Region

#End Region

#Region "Laden der binaeren Daten -> immer als Double:"
    ''' <returns>Anzahl der geladenen Werte</returns>
    Public Overloads Shared Function LoadBinaryDataAsDouble(ByVal FormatDescription As cFormatDescription, ByRef Vector() As Double) As Integer

        '-----------------------------------
        'Initialisierung
        '-----------------------------------
        Dim BlockSize As Integer = 1000
        ' ElementCount stays 0 if BinaryDataType matches none of the cases, and Vector is then
        ' left as the caller passed it.
        Dim ElementCount As Integer

        '-----------------------------------
        'Lokale Variablen
        '-----------------------------------
        Dim vByte() As Byte
        ' One typed buffer per stored type; each is used only in its own case and dropped when the
        ' method returns.
        Dim vShort() As Short
        Dim vUShort() As UShort
        Dim vInt() As Integer
        Dim vUInt() As UInteger
        Dim vLong() As Long
        Dim vULong() As ULong
        Dim vFloat() As Single

        '-----------------------------------
        'Daten aus Datei lesen
        '-----------------------------------
        With FormatDescription
            ' Chooses the single-type loader whose element type matches the stored word, so width
            ' and byte order are handled by that loader; only the Float_64 case reads straight
            ' into the output.
            Select Case FormatDescription.BinaryDataType
                ' One-byte words, widened to Double after loading.
                Case eBinaryDataType.Fixed_8Bit_UnSigned

                    ' ReDim to -1 gives an empty array; the loader reallocates it anyway, or sets
                    ' it to Nothing when the read window is empty.
                    ReDim vByte(-1)
                    ' BlockSize is fixed at 1000. IgnoreStart, ValuesToRead and ByteOrder come
                    ' from the description, while IQDataOrder is not consulted, so IQ files load
                    ' here as one flat sequence of words.
                    ElementCount = LoadBinaryData(.FileName, vByte, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vByte)

                Case eBinaryDataType.Fixed_16Bit_Signed

                    ' 16-bit signed words, loaded as Short and then widened.
                    ReDim vShort(-1)
                    ElementCount = LoadBinaryData(.FileName, vShort, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vShort)

                Case eBinaryDataType.Fixed_16Bit_UnSigned

                    ' Unsigned 16-bit words go through the UShort loader, so values above 32767
                    ' remain positive.
                    ReDim vUShort(-1)
                    ElementCount = LoadBinaryData(.FileName, vUShort, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vUShort)

                Case eBinaryDataType.Fixed_32Bit_Signed

                    ' 32-bit signed words through the Integer loader.
                    ReDim vInt(-1)
                    ElementCount = LoadBinaryData(.FileName, vInt, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vInt)

                Case eBinaryDataType.Fixed_32Bit_UnSigned

                    ' Unsigned 32-bit words through the UInteger loader.
                    ReDim vUInt(-1)
                    ElementCount = LoadBinaryData(.FileName, vUInt, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vUInt)

                Case eBinaryDataType.Fixed_64Bit_Signed

                    ReDim vLong(-1)
                    ElementCount = LoadBinaryData(.FileName, vLong, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vLong)

                Case eBinaryDataType.Fixed_64Bit_UnSigned

                    ' 64-bit unsigned words through the ULong loader.
                    ReDim vULong(-1)
                    ElementCount = LoadBinaryData(.FileName, vULong, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vULong)

                Case eBinaryDataType.Float_32Bit

                    ' 32-bit floats load as Single and are widened afterwards.
                    ReDim vFloat(-1)
                    ElementCount = LoadBinaryData(.FileName, vFloat, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)
                    ' The widening of Single to Double is exact.
                    Vector = VelreFen.BELLERIX.Converter.DataTypeConversion.ToDouble(vFloat)

                Case eBinaryDataType.Float_64Bit

                    ' Double data needs no conversion, so the loader writes directly into Vector,
                    ' reallocating it or setting it to Nothing.
                    ElementCount = LoadBinaryData(.FileName, Vector, .IgnoreStart, .ValuesToRead, .ByteOrder, BlockSize)

            End Select
        End With

        ' The count is the loader's MaxEntries, in words rather than IQ pairs, and can be zero or
        ' negative when nothing was read.
        Return ElementCount

    End Function
#End Region


End Class
End Namespace
