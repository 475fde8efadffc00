Imports System.IO
Imports System.Globalization
Imports VelreFen.BELLERIX.StringOp

Namespace FileIO
	''' <summary>
	''' Shared methods only. The layout of each file is set entirely by the cFormatDescription
	''' passed in.
	''' </summary>
	Public Class ASCII_IO

#Region " Save ASCII "

		''' <summary>
		''' Saves a I/Q data set to file using the ASCII format.
		''' </summary>
		''' <typeparam name="T">Data type of the values.</typeparam>
		''' <param name="FormatDescription">ASCII specific format description.</param>
		''' <param name="I">Array of the I phase values.</param>
		''' <param name="Q">Array of the Q phase values.</param>
		''' <returns>True in case of success, false in case of error.</returns>
		''' <remarks>If the data type of the values is complex, the real and the imaginary part is stored separately.</remarks>
		''' <history>
		''' 26.01.2008
		''' oct 22, 2009 added the output for elements number
		''' </history>
		Public Overloads Shared Function SaveASCII(Of T)(ByVal FormatDescription As cFormatDescription, ByRef I() As T, ByRef Q() As T) As Boolean
			Dim ColumnSepL2R As String
			Dim ColumnSepT2D As String
			Dim LineEnd As String
			Dim fs As FileStream
			Dim bw As BinaryWriter
			Dim iElementsNumber As Integer
			Dim enc As System.Text.Encoding
			enc = System.Text.Encoding.ASCII
			Dim sRow As String

			If FormatDescription.IQFileType = eIQFileTypes.ASCII_2Files Then
				Dim FD_I As cFormatDescription
				Dim FD_Q As cFormatDescription
				FD_I = FormatDescription.CreateCopy()
				FD_Q = FormatDescription.CreateCopy() 'no encapsulated 2 file magic
				FD_I.IQFileType = eIQFileTypes.ASCII_1File
				FD_Q.IQFileType = eIQFileTypes.ASCII_1File
				FD_Q.FileName = FormatDescription.FileNameSecondary
				If SaveASCII(FD_I, I) = True AndAlso SaveASCII(FD_Q, Q) = True Then
					Return True
				Else
					Return False
				End If
			End If

			'------------------------------------------------------------------------------

			fs = File.Open(FormatDescription.FileName, FileMode.Create)
			bw = New BinaryWriter(fs)

			' iElementsNumber is the upper bound, not the count: 5 samples give 4. Each branch
			' loops to one below it and writes the last sample separately, so no separator or line
			' end follows it. An empty array gives -1, and writing the last sample then throws. Q
			' is indexed with bounds taken from I, so Q must be at least as long as I.
			iElementsNumber = I.GetUpperBound(0)

			' ColumnSepL2R is filled from the decimal separator and only replaces the dot inside
			' each value. ColumnSepT2D separates samples, and LineEnd separates lines.
			ColumnSepL2R = GetASCIISeparator(FormatDescription.ASCIIDecimalSeparator)
			ColumnSepT2D = GetASCIISeparator(FormatDescription.ASCIISampleSeparator)
			LineEnd = GetASCIISeparator(FormatDescription.ASCIILineEnd)

			Select Case FormatDescription.ASCIIDataDirection
				Case eASCIIDataDirection.SampleIndexLeftToRight
					Select Case FormatDescription.ASCIIIQDataOrder
						Case eASCIIIQDataOrder.Interleaved
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									' Writes one line of I,Q pairs. Example: I = 1,2,3 and Q =
									' 4,5,6 with ";" give "1;4;2;5;3;6".
									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										'First step: create all lines (rows)
										sRow = String.Empty

										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D

										'Second step: write each line
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									sRow &= ColumnSepT2D
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)

									bw.Write(enc.GetBytes(sRow))
								Case eASCIIIQ1stValue.Q
									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										'First step: create all Rows/lines
										sRow = String.Empty

										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D

										'Second step: write each line
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									sRow &= ColumnSepT2D
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
							End Select
						Case eASCIIIQDataOrder.Block_Q_after_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									For idx = 0 To I.GetUpperBound(0) Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									For idx = 0 To Q.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
								Case eASCIIIQ1stValue.Q
									For idx = 0 To Q.GetUpperBound(0) Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
							End Select
						Case eASCIIIQDataOrder.Block_Q_beside_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									sRow &= LineEnd
									bw.Write(enc.GetBytes(sRow))

									For idx = 0 To Q.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
								Case eASCIIIQ1stValue.Q
									For idx = 0 To Q.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									sRow &= LineEnd
									bw.Write(enc.GetBytes(sRow))

									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
							End Select
					End Select

				Case eASCIIDataDirection.SampleIndexInTopToDown
					Select Case FormatDescription.ASCIIIQDataOrder
					'Interleaved data and I phase first has to be at first be checked if I phase comes first or Q phase.
						Case eASCIIIQDataOrder.Interleaved
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= LineEnd & FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= LineEnd 'moved from the start of the while instruction
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									sRow &= LineEnd & FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))

									'I phrase will be the second value and the Q will be the first value.
								Case eASCIIIQ1stValue.Q
									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= LineEnd & FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= LineEnd 'moved from the start of the while instruction
										bw.Write(enc.GetBytes(sRow))
									Next idx
									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									sRow &= LineEnd & FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
							End Select
						Case eASCIIIQDataOrder.Block_Q_after_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									For idx = 0 To I.GetUpperBound(0) Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= LineEnd
										bw.Write(enc.GetBytes(sRow))
									Next idx

									For idx = 0 To Q.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= LineEnd
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
								Case eASCIIIQ1stValue.Q
									For idx = 0 To Q.GetUpperBound(0) Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= LineEnd
										bw.Write(enc.GetBytes(sRow))
									Next idx

									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= LineEnd
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))

							End Select
						' One line per sample with two columns, which the loader reads with the
						' sample separator.
						Case eASCIIIQDataOrder.Block_Q_beside_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D & FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= LineEnd
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									sRow &= ColumnSepT2D & FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))

								Case eASCIIIQ1stValue.Q
									For idx = 0 To I.GetUpperBound(0) - 1 Step 1
										sRow = String.Empty
										sRow &= FormaterValueToWrite(Of T)(Q(idx), ColumnSepL2R)
										sRow &= ColumnSepT2D & FormaterValueToWrite(Of T)(I(idx), ColumnSepL2R)
										sRow &= LineEnd
										bw.Write(enc.GetBytes(sRow))
									Next idx

									sRow = String.Empty
									sRow &= FormaterValueToWrite(Of T)(Q(iElementsNumber), ColumnSepL2R)
									sRow &= ColumnSepT2D & FormaterValueToWrite(Of T)(I(iElementsNumber), ColumnSepL2R)
									bw.Write(enc.GetBytes(sRow))
							End Select
					End Select
			End Select

			' The writer is flushed before the stream closes, so buffered bytes reach the file.
			bw.Flush()
			bw.Close()
			fs.Close()

			Return True
		End Function 'SaveASCII

		''' <summary>
		''' Saves the values of a vector to file using the ASCII format.
		''' </summary>
		''' <typeparam name="T">Data type of the values.</typeparam>
		''' <param name="FormatDescription">ASCII specific format description.</param>
		''' <param name="Vector">Array containing the values.</param>
		''' <returns>True in case of success, false in case of error.</returns>
		''' <remarks>If the data type of the values is complex, the real and the imaginary part is stored separately.</remarks>
		''' <history>
		''' 26.01.2008
		''' </history>
		Public Overloads Shared Function SaveASCII(Of T)(ByVal FormatDescription As cFormatDescription, ByRef Vector() As T) As Boolean
			Dim ColumnSepL2R As String
			Dim ColumnSepT2D As String
			Dim LineEnd As String
			Dim fs As FileStream
			Dim bw As BinaryWriter
			Dim iElementsNumber As Integer
			Dim enc As System.Text.Encoding
			enc = System.Text.Encoding.ASCII
			Dim sTmp As String

			fs = File.Open(FormatDescription.FileName, FileMode.Create)
			bw = New BinaryWriter(fs)

			iElementsNumber = Vector.GetUpperBound(0)

			ColumnSepL2R = GetASCIISeparator(FormatDescription.ASCIIDecimalSeparator)
			ColumnSepT2D = GetASCIISeparator(FormatDescription.ASCIISampleSeparator)
			LineEnd = GetASCIISeparator(FormatDescription.ASCIILineEnd)

			Select Case FormatDescription.ASCIIDataDirection
				Case eASCIIDataDirection.SampleIndexLeftToRight
					' Every value except the last is followed by the sample separator, or by
					' LineEnd in the top-down case.
					For idx = 0 To Vector.GetUpperBound(0) - 1 Step 1
						sTmp = FormaterValueToWrite(Of T)(Vector(idx), ColumnSepL2R) & ColumnSepT2D
						bw.Write(enc.GetBytes(sTmp))
					Next idx

					'25.11.2009 the last sample must not be followed by a ColumnSeparation char, ColumnSepT2D.
					sTmp = FormaterValueToWrite(Of T)(Vector(iElementsNumber), ColumnSepL2R)
					bw.Write(enc.GetBytes(sTmp))

				Case eASCIIDataDirection.SampleIndexInTopToDown
					For idx = 0 To Vector.GetUpperBound(0) - 1 Step 1
						sTmp = FormaterValueToWrite(Of T)(Vector(idx), ColumnSepL2R) & LineEnd
						bw.Write(enc.GetBytes(sTmp))
					Next idx

					'25.11.2009 the last sample must not be followed by a lineEnd.
					sTmp = FormaterValueToWrite(Of T)(Vector(iElementsNumber), ColumnSepL2R)
					bw.Write(enc.GetBytes(sTmp))
			End Select

			bw.Flush()
			bw.Close()
			fs.Close()

			' Only True is returned. A failing open or write throws an exception instead.
			Return True
		End Function 'SaveASCII
