' Reads a Touchstone-style network parameter file into memory. LoadFile first resets every stored
' field, then moves one shared Position cursor through the lines in three phases: the leading "!"
' header, a block of comment, "#" option and "[keyword]" lines, and the numeric data records. The
' option line sets the frequency unit, parameter type, format and reference resistance, and the
' format decides which two eFormatAspect keys each matrix cell holds. The matrix order comes from
' the token counts of the first two data lines, and each record then appends one frequency and one
' value pair per cell. Callers read the results afterwards through properties such as
' FrequencyAxis, ParameterMatrix and ParsingProblems.
Imports System.IO
Imports VelreFen.BELLERIX.StringOp

Namespace FileIO


Public Class cTouchStone
    ' ------------------------------------------------------------------------------------------------------------------
    Public Enum eFormatAspect
        Decibel
        Angle
        Magnitude
        Real
        Imaginary
    End Enum

    ' ------------------------------------------------------------------------------------------------------------------
    Private MyParsingProblems As New List(Of String)(New String() {})
    Public ReadOnly Property ParsingProblems As List(Of String)
        Get
            ' Returns the stored list object itself, so changes a caller makes to it are seen by
            ' this instance.
            Return MyParsingProblems
        End Get
    End Property

    ''' <summary>
    ''' Holds the text of the leading "!" lines with the "!" removed and trimmed; lines that are
    ''' empty after trimming are dropped.
    ''' </summary>
    Private MyHeader() As String = New String() {}
    Public Property Header() As String()
        Get
            Return MyHeader
        End Get
        Set(ByVal Value As String())
            MyHeader = Value
        End Set
    End Property

    Private MyAdditionalComment() As String = New String() {}
    Public Property AdditionalComment() As String()
        Get
            Return MyAdditionalComment
        End Get
        Set(ByVal Value As String())
            MyAdditionalComment = Value
        End Set
    End Property

    ''' <summary>
    ''' Keyed by the text inside the brackets; a keyword repeated in one file makes Dictionary.Add
    ''' throw out of LoadFile.
    ''' </summary>
    Private MyV2Parameters As New Dictionary(Of String, String)
    Public Property V2Parameters As Dictionary(Of String, String)
        Get
            Return MyV2Parameters
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            MyV2Parameters = Value
        End Set
    End Property

    Private MyFrequencyUnit As String = String.Empty
    Public Property FrequencyUnit() As String
        Get
            Return MyFrequencyUnit
        End Get
        Set(ByVal Value As String)
            MyFrequencyUnit = Value
        End Set
    End Property

    Private MyParameterType As String = String.Empty
    Public Property ParameterType() As String
        Get
            Return MyParameterType
        End Get
        Set(ByVal Value As String)
            MyParameterType = Value
        End Set
    End Property

    Private MyFormat As String = String.Empty
    Public Property Format() As String
        Get
            Return MyFormat
        End Get
        Set(ByVal Value As String)
            MyFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays NaN unless the option line has a fifth token.
    ''' </summary>
    Private MyResistance As Double = Double.NaN
    Public Property Resistance() As Double
        Get
            Return MyResistance
        End Get
        Set(ByVal Value As Double)
            MyResistance = Value
        End Set
    End Property

    Private MyFrequencyAxis As New List(Of Double)
    Public Property FrequencyAxis() As Double()
        Get
            ' Both the getter and the setter copy, so the caller's array and the stored list never
            ' share storage.
            Return MyFrequencyAxis.ToArray()
        End Get
        Set(ByVal Value As Double())
            MyFrequencyAxis = New List(Of Double)
            MyFrequencyAxis.AddRange(Value)
        End Set
    End Property

    ''' <summary>
    ''' Zero means no matrix layout was recognised; a successful load sets 1 to 4.
    ''' </summary>
    Private MyParameterMatrixOrder As Integer = 0
    Public Property ParameterMatrixOrder() As Integer
        Get
            Return MyParameterMatrixOrder
        End Get
        Set(ByVal Value As Integer)
            MyParameterMatrixOrder = Value
        End Set
    End Property

    ''' <summary>
    ''' Indexed zero-based as row, column; each cell maps its two aspects to value lists parallel to
    ''' MyFrequencyAxis. After a reset it is a 1x1 array whose element is Nothing.
    ''' </summary>
    Private MyParameterMatrix(,) As Dictionary(Of eFormatAspect, List(Of Double))
    Public ReadOnly Property ParameterMatrixAspects As eFormatAspect()
        Get
            Dim ReturnList As New List(Of eFormatAspect)
            Try
                ' Reads the keys of cell (0,0) because every cell gets the same two keys; when
                ' that cell is Nothing, the exception is swallowed and an empty array is returned.
                For Each TempAspect As eFormatAspect In MyParameterMatrix(0, 0).Keys
                    ReturnList.Add(TempAspect)
                Next
            Catch ex As Exception

            End Try
            Return ReturnList.ToArray()
        End Get
    End Property
    Public Property ParameterMatrix(ByVal X1 As Integer, ByVal X2 As Integer, ByVal Aspect As eFormatAspect) As Double()
        Get
            Dim ReturnList() As Double
            Try
                ' Indices are one-based, so ParameterMatrix(2, 1, Magnitude) reads cell (1,0),
                ' which for a two-port MA file holds tokens 3 of each record. An out-of-range
                ' index or an absent aspect returns an empty array.
                ReturnList = MyParameterMatrix(X1 - 1, X2 - 1)(Aspect).ToArray()
            Catch ex As Exception
                ReturnList = New Double() {}
            End Try
            Return ReturnList
        End Get
        Set(ByVal Value As Double())

        End Set
    End Property


    ' ------------------------------------------------------------------------------------------------------------------
    Public Function LoadFile(ByVal FileName As String) As Boolean
        Dim TempLoadError As Boolean
        TempLoadError = False

        ' These defaults stay in force when no option line appears or its format is not DB, MA or
        ' RI.
        Dim Format1 As eFormatAspect = eFormatAspect.Magnitude   ' Touchstone default MA
        Dim Format2 As eFormatAspect = eFormatAspect.Angle

        Dim NumSame As Integer
        Dim NumCurrent As Integer

        Dim La As Integer
        Dim Lb As Integer

        Dim Ca As Integer
        Dim Cb As Integer

        Dim Position As Integer

        Dim RawFile() As String

        Dim ValueList As List(Of String)

        Dim ParsedLines As New List(Of String)

        ' All state is cleared before the file check, so even a failed load leaves nothing from a
        ' previous file.
        MyParsingProblems = New List(Of String)(New String() {})

        MyHeader = New String() {}
        MyAdditionalComment = New String() {}
        MyV2Parameters = New Dictionary(Of String, String)

        MyFrequencyUnit = String.Empty
        MyParameterType = String.Empty
        MyFormat = String.Empty
        MyResistance = Double.NaN

        MyFrequencyAxis = New List(Of Double)
        MyParameterMatrixOrder = 0

        ReDim MyParameterMatrix(0 To 0, 0 To 0)

        Position = 0

        ' A missing file returns False without adding a parsing problem.
        If File.Exists(FileName) = False Then Return False

        RawFile = File.ReadAllLines(FileName)

        ' Header
        ParsedLines = New List(Of String)
        ' Only "!" lines at the very start count as header; the test runs on the untrimmed line,
        ' so a blank line or an indented "!" ends the header.
        Do While Position <= RawFile.GetUpperBound(0) AndAlso RawFile(Position).StartsWith("!")
            Dim Content As String = RawFile(Position).Substring(1).Trim
            If Content.Length > 0 Then ParsedLines.Add(Content)
            Position += 1
        Loop
        Me.Header = ParsedLines.ToArray

        ' Additional Comment
        ParsedLines = New List(Of String)
        ' Comment, option, keyword and blank lines after the header run until the first line that
        ' is not blank and starts with none of "!", "#" or "[". Comments found here go to
        ' AdditionalComment, not Header.
        Do While Position <= RawFile.GetUpperBound(0) AndAlso (RawFile(Position).StartsWith("!") Or
                RawFile(Position).StartsWith("#") Or
                RawFile(Position).StartsWith("[") Or
                RawFile(Position).Trim.Length = 0)

            If RawFile(Position).StartsWith("!") Then
                Dim Content As String = RawFile(Position).Substring(1).Trim
                If Content.Length > 0 Then ParsedLines.Add(Content)
            End If

            If RawFile(Position).StartsWith("[") Then
                Dim NameEnd As Integer = RawFile(Position).IndexOf("]")

                ' For "[Number of Ports] 2", NameEnd is 16, KeyName becomes "Number of Ports" and
                ' TheContent becomes "2".
                Dim KeyName As String = RawFile(Position).Substring(0, NameEnd).Replace("[", String.Empty).Replace("]", String.Empty)
                Dim TheContent As String = RawFile(Position).Substring(NameEnd + 1).Trim

                MyV2Parameters.Add(KeyName, TheContent)
            End If

            'Options FREQ
            If RawFile(Position).StartsWith("#") Then
                ' Splits on single spaces; empty tokens from repeated spaces are skipped by the
                ' length test, so Index counts only real tokens. "# GHz S MA R 50" gives unit GHz,
                ' type S, format MA, the R marker and resistance 50. A later "#" line overwrites
                ' the earlier values.
                Dim CommaSplit() As String = Split(RawFile(Position).Substring(1).Trim(), " ")
                Dim Index As Integer = 0
                Dim I As Integer

                For I = 0 To CommaSplit.GetUpperBound(0)
                    If CommaSplit(I).Length > 0 Then
                        Select Case Index
                            Case 0
                                MyFrequencyUnit = CommaSplit(I)
                            Case 1
                                MyParameterType = CommaSplit(I)
                            Case 2
                                MyFormat = CommaSplit(I)
                                ' The match ignores case, so db/ma/ri choose the aspect pair too.
                                Select Case Me.Format.ToUpper
                                    Case "DB"
                                        Format1 = eFormatAspect.Decibel
                                        Format2 = eFormatAspect.Angle
                                    Case "MA"
                                        Format1 = eFormatAspect.Magnitude
                                        Format2 = eFormatAspect.Angle
                                    Case "RI"
                                        Format1 = eFormatAspect.Real
                                        Format2 = eFormatAspect.Imaginary
                                End Select
                            Case 3
                                ' The comparison is case-sensitive, so a lowercase "r" is recorded
                                ' as a problem, but loading continues.
                                If CommaSplit(I) <> "R" Then MyParsingProblems.Add("Options field R did not contain the R as resistance.")
                            Case 4
                                ' Val reads the leading numeric part of the token, so "50" yields
                                ' 50.
                                MyResistance = Val(CommaSplit(I))
                        End Select

                        Index += 1
                    End If
                Next

            End If
            Position += 1
        Loop
        Me.AdditionalComment = ParsedLines.ToArray

        ' Remove additional comment after options row
        Dim CommentPosition As Integer
        ' Strips trailing "!" comments from every remaining line. The test is greater than zero,
        ' so a line that starts with "!" is kept whole and the data loop can still recognise and
        ' skip it.
        For I As Integer = Position To RawFile.GetUpperBound(0)
            CommentPosition = RawFile(I).IndexOf("!")
            If CommentPosition > 0 Then
                RawFile(I) = RawFile(I).Substring(0, CommentPosition).Trim
            Else
                RawFile(I) = RawFile(I).Trim
            End If
        Next

        ' Discover Matrix
        Dim NumFirstLine As Integer
        Dim NumSecondLine As Integer

        ' Token counts of the first two lines after the option block set the order: 3/3 is
        ' one-port, 9/9 is two-port, 7/6 is three-port (frequency plus three pairs, then three
        ' pairs) and 9/8 is four-port (frequency plus four pairs, then four pairs).
        NumFirstLine = CInt(If(Position <= RawFile.GetUpperBound(0), Me.GetSplitted(RawFile(Position)).Length, 0))
        NumSecondLine = CInt(If(Position + 1 <= RawFile.GetUpperBound(0), Me.GetSplitted(RawFile(Position + 1)).Length, 0))
        If NumFirstLine = 3 And NumSecondLine = 3 Then Me.MyParameterMatrixOrder = 1
        If NumFirstLine = 9 And NumSecondLine = 9 Then Me.MyParameterMatrixOrder = 2
        If NumFirstLine = 7 And NumSecondLine = 6 Then Me.MyParameterMatrixOrder = 3
        If NumFirstLine = 9 And NumSecondLine = 8 Then Me.MyParameterMatrixOrder = 4

        ' Header, comments, keywords and options stay filled even though the load reports failure.
        If Me.MyParameterMatrixOrder = 0 Then
            MyParsingProblems.Add("Could not get matrix order from number of parameters; giving up.")
            Return False
        End If

        ReDim MyParameterMatrix(0 To MyParameterMatrixOrder - 1, 0 To MyParameterMatrixOrder - 1)
        For La = 0 To MyParameterMatrixOrder - 1
            For Ca = 0 To MyParameterMatrixOrder - 1
                MyParameterMatrix(La, Ca) = New Dictionary(Of eFormatAspect, List(Of Double))
                ' Every cell gets the same two aspect keys, which ParameterMatrixAspects relies on
                ' when it reads only cell (0,0).
                MyParameterMatrix(La, Ca).Add(Format1, New List(Of Double))
                MyParameterMatrix(La, Ca).Add(Format2, New List(Of Double))
            Next
        Next

        ' Data Rows
        Do
            ' Blank lines, "!" lines and bracketed keyword lines such as [End] between records are
            ' skipped without taking a frequency point.
            If RawFile(Position).StartsWith("!") Or RawFile(Position).StartsWith("[") Or RawFile(Position).Trim.Length = 0 Then
                Position += 1
                Continue Do
            End If

            ' Holds the tokens of the record's first line; orders 3 and 4 append their
            ' continuation lines to this list.
            ValueList = New List(Of String)(GetSplitted(RawFile(Position)))

            Select Case Me.ParameterMatrixOrder
                Case 1

                    ' The frequency token is converted together with the unit from the option
                    ' line; the value tokens are converted without it.
                    MyFrequencyAxis.Add(StringToVal.ToDouble(ValueList(0), Me.MyFrequencyUnit))
                    MyParameterMatrix(0, 0).Item(Format1).Add(StringToVal.ToDouble(ValueList(1)))
                    MyParameterMatrix(0, 0).Item(Format2).Add(StringToVal.ToDouble(ValueList(2)))

                    Position += 1
                    Continue Do

                Case 2

                    MyFrequencyAxis.Add(StringToVal.ToDouble(ValueList(0), Me.MyFrequencyUnit))
                    MyParameterMatrix(0, 0).Item(Format1).Add(StringToVal.ToDouble(ValueList(1)))
                    MyParameterMatrix(0, 0).Item(Format2).Add(StringToVal.ToDouble(ValueList(2)))
                    ' The second pair goes to row 1, column 0 and the third pair to row 0, column
                    ' 1, so a two-port line is not filled row by row.
                    MyParameterMatrix(1, 0).Item(Format1).Add(StringToVal.ToDouble(ValueList(3)))
                    MyParameterMatrix(1, 0).Item(Format2).Add(StringToVal.ToDouble(ValueList(4)))
                    MyParameterMatrix(0, 1).Item(Format1).Add(StringToVal.ToDouble(ValueList(5)))
                    MyParameterMatrix(0, 1).Item(Format2).Add(StringToVal.ToDouble(ValueList(6)))
                    MyParameterMatrix(1, 1).Item(Format1).Add(StringToVal.ToDouble(ValueList(7)))
                    MyParameterMatrix(1, 1).Item(Format2).Add(StringToVal.ToDouble(ValueList(8)))

                    Position += 1
                    Continue Do

                Case 3

                    ' Joins the two continuation lines, so ValueList holds 1 + 18 = 19 tokens.
                    ' Cells are filled row by row; for example, cell (1,2) takes tokens 11 and 12,
                    ' since NumCurrent = 1 + 2 × (1 × 3 + 2).
                    ValueList.AddRange(GetSplitted(RawFile(Position + 1)))
                    ValueList.AddRange(GetSplitted(RawFile(Position + 2)))

                    MyFrequencyAxis.Add(StringToVal.ToDouble(ValueList(0), Me.MyFrequencyUnit))
                    NumCurrent = 1
                    For La = 0 To Me.ParameterMatrixOrder - 1
                        For Ca = 0 To Me.ParameterMatrixOrder - 1
                            MyParameterMatrix(La, Ca).Item(Format1).Add(StringToVal.ToDouble(ValueList(NumCurrent)))
                            MyParameterMatrix(La, Ca).Item(Format2).Add(StringToVal.ToDouble(ValueList(NumCurrent + 1)))
                            NumCurrent += 2
                        Next
                    Next

                    ' Skips past all three lines of the record; the continuation lines are read as
                    ' they stand, without the blank or comment check made on first lines.
                    Position += 3

                    Continue Do

                Case 4

                    ' Joins three continuation lines, giving 1 + 32 = 33 tokens for 16 cells of
                    ' two values each.
                    ValueList.AddRange(GetSplitted(RawFile(Position + 1)))
                    ValueList.AddRange(GetSplitted(RawFile(Position + 2)))
                    ValueList.AddRange(GetSplitted(RawFile(Position + 3)))

                    MyFrequencyAxis.Add(StringToVal.ToDouble(ValueList(0), Me.MyFrequencyUnit))

                    NumCurrent = 1
                    For La = 0 To Me.ParameterMatrixOrder - 1
                        For Ca = 0 To Me.ParameterMatrixOrder - 1
                            MyParameterMatrix(La, Ca).Item(Format1).Add(StringToVal.ToDouble(ValueList(NumCurrent)))
                            MyParameterMatrix(La, Ca).Item(Format2).Add(StringToVal.ToDouble(ValueList(NumCurrent + 1)))
                            NumCurrent += 2
                        Next
                    Next

                    ' There is no Continue Do here, so control falls through to the loop
                    ' condition, which ends the loop once Position passes the last line.
                    Position += 4
            End Select
        Loop While Not Position > RawFile.GetUpperBound(0)

        ' Reaching this point reports success, although ParsingProblems may still hold option-line
        ' messages.
        Return Not TempLoadError
    End Function

    ''' <summary>
    ''' Turns a line into tokens separated by any run of spaces; tabs already in the line also act
    ''' as separators. "  1.0   0.5  -30 " becomes the three tokens "1.0", "0.5" and "-30".
    ''' </summary>
    Private Function GetSplitted(ByVal Line As String) As String()
        Dim NumSame As Integer
        Line = Line.Trim
        Do
            NumSame = Line.Length
            ' One pass turns four spaces into two, so the loop repeats until a pass leaves the
            ' length unchanged.
            Line = Line.Replace("  ", " ")
        Loop While Line.Length <> NumSame
        ' Changing the single remaining spaces into tabs lets one Split call on tab treat spaces
        ' and original tabs alike.
        Line = Line.Replace(" ", Chr(9))
        Return Split(Line, Chr(9))
    End Function

End Class


End Namespace
