Option Strict On
Option Explicit On

Namespace Utility
''' <summary>
''' Date and time texts in ISO 8601 / XML form
''' </summary>
Public Class TimeCalc
    ''' <summary>
    ''' ISO 8601 basic form without ':' usable in file names, e.g. 2011-01-24 14:02:49 gives "20110124T140249"
    ''' </summary>
    Public Shared Function TimeAsISO8601FileName(ByVal Time As Date) As String
        Return Time.ToString("yyyyMMdd'T'HHmmss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The current date and time as xs:dateTime, e.g. "2011-01-24T14:02:49"
    ''' </summary>
    Public Shared Function DateAndTimeAsXMLDefined() As String
        Return Now.ToString("yyyy-MM-dd'T'HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
End Namespace