#End Region

#Region " Load ASCII "

		''' <summary>
		''' Loads values of a vector from file using the ASCII format.
		''' </summary>
		''' <param name="FileName">The name of the file. Path may be included.</param>
		''' <param name="Vector">Array the values will be stored in.</param>
		''' <param name="ValueSeparator">Separation symbol between two values.</param>
		''' <returns>True in case of success, false in case of error.</returns>
		''' <history>
		''' 26.01.2008
		''' </history>
		Public Overloads Shared Function LoadASCII(ByVal FileName As String, ByRef Vector() As Double, ByVal ValueSeparator As eASCIISeparator) As Boolean
			Return LoadASCII(FileName, Vector, 0, -1, GetASCIISeparator(ValueSeparator))
		End Function 'LoadASCII

		''' <summary>
		''' Loads values of a vector from file using the ASCII format.
		''' </summary>
		''' <param name="FileName">The name of the file. Path may be included.</param>
		''' <param name="Vector">Array the values will be stored in.</param>
		''' <param name="ValueSeparator">Separation symbol between two values.</param>
		''' <returns>True in case of success, false in case of error.</returns>
		''' <history>
		''' 26.01.2008
		''' </history>
		Public Overloads Shared Function LoadASCII(ByVal FileName As String, ByRef Vector() As Double, ByVal ValueSeparator As String) As Boolean
			Return LoadASCII(FileName, Vector, 0, -1, ValueSeparator)
		End Function 'LoadASCII

		''' <summary>
		''' Loads values of a vector from file using the ASCII format assuming that values are separated with linefeeds.
		''' </summary>
		''' <param name="FileName">The name of the file. Path may be included.</param>
		''' <param name="Vector">Array the values will be stored in.</param>
		''' <param name="Offset">Number of values that will be skipped at the start.</param>
		''' <param name="Length">Number of values to load. A length of -1 will load the record until the end.</param>
		''' <returns>True in case of success, false in case of error.</returns>
		''' <history>
		''' 26.01.2008
		''' </history>
		Public Overloads Shared Function LoadASCII(ByVal FileName As String, ByRef Vector() As Double, ByVal Offset As Integer, ByVal Length As Integer, ByVal ValueSeparator As String) As Boolean
			Dim Result As Double
			Dim TotalString As String
			Dim SV_Values As String()
			Dim ArrayInitOnly As Boolean
			Dim Idx As Integer

			'-------------------------------------------------------------------------------------------------------------------------------

			TotalString = File.ReadAllText(FileName)
			SV_Values = Manipulation.SplitFast(TotalString, ValueSeparator)
			ArrayInitOnly = False

			If Offset > SV_Values.GetUpperBound(0) Then
				Return False
			ElseIf Not (Length = -1) And Offset + Length - 1 > SV_Values.GetUpperBound(0) Then
				Return False
			End If

			If Length = -1 Then
				Length = SV_Values.GetUpperBound(0) + 1 - Offset
				ArrayInitOnly = True
			End If

			' A file ending in the separator leaves an empty last token, which is not counted as a
			' value when the load runs to the end.
			If ArrayInitOnly AndAlso String.IsNullOrEmpty(SV_Values(SV_Values.GetUpperBound(0)).Trim) Then
				Length -= 1
			End If

			' Vector is resized only when Length is -1. Otherwise the caller's array must already
			' hold index Length - 1.
			If ArrayInitOnly Then ReDim Vector(0 To Length - 1)
			If TypeOf Vector.GetValue(0) Is Double Then
				' The first Offset values are skipped, and the next one is stored in Vector(0).
				For Idx = 0 To Length - 1 Step 1
					Result = StringToVal.ToDouble(SV_Values(Idx + Offset))
					Vector.SetValue(Result, Idx)
				Next
			End If

			Return True
		End Function 'LoadASCII

		''' <summary>
		''' Loads values of a vector from file using the ASCII format assuming that values are separated with linefeeds.
		''' </summary>
		''' <param name="FormatDescription">ASCII specific format description.</param>
		''' <param name="I">Array the I values will be stored in.</param>
		''' <param name="Q">Array the Q values will be stored in.</param>
		''' <returns>True in case of success, false in case of error.</returns>
		''' <history>
		''' 26.01.2008
		''' oct 22, 2009 initialized the 'Idx' variable
		''' </history>
		Public Overloads Shared Function LoadASCII(ByVal FormatDescription As cFormatDescription, ByRef I() As Double, ByRef Q() As Double) As Integer
			' Returns the number of samples read, and 0 when no branch loads data.
			Dim iRecordLen As Integer = 0
			Dim ColumnSepL2R As String
			Dim ColumnSepT2D As String
			Dim LineEnd As String
			Dim CountOfInvalidSamples As Integer = 0

			ColumnSepL2R = GetASCIISeparator(FormatDescription.ASCIIDecimalSeparator)
			ColumnSepT2D = GetASCIISeparator(FormatDescription.ASCIISampleSeparator)
			LineEnd = GetASCIISeparator(FormatDescription.ASCIILineEnd)

			Select Case FormatDescription.ASCIIDataDirection
				Case eASCIIDataDirection.SampleIndexLeftToRight
					Select Case FormatDescription.ASCIIIQDataOrder
						Case eASCIIIQDataOrder.Interleaved
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									iRecordLen = LoadASCII_L2R(FormatDescription.FileName, ColumnSepT2D, LineEnd, True, False, I, Q)
								Case eASCIIIQ1stValue.Q
									iRecordLen = LoadASCII_L2R(FormatDescription.FileName, ColumnSepT2D, LineEnd, True, True, I, Q)
							End Select
						Case eASCIIIQDataOrder.Block_Q_after_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									iRecordLen = LoadASCII_L2R(FormatDescription.FileName, ColumnSepT2D, LineEnd, False, False, I, Q)
								Case eASCIIIQ1stValue.Q
									iRecordLen = LoadASCII_L2R(FormatDescription.FileName, ColumnSepT2D, LineEnd, False, True, I, Q)
							End Select
						Case eASCIIIQDataOrder.Block_Q_beside_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									iRecordLen = LoadASCII_L2R(FormatDescription.FileName, ColumnSepT2D, LineEnd, False, False, I, Q)
								Case eASCIIIQ1stValue.Q
									iRecordLen = LoadASCII_L2R(FormatDescription.FileName, ColumnSepT2D, LineEnd, False, True, I, Q)
							End Select
					End Select
				Case eASCIIDataDirection.SampleIndexInTopToDown
					Select Case FormatDescription.ASCIIIQDataOrder
						Case eASCIIIQDataOrder.Interleaved
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									Dim asInITDd As String()
									Dim LineIndexITDd As Integer
									Dim Buffer_ITDd As String = String.Empty
									Dim TotalString As String = File.ReadAllText(FormatDescription.FileName)
									asInITDd = Manipulation.SplitFast(TotalString, LineEnd)
									' Lines are read in pairs, so the sample count is lines \ 2.
									' Example: 7 lines give 3 samples, and the odd last line is
									' ignored. The writer ends the file without a LineEnd, so its
									' output splits into exactly 2N lines.
									ReDim I(0 To asInITDd.Length \ 2 - 1)
									ReDim Q(0 To asInITDd.Length \ 2 - 1)
									LineIndexITDd = 0
									For idx = 0 To I.GetUpperBound(0) Step 1
										' Val reads only the leading numeric part with "." as the
										' decimal point. Unparsable text becomes 0 and raises no
										' error.
										I(idx) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd).Trim))
										Q(idx) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd + 1).Trim))
										LineIndexITDd += 2
									Next idx

									iRecordLen = I.Length
								Case eASCIIIQ1stValue.Q
									Dim asInITDd As String()
									Dim LineIndexITDd As Integer
									Dim Buffer_ITDd As String = String.Empty
									Dim TotalString As String = File.ReadAllText(FormatDescription.FileName)
									asInITDd = Manipulation.SplitFast(TotalString, LineEnd)
									ReDim I(0 To asInITDd.Length \ 2 - 1)
									ReDim Q(0 To asInITDd.Length \ 2 - 1)
									LineIndexITDd = 0
									For idx = 0 To I.GetUpperBound(0) Step 1
										Q(idx) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd).Trim))
										I(idx) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd + 1).Trim))
										LineIndexITDd += 2
									Next idx

									iRecordLen = I.Length

							End Select
						Case eASCIIIQDataOrder.Block_Q_after_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									Dim asInITDd() As String
									Dim iI As Integer		   ' loop counter
									Dim iQ As Integer		   ' loop counter
									Dim LineIndexITDd As Integer
									Dim Buffer_ITDd As String = String.Empty
									Dim TotalString As String = File.ReadAllText(FormatDescription.FileName)
									asInITDd = Manipulation.SplitFast(TotalString, LineEnd)
									ReDim I(0 To asInITDd.Length \ 2 - 1)
									ReDim Q(0 To asInITDd.Length \ 2 - 1)
									LineIndexITDd = 0
									For iI = 0 To I.GetUpperBound(0) Step 1
										I(iI) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd).Trim))
										LineIndexITDd += 1
									Next iI
									For iQ = 0 To I.GetUpperBound(0) Step 1
										Q(iQ) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd).Trim))
										LineIndexITDd += 1
									Next iQ

									iRecordLen = I.Length
								Case eASCIIIQ1stValue.Q
									Dim asInITDd() As String
									Dim iI As Integer		   ' loop counter
									Dim iQ As Integer		   ' loop counter
									Dim LineIndexITDd As Integer
									Dim Buffer_ITDd As String = String.Empty
									Dim TotalString As String = File.ReadAllText(FormatDescription.FileName)
									asInITDd = Manipulation.SplitFast(TotalString, LineEnd)
									ReDim I(0 To asInITDd.Length \ 2 - 1)
									ReDim Q(0 To asInITDd.Length \ 2 - 1)
									LineIndexITDd = 0
									For iQ = 0 To I.GetUpperBound(0) Step 1
										Q(iQ) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd).Trim))
										LineIndexITDd += 1
									Next iQ
									For iI = 0 To I.GetUpperBound(0) Step 1
										I(iI) = Val(StringToVal.FormatRegIndep(asInITDd(LineIndexITDd).Trim))
										LineIndexITDd += 1
									Next iI

									iRecordLen = I.Length
							End Select
						Case eASCIIIQDataOrder.Block_Q_beside_I
							Select Case FormatDescription.ASCIIIQ1stValue
								Case eASCIIIQ1stValue.I
									Dim asInITDd() As String
									Dim buffer_ITDd As String
									Dim TotalString As String = File.ReadAllText(FormatDescription.FileName)
									asInITDd = Manipulation.SplitFast(TotalString, LineEnd)
									Dim StartIndex As Integer
									Dim LengthOfRecord As Integer
									Dim recordLength As Integer
									' The arrays are sized from LengthOfRecord, and reading starts
									' at line StartIndex, both as set by this call from the line
									' count and the description.
									ReadParameter.GetReadParam_ASCII(asInITDd.Length, FormatDescription, StartIndex, LengthOfRecord, recordLength)
									ReDim I(0 To LengthOfRecord - 1)
									ReDim Q(0 To LengthOfRecord - 1)
									buffer_ITDd = String.Empty
									Dim lineIndexITDd As Integer = StartIndex
									For idx = 0 To I.GetUpperBound(0) Step 1
										buffer_ITDd = asInITDd(lineIndexITDd).Trim
										If buffer_ITDd.Length > 0 Then
											Dim asPartsITDd() As String
											asPartsITDd = Manipulation.SplitFast(buffer_ITDd, ColumnSepT2D)
											If asPartsITDd.Length >= 2 Then
												I(idx) = Val(StringToVal.FormatRegIndep(asPartsITDd(0).Trim))
												Q(idx) = Val(StringToVal.FormatRegIndep(asPartsITDd(asPartsITDd.GetUpperBound(0)).Trim))
											End If
										Else
											I(idx) = Double.NaN
											Q(idx) = Double.NaN
											CountOfInvalidSamples += 1
										End If
										lineIndexITDd += 1
									Next
									iRecordLen = I.Length
								Case eASCIIIQ1stValue.Q
									Dim asInITDd() As String
									Dim buffer_ITDd As String
									Dim TotalString As String = File.ReadAllText(FormatDescription.FileName)
									asInITDd = Manipulation.SplitFast(TotalString, LineEnd)
									Dim StartIndex As Integer
									Dim LengthOfRecord As Integer
									Dim recordLength As Integer
									ReadParameter.GetReadParam_ASCII(asInITDd.Length, FormatDescription, StartIndex, LengthOfRecord, recordLength)
									ReDim I(0 To LengthOfRecord - 1)
									ReDim Q(0 To LengthOfRecord - 1)
									buffer_ITDd = String.Empty
									Dim lineIndexITDd As Integer = StartIndex
									For idx = 0 To I.GetUpperBound(0) Step 1
										buffer_ITDd = asInITDd(lineIndexITDd).Trim
										If buffer_ITDd.Length > 0 Then
											Dim asPartsITDd() As String
											asPartsITDd = Manipulation.SplitFast(buffer_ITDd, ColumnSepT2D)
											If asPartsITDd.Length >= 2 Then
												' Q comes first in the line here, and the last part
												' is I.
												Q(idx) = Val(StringToVal.FormatRegIndep(asPartsITDd(0).Trim))
												I(idx) = Val(StringToVal.FormatRegIndep(asPartsITDd(asPartsITDd.GetUpperBound(0)).Trim))
											End If
										Else
											I(idx) = Double.NaN
											Q(idx) = Double.NaN
											CountOfInvalidSamples += 1
										End If
										lineIndexITDd += 1
									Next
									iRecordLen = I.Length
							End Select
					End Select
			End Select

			Return iRecordLen
		End Function 'LoadASCII

		''' <summary>
		''' Guesses from one text line. Both outputs start empty, and each stays empty when no guess
		''' is made.
		''' </summary>
		Public Overloads Shared Sub DetectColumnSeparator(ByVal TextLine As String, ByRef ColumnSeparator As String, ByRef DecimalSeparator As String)
			' Only these four characters are candidates, for both column and decimal separator. A
			' dot decimal or a space column is therefore never detected, and that result stays
			' empty.
			Dim ColumnSeps() As String = New String() {";", ",", ":", ControlChars.Tab}
			Dim csIdx As Integer
			Dim CountDecSep(0 To 3) As Integer
			Dim CountColumnSep(0 To 3) As Integer

			TextLine = TextLine.Trim
			ColumnSeparator = String.Empty
			DecimalSeparator = String.Empty

			'search for ColumnSep at the end of the string
			For csIdx = 0 To ColumnSeps.GetUpperBound(0) Step 1
				' A separator at the end of the trimmed line is taken as the column separator at
				' once, before any counting.
				If TextLine.EndsWith(ColumnSeps(csIdx)) Then
					ColumnSeparator = ColumnSeps(csIdx)
				End If
			Next csIdx

			'search Columnsep inside string
			If String.IsNullOrEmpty(ColumnSeparator) = True Then
				For csIdx = 0 To ColumnSeps.GetUpperBound(0) Step 1
					' Counts one candidate as the length lost when it is removed. This works
					' because every candidate is a single character. Example: "1,5;2,5" loses 2
					' characters for "," and 1 for ";".
					CountColumnSep(csIdx) = TextLine.Length - (TextLine.Replace(ColumnSeps(csIdx), String.Empty).Length) '<- count the number of itterations that the string appear
				Next csIdx
				' Inside the line, a separator is taken alone only when it is the sole candidate
				' present. A line with two different candidates falls through to the pair test
				' below.
				If CountColumnSep(0) <> 0 And CountColumnSep(1) = 0 And CountColumnSep(2) = 0 And CountColumnSep(3) = 0 Then
					ColumnSeparator = ColumnSeps(0)
				End If
				If CountColumnSep(0) = 0 And CountColumnSep(1) <> 0 And CountColumnSep(2) = 0 And CountColumnSep(3) = 0 Then
					ColumnSeparator = ColumnSeps(1)
				End If
				If CountColumnSep(0) = 0 And CountColumnSep(1) = 0 And CountColumnSep(2) <> 0 And CountColumnSep(3) = 0 Then
					ColumnSeparator = ColumnSeps(2)
				End If
				If CountColumnSep(0) = 0 And CountColumnSep(1) = 0 And CountColumnSep(2) = 0 And CountColumnSep(3) <> 0 Then
					ColumnSeparator = ColumnSeps(3)
				End If

				' A line holding N values has N-1 column separators and N decimal separators. So
				' two candidates whose counts differ by exactly one are taken as a pair: the
				' smaller count is the column separator and the larger the decimal. Example:
				' "1,5;2,5;3,5" counts ";" twice and "," three times, giving ";" as column and ","
				' as decimal. A later matching pair overwrites an earlier one.
				For csIdx = 0 To ColumnSeps.GetUpperBound(0) Step 1
					For csIdx_inner As Integer = csIdx To ColumnSeps.GetUpperBound(0) Step 1
						If CountColumnSep(csIdx) <> 0 And CountColumnSep(csIdx_inner) <> 0 Then
							If CountColumnSep(csIdx) + 1 = CountColumnSep(csIdx_inner) Then ' 25.11.09 - the decimal separator always appear at least two times in the file, assume that several values are in the file
								ColumnSeparator = ColumnSeps(csIdx)
								DecimalSeparator = ColumnSeps(csIdx_inner)
							End If
							If CountColumnSep(csIdx) = CountColumnSep(csIdx_inner) + 1 Then
								ColumnSeparator = ColumnSeps(csIdx_inner)
								DecimalSeparator = ColumnSeps(csIdx)
							End If
						End If
					Next csIdx_inner
				Next csIdx

			Else
				' A separator found at the line end is removed everywhere, so the decimal search
				' below counts only the remaining candidates.
				TextLine = TextLine.Replace(ColumnSeparator, String.Empty)
			End If

			'search for DecimalSeparator
			If Not String.IsNullOrEmpty(ColumnSeparator) And String.IsNullOrEmpty(DecimalSeparator) Then
				For csIdx = 0 To ColumnSeps.GetUpperBound(0) Step 1
					CountDecSep(csIdx) = TextLine.Length - (TextLine.Replace(ColumnSeps(csIdx), String.Empty).Length)
				Next csIdx
				If CountDecSep(0) <> 0 And CountDecSep(1) = 0 And CountDecSep(2) = 0 And CountDecSep(3) = 0 Then
					DecimalSeparator = ColumnSeps(0)
				End If
				If CountDecSep(0) = 0 And CountDecSep(1) <> 0 And CountDecSep(2) = 0 And CountDecSep(3) = 0 Then
					DecimalSeparator = ColumnSeps(1)
				End If
				If CountDecSep(0) = 0 And CountDecSep(1) = 0 And CountDecSep(2) <> 0 And CountDecSep(3) = 0 Then
					DecimalSeparator = ColumnSeps(2)
				End If
				If CountDecSep(0) = 0 And CountDecSep(1) = 0 And CountDecSep(2) = 0 And CountDecSep(3) <> 0 Then
					DecimalSeparator = ColumnSeps(3)
				End If
			End If
		End Sub 'DetectColumnSeparator

