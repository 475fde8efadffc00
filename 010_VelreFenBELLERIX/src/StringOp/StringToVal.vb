Imports System.Globalization
Imports VelreFen.BELLERIX.Converter

Namespace StringOp
''' <summary>
'''   Provides conversion methods for string to value conversion.
''' </summary>
Public Class StringToVal

    ''' <summary>
    ''' Invariant culture makes parsing independent of the regional settings. It expects a full stop
    ''' as the decimal mark.
    ''' </summary>
    Private Shared NoCulture As CultureInfo = CultureInfo.InvariantCulture

#Region "FormatRegIndep"
    ''' <summary>
    '''   Formats a Double value into a region independent format regardless the actual system settings.
    ''' </summary>
    '''
    ''' <remarks>This format fits to all dialogs and dll which uses neutral German format or US format.
    ''' </remarks>
    '''
    ''' <param name="Value">Double value to be formatted</param>
    ''' <returns>String with the formatted number representation.</returns>
    Public Shared Function FormatRegIndep(ByVal Value As Double) As String
        ' Str always writes a full stop as the decimal mark, whatever the culture, and puts a
        ' leading space before non-negative values, which Val ignores.
        Return FormatRegIndep(Str(Value), String.Empty)
    End Function

    ''' <summary>
    '''   Formats a Double value into a region independent format regardless the actual system settings.
    ''' </summary>
    '''
    ''' <remarks>This format fits to all dialogs and dll which uses neutral German format or US format.
    ''' </remarks>
    '''
    ''' <param name="Value">Double value to be formatted</param>
    ''' <param name="FormatS">Valid Format string to be used for this conversion.</param>
    ''' <returns>String with the formatted number representation.</returns>
    Public Shared Function FormatRegIndep(ByVal Value As Double, ByVal FormatS As String) As String
        Return FormatRegIndep(Str(Value), FormatS)
    End Function

    ''' <summary>
    '''   Formats a String into a region independent format regardless the actual system settings.
    ''' </summary>
    '''
    ''' <remarks>This format fits to all dialogs and dll which uses neutral German format or US format.
    ''' </remarks>
    '''
    ''' <param name="Text">String to be formatted</param>
    ''' <returns>String with the formatted number representation.</returns>
    Public Shared Function FormatRegIndep(ByVal Text As String) As String
        Return FormatRegIndep(Text, String.Empty)
    End Function

    ''' <summary>
    '''   Formats a String into a region independent format regardless the actual system settings.
    ''' </summary>
    '''
    ''' <remarks>This format fits to all dialogs and dll which uses neutral German format or US format.
    ''' </remarks>
    '''
    ''' <param name="Text">String to be formatted</param>
    ''' <param name="FormatS">Valid Format string to be used for this conversion.</param>
    ''' <returns>String with the formatted number representation.</returns>
    Public Shared Function FormatRegIndep(ByVal Text As String, ByVal FormatS As String) As String
        ' Remove commata which could represent the thousands separation because only the decimal separation is required
        Text = StdNumFormat(Text)
        ' Format value and use the full stop as decimal separator
        FormatS = FormatS.Replace(",", String.Empty)
        ' Val reads only a full stop as the decimal mark, hence StdNumFormat first. Format uses
        ' the current culture, so its decimal comma is turned into a full stop: 1234.5 with "0.00"
        ' under a German culture gives "1234,50" and then "1234.50". Commas are taken out of
        ' FormatS because there they request grouping or scaling.
        Dim Result As String = Format(Val(Text), FormatS).Replace(",", ".")
        Return Result

    End Function

#End Region


#Region "To"

    ''' <summary>
    '''   Converts a string into an Integer value.
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the Integer value</param>
    ''' <returns>Integer value</returns>
    Public Shared Function ToInteger(ByVal Value As String) As Integer
        Return ToInteger(Value, String.Empty)
    End Function

    ''' <summary>
    '''   Converts a string into an Integer value.
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the Integer value</param>
    ''' <param name="Unit">String which contains the unit if existing. The unit will be cut off</param>
    ''' <returns>Integer value</returns>
    '''
    ''' <remarks>This function accepts an optional unit parameter. In this case an passed multiplier is not cut off
    ''' but will be interpreted as multiplier.</remarks>
    Public Shared Function ToInteger(ByVal Value As String, ByVal Unit As String) As Integer
        Dim Multiplier As Long
        Dim Divider As Long
        Dim Text As String = String.Empty
        ExtractNumericParts(Value, Unit, Text, Multiplier, Divider)
        If Not String.IsNullOrEmpty(Text) Then
            Dim LocalText As String = StdNumFormat(Text)
            Dim Dbl As Double = 0
            ' StdNumFormat has already turned the decimal mark into a full stop, as the invariant
            ' culture expects.
            If Double.TryParse(LocalText, NumberStyles.Float Or NumberStyles.AllowThousands, NoCulture, Dbl) Then
                ' "/" on two Longs yields a Double, so 1 / 1000 is 0.001 and not 0.
                Dbl *= Multiplier / Divider
                ' The range check avoids an OverflowException in CInt. Out-of-range, empty and
                ' unparsable input all fall through to 0, which cannot be told apart from a real
                ' zero.
                If (Dbl >= Integer.MinValue And Dbl <= Integer.MaxValue) Then
                    ' CInt rounds halves to the even neighbour: "2.5" gives 2, and "1.5k" gives
                    ' 1500.
                    Return CInt(Dbl)
                End If
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    '''   Converts a string into an Integer value.
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the Integer value</param>
    ''' <param name="Unit">Enum which represents the expected unit</param>
    ''' <returns>Integer value</returns>
    '''
    ''' <remarks>This function accepts an optional unit parameter. In this case an passed multiplier is not cut off
    ''' but will be interpreted as multiplier. If an expression found a unit will be converted to the expected unit.</remarks>
    Public Shared Function ToInteger(ByVal Value As String, ByVal Unit As ePredefFormats) As Integer
        Dim UsedUnit As ePredefFormats
        Dim Multiplier As Long
        Dim Divider As Long
        ' Value is passed ByRef and loses its unit and prefix here. The arguments go in the order
        ' Multiplier, Divider, so the local Divider receives the prefix multiplier and the local
        ' Multiplier the prefix divider.
        ParseUnitExpression(Value, UsedUnit, Divider, Multiplier)
        ' Value now holds only the bare number, and Divider / Multiplier reapplies the prefix, also
        ' on a unit mismatch. "1.5 kHz" with Hz parses "1.5" and gives 1.5 * 1000 / 1 = 1500.
        ' Empty, unparsable and out-of-range input give 0, as in ToInteger(String, String).
        Dim Dbl As Double = ToDouble(Value) * (Divider / Multiplier)
        If Double.IsNaN(Dbl) OrElse Dbl < Integer.MinValue OrElse Dbl > Integer.MaxValue Then Return 0
        Return CInt(Dbl)
    End Function

    ''' <summary>
    '''   Converts a string into a Single value
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the value</param>
    ''' <returns>Single value</returns>
    Public Shared Function ToSingle(ByVal Value As String) As Single
        Return ToSingle(Value, String.Empty)
    End Function

    ''' <summary>
    '''   Converts a string into a Single value
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the value</param>
    ''' <param name="Unit">Optional string containing the unit which is voided.</param>
    ''' <returns>Single value</returns>
    Public Shared Function ToSingle(ByVal Value As String, ByVal Unit As String) As Single
        Dim Multiplier As Long
        Dim Divider As Long
        Dim Text As String = String.Empty
        ExtractNumericParts(Value, Unit, Text, Multiplier, Divider)
        If Not String.IsNullOrEmpty(Text) Then
            ' Text that passed IsNumericEx but is not valid in the invariant culture falls
            ' through to NaN, whereas ToInteger falls back to 0.
            Dim Sng As Single
            If Single.TryParse(StdNumFormat(Text), NumberStyles.Float Or NumberStyles.AllowThousands, NoCulture, Sng) Then
                Return Sng * (Multiplier / Divider)
            End If
        End If
        ' NaN marks empty or non-numeric input. Test for it with Single.IsNaN, since NaN never
        ' equals itself.
        Return Single.NaN
    End Function

    ''' <summary>
    '''   Converts a string into a Double value
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the value</param>
    ''' <returns>Double value</returns>
    Public Shared Function ToDouble(ByVal Value As String) As Double
        Return ToDouble(Value, String.Empty)
    End Function

    ''' <summary>
    '''   Converts a string into a Double value
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the value</param>
    ''' <param name="Unit">Optional string containing the unit which is voided.</param>
    ''' <returns>Double value</returns>
    Public Shared Function ToDouble(ByVal Value As String, ByVal Unit As String) As Double
        Dim Multiplier As Long
        Dim Divider As Long
        Dim Text As String = String.Empty
        ExtractNumericParts(Value, Unit, Text, Multiplier, Divider)
        If Not String.IsNullOrEmpty(Text) Then
            ' Text that passed IsNumericEx but is not valid in the invariant culture falls
            ' through to NaN.
            Dim Dbl As Double
            If Double.TryParse(StdNumFormat(Text), NumberStyles.Float Or NumberStyles.AllowThousands, NoCulture, Dbl) Then
                Return Dbl * (Multiplier / Divider)
            End If
        End If
        ' NaN marks empty or non-numeric input. Test for it with Double.IsNaN.
        Return Double.NaN
    End Function

    ''' <summary>
    '''   Converts a string into a Double value
    ''' </summary>
    '''
    ''' <param name="Value">String which contains the value</param>
    ''' <param name="Unit">Enum with expected unit.</param>
    ''' <returns>Double value</returns>
    Public Shared Function ToDouble(ByVal Value As String, ByVal Unit As ePredefFormats) As Double
        Dim UsedUnit As ePredefFormats
        Dim Multiplier As Long
        Dim Divider As Long
        ' The local Divider receives the prefix multiplier, as in the Integer overload. "3 mV"
        ' with Volt leaves Value "3", Multiplier 1000 and Divider 1.
        ParseUnitExpression(Value, UsedUnit, Divider, Multiplier)
        ' The prefix factor applies on a unit mismatch too. 3 * 1 / 1000 = 0.003 for the "3 mV"
        ' example.
        Return ToDouble(Value) * (Divider / Multiplier)
    End Function

