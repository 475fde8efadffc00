Option Explicit On
Option Strict On
Option Infer Off

Imports VelreFen.BELLERIX.StringOp
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32

Namespace Security
''' <summary> This class anables securely to store a date </summary>
<System.CLSCompliant(True)> Public Class ContClock

#Region "Protected Functions"

    ''' <summary>
    ''' The last write time of the system folder is the reference, not Now. On first use (no value
    ''' stored) this returns True and leaves SDate unchanged. Otherwise the stored value must
    ''' decode, fall inside the fixed window below and not lie after Now. Only then is the new time
    ''' stored and returned.
    ''' </summary>
    Public Shared Function GetSecureDate(ByRef SDate As DateTime, ByVal KeyID As String) As Boolean
        Dim LastWrite As DateTime
        Dim LastRead As DateTime
        Dim LastDate As DateTime
        Dim Value As String
        Dim Seconds As Long

        'get systemfolder ...
        Dim CurrentFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)
        ' Linux has no such folder (""): /usr/lib, the system libraries, changes with system updates as it does.
        If CurrentFolder.Length = 0 Then CurrentFolder = "/usr/lib"

        'read last value
        Value = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Rohde&Schwarz", KeyID, String.Empty))

        'update date ...
        LastWrite = IO.File.GetLastWriteTime(CurrentFolder)

        'if key is not yet in register then store date
        If (String.IsNullOrEmpty(Value) OrElse String.IsNullOrEmpty(Value.Trim)) Then
            StoreDateSecure(LastWrite, KeyID)
            ' Writing under HKEY_LOCAL_MACHINE needs write access to that key, and this call sits
            ' outside the Try.
            Return True
        End If

        ' Decoding or date-range errors inside this block give False.
        Try
            'retrieve seconds
            If GetSeconds(Value, Seconds) Then
                'now retrieve the necessary date
                LastRead = DateAdd("s", CDbl(Seconds), DateSerial(1980, 1, 1))

                'if Value is larger than 1.1.2005 then
                If LastRead > DateSerial(2005, 1, 1) Then

                    If LastRead < DateSerial(2012, 12, 30) Then
                        'if the last date is later than now
                        'then false ...
                        If LastRead > Now Then
                            ' A stored time later than the clock returns False and leaves the
                            ' stored value as it is.
                            Return False
                        End If

                        'change date write
                        StoreDateSecure(LastWrite, KeyID)

                        'return value
                        SDate = LastWrite

                        'everything went fine ...
                        Return True

                    Else
                        'last date is out of range
                        Return False
                    End If

                Else
                    Return False
                End If

            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Undoes StoreDateSecure in reverse order: the inversion first, then the XOR, then the swaps.
    ''' Each step is its own inverse. 255 - x and XOR with a constant reverse themselves, and
    ''' swapping 0&lt;-&gt;2 and 1&lt;-&gt;3 twice restores the order.
    ''' </summary>
    Private Shared Function GetSeconds(ByRef HexString As String, ByRef Seconds As Long) As Boolean
        Dim [SByte](3) As Byte
        Dim Temp As Byte
        Dim tmpStr() As String = Manipulation.SplitFast(HexString, ":")

        ' Exactly four ':'-separated fields are required. Val gives 0 for non-numeric text, so
        ' such a field passes the range check as 0.
        If tmpStr.GetUpperBound(0) <> 3 Then Return False
        'get values
        If (Val(tmpStr(0)) >= 0.0 And Val(tmpStr(0)) <= 255.0) Then
            [SByte](0) = CType(Val(tmpStr(0)), Byte)
        Else : Return False
        End If

        If (Val(tmpStr(1)) >= 0.0 And Val(tmpStr(1)) <= 255.0) Then
            [SByte](1) = CType(Val(tmpStr(1)), Byte)
        Else : Return False
        End If

        If (Val(tmpStr(2)) >= 0.0 And Val(tmpStr(2)) <= 255.0) Then
            [SByte](2) = CType(Val(tmpStr(2)), Byte)
        Else : Return False
        End If

        If (Val(tmpStr(3)) >= 0.0 And Val(tmpStr(3)) <= 255.0) Then
            [SByte](3) = CType(Val(tmpStr(3)), Byte)
        Else : Return False
        End If

        'invert values ...
        [SByte](1) = CType(255 - CInt([SByte](1)), Byte)
        [SByte](2) = CType(255 - CInt([SByte](2)), Byte)

        'XOR with 178, 205, 78, 35 ...
        [SByte](0) = CByte([SByte](0) Xor CByte(178))
        [SByte](1) = CByte([SByte](1) Xor CByte(205))
        [SByte](2) = CByte([SByte](2) Xor CByte(78))
        [SByte](3) = CByte([SByte](3) Xor CByte(35))

        'swap bytes back
        Temp = [SByte](2)
        [SByte](2) = [SByte](0)
        [SByte](0) = Temp
        Temp = [SByte](1)
        [SByte](1) = [SByte](3)
        [SByte](3) = Temp

        ' Only four bytes are stored, so the seconds are rebuilt as a 32-bit value. BitConverter
        ' uses the same byte order that GetBytes used on the writing side.
        Seconds = BitConverter.ToInt32([SByte], 0)

        Return True
    End Function

    ''' <summary>
    ''' Stores four decimal byte values joined by ':' under KeyID, for example "12:240:7:99".
    ''' GetSeconds reverses this.
    ''' </summary>
    Private Shared Sub StoreDateSecure(ByRef DateToStore As DateTime, ByVal KeyID As String)
        'counter for date
        Dim Seconds As Long

        'takes care for stream build up ...
        Dim WriteData() As Byte
        Dim Temp As Byte

        'create hex-string
        Dim HexString As String

        'create seconds since 01.01.1980
        Seconds = CLng(DateDiff("s", DateSerial(1980, 1, 1), DateToStore))

        'get bytes of seconds
        WriteData = BitConverter.GetBytes(Seconds)

        'swap bytes
        Temp = WriteData(2)
        ' GetBytes(Long) returns eight bytes, but only indices 0 to 3 are transformed and written.
        ' The seconds must therefore fit in the low 32 bits.
        WriteData(2) = WriteData(0)
        WriteData(0) = Temp
        Temp = WriteData(1)
        WriteData(1) = WriteData(3)
        WriteData(3) = Temp

        'XOR with 178, 205, 78, 35 ...
        WriteData(0) = CByte(WriteData(0) Xor CByte(178))
        WriteData(1) = CByte(WriteData(1) Xor CByte(205))
        WriteData(2) = CByte(WriteData(2) Xor CByte(78))
        WriteData(3) = CByte(WriteData(3) Xor CByte(35))

        'invert values ...
        WriteData(1) = CByte(255 - CInt(WriteData(1)))
        WriteData(2) = CByte(255 - CInt(WriteData(2)))

        'store values in hexstring
        HexString = WriteData(0).ToString + ":" + WriteData(1).ToString + ":" + _
                    WriteData(2).ToString + ":" + WriteData(3).ToString

        'write hex-string in register
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Rohde&Schwarz", KeyID, HexString)
    End Sub

#End Region

End Class
End Namespace
