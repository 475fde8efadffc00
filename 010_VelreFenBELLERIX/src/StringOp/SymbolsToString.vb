Imports VelreFen.BELLERIX.Converter

Namespace StringOp
''' <summary>
'''   Provides a way to convert string data into a combination of 1 and 0 values based on
'''   subsets of dedicated length.
''' </summary>
Public Class SymbolsToString

#Region "To Bits"

    ''' <summary>
    '''   Converts an integer array into a bit combination
    ''' </summary>
    '''
    ''' <param name="Vector">Short array which should be converted</param>
    ''' <param name="Order">Specifies the length of a symbolic element in bit.</param>
    ''' <returns>Boolean array with the element data</returns>
    Public Shared Function ToBits(ByRef Vector() As Short, ByVal Order As Integer) As Boolean()
        Dim Bits As New List(Of Boolean)
        ' A Short holds 16 bits, so larger orders are clamped.
        If Order > 16 Then Order = 16
        If Order < 0 Then
            ' Do not accept negative order values.
            Return New Boolean() {}
        End If
        Dim Cnt1 As Integer
        For Cnt As Integer = 0 To Vector.GetUpperBound(0)
            Dim BitValues As Byte() = BitConverter.GetBytes(Vector(Cnt))
            ' Adds the MSB part at first
            Dim TmpVal As New List(Of Boolean)
            ' On a little-endian machine index 1 is the high byte, so adding it first puts the
            ' most significant bits first. GetBits gives LSB first, so each byte is reversed.
            TmpVal.AddRange(BitLevelConverter.GetBits(BitValues(1)).Reverse())
            TmpVal.AddRange(BitLevelConverter.GetBits(BitValues(0)).Reverse())
            ' Check first the required bits.
            Cnt1 = TmpVal.Count - Order
            Bits.AddRange(Generics.GetArrayPart(Of Boolean)(TmpVal.ToArray(), Cnt1, Order))
        Next
        Return Bits.ToArray()
    End Function


#End Region

#Region "To Symbols"

    ''' <summary>
    '''   Formats a boolean array into a string with a fixed symbolic (number hex, oct, bin ...)
    '''   representation.
    ''' </summary>
    '''
    ''' <param name="Vector">Boolean array to be converted</param>
    ''' <param name="Order">Specifies the length of a symbolic element in bit.</param>
    ''' <param name="FormatLength">Number of symbol chars to be used to represent the value.</param>
    ''' <param name="Separator">String which represents the separator.</param>
    ''' <returns>String with a formatted data representation</returns>
    Public Shared Function ToSymbols(ByRef Vector() As Boolean, ByVal Order As Integer, ByVal FormatLength As Integer, ByVal Separator As String) As String
        Dim SymbolList As New List(Of String)
        Dim Position As Integer = 0
        ' The body runs once before the test, so an empty Vector still yields one symbol.
        Do
            Dim HexVal As String
            ' GetByte returns a Byte, so each symbol value is at most FF.
            Dim Value As Byte = BitLevelConverter.GetByte(Generics.GetArrayPart(Of Boolean)(Vector, Position, Order, True))
            HexVal = Hex(Value)
            ' Hex writes uppercase digits without leading zeros. Shorter results are left-padded
            ' with "0" to FormatLength and longer ones are kept whole, so 10 with FormatLength 2
            ' gives "0A".
            If HexVal.Length < FormatLength Then
                HexVal = New String("0"c, FormatLength - HexVal.Length) + HexVal
            End If
            SymbolList.Add(HexVal)
            ' Order must be positive, because with 0 Position never grows and the loop never ends.
            Position += Order
        Loop While Position <= Vector.GetUpperBound(0)
        Return Join(SymbolList.ToArray(), Separator)
    End Function

#End Region

End Class
End Namespace
