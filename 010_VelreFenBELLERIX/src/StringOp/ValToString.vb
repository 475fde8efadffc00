Namespace StringOp
''' <summary>
''' Shared helpers that turn numbers into display text with unit prefixes, and into delimited lists
''' for SCPI instrument commands and Matlab.
''' </summary>
Public Class ValToString

    ''' <summary>
    ''' Gets the Formatstring with the Unit to be used at
    ''' <see cref="ValToString.Convert(Double, VelreFen.BELLERIX.StringOp.ePredefFormats, Boolean)" >ValToString.Convert(Double, VelreFen.BELLERIX.StringOp.ePredefFormats, Boolean)</see>
    ''' and <see cref="ValToString.Convert(Double, VelreFen.BELLERIX.StringOp.ePredefFormats, String)">ValToString.Convert(Double, VelreFen.BELLERIX.StringOp.ePredefFormats, String)</see>
    ''' </summary>
    ''' <param name="Predef">The Predefined Unit</param>
    ''' <returns>The Unit Formatstring</returns>
    ''' <remarks></remarks>
    Public Shared Function PredefFormatString(ByVal Predef As Global.VelreFen.BELLERIX.StringOp.ePredefFormats) As String
        ' None, IntegerNumber and any member without a case give an empty unit. A new enum member
        ' needs a case here and in both Convert overloads below, or it falls to their Else
        ' defaults.
        Select Case Predef
            Case ePredefFormats.None
                Return String.Empty
            Case ePredefFormats.IntegerNumber
                Return String.Empty
            Case ePredefFormats.dB
                Return "dB"
            Case ePredefFormats.dBm
                Return "dBm"
            Case ePredefFormats.dBc
                Return "dBc"
            Case ePredefFormats.Hz
                Return "Hz"
            Case ePredefFormats.Percentage
                Return "%"
            Case ePredefFormats.Degree
                Return "°"
            Case ePredefFormats.s
                Return "s"
            Case ePredefFormats.Samples_Integer
                Return "Samples"
            Case ePredefFormats.Samples_Float
                Return "Samples"
            Case ePredefFormats.Volt
                Return "V"
            Case ePredefFormats.VoltVolt
                Return "V²"
            Case ePredefFormats.dBVolt
                Return "dBV"
            Case ePredefFormats.Watt
                Return "W"
            Case ePredefFormats.Per_Second
                Return "/s"
            Case Else
                Return String.Empty
        End Select

    End Function
