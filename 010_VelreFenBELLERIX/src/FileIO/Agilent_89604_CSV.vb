Imports VelreFen.BELLERIX.StringOp
Imports VelreFen.BELLERIX.FileIO.ASCII_IO
Imports System.IO

Namespace FileIO
    ''' <summary>
    ''' Class to store I/Q data in Agilent 89600 VSA software compatible CSV format 
    ''' </summary>
    Public Class Agilent_89604_CSV
        ''' <summary>
        ''' Number of header lines. WriteData writes exactly this many before the samples, so files
        ''' it produces read back aligned.
        ''' </summary>
        Private Shared HeaderLines As Integer = 8
        Private Shared WriteColDelimiter As String = ";"
        Public Shared Function ReadData(ByVal FileName As String, ByRef I() As Double, ByRef Q() As Double) As Boolean
            If Not File.Exists(FileName) Then Return False

            Dim FileLines() As String = System.IO.File.ReadAllLines(FileName)
            Dim Values As Integer = FileLines.Length - HeaderLines
            If Values < 1 Then Return False
            ReDim I(0 To Values - 1)
            ReDim Q(0 To Values - 1)
            Dim Line As String = FileLines(HeaderLines)
            Dim ColSeparator As String = String.Empty
            Dim DecSeparator As String = String.Empty
            ' The separators found in the first data line are applied to every later line, and
            ' decimals are changed to a dot before parsing the first two columns.
            DetectColumnSeparator(Line, ColSeparator, DecSeparator)
            Dim Pos_I As Integer = 0
            For Lines As Integer = HeaderLines To FileLines.GetUpperBound(0)
                Dim Split() As String = Manipulation.SplitFast(FileLines(Lines), ColSeparator)
                I(Pos_I) = StringToVal.ToDouble(Split(0).Replace(DecSeparator, "."))
                Q(Pos_I) = StringToVal.ToDouble(Split(1).Replace(DecSeparator, "."))
                Pos_I += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' The header values are constant and do not depend on the data. Q must have at least as
        ''' many elements as I.
        ''' </summary>
        Public Shared Function WriteData(ByVal FileName As String, ByRef I() As Double, ByRef Q() As Double) As Boolean
            Dim LineList As New List(Of String)
            LineList.Add("InputZoom;TRUE")
            LineList.Add("InputCenter;1000000000.0")
            LineList.Add("InputRange;0.562341325190349")
            LineList.Add("XStart;0.0")
            LineList.Add("XDelta;9.765625e-08")
            LineList.Add("XUnit;Sec")
            LineList.Add("YUnit;V")
            LineList.Add("Y")
            For x As Integer = 0 To I.GetUpperBound(0)
                LineList.Add(ValToString.SCPINum(I(x)) & WriteColDelimiter & ValToString.SCPINum(Q(x)))
            Next
            System.IO.File.WriteAllLines(FileName, LineList.ToArray)
            Return True
        End Function
    End Class
End Namespace
