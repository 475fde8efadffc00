Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Namespace FileIO


	Public Class FilterFile_IO

		''' <summary>
		''' Coefficients are read only after a line that starts with "numerator", in any case. Blank
		''' lines and lines starting with "%" are skipped. Errors come back as the return value
		''' rather than being thrown, and Nothing means success. Both arrays are assigned before
		''' that check, so they come back empty when the tag is missing.
		''' </summary>
		Public Shared Function LoadFCF_FIR(FileName As String, ByRef Numerator_real() As Double, ByRef Numerator_imag() As Double) As Exception


			Dim NumeratorSectionFound As Boolean = False
			Dim TmpList As New List(Of Double)
			Dim TmpList_imag As New List(Of Double)

			For Each Line As String In IO.File.ReadAllLines(FileName)
				Dim s As String = Line
				s = s.Trim
				If s.Length > 0 AndAlso Not s.StartsWith("%") Then

					Dim RecSplit() As String
					Dim RecMulti As Double

					If s.ToLower.StartsWith("numerator") Then
						NumeratorSectionFound = True
					ElseIf NumeratorSectionFound Then
						s = s.Replace(" ", String.Empty)

						' A complex term such as "-0.25-0.5i" loses its trailing "i", then is
						' split on its inner sign (not an exponent's sign). That example gives
						' real -0.25 and imaginary -0.5.
						If s.EndsWith("i") Then
							s = s.Substring(0, s.Length - 1)
							RecSplit = {}
							RecMulti = 1
							' The leading minus is removed first and kept as the sign of the real part;
							' the split then cuts before the sign of the imaginary part (not an exponent's).
							If s.StartsWith("-") Then
								s = s.Substring(1)
								RecMulti = -1
							End If
							RecSplit = System.Text.RegularExpressions.Regex.Split(s, "(?<=[^eE])(?=[+-])")
							TmpList.Add(RecMulti * Val(RecSplit(0)))
							TmpList_imag.Add(Val(RecSplit(1)))
						Else
							TmpList.Add(Val(s))
							TmpList_imag.Add(0)
						End If
					End If

				End If
			Next


			Numerator_real = TmpList.ToArray
			Numerator_imag = TmpList_imag.ToArray
			If Not NumeratorSectionFound Then Return New System.ExecutionEngineException("Numerator tag was not found, so the file seems not to contain a MATLAB FCF FIR filter")

			Return Nothing

		End Function


	End Class

End Namespace