#Region "Convert Double to String"
    ''' <summary>
    ''' Formats a value based on its <paramref name="Predef">Predefined Format</paramref> to a String
    ''' </summary>
    ''' <param name="Value">Value as Double</param>
    ''' <param name="Predef">The predefined Format</param>
    ''' <returns>A String containing Value with Prefix/Suffix and Unit</returns>
    ''' <remarks>This Function calls <see cref="ValToString.Convert(Double, ePredefFormats, Boolean)" >(Double, Predefined Format, Boolean = false)</see></remarks>
    Public Overloads Shared Function Convert(ByVal Value As Double, ByVal Predef As ePredefFormats) As String
        Return Convert(Value, Predef, False)
    End Function
    ''' <summary>
    ''' Formats a value based on its <paramref name="Predef">Predefined Format</paramref> to a String
    ''' </summary>
    ''' <param name="Value">Value as Double</param>
    ''' <param name="Predef">The predefined Format</param>
    ''' <param name="AutoFormat">If Value is > 1000  or &lt; 0.001, Auto formatting with Unit Prefixes apply<br />E.g. 30000 Hz = 30 kHz</param>
    ''' <returns>A String containing Value with Prefix/Suffix and Unit</returns>
    ''' <remarks>This Function calls <see cref="ValToString.Convert(Double, ePredefFormats, String)" >(Double, Predefined Format, FormatString)</see> with predefined formatstring</remarks>
    Public Overloads Shared Function Convert(ByVal Value As Double, ByVal Predef As ePredefFormats, ByVal AutoFormat As Boolean) As String
        ' AutoFormat only chooses the number format. True passes an empty format string, so Format
        ' uses general formatting (30000 stays "30000"). Whether prefixes are used is decided per
        ' unit in the next overload, not here.
        Select Case Predef
            Case ePredefFormats.None
                ' None ignores AutoFormat and the unit table, and formats with an empty format
                ' string and no unit.
                Return Convert(Value, "", "", False, False, True)
            Case ePredefFormats.IntegerNumber
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0")))
            Case ePredefFormats.dB
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.0")))
            Case ePredefFormats.dBm
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.0")))
            Case ePredefFormats.dBc
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.0")))
            Case ePredefFormats.Hz
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.Percentage
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.Degree
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.s
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.Samples_Integer
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0")))
            Case ePredefFormats.Samples_Float
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.Volt
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.VoltVolt
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.dBVolt
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.Watt
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case ePredefFormats.Per_Second
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
            Case Else
                ' Units without a case format with "0.00".
                Return Convert(Value, Predef, CStr(IIf(AutoFormat, String.Empty, "0.00")))
        End Select
    End Function


    ''' <summary>
    ''' Formats a value based on its <paramref name="Predef">Predefined Format</paramref> and a <paramref name="FormatString">Formatstring</paramref> to a String
    ''' </summary>
    ''' <param name="Value">Value as Double</param>
    ''' <param name="Predef">The predefined Format</param>
    ''' <param name="FormatString">Formatstring, can be an <see cref="System.Globalization.NumberFormatInfo">NumberFormatInfo String </see>
    ''' <example>"0.00" for "12.34"</example>
    ''' </param>
    ''' <returns>A String containing Value with Prefix/Suffix and Unit</returns>
    ''' <remarks>This Function calls <see cref="ValToString.Convert(Double, String, String, Boolean, Boolean, Boolean)" >(Double, UnitString, FormatString, Usekm, UsePlus, RegionIndependent)</see> with unit bases on the predefined value</remarks>
    Public Overloads Shared Function Convert(ByVal Value As Double, ByVal Predef As ePredefFormats, ByVal FormatString As String) As String
        Dim UnitString As String = PredefFormatString(Predef)
        ' The fourth argument decides prefixes. Only Hz above 1, s, Volt, VoltVolt, Watt and
        ' unlisted units get k/M/G/m/µ/n/p/f. dB, dBm, dBc, dBVolt, Percentage, Degree, Samples
        ' and Per_Second always print the plain value.
        Select Case Predef
            Case ePredefFormats.None
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.IntegerNumber
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.dB
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.dBm
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.dBc
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.Hz
                ' Frequencies of 1 Hz or less stay unscaled, so 0.5 Hz with "0.00" prints as "0.50
                ' Hz" rather than "500.00 mHz".
                If System.Math.Abs(Value) > 1 Then
                    Return Convert(Value, UnitString, FormatString, True, False, True)
                Else
                    Return Convert(Value, UnitString, FormatString, False, False, True)
                End If
            Case ePredefFormats.Percentage
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.Degree
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.s
                Return Convert(Value, UnitString, FormatString, True, False, True)
            Case ePredefFormats.Samples_Integer
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.Samples_Float
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.Volt
                Return Convert(Value, UnitString, FormatString, True, False, True)
            Case ePredefFormats.VoltVolt
                Return Convert(Value, UnitString, FormatString, True, False, True)
            Case ePredefFormats.dBVolt
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case ePredefFormats.Watt
                Return Convert(Value, UnitString, FormatString, True, False, True)
            Case ePredefFormats.Per_Second
                Return Convert(Value, UnitString, FormatString, False, False, True)
            Case Else
                Return Convert(Value, UnitString, FormatString, True, False, True)
        End Select
    End Function

    ''' <overloads>Formats a value info a String with a based on the UnitString, the Formatstring and prefixes</overloads>
    ''' <summary>
    ''' Formats a value based on a <paramref name="BaseUnit">BaseUnit String</paramref>, a <paramref name="FormatString">Formatstring</paramref>, prefix options to a String
    ''' </summary>
    ''' <param name="Value">Value as Double</param>
    ''' <param name="BaseUnit">BaseUnit as String, e.g. "Hz".
    ''' <remarks>If BaseUnit = "", Return value will be empty</remarks>
    ''' </param>
    ''' <param name="FormatString">Formatstring, can be a <see cref="System.Globalization.NumberFormatInfo">NumberFormatInfo String </see>
    ''' <example>"0.00" for "12.34"</example>
    ''' </param>
    ''' <param name="UsekMG">If Value is > 1000  or &lt; 0.001, Auto formatting with Unit Prefixes apply<br />E.g. 30000 Hz = 30 kHz</param>
    ''' <param name="UsePlus">If Value is >0, "+"is appended</param>
    ''' <param name="RegIndep">Formats the Value into a form like "23,23 MHz" or "23,23 MHz"</param>
    ''' <returns>A String containing Value with Prefix/Suffix and Unit<br />If Format String does not fit the Number, Format exception will be raised</returns>
    ''' <remarks>This is the routine which does all the work. Be sure to check the correct Unit Prefix is given</remarks>
    Public Overloads Shared Function Convert(ByVal Value As Double, ByVal BaseUnit As String, Optional ByVal FormatString As String = "", Optional ByVal UsekMG As Boolean = True, Optional ByVal UsePlus As Boolean = True, Optional ByVal RegIndep As Boolean = False) As String

        ' Every other Convert overload ends here. Format is Strings.Format, which follows the
        ' current culture unless RegIndep passes the result to StdNumFormat.
        Dim Retval As String

        Dim tempValue As Double
        tempValue = Value

        Retval = String.Empty
        ' This unscaled text is the result whenever no prefix band below matches: when UsekMG is
        ' False, for zero, and for magnitudes below 1e-15 or at 1e12 and above.
        Retval = Format(tempValue, FormatString) & " " & BaseUnit

        ' The bands are half-open and do not overlap, so at most one branch rewrites Retval. With
        ' "0.00", 30000 falls in [1e3, 1e6) and becomes "30.00 kHz", and 0.0025 falls in [1e-3, 1)
        ' and becomes 2.5 with an "m" prefix.
        If UsekMG Then

            If tempValue = 0 Then
                Convert = "0 " & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= 1 And System.Math.Abs(tempValue) < 1000 Then
                Retval = Format(tempValue, FormatString) & " " & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= 1000 And System.Math.Abs(tempValue) < (1000 ^ 2) Then
                Retval = Format(tempValue / 1000, FormatString) & " k" & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= (1000 ^ 2) And System.Math.Abs(tempValue) < (1000 ^ 3) Then
                Retval = Format(tempValue / (1000 ^ 2), FormatString) & " M" & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= (1000 ^ 3) And System.Math.Abs(tempValue) < (1000 ^ 4) Then
                Retval = Format(tempValue / (1000 ^ 3), FormatString) & " G" & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= 0.001 And System.Math.Abs(tempValue) < 1 Then
                Retval = Format(tempValue * 1000, FormatString) & " m" & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= 0.000001 And System.Math.Abs(tempValue) < 0.001 Then
                Retval = Format(tempValue * (1000 ^ 2), FormatString) & " µ" & BaseUnit
            End If
            ' 1000 ^ (-3) is 1e-9, so this band covers [1e-9, 1e-6) and multiplies by 1e9, e.g.
            ' 4.7e-9 gives 4.7 with an "n" prefix.
            If System.Math.Abs(tempValue) >= (1000 ^ (-3)) And System.Math.Abs(tempValue) < (1000 ^ (-2)) Then
                Retval = Format(tempValue * (1000 ^ 3), FormatString) & " n" & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= (1000 ^ (-4)) And System.Math.Abs(tempValue) < (1000 ^ (-3)) Then
                Retval = Format(tempValue * (1000 ^ 4), FormatString) & " p" & BaseUnit
            End If
            If System.Math.Abs(tempValue) >= (1000 ^ (-5)) And System.Math.Abs(tempValue) < (1000 ^ (-4)) Then
                Retval = Format(tempValue * (1000 ^ 5), FormatString) & " f" & BaseUnit
            End If

        End If

        ' Zero counts as non-negative and gets a "+". Negative numbers keep the minus that Format
        ' produced.
        If UsePlus Then
            If tempValue >= 0 Then
                Retval = "+" & Retval
            End If
        End If

        ' This runs last, so StdNumFormat receives the plus sign, prefix and unit along with the
        ' number.
        If RegIndep Then
            Retval = StringOp.StringToVal.StdNumFormat(Retval)
        End If

        ' Trim removes the trailing space left when BaseUnit is empty, so None gives "12.5" rather
        ' than "12.5 ".
        Return Trim(Retval)

    End Function

    ''' <overloads>
    ''' Returns a string with the Elements of a<paramref name="List">Long Array</paramref> values ready to be put into the SCPI command
    ''' </overloads>
    ''' <summary>
    ''' Returns a string with the Elements of a<paramref name="List">Long Array</paramref> values ready to be put into the SCPI command
    ''' </summary>
    ''' <param name="List">Long Array as Reference. Parameters are passed by Reference to improve performance.</param>
    ''' <returns>A String array containing the Values ready to be used for a SCPI Command</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Convert(ByRef List() As Long) As String()
        ' For an empty array GetUpperBound(0) is -1, which declares a zero-length result, so empty
        ' input returns an empty array. List is only read.
        Dim Retval(List.GetUpperBound(0)) As String
        Dim s As Integer

        For s = 0 To List.GetUpperBound(0)
            ' CStr of a Long has no group separators: 123456 gives "123456".
            Retval(s) = CStr(List(s))
        Next

        Return Retval
    End Function
#End Region

#Region "SCPI/Matlab Conversion single and lists"
    ''' <summary>
    ''' Converts a <paramref name="Value">Boolean</paramref> into a SCPI usable number
    ''' </summary>
    ''' <param name="Value">Boolean value to be transformed to SCPI command, e.g.: "ON"</param>
    ''' <returns>A string containing "1" for True and "0" for False</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SCPINum(ByVal Value As Boolean) As String
        ' SCPI Boolean parameters accept 1 and 0 as the numeric forms of ON and OFF.
        If Value = True Then
            Return "1"
        Else
            Return "0"
        End If
    End Function

