Namespace InstControl

    Public Class InstrumentID

        ''' <summary>
        ''' Extracts the type of the instrument from the given instrument IDN string. 
        ''' </summary>
        Public Shared Function InstrumentFromIDN(ByVal InstIDN As String) As eInstrument
            Dim InstrumentType As String = String.Empty
            Dim InstrumentID As String = String.Empty
            Return InstrumentFromIDN(InstIDN, InstrumentType, InstrumentID)
        End Function

        ''' <summary>
        ''' Removes the vendor part (the first field) from the given string
        ''' </summary>
        ''' <param name="InstIDN">InstrumentIDN</param>
        ''' <returns>IDN string without the vendor part</returns>
        Public Shared Function RemoveRS(ByVal InstIDN As String) As String
            ' "Vendor,FSU26,123,1.0" becomes "FSU26,123,1.0". Commas in the remaining fields are
            ' kept.
            Dim resultList As New List(Of String)(InstIDN.Split(","c))
            If resultList.Count > 0 Then
                resultList.RemoveAt(0)
                Return Join(resultList.ToArray, ",")
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Extracts the type of the instrument and the ModelID from the given instrument IDN string. 
        ''' </summary>
        ''' <param name="InstrumentType">Will return the type of the device (e.g. FSU) from the given IDN</param>
        ''' <param name="ModelID">Will return the ModelID (e.g 26 for FSU26) from the given IDN</param>
        ''' <returns>eInstrument</returns>
        Public Shared Function InstrumentFromIDN(ByVal InstIDN As String, ByRef InstrumentType As String, ByRef ModelID As String) As eInstrument
            Dim index As Integer
            Dim subString As String
            ' Split always returns at least one element, so resultArray(0) exists even without a
            ' comma; a null InstIDN throws here.
            Dim resultArray() As String = InstIDN.Split(","c)
            Dim vendorString As String = resultArray(0)
            Dim modelString As String

            ' Both vendor words must appear in the first field, in any case and any order, or the
            ' result is Unknown.
            If Not vendorString.ToUpper.Contains("ROHDE") Then
                Return eInstrument.Unknown
            End If

            If Not vendorString.ToUpper.Contains("SCHWARZ") Then
                Return eInstrument.Unknown
            End If

            If resultArray.Length < 2 Then
                Return eInstrument.Unknown
            End If

            modelString = resultArray(1).Trim()
            index = 0
            ' The model field is cut at its first digit, or just past its first space or dash. For
            ' example, "FSU26" gives type "FSU" and ModelID "26", and "SMIQ 03B" gives type "SMIQ"
            ' and ModelID "03B".
            Do
                subString = modelString.Substring(index, 1)

                If subString = "0" _
                 OrElse subString = "1" _
                 OrElse subString = "2" _
                 OrElse subString = "3" _
                 OrElse subString = "4" _
                 OrElse subString = "5" _
                 OrElse subString = "6" _
                 OrElse subString = "7" _
                 OrElse subString = "8" _
                 OrElse subString = "9" Then
                    InstrumentType = modelString.Substring(0, index)
                    Exit Do

                ElseIf subString = " " OrElse subString = "-" Then
                    'spaces or dashes end the first part of the idn for older instruments, skip it and go to the next char
                    InstrumentType = modelString.Substring(0, index)
                    index += 1
                    Exit Do

                End If

                ' If neither a digit, a space nor a dash comes before the last character,
                ' InstrumentType keeps the caller's value and ModelID is only the last character.
                index += 1
            Loop Until index = modelString.Length - 1

            ModelID = modelString.Substring(index)

            Dim fromEnum As eInstrument
            'Loop through all elements of the enumeration. Use the ones that match the type, 
            'the rest is rejected.
            For Each fromEnum In [Enum].GetValues(GetType(eInstrument))

                Dim desc As String = BELLERIX.ComponentModel.EnumDesciptionConverter.GetEnumDescription(fromEnum)
                If InstrumentType = desc Then 'match between type and description
                    Return fromEnum
                End If
            Next

            Return eInstrument.Unknown
        End Function

        ''' <summary>
        ''' Returns TRUE if the parameter is an analyzer
        ''' </summary>
        Public Shared Function IsAnalyzer(ByVal InstrumentType As eInstrument) As Boolean

            ' The InfoEx text must match exactly, case included.
            If BELLERIX.Attributes.InfoEx.GetInfoEx(InstrumentType) = "Analyzer" Then
                Return True
            End If
            Return False

        End Function

        Public Shared Function IsGenerator(ByVal InstrumentType As eInstrument) As Boolean
            If BELLERIX.Attributes.InfoEx.GetInfoEx(InstrumentType) = "Generator" Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Extracts the Model-ID from the given instrument IDN string. 
        ''' </summary>
        ''' <param name="InstIDN">IDN STRING</param>
        ''' <returns>INTEGER, -1 in case of an ERROR </returns>
        Public Shared Function ModelIDFromIDN(ByVal InstIDN As String) As Integer
            Dim InstrType As String = String.Empty
            Dim ModelID As String = String.Empty

            InstrumentFromIDN(InstIDN, InstrType, ModelID)

            If Not String.IsNullOrEmpty(ModelID) Then
                'seperate the modelID from the special firmware
                Dim Index As Integer = 0
                Do
                    Select Case ModelID.Substring(Index, 1)
                        Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                        Case Else
                            Exit Do
                    End Select
                    Index += 1
                Loop Until Index = ModelID.Length

                ' Only the leading digits are kept, so "03B" returns 3. If the first character is
                ' not a digit, the empty string fails the conversion to Integer and -1 is
                ' returned.
                Try
                    Return ModelID.Substring(0, Index)
                Catch ex As Exception
                    Return -1
                End Try
            Else
                Return -1
            End If

        End Function

    End Class

End Namespace
