Imports System.ComponentModel
Imports VelreFen.BELLERIX.Attributes
Imports VelreFen.BELLERIX.XML_IO

Namespace CrossProjectDef
''' <summary>
''' Each member carries an SCPI token and a display text. The numeric values are written out
''' explicitly, so reordering the members leaves them unchanged.
''' </summary>
Public Enum eDetector
    <EnumSCPI("NONE"), Description("None")> None = 0
    <EnumSCPI("MAX"), Description("Maximum")> Max = 1
    <EnumSCPI("MIN"), Description("Minimum")> Min = 2
    <EnumSCPI("AVG"), Description("Average")> Average = 3
    <EnumSCPI("RMS"), Description("RMS")> RMS = 4
    <EnumSCPI("SAMPLE"), Description("Sample")> Sample = 5
    <EnumSCPI("MEDIAN"), Description("Median")> Median = 6
End Enum
''' <summary>
''' The numeric values are explicit, as in eDetector, and the first member is zero.
''' </summary>
Public Enum eFilterType
    <EnumSCPI("RRC"), Description("Root Raised Cosine")> RRC = 0
    <EnumSCPI("RC"), Description("Root Cosine")> RC = 1
End Enum
''' <summary>
''' Signal windows (DSP.cWindow). The numeric values are explicit, as in eDetector, and the first member is zero.
''' </summary>
Public Enum eWindowType
    Rectangle = 0
    Triangular = 1
    Bartlett = 2
    Hanning = 3
    Hamming = 4
    Blackman = 5
    BlackmanExact = 6
    BlackmanVariable = 7
    FlatTop = 8
    FlatTopImproved = 9
End Enum
''' <summary>
''' Enumerates the possible Matlab file version
''' </summary>
Public Enum eMatlabFileVersion
    ''' <summary>
    ''' Uses version 7.3 (or later) 
    ''' </summary>
    <EnumSCPI("DEFAULT"), Description("Default format")>
    Current = 0
    ''' <summary>
    ''' The .MAT-file Version 4  format saves arrays in a matrix format using the 
    ''' same byte-ordering format as the host architecture. For example, if you 
    ''' created arrays on a Intel platform and then saved them, the byte format 
    ''' is the si-dian (little-endian) format.
    ''' </summary>
    <EnumSCPI("V4"), Description("Versions 1 through 4 (or later)")> V4 = 1 'Versions 4 (or later)
    ''' <summary>
    ''' (default) Creates a binary "version 5"  MAT-file (MATLAB 5 
    ''' and MATLAB 6).  All arrays are saved in binary form and in a particular 
    ''' byte order with an explicit header that indicates how to read the data.
    ''' The file generated using this version has a .mat extension.
    ''' </summary>
    <EnumSCPI("V6"), Description("Versions 5 and 6 (or later)")> V6 = 2 'Versions 5 and 6 (or later)
    ''' <summary>
    ''' Create a MAT-file suitable for loading into MATLAB 6.x and later 
    ''' versions.
    ''' </summary>
    <EnumSCPI("V7"), Description("Versions 7.0 through 7.2 (or later)")> V7 = 3 'Versions 7.0 through 7.2
    ''' <summary>
    ''' Supported only on MatLab version 7.3 or later
    ''' </summary>
    <EnumSCPI("V7_3"), Description("Version 7.3 or later")> V7_3 = 4 'Version 7.3
End Enum
End Namespace
