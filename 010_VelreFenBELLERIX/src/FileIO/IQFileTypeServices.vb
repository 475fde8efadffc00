' Maps each IQ file type to a file-dialog filter string and to a default file extension. The two
' methods are independent and keep no state, so they can be called in any order.
Imports System
Imports Microsoft.VisualBasic

Namespace FileIO


    Public Class IQFileTypeServices

        ''' <summary>
        ''' Builds "description|pattern" pairs joined by "|" and always ends with an all-files pair.
        ''' For example, IQW gives "IQW files (*.iqw)|*.iqw|All files (*.*)|*.*". Types that share a
        ''' format share a pattern, and a type not listed here yields only the all-files pair.
        ''' </summary>
        Public Shared Function GetFileFilter(IQFileType As eIQFileTypes) As String

            Dim Filter As New List(Of String)

            Select Case IQFileType
                Case eIQFileTypes.Binary_1File, eIQFileTypes.Binary_2Files
                    Filter.Add("BIN files (*.bin)|*.bin")
                Case eIQFileTypes.ASCII_1File, eIQFileTypes.ASCII_2Files
                    Filter.Add("TXT files (*.txt)|*.txt")
                Case eIQFileTypes.Matlab_MatFormat
                    Filter.Add("MAT files (*.mat)|*.mat")
                Case eIQFileTypes.Matlab_MFormat
                    Filter.Add("M files (*.m)|*.m")
                Case eIQFileTypes.Agilent_89604_CSV
                    Filter.Add("CSV files (*.csv)|*.csv")
                Case eIQFileTypes.FSxExported
                    Filter.Add("TXT files (*.txt)|*.txt")
                Case eIQFileTypes.IBN
                    Filter.Add("IBN files (*.ibn)|*.ibn")
                Case eIQFileTypes.IQW
                    Filter.Add("IQW files (*.iqw)|*.iqw")
                Case eIQFileTypes.FSxSIMFile
                    Filter.Add("SIM files (*.sim)|*.sim")
                Case eIQFileTypes.WV
                    Filter.Add("WV files (*.wv)|*.wv")
            End Select

            Filter.Add("All files (*.*)|*.*")

            GetFileFilter = Join(Filter.ToArray, "|")

        End Function

        ''' <summary>
        ''' Returns the extension without a leading dot. It follows the filter except for
        ''' FSxExported, which gets "exported" while its filter offers *.txt. Any type not listed
        ''' falls back to "bin", matching the binary formats.
        ''' </summary>
        Public Shared Function GetExtension(IQFileType As eIQFileTypes) As String
            Select Case IQFileType
                Case eIQFileTypes.Agilent_89604_CSV
                    GetExtension = "csv"
                Case eIQFileTypes.ASCII_1File
                    GetExtension = "txt"
                Case eIQFileTypes.ASCII_2Files
                    GetExtension = "txt"
                Case eIQFileTypes.Binary_1File
                    GetExtension = "bin"
                Case eIQFileTypes.Binary_2Files
                    GetExtension = "bin"
                Case eIQFileTypes.FSxExported
                    GetExtension = "exported"
                Case eIQFileTypes.FSxSIMFile
                    GetExtension = "sim"
                Case eIQFileTypes.IBN
                    GetExtension = "ibn"
                Case eIQFileTypes.IQW
                    GetExtension = "iqw"
                Case eIQFileTypes.Matlab_MatFormat
                    GetExtension = "mat"
                Case eIQFileTypes.Matlab_MFormat
                    GetExtension = "m"
                Case eIQFileTypes.WV
                    GetExtension = "wv"
                Case Else
                    GetExtension = "bin"
            End Select
        End Function

    End Class

End Namespace