#Region "Float"

    ''' <summary>
    ''' Converts a <paramref name="Values">Float (Single) </paramref> into a SCPI usable number
    ''' </summary>
    ''' <param name="Value">Float value to be transformed to SCPI command, e.g.: 123.321</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Value As Single) As String
        Return SCPINum(Value, "")
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Value">Float (Single) </paramref> into a SCPI usable number
    ''' </summary>
    ''' <param name="Value">Float value to be transformed to SCPI command, e.g.: 123.321</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Value As Single, ByVal Format As String) As String
        ' Str always writes "." as the decimal separator whatever the culture. It puts a leading
        ' space before non-negative numbers, which Trim removes: 1.5 gives " 1.5", then "1.5".
        If String.IsNullOrEmpty(Format) Then
            Return Str(Value).Trim
        Else
            Return StringOp.StringToVal.FormatRegIndep(Microsoft.VisualBasic.Trim(Str(Value)), Format)
        End If
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Floats</paramref> into a SCPI usable list of floats
    ''' </summary>
    ''' <param name="Values">Array of Floats to be transformed to SCPI command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Single, ByVal Delimiter As String, ByVal Format As String) As String
        Dim Retval As New System.Text.StringBuilder
        ' All elements but the last are followed by Delimiter, and the last is appended alone, so
        ' {1.5, 2} with "," gives "1.5,2". For an empty array the loop runs 0 to -2 and the Length
        ' check skips the tail, so the result is "".
        For n As Integer = 0 To Values.GetUpperBound(0) - 1
            Retval.Append(SCPINum(Values(n), Format) & Delimiter)
        Next

        If Values.Length > 0 Then _
            Retval.Append(SCPINum(Values(Values.GetUpperBound(0)), Format))

        Return Retval.ToString
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Floats</paramref> into a SCPI usable list of floats
    ''' </summary>
    ''' <param name="Values">Array of Floats to be transformed to SCPI command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Single, ByVal Delimiter As String) As String
        Return SCPINum(Values, Delimiter, "")
    End Function
