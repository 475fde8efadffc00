' Converts between unsigned integers and Boolean bit arrays, and between floating-point arrays and
' raw bytes. The GetBits overloads split a value into bytes, lowest first, using Mod and division
' by 256, then read those bytes through a BitArray. Index 0 of the result is therefore the least
' significant bit. GetByte reverses the 8-bit case with the same ordering. ArrayToBytes and the
' BytesToArrayOf functions pack and unpack Single (4 bytes) and Double (8 bytes) elements back to
' back with BitConverter, so they round-trip with each other on the same machine.
Imports VelreFen.BELLERIX.Converter
Imports System.Runtime.CompilerServices

Namespace Converter
    Public Class BitLevelConverter
        ''' <summary>
        ''' A BitArray built from one byte exposes bit i as element i, e.g. 5 gives True, False,
        ''' True, False, False, False, False, False.
        ''' </summary>
        Public Shared Function GetBits(ByVal Value As Byte) As Boolean()
            Dim Bits(7) As Boolean
            Dim Bla() As Byte = {Value}
            Dim BitArr As New Collections.BitArray(Bla)

            For V1 As Integer = 0 To Bits.GetUpperBound(0)
                Bits(V1) = BitArr(V1)
            Next

            Return Bits
        End Function

        Public Shared Function GetBits(ByVal Value As UInt16) As Boolean()
            Dim Bits(15) As Boolean
            Dim B0, B1 As Byte

            ' Peels off bytes lowest first; for 4660: B0 = 4660 Mod 256 = 52, then (4660 - 52) /
            ' 256 = 18, so B1 = 18 and the array is {52, 18}; subtracting the remainder first
            ' keeps the division exact.
            B0 = Value Mod 256
            Value = (Value - B0) / 256
            B1 = Value Mod 256
            Value = (Value - B1) / 256

            Dim Bla() As Byte = {B0, B1}
            Dim BitArr As New Collections.BitArray(Bla)

            For V1 As Integer = 0 To Bits.GetUpperBound(0)
                Bits(V1) = BitArr(V1)
            Next

            Return Bits
        End Function

        ''' <summary>
        ''' Same byte peeling over four bytes, giving 32 bits with bit 0 from B0 and bit 31 from the
        ''' top of B3.
        ''' </summary>
        Public Shared Function GetBits(ByVal Value As UInt32) As Boolean()
            Dim Bits(31) As Boolean
            Dim B0, B1, B2, B3 As Byte

            B0 = Value Mod 256
            Value = (Value - B0) / 256
            B1 = Value Mod 256
            Value = (Value - B1) / 256
            B2 = Value Mod 256
            Value = (Value - B2) / 256
            B3 = Value Mod 256
            Value = (Value - B3) / 256

            Dim Bla() As Byte = {B0, B1, B2, B3}
            Dim BitArr As New Collections.BitArray(Bla)

            For V1 As Integer = 0 To Bits.GetUpperBound(0)
                Bits(V1) = BitArr(V1)
            Next

            Return Bits
        End Function

        ''' <summary>
        ''' Sums 2^i for each True among the first eight elements, e.g. {True, False, True} gives 1
        ''' + 4 = 5; shorter arrays treat missing bits as False, elements past index 7 are ignored,
        ''' an empty array gives 0, and the result never exceeds 255.
        ''' </summary>
        Public Shared Function GetByte(ByRef Bits() As Boolean) As Byte
            Dim Value As Integer = 0

            If Bits.Length >= 1 Then If Bits(0) = True Then Value += 2 ^ 0
            If Bits.Length >= 2 Then If Bits(1) = True Then Value += 2 ^ 1
            If Bits.Length >= 3 Then If Bits(2) = True Then Value += 2 ^ 2
            If Bits.Length >= 4 Then If Bits(3) = True Then Value += 2 ^ 3
            If Bits.Length >= 5 Then If Bits(4) = True Then Value += 2 ^ 4
            If Bits.Length >= 6 Then If Bits(5) = True Then Value += 2 ^ 5
            If Bits.Length >= 7 Then If Bits(6) = True Then Value += 2 ^ 6
            If Bits.Length >= 8 Then If Bits(7) = True Then Value += 2 ^ 7

            Return Value
        End Function

        ''' <summary>
        ''' PROVISIONAL
        ''' </summary>
        Public Shared Function ArrayToBytes(ByRef Vector() As Single) As Byte()
            Dim Memory() As Byte
            Dim Arr() As Byte
            Dim Pos As Integer

            ' Exactly 4 bytes per element, with element i copied to offset 4*i; an empty vector
            ' gives ReDim(-1), a zero-length array, and the loop does not run.
            ReDim Memory(Vector.Length * 4 - 1)
            Pos = 0
            For V1 As Integer = 0 To Vector.GetUpperBound(0)
                Arr = BitConverter.GetBytes(Vector(V1))
                Array.Copy(Arr, 0, Memory, Pos, 4)
                Pos = Pos + 4
            Next
            Return Memory
        End Function

        ''' <summary>
        ''' PROVISIONAL
        ''' </summary>
        Public Shared Function ArrayToBytes(ByRef Vector() As Double) As Byte()
            Dim Memory() As Byte
            Dim Arr() As Byte
            Dim Pos As Integer

            ' Same layout with 8 bytes per element, element i at offset 8*i.
            ReDim Memory(Vector.Length * 8 - 1)
            Pos = 0
            For V1 As Integer = 0 To Vector.GetUpperBound(0)
                Arr = BitConverter.GetBytes(Vector(V1))
                Array.Copy(Arr, 0, Memory, Pos, 8)
                Pos = Pos + 8
            Next
            Return Memory
        End Function

        ''' <summary>
        ''' PROVISIONAL
        ''' </summary>
        Public Shared Function BytesToArrayOfSingle(ByRef Memory() As Byte) As Single()
            Dim Vector() As Single
            Dim Pos As Integer

            ' Integer division drops trailing bytes that do not make a full Single, e.g. 10 bytes
            ' yield 2 values and the last 2 bytes are ignored.
            ReDim Vector(Memory.Length \ 4 - 1)
            Pos = 0
            For V1 As Integer = 0 To Vector.GetUpperBound(0)
                Vector(V1) = BitConverter.ToSingle(Memory, Pos)
                Pos = Pos + 4
            Next
            Return Vector
        End Function

        ''' <summary>
        ''' PROVISIONAL
        ''' </summary>
        Public Shared Function BytesToArrayOfDouble(ByRef Memory() As Byte) As Double()
            Dim Vector() As Double
            Dim Pos As Integer

            ' Trailing bytes short of a full 8 are dropped the same way, e.g. 20 bytes yield 2
            ' Doubles.
            ReDim Vector(Memory.Length \ 8 - 1)
            Pos = 0
            For V1 As Integer = 0 To Vector.GetUpperBound(0)
                Vector(V1) = BitConverter.ToDouble(Memory, Pos)
                Pos = Pos + 8
            Next
            Return Vector
        End Function

    End Class

End Namespace
