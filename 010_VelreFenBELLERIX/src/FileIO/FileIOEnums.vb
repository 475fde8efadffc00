Namespace FileIO

    ''' <summary>
    ''' Byte order of the values in a binary file.
    ''' </summary>
    Public Enum eByteOrder
        <System.ComponentModel.Description("Intel (little endian)")> IntelOrder
        <System.ComponentModel.Description("Motorola (big endian)")> MotorolaOrder
    End Enum

    ''' <summary>
    ''' Separators of ASCII files (see ASCII_IO.GetASCIISeparator).
    ''' </summary>
    Public Enum eASCIISeparator
        <System.ComponentModel.Description("None")> None
        <System.ComponentModel.Description("Dot (.)")> Dot
        <System.ComponentModel.Description("Comma (,)")> Comma
        <System.ComponentModel.Description("Colon (:)")> Colon
        <System.ComponentModel.Description("Semicolon (;)")> SemiColon
        <System.ComponentModel.Description("Space")> Space
        <System.ComponentModel.Description("Tab")> Tab
        <System.ComponentModel.Description("Carriage return (CR)")> Cr
        <System.ComponentModel.Description("Line feed (LF)")> Lf
        <System.ComponentModel.Description("CR + LF")> CrLf
        <System.ComponentModel.Description("Regional decimal separator")> Regional_Decimal
        <System.ComponentModel.Description("Regional group separator")> Regional_Group
    End Enum

    ''' <summary>
    ''' Orientation of the samples in an ASCII file.
    ''' </summary>
    Public Enum eASCIIDataDirection
        <System.ComponentModel.Description("Sample index left to right (rows)")> SampleIndexLeftToRight
        <System.ComponentModel.Description("Sample index top to down (columns)")> SampleIndexInTopToDown
    End Enum

    ''' <summary>
    ''' Basic file formats for I/Q data.
    ''' </summary>
    Public Enum eIQFileTypes
        <System.ComponentModel.Description("Binary (1 file)")> Binary_1File
        <System.ComponentModel.Description("Binary (2 files: I and Q)")> Binary_2Files
        <System.ComponentModel.Description("ASCII (1 file)")> ASCII_1File
        <System.ComponentModel.Description("ASCII (2 files: I and Q)")> ASCII_2Files
        <System.ComponentModel.Description("Matlab (*.mat)")> Matlab_MatFormat
        <System.ComponentModel.Description("Matlab (*.m)")> Matlab_MFormat
        <System.ComponentModel.Description("89600 VSA (*.csv)")> Agilent_89604_CSV
        <System.ComponentModel.Description("Analyzer exported (*.exported)")> FSxExported
        <System.ComponentModel.Description("IBN (*.ibn)")> IBN
        <System.ComponentModel.Description("IQW (*.iqw)")> IQW
        <System.ComponentModel.Description("Analyzer SIM file (*.sim)")> FSxSIMFile
        <System.ComponentModel.Description("Waveform (*.wv)")> WV
    End Enum

    ''' <summary>
    ''' Order of the I and Q values in a binary file. IQ/QI are interleaved pairs, IIIQQQ/QQQIII
    ''' two blocks with the second starting at half of the file.
    ''' </summary>
    Public Enum eIQDataOrder
        <System.ComponentModel.Description("IQIQIQ... (interleaved)")> DataOrderIQIQIQ
        <System.ComponentModel.Description("QIQIQI... (interleaved)")> DataOrderQIQIQI
        <System.ComponentModel.Description("III...QQQ... (I block first)")> DataOrderIIIQQQ
        <System.ComponentModel.Description("QQQ...III... (Q block first)")> DataOrderQQQIII
    End Enum

    ''' <summary>
    ''' Data types of binary files (word widths 1,2,2,4,4,8,8,4,8 bytes).
    ''' </summary>
    Public Enum eBinaryDataType
        <System.ComponentModel.Description("Fixed point, 8 bit unsigned")> Fixed_8Bit_UnSigned
        <System.ComponentModel.Description("Fixed point, 16 bit signed")> Fixed_16Bit_Signed
        <System.ComponentModel.Description("Fixed point, 16 bit unsigned")> Fixed_16Bit_UnSigned
        <System.ComponentModel.Description("Fixed point, 32 bit signed")> Fixed_32Bit_Signed
        <System.ComponentModel.Description("Fixed point, 32 bit unsigned")> Fixed_32Bit_UnSigned
        <System.ComponentModel.Description("Fixed point, 64 bit signed")> Fixed_64Bit_Signed
        <System.ComponentModel.Description("Fixed point, 64 bit unsigned")> Fixed_64Bit_UnSigned
        <System.ComponentModel.Description("Floating point, 32 bit")> Float_32Bit
        <System.ComponentModel.Description("Floating point, 64 bit")> Float_64Bit
    End Enum

    ''' <summary>
    ''' Order of I and Q within the rows or columns of an ASCII file.
    ''' </summary>
    Public Enum eASCIIIQDataOrder
        <System.ComponentModel.Description("Interleaved (IQIQIQ...)")> Interleaved
        <System.ComponentModel.Description("Q block after I block")> Block_Q_after_I
        <System.ComponentModel.Description("Q block beside I block")> Block_Q_beside_I
    End Enum

    ''' <summary>
    ''' Component written first in an ASCII file.
    ''' </summary>
    Public Enum eASCIIIQ1stValue
        <System.ComponentModel.Description("I")> I
        <System.ComponentModel.Description("Q")> Q
    End Enum

    ''' <summary>
    ''' Kind of data described by a cFormatDescription.
    ''' </summary>
    Public Enum eDataFormat
        <System.ComponentModel.Description("Complex I/Q data")> Complex_IQ
        <System.ComponentModel.Description("Scalar data (trace)")> Scalar
    End Enum

    ''' <summary>
    ''' Names of the signal in analyzer-exported data.
    ''' </summary>
    Public Enum eFSxResultNames
        <System.ComponentModel.Description("Meas signal")> MeasSignal
    End Enum

End Namespace