#End Region

#Region "Double"

    ''' <summary>
    ''' Converts a <paramref name="Value">Double</paramref> into a SCPI usable number
    ''' </summary>
    ''' <param name="Value">double value to be transformed to SCPI command, e.g.: 123.321</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Value As Double, ByVal Format As String) As String
        If String.IsNullOrEmpty(Format) Then
            Return Str(Value).Trim
        Else
            Return StringOp.StringToVal.FormatRegIndep(Microsoft.VisualBasic.Trim(Str(Value)), Format)
        End If
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Value">Double</paramref> into a SCPI usable number
    ''' </summary>
    ''' <param name="Value">double value to be transformed to SCPI command, e.g.: 123.321</param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Value As Double) As String
        Return SCPINum(Value, "")
    End Function


    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Doubles</paramref> into a SCPI usable list of doubles
    ''' </summary>
    ''' <param name="Values">Array of Doubles to be transformed to SCPI command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Double, ByVal Delimiter As String, ByVal Format As String) As String
        Dim Retval As New System.Text.StringBuilder

        ' Same joining rule as the Single list: the delimiter goes only between elements, and an
        ' empty array gives "".
        For n As Integer = 0 To Values.GetUpperBound(0) - 1
            Retval.Append(SCPINum(Values(n), Format) & Delimiter)
        Next

        If Values.Length > 0 Then _
            Retval.Append(SCPINum(Values(Values.GetUpperBound(0)), Format))

        Return Retval.ToString

    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Doubles</paramref> into a SCPI usable list of doubles
    ''' </summary>
    ''' <param name="Values">Array of Doubles to be transformed to SCPI command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Double, ByVal Delimiter As String) As String
        Return SCPINum(Values, Delimiter, "")
    End Function