#End Region

		Private Overloads Shared Function FormaterValueToWrite(Of T)(ByVal Value As T, ByVal DecimalSeparator As String) As String
			' Str always writes "." as the decimal point and puts a leading space before
			' non-negative numbers, which Trim removes. Example: 3.25 with "," gives "3,25". An
			' empty separator removes the dot, so 3.25 is written as "325".
			Return Str(Value).Trim.Replace(".", DecimalSeparator)
		End Function

		''' <summary>
		''' Reads the left-to-right layouts SaveASCII writes: the rows (split by LineEnd) are joined
		''' and split by the sample separator. Interleaved gives 1st,2nd,1st,2nd...; the block layouts
		''' (Q after I, Q beside I) give all 1st values, then all 2nd values. Returns the sample count.
		''' </summary>
		Private Shared Function LoadASCII_L2R(ByVal FileName As String, ByVal SampleSep As String, ByVal LineEnd As String, ByVal Interleaved As Boolean, ByVal QFirst As Boolean, ByRef I() As Double, ByRef Q() As Double) As Integer
			Dim asL2R() As String = Manipulation.SplitFast(File.ReadAllText(FileName).Replace(LineEnd, SampleSep), SampleSep)
			Dim First(0 To asL2R.Length \ 2 - 1) As Double
			Dim Second(0 To asL2R.Length \ 2 - 1) As Double
			For idx As Integer = 0 To First.GetUpperBound(0) Step 1
				First(idx) = Val(StringToVal.FormatRegIndep(asL2R(If(Interleaved, 2 * idx, idx)).Trim))
				Second(idx) = Val(StringToVal.FormatRegIndep(asL2R(If(Interleaved, 2 * idx + 1, idx + First.Length)).Trim))
			Next idx
			If QFirst Then
				Q = First : I = Second
			Else
				I = First : Q = Second
			End If
			Return I.Length
		End Function

#Region "Get separator"
		''' <summary>
		''' Returns a separator for ASCII values.
		''' </summary>
		''' <param name="Value">Value of the type eASCIISeparator to get the representative character.</param>
		''' <returns>The representative character of the requested separator.</returns>
		''' <history>
		'''   08.03.2009  Regional settings supported
		''' </history>
		Private Shared Function GetASCIISeparator(ByVal Value As eASCIISeparator) As String
			' Regional entries read the current culture at each call, so the same setting can
			' yield different characters on different machines. Any value not listed, including
			' None, yields an empty string.
			Select Case Value
				Case eASCIISeparator.Dot
					Return "."
				Case eASCIISeparator.Comma
					Return ","
				Case eASCIISeparator.Colon
					Return ":"
				Case eASCIISeparator.SemiColon
					Return ";"
				Case eASCIISeparator.Space
					Return " "
				Case eASCIISeparator.Tab
					Return ControlChars.Tab
				Case eASCIISeparator.Cr
					Return ControlChars.Cr
				Case eASCIISeparator.Lf
					Return ControlChars.Lf
				Case eASCIISeparator.CrLf
					Return ControlChars.CrLf
				Case eASCIISeparator.Regional_Decimal
					Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
				Case eASCIISeparator.Regional_Group
					Return CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
				Case Else	' eASCIISeparator.None
					Return String.Empty
			End Select
		End Function 'GetASCIISeparator
#End Region

	End Class 'ASCII_IO
End Namespace 'BELLERIX
