' Holds three helper classes for instrument work. InstrumentMacros reads a file from the
' instrument over a cVIF link into a temporary file, hashes it, and deletes the temporary file.
' InstrumentSpecific returns a user directory root chosen by instrument type. cShortCutServices
' holds the formatting helpers that command builders such as FSx inherit: keyword suffixes, ON/OFF
' text, number and unit formatting, and single-quoted strings.
Option Explicit On

Imports System.IO
Imports VelreFen.BELLERIX.Utility.FileFunctions
Imports VelreFen.BELLERIX.StringOp

Namespace InstControl
Public Class InstrumentMacros

    ''' <summary>
    ''' Returns the FileHash result on success, but an error text on a failed read, so callers must
    ''' tell the two apart by content.
    ''' </summary>
    Public Shared Function InstrumentFileMD5(ByRef InstLink As cVIF, ByVal FileName As String) As String
        Dim retval As Boolean
        Dim hash As String

        ' GetTempFileName creates an empty file on disk, and the Finally block must remove it.
        Dim tempfile As String = Path.GetTempFileName

        Try
            ' The file name is put in single quotes here directly instead of through SCPIString.
            retval = InstLink.ReadToFile("MMEM:DATA? '" & FileName & "'", tempfile)

            If retval Then
                hash = FileHash(tempfile)
                Return hash
            Else
                Return "Reading " & FileName & " FAILED!"
            End If
        Finally
            ' Runs on success, failure and exceptions, so no temporary file is left behind.
            File.Delete(tempfile)
        End Try
    End Function

End Class
End Namespace


Namespace InstCommand
Public Class InstrumentSpecific

    ' returns the user directory of an instrument
    ' e.g. D:\ , //var//user//
    Public Shared Function UserRoot(ByVal ARBType As InstControl.eInstrument) As String
        ' SMBV gets a slash-style path and every other instrument type a drive path.
        If ARBType = InstControl.eInstrument.SMBV Then
            Return "//var//user//"
        Else
            Return "D:\"
        End If
    End Function

End Class

Public Class cShortCutServices

    ' Every function should check, if SCPIKeyword has correct value CURRent, DEFault, MAXimum, MINimum
    Friend Overloads Shared Function Keyword(ByVal SCPIKeyword As eSCPIKeyword) As String
        ' Builds the suffix added after a query's question mark: CURRent gives nothing, so the
        ' instrument returns its present value, and the others add a leading space before the
        ' keyword.
        Select Case SCPIKeyword
            Case eSCPIKeyword.CURRent
                Return String.Empty
            Case eSCPIKeyword.MAXimum
                Return " MAXimum"
            Case eSCPIKeyword.MINimum
                Return " MINimum"
            Case eSCPIKeyword.DEFault
                Return " DEFault"
            Case Else
                Return String.Empty
        End Select
    End Function

    Friend Overloads Shared Function OnOff(ByVal IsOn As Boolean) As String
        ' Convert Boolean value to "ON/OFF" String
        If IsOn Then
            Return "ON"
        End If
        Return "OFF"
    End Function

    Friend Overloads Shared Function OnOff(ByVal IsOnOffNA As Types.eOnOffNA) As String
        ' NA gives an empty string so callers can leave the command out entirely; any value that
        ' is neither NA nor ON gives OFF.
        If IsOnOffNA = Types.eOnOffNA.NA Then
            Return String.Empty
        ElseIf IsOnOffNA = Types.eOnOffNA.ON Then
            Return "ON"
        Else
            Return "OFF"
        End If
    End Function

    ' Convert number to SCPI-Format [+-]<Output>[.<Output>][EX-P]
    Friend Overloads Shared Function NumFormat(ByVal Value As Integer) As String
        ' Widened to Long so the Long overload of SCPINum is used.
        Return ValToString.SCPINum(CLng(Value))
    End Function

    ' Convert value and unit to SCPI-Format (SI units)
    Friend Overloads Shared Function NumFormat(ByVal Value As Double, ByVal Unit As String) As String
        ' Spaces are removed and µ becomes u, because the instrument expects a value and unit with
        ' no space and in ASCII.
        Return ValToString.Convert(Value, Unit, "", True, False, True).Replace("µ", "u").Replace(" ", "")
    End Function

    ''' <summary>
    ''' Identical to NumFormat except that the fourth Convert argument is False; callers use it for
    ''' dB and dBm values.
    ''' </summary>
    Friend Overloads Shared Function NumFormatNoKMG(ByVal Value As Double, ByVal Unit As String) As String
        Return ValToString.Convert(Value, Unit, "", False, False, True).Replace("µ", "u").Replace(" ", "")
    End Function

    Friend Shared Function SCPIString(ByVal Value As String) As String
        ' Wraps the value in single quotes to form a SCPI string parameter.
        Return "'" & Value & "'"
    End Function

End Class
End Namespace