#End Region

#Region "Int32"

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Integers</paramref> into a SCPI usable list of integers
    ''' </summary>
    ''' <param name="Values">Array of Integers to be transformed to SCPI command, e.g.: {1,-23,33,314}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Int32, ByVal Delimiter As String, ByVal Format As String) As String
        Dim Retval As New System.Text.StringBuilder

        For n As Integer = 0 To Values.GetUpperBound(0) - 1
            ' Each Int32 element widens to Int64, so the Int64 single-value overload formats it.
            Retval.Append(SCPINum(Values(n), Format) & Delimiter)
        Next

        If Values.Length > 0 Then _
            Retval.Append(SCPINum(Values(Values.GetUpperBound(0)), Format))

        Return Retval.ToString

    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Integers</paramref> into a SCPI usable list of integers
    ''' </summary>
    ''' <param name="Values">Array of Integers to be transformed to SCPI command, e.g.: {1,-23,33,314}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Int32, ByVal Delimiter As String) As String
        Return SCPINum(Values, Delimiter, String.Empty)
    End Function

#End Region

#Region "Int64"
    ''' <summary>
    ''' Converts a <paramref name="Value">Integer</paramref> into a SCPI usable number
    ''' </summary>
    ''' <param name="Value">Integer value to be transformed to SCPI command, e.g.: 123321</param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If any Format string is specified, StringOp.FormatRegIndep is used.</remarks>
    Public Overloads Shared Function SCPINum(ByVal Value As Int64) As String
        Return SCPINum(Value, String.Empty)
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Value">Integer</paramref> into a SCPI usable number
    ''' </summary>
    ''' <param name="Value">Integer value to be transformed to SCPI command, e.g.: 123321</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00".
    ''' Number separators will be removed.</param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Value As Int64, ByVal Format As String) As String
        If String.IsNullOrEmpty(Format) Then
            ' Str gives " 42" for 42 and "-42" for -42; Trim leaves "42" and "-42" with no
            ' separators.
            Return Str(Value).Trim
        Else
            Return StringOp.StringToVal.FormatRegIndep(Microsoft.VisualBasic.Trim(Str(Value)), Format)
        End If
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Integers</paramref> into a SCPI usable list of integers
    ''' </summary>
    ''' <param name="Values">Array of Integers to be transformed to SCPI command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Int64, ByVal Delimiter As String) As String
        Return SCPINum(Values, Delimiter, String.Empty)
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Integers</paramref> into a SCPI usable list of integers
    ''' </summary>
    ''' <param name="Values">Array of Integers to be transformed to SCPI command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00".
    ''' Number separators will be removed.</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function SCPINum(ByVal Values() As Int64, ByVal Delimiter As String, ByVal Format As String) As String
        Dim Retval As New System.Text.StringBuilder

        For n As Integer = 0 To Values.GetUpperBound(0) - 1
            Retval.Append(SCPINum(Values(n), Format) & Delimiter)
        Next

        If Values.Length > 0 Then _
            Retval.Append(SCPINum(Values(Values.GetUpperBound(0)), Format))

        Return Retval.ToString

    End Function

