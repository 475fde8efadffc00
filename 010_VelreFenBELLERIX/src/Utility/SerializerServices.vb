Namespace Utility
    Public Class SerializerServices

        ''' <summary>
        ''' One UTF-8 "key=value" line per entry (LF ended). Nothing gives an empty array.
        ''' </summary>
        Public Shared Function SerializeHashTable(ByVal Table As Hashtable) As Byte()
            ' An absent table gives zero bytes instead of an exception. An empty table also gives
            ' zero bytes, because the loop appends nothing.
            If IsNothing(Table) Then Return New Byte() {}
            Dim sb As New System.Text.StringBuilder
            ' Lines follow the Hashtable's enumeration order, which is neither sorted nor
            ' insertion order.
            For Each Entry As DictionaryEntry In Table
                ' Invariant culture writes 1.5 as "1.5" on every machine.
                sb.Append(Convert.ToString(Entry.Key, System.Globalization.CultureInfo.InvariantCulture))
                sb.Append("=")
                sb.Append(Convert.ToString(Entry.Value, System.Globalization.CultureInfo.InvariantCulture))
                sb.Append(vbLf)
            Next
            Return System.Text.Encoding.UTF8.GetBytes(sb.ToString)
        End Function

    End Class
End Namespace