#End Region

    ''' <summary>
    '''   Parses a numeric expression with unit and extracts the unit and multiplier.
    ''' </summary>
    '''
    ''' <param name="Expression">String with expression. Will be reduced and should no longer be used.</param>
    ''' <param name="UsedUnit">Enum will hold the unit expression if found.</param>
    ''' <param name="Multiplier">Multiplier of the expression</param>
    ''' <param name="Divider">Divider of the expression</param>
    Public Shared Sub ParseUnitExpression(ByRef Expression As String, ByRef UsedUnit As ePredefFormats, ByRef Multiplier As Long, ByRef Divider As Long)
        Multiplier = 1
        Divider = 1
        Expression = Expression.Trim()
        Dim Found As Boolean = False
        ' Check for composed units
        If Expression.EndsWith("dBVolt") And Not Found Then
            UsedUnit = ePredefFormats.dBVolt
            Expression = Expression.Substring(0, Expression.Length - 6).Trim()
            Found = True
        End If
        If Expression.EndsWith("Volt²") And Not Found Then
            UsedUnit = ePredefFormats.VoltVolt
            Expression = Expression.Substring(0, Expression.Length - 5).Trim()
            Found = True
        End If

        ' Check for single unit expressions
        If Expression.EndsWith("Volt") And Not Found Then
            UsedUnit = ePredefFormats.Volt
            Expression = Expression.Substring(0, Expression.Length - 4).Trim()
            Found = True
        End If
        If Expression.EndsWith("Watt") And Not Found Then
            UsedUnit = ePredefFormats.Watt
            Expression = Expression.Substring(0, Expression.Length - 4).Trim()
            Found = True
        End If
        ' "dBm" must be taken as a unit here, because otherwise its trailing "m" would be read as
        ' the milli prefix below.
        If Expression.EndsWith("dBm") And Not Found Then
            UsedUnit = ePredefFormats.dBm
            Expression = Expression.Substring(0, Expression.Length - 3).Trim()
            Found = True
        End If
        If Expression.EndsWith("Hz") And Not Found Then
            UsedUnit = ePredefFormats.Hz
            Expression = Expression.Substring(0, Expression.Length - 2).Trim()
            Found = True
        End If
        If Expression.EndsWith("dB") And Not Found Then
            UsedUnit = ePredefFormats.dB
            Expression = Expression.Substring(0, Expression.Length - 2).Trim()
            Found = True
        End If
        ' A lone trailing "s" is taken as seconds, so any expression ending in "s" loses that
        ' letter.
        If Expression.EndsWith("s") And Not Found Then
            UsedUnit = ePredefFormats.s
            Expression = Expression.Substring(0, Expression.Length - 1).Trim()
            Found = True
        End If
        If Expression.EndsWith("%") And Not Found Then
            UsedUnit = ePredefFormats.Percentage
            Expression = Expression.Substring(0, Expression.Length - 1).Trim()
            Found = True
        End If
        If Expression.EndsWith("°") And Not Found Then
            UsedUnit = ePredefFormats.Degree
            Expression = Expression.Substring(0, Expression.Length - 1).Trim()
            Found = True
        End If
        If Expression.EndsWith("V") And Not Found Then
            UsedUnit = ePredefFormats.Volt
            Expression = Expression.Substring(0, Expression.Length - 1).Trim()
            Found = True
        End If
        If Expression.EndsWith("W") And Not Found Then
            UsedUnit = ePredefFormats.Watt
            Expression = Expression.Substring(0, Expression.Length - 1).Trim()
            Found = True
        End If

        ' Check for multiplier / divider
        If Not String.IsNullOrEmpty(Expression) Then
            Dim MultChar As String = Expression.Substring(Expression.Length - 1, 1)
            If (MultChar = "k") Or (MultChar = "K") Then
                Multiplier = 1000
                Expression = Expression.Substring(0, Expression.Length - 1)
            ElseIf MultChar = "M" Then
                Multiplier = 1000000
                Expression = Expression.Substring(0, Expression.Length - 1)
            ElseIf (MultChar = "g") Or (MultChar = "G") Then
                Multiplier = 1000000000
                Expression = Expression.Substring(0, Expression.Length - 1)
            ElseIf MultChar = "m" Then
                Divider = 1000
                Expression = Expression.Substring(0, Expression.Length - 1)
            ElseIf MultChar = "µ" Or MultChar = "u" Or MultChar = "U" Then
                Divider = 1000000
                Expression = Expression.Substring(0, Expression.Length - 1)
            ElseIf (MultChar = "n") Or (MultChar = "N") Then
                Divider = 1000000000
                Expression = Expression.Substring(0, Expression.Length - 1)
            ElseIf MultChar = "p" Then
                ' 1E12 does not fit in Integer, hence Long.
                Divider = 1000000000000
                Expression = Expression.Substring(0, Expression.Length - 1)
            Else
                Multiplier = 1
            End If
        End If
    End Sub

    ''' <summary>
    '''   Extracts numeric parts, multipliers and dividers from expression.
    ''' </summary>
    '''
    ''' <param name="Value">String with expression.</param>
    ''' <param name="Unit">String containing a unit which needs to be cut of before checking for multiplier or divider</param>
    ''' <param name="NumberPart">String will hold the found number representation.</param>
    ''' <param name="Multiplier">Multiplier of the found expression</param>
    ''' <param name="Divider">Divider of the found expression</param>
    Public Shared Sub ExtractNumericParts(ByVal Value As String, ByVal Unit As String, ByRef NumberPart As String, ByRef Multiplier As Long, ByRef Divider As Long)
        NumberPart = String.Empty
        Multiplier = 1
        Divider = 1
        If IsNothing(Value) Then Exit Sub
        Value = Manipulation.TrimCrLf(Value)
        If IsNothing(Value) Then Exit Sub
        ' An empty Unit matches every string, so the value is then only trimmed.
        If Value.EndsWith(Unit) Then
            Value = Value.Substring(0, Value.Length - Unit.Length).Trim()
        End If
        Dim Cnt As Integer = 0
        Dim C As Char
        Dim Repeat As Boolean
        ' Scans from the left over digits, '.', ',', spaces, signs and E/e. Cnt ends on the first
        ' other character (1-based), which is the candidate prefix, or one past the end.
        Do
            Repeat = False
            Cnt += 1
            C = CChar(Mid(Value, Cnt, 1))
            If C <> String.Empty Then
                If Char.IsNumber(C) Then
                    Repeat = True
                End If
                If (C = ".") Or (C = ",") Or (C = " ") Then
                    Repeat = True
                End If
                If (C = "+") Or (C = "-") Or (UCase(C) = "E") Then
                    Repeat = True
                End If
            End If
        Loop While Repeat

        ' Mid returns "" past the end, which matches no prefix and leaves the value whole.
        Dim MultChar As String = Mid(Value, Cnt, 1)
        If (MultChar = "k") Or (MultChar = "K") Then
            Multiplier = 1000
            ' Everything from the prefix on is dropped: "4.7k" gives "4.7" and Multiplier 1000.
            Value = Left(Value, Cnt - 1)
        ElseIf MultChar = "M" Then
            Multiplier = 1000000
            Value = Left(Value, Cnt - 1)
        ElseIf (MultChar = "g") Or (MultChar = "G") Then
            Multiplier = 1000000000
            Value = Left(Value, Cnt - 1)
        ElseIf MultChar = "m" Then
            Divider = 1000
            Value = Left(Value, Cnt - 1)
        ElseIf MultChar = "µ" Or MultChar = "u" Or MultChar = "U" Then
            Divider = 1000000
            Value = Left(Value, Cnt - 1)
        ElseIf (MultChar = "n") Or (MultChar = "N") Then
            Divider = 1000000000
            Value = Left(Value, Cnt - 1)
        ElseIf MultChar = "p" Then
            Divider = 1000000000000
            Value = Left(Value, Cnt - 1)
        Else
            Multiplier = 1
        End If

        ' Leftover text that IsNumericEx rejects leaves NumberPart empty, which the To functions
        ' turn into 0 or NaN.
        If IsNumericEx(Value) Then NumberPart = Value
    End Sub

    ''' <summary>
    '''   Converts all numbers which contains comma characters into Convert.ToDouble conform format.
    ''' </summary>
    '''
    ''' <param name="Text">String within which the string should be searched.</param>
    ''' <returns>String is converted into a Convert.ToDouble conform format.</returns>
    '''
    ''' <remarks>The function assumes that the last separator of this two characters represents the decimal separator.</remarks>
    Public Shared Function StdNumFormat(ByVal Text As String) As String
        Dim PositionOfComma As Integer = InStr(1, Text, ",", CompareMethod.Binary)
        Dim PositionOfPoint As Integer = InStr(1, Text, ".", CompareMethod.Binary)
        ' When both marks occur, the one whose first occurrence comes later is the decimal mark,
        ' and every copy of the other is removed. "1.234,5" gives "1234,5" and "1,234.5" gives
        ' "1234.5".
        If PositionOfComma > 0 And PositionOfPoint > 0 Then
            If PositionOfComma > PositionOfPoint Then
                Text = Replace(Text, ".", String.Empty, 1, -1)
            Else
                Text = Replace(Text, ",", String.Empty, 1, -1)
            End If
        End If
        ' A lone comma is always taken as the decimal mark: "1,234" becomes "1.234", not 1234.
        Text = Text.Replace(",", ".")
        Return Text
    End Function

    ''' <summary>
    '''   Splits string into an integer list of values.
    ''' </summary>
    '''
    ''' <param name="Text">String Value to split</param>
    ''' <param name="SplitChar">String which contains the split char</param>
    ''' <returns>Array of the split integer values</returns>
    '''
    ''' <remarks>This split operator is fast since it does not check for a valid number format. It just converts
    ''' directly from strings to integer number values. The string which represents a enumerations list would fit
    ''' this requirement.</remarks>
    Public Shared Function SplitToInteger(ByVal Text As String, ByVal SplitChar As String) As Integer()
        Dim ArrStr() As String = Manipulation.SplitFast(Text, SplitChar)
        ' An upper bound of -1 yields an empty array.
        Dim SingleArr(ArrStr.GetUpperBound(0)) As Integer
        For Cnt As Integer = 0 To ArrStr.GetUpperBound(0)
            ' Val yields 0 for text that does not start with a number and reads only a full stop
            ' as the decimal mark, so "1,5" gives 1. CInt throws OverflowException outside the
            ' Integer range.
            SingleArr(Cnt) = CInt(Val(ArrStr(Cnt)))
        Next
        Return SingleArr
    End Function

    ''' <summary>
    '''   Splits string into a single list of values.
    ''' </summary>
    '''
    ''' <param name="Text">String Value to split</param>
    ''' <param name="SplitChar">String which contains the split char</param>
    ''' <returns>Array of the split single values</returns>
    '''
    ''' <remarks>This split operator is fast since it does not check for a valid number format. It just converts
    ''' directly from strings to single number values. The string which represents a enumerations list would fit
    ''' this requirement.</remarks>
    Public Shared Function SplitToSingle(ByVal Text As String, ByVal SplitChar As String) As Single()
        Dim ArrStr() As String = Manipulation.SplitFast(Text, SplitChar)
        Dim SingleArr(ArrStr.GetUpperBound(0)) As Single
        For Cnt As Integer = 0 To ArrStr.GetUpperBound(0)
            ' Val yields 0 for non-numeric text and reads only a full stop as the decimal mark, so
            ' "1,5" gives 1.
            SingleArr(Cnt) = CSng(Val(ArrStr(Cnt)))
        Next
        Return SingleArr
    End Function

    ''' <summary>
    '''   Splits string into a double list of values.
    ''' </summary>
    '''
    ''' <param name="Text">String Value to split</param>
    ''' <param name="SplitChar">String which contains the split char</param>
    ''' <returns>Array of the split double values</returns>
    '''
    ''' <remarks>This split operator is fast since it does not check for a valid number format. It just converts
    ''' directly from strings to double number values. The string which represents a enumerations list would fit
    ''' this requirement.</remarks>
    Public Shared Function SplitToDouble(ByVal Text As String, ByVal SplitChar As String) As Double()
        Dim ArrStr() As String = Manipulation.SplitFast(Text, SplitChar)
        Dim DoubleArr(ArrStr.GetUpperBound(0)) As Double
        For Cnt As Integer = 0 To ArrStr.GetUpperBound(0)
            ' Val yields 0 for non-numeric text and reads only a full stop as the decimal mark, so
            ' "1,5" gives 1.
            DoubleArr(Cnt) = CDbl(Val(ArrStr(Cnt)))
        Next
        Return DoubleArr
    End Function

#Region "IsNumericEx"

    ''' <summary>
    '''   Checks if the string is a valid representation of a number.
    ''' </summary>
    '''
    ''' <param name="Text">The String which should be checked if it represents a number or not.</param>
    ''' <returns>Boolean value</returns>
    Public Shared Function IsNumericEx(ByVal Text As String) As Boolean
        Dim bIsNumeric As Boolean = False
        ' Replace thousand and comma separators
        Dim TextNegative As String = Text.Replace(".", ",")
        Dim TextPositive As String = Text.Replace(",", ".")
        ' IsNumeric follows the current culture, so the text is also tried with full stops turned
        ' into commas and the other way round. "1,5" and "1.5" then pass under any culture.
        If IsNumeric(Text) Or IsNumeric(TextNegative) Or IsNumeric(TextPositive) Then
            bIsNumeric = True
        ElseIf Left(Text, 1) = "." And IsNumeric(Mid(Text, 2)) Then
            bIsNumeric = True
        ElseIf Left(Text, 2) = "-." And IsNumeric(Mid(Text, 3)) Then
            bIsNumeric = True
        End If
        Return bIsNumeric
    End Function

#End Region


End Class
End Namespace