#End Region


    ''' <summary>
    ''' Converts a <paramref name="Value">Float</paramref> into a Matlab usable number including space for Kilo prefixes
    ''' </summary>
    ''' <param name="Value">Float value to be transformed to Matlab command, e.g.: 123.321</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function MatlabNum(ByVal Value As Single) As String
        Return MatlabNum(Value, "")
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Value">Float</paramref> into a Matlab usable number including space for Kilo prefixes
    ''' </summary>
    ''' <param name="Value">Float value to be transformed to Matlab command, e.g.: 123.321</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function MatlabNum(ByVal Value As Single, ByVal Format As String) As String
        Dim Retval As String = String.Empty
        If String.IsNullOrEmpty(Format) Then
            Retval = Str(Value).Trim
        Else
            Retval = StringOp.StringToVal.FormatRegIndep(Trim(Str(Value)), Format)
        End If

        ' Replaces German-culture text for NaN and infinity, where it appears, with Matlab's NaN,
        ' -Inf and Inf tokens.
        Retval = Retval.Replace("n. def.", "NaN").Replace("-unendlich", "-Inf").Replace("unendlich", "Inf")

        Return Retval
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Floats</paramref> into a Matlab usable list of Floats
    ''' </summary>
    ''' <param name="Values">Array of Floats to be transformed to Matlab command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    Public Overloads Shared Function MatlabNum(ByVal Values() As Single, ByVal Delimiter As String) As String
        Return MatlabNum(Values, Delimiter, "")
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Floats</paramref> into a Matlab usable list of Floats
    ''' </summary>
    ''' <param name="Values">Array of Floats to be transformed to Matlab command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function MatlabNum(ByVal Values() As Single, ByVal Delimiter As String, ByVal Format As String) As String
        Dim Retval As New System.Text.StringBuilder

        ' Unlike the SCPI lists, every element here is followed by Delimiter, the last one
        ' included: {1, 2} with ";" gives "1;2;". An empty array gives "".
        For n As Integer = 0 To Values.GetUpperBound(0)
            Retval.Append(MatlabNum(Values(n), Format) & Delimiter)
        Next

        Return Retval.ToString
    End Function


    ''' <summary>
    ''' Converts a <paramref name="Values">Double</paramref> into a Matlab usable number including space for Kilo prefixes
    ''' </summary>
    ''' <param name="Value">Double value to be transformed to Matlab command, e.g.: 123.321</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function MatlabNum(ByVal Value As Double, ByVal Format As String) As String
        Dim Retval As String = String.Empty
        If String.IsNullOrEmpty(Format) Then
            Retval = Str(Value).Trim
        Else
            Retval = StringOp.StringToVal.FormatRegIndep(Trim(Str(Value)), Format)
        End If

        Retval = Retval.Replace("n. def.", "NaN").Replace("-unendlich", "-Inf").Replace("unendlich", "Inf")

        Return Retval
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Value">Double</paramref> into a Matlab usable number including space for Kilo prefixes
    ''' </summary>
    ''' <param name="Value">Double value to be transformed to Matlab command, e.g.: 123.321</param>
    ''' <returns>A string containing Value without thousand separator.</returns>
    Public Overloads Shared Function MatlabNum(ByVal Value As Double) As String
        Return MatlabNum(Value, "")
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Doubles</paramref> into a Matlab usable list of Doubles
    ''' </summary>
    ''' <param name="Values">Array of Doubles to be transformed to Matlab command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function MatlabNum(ByVal Values() As Double, ByVal Delimiter As String, ByVal Format As String) As String
        Dim Retval As New System.Text.StringBuilder

        ' Same trailing-delimiter rule as the Single Matlab list.
        For n As Integer = 0 To Values.GetUpperBound(0)
            Retval.Append(MatlabNum(Values(n), Format) & Delimiter)
        Next

        Return Retval.ToString

    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Doubles</paramref> into a Matlab usable list of Doubles
    ''' </summary>
    ''' <param name="Values">Array of Doubles to be transformed to Matlab command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    Public Overloads Shared Function MatlabNum(ByVal Values() As Double, ByVal Delimiter As String) As String
        Return MatlabNum(Values, Delimiter, "")
    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Integers</paramref> into a Matlab usable list of Integers
    ''' </summary>
    ''' <param name="Values">Array of Integers to be transformed to Matlab command, e.g.: {1.23!,-23.321,333.333,3.14159}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <param name="Format"> If Format is specified, StringOp.FormatRegIndep is used.
    ''' Format should be specified with Dec. point, e.g.: "0.00"
    ''' </param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    ''' <remarks>If Format string is invalid, format exception is raised</remarks>
    Public Overloads Shared Function MatlabNum(ByVal Values() As Int32, ByVal Delimiter As String, ByVal Format As String) As String
        Dim Retval As New System.Text.StringBuilder

        For n As Integer = 0 To Values.GetUpperBound(0) - 1
            ' Each Int32 goes through Single, which holds integers exactly only up to 16,777,216
            ' in magnitude, so larger values can come out rounded. This list has no trailing
            ' delimiter, unlike the Single and Double Matlab lists.
            Retval.Append(MatlabNum(CSng(Values(n)), Format) & Delimiter)
        Next

        If Values.Length > 0 Then _
            Retval.Append(MatlabNum(CSng(Values(Values.GetUpperBound(0))), Format))

        Return Retval.ToString

    End Function

    ''' <summary>
    ''' Converts a <paramref name="Values">Array of Integers</paramref> into a Matlab usable list of Integers
    ''' </summary>
    ''' <param name="Values">Array of Integers to be transformed to Matlab command, e.g.: {1,-23,33,314}</param>
    ''' <param name="Delimiter">The delimeter of the list, e.g.: Chr(10) for newline</param>
    ''' <returns>A string containing a list separated by Delimeter without thousand separator.</returns>
    Public Overloads Shared Function MatlabNum(ByVal Values() As Int32, ByVal Delimiter As String) As String
        Return MatlabNum(Values, Delimiter, "")
    End Function
