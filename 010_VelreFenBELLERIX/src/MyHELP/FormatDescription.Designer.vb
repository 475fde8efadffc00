Option Explicit On
Option Strict On

Imports System.Windows.Forms

Namespace MyHELP
Public Class FormatDescription

    Public Shared HelpProvidedBy As HelpProvider = Nothing

    Public Structure File_Type_ASCII_Decimal_Separator
        Public Const ID As String = "313"
        Public Const Description As String = "Defines the character that separates the integral and fractional part " & _
                                             "of each I and Q sample."
        Public Const SCPI As String = "ASCII:SEP:DEC"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_ASCII_Direction
        Public Const ID As String = "307"
        Public Const Description As String = "Defines the orientation of the data (row or column)."
        Public Const SCPI As String = "ASCII:DIR"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_ASCII_First_Value
        Public Const ID As String = "310"
        Public Const Description As String = "Defines whether the file begins with an I or a Q sample."
        Public Const SCPI As String = "ASCII:FIRST"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_ASCII_Order
        Public Const ID As String = "309"
        Public Const Description As String = "Defines the order of the data within the rows or columns."
        Public Const SCPI As String = "ASCII:IQORD"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_ASCII_Row_Separator
        Public Const ID As String = "312"
        Public Const Description As String = "Defines the character or character combination that separates rows."
        Public Const SCPI As String = "ASCII:SEP:ROW"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_ASCII_Sample_Separator
        Public Const ID As String = "311"
        Public Const Description As String = "Defines the character or character combination that separates samples."
        Public Const SCPI As String = "ASCII:SEP:SAMP"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Binary_Data_Format
        Public Const ID As String = "300"
        Public Const Description As String = "Sets the precision or value range of the binary data in the file."
        Public Const SCPI As String = "BIN:FORM"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Binary_Data_Order
        Public Const ID As String = "301"
        Public Const Description As String = "Defines the order of the data in the file."
        Public Const SCPI As String = "BIN:DORD"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Binary_Fixed_Point_Scaling
        Public Const ID As String = "303"
        Public Const Description As String = "Sets a multiplier for fixed-point values in order to convert them to, " & _
                                             "e.g., Volt values with a fixed resolution."
        Public Const SCPI As String = "BIN:FSCAL"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Binary_Intel_Order
        Public Const ID As String = "302"
        Public Const Description As String = "Defines whether MSB or LSB comes first within the bytes of a " & _
                                             "single value."
        Public Const SCPI As String = "BIN:BORD"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_File_Name
        Public Const ID As String = "297"
        Public Const Description As String = "Opens a dialog box to select a file."
        Public Const SCPI As String = "NAME"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_File_Name_Secondary
        Public Const ID As String = "298"
        Public Const Description As String = "Opens a dialog box to select a second file."
        Public Const SCPI As String = "NAME2"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Fixed_Point_Offset
        Public Const ID As String = "304"
        Public Const Description As String = "Sets an offset for fixed-point values in order to convert them to " & _
                                             "e.g. Volt values with a fixed resolution."
        Public Const SCPI As String = "BIN:FOFFS"
        Private Dummy As Boolean
    End Structure


    Public Structure File_Type_Matlab_Direction
        Public Const ID As String = "308"
        Public Const Description As String = "Defines the orientation of the data (row or column)."
        Public Const SCPI As String = "MLAB:DIR"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Matlab_Format
        Public Const ID As String = "316"
        Public Const Description As String = "Sets the version for *.mat files when saving a signal in Matlab format."
        Public Const SCPI As String = "MLAB:FORM"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Matlab_Signal_Name
        Public Const ID As String = "315"
        Public Const Description As String = "Sets the name of the variable to store or read from if you use a " & _
                                             "Matlab file."
        Public Const SCPI As String = "MLAB:NAME"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Special_Ignore_First
        Public Const ID As String = "319"
        Public Const Description As String = "Ignores the first N samples when reading data from a file."
        Public Const SCPI As String = "SPEC:IGNO"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Special_Read_Only
        Public Const ID As String = "320"
        Public Const Description As String = "Read only N samples when reading data from a file."
        Public Const SCPI As String = "SPEC:READ"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Special_Remove_DC
        Public Const ID As String = "321"
        Public Const Description As String = "Remove the DC component from the read I/Q data " & _
                                             "by calculating the mean I and Q value and removing the complex offset."
        Public Const SCPI As String = "SPEC:REMDC"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Special_Signal_Name
        Public Const ID As String = "322"
        Public Const Description As String = "Name of the signal when reading data exported from SELTEZO FSV-K70."
        Public Const SCPI As String = "SPEC:NAME"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Type
        Public Const ID As String = "296"
        Public Const Description As String = "Basic format that is used to read or save data from or to a file."
        Public Const SCPI As String = "TYPE"
        Private Dummy As Boolean
    End Structure

    Public Structure File_Type_Value_Range
        Public Const ID As String = "305"
        Public Const Description As String = "Shows the range of possible values based on the ""Data Format"", the " & _
                                             """Fixed Point Scaling"" and ""Offset""."
        Public Const SCPI As String = "BIN:RANGE"
        Private Dummy As Boolean
    End Structure

End Class
End Namespace