#End Region

#Region "Joins List of values"
    ''' <summary>
    ''' Joins a Array of Values into one string
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <returns>String containing List elements without delimeter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Integer) As String

        ' With an empty delimiter the values run together: {1, 23} gives "123".
        Return Join(Field, String.Empty)

    End Function

    ''' <summary>
    ''' Joins a Array of Values into one string with separation by Delimeter
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <param name="Delimiter">Delimiter</param>
    ''' <returns>String containing List elements separated by Delimiter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Integer, ByVal Delimiter As String) As String

        ' Goes through SCPINum, so the text has "." as decimal separator and no thousands
        ' separators. Field is only read.
        Return SCPINum(Field, Delimiter)

    End Function

    ''' <summary>
    ''' Joins a Array of Values into one string
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <returns>String containing List elements without delimeter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Long) As String

        Return Join(Field, String.Empty)

    End Function

    ''' <summary>
    ''' Joins a Array of Values into one string with separation by Delimeter
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <param name="Delimiter">Delimiter</param>
    ''' <returns>String containing List elements separated by Delimiter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Long, ByVal Delimiter As String) As String

        Return SCPINum(Field, Delimiter)

    End Function

    ''' <summary>
    ''' Joins a Array of Values into one string
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <returns>String containing List elements without delimeter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Single) As String

        Return Join(Field, String.Empty)

    End Function

    ''' <summary>
    ''' Joins a Array of Values into one string with separation by Delimeter
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <param name="Delimiter">Delimiter</param>
    ''' <returns>String containing List elements separated by Delimiter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Single, ByVal Delimiter As String) As String

        Return SCPINum(Field, Delimiter)

    End Function

    ''' <summary>
    ''' Joins a Array of Values into one string
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <returns>String containing List elements without delimeter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Double) As String

        Return Join(Field, String.Empty)

    End Function

    ''' <summary>
    ''' Joins a Array of Values into one string with separation by Delimeter
    ''' </summary>
    ''' <param name="Field">Array of Values</param>
    ''' <param name="Delimiter">Delimiter</param>
    ''' <returns>String containing List elements separated by Delimiter</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Join(ByRef Field() As Double, ByVal Delimiter As String) As String

        Return SCPINum(Field, Delimiter)

    End Function

#End Region


End Class
End Namespace
