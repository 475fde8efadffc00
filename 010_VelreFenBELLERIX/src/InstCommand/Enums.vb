Namespace InstCommand
    Public Enum eBBSource
        A
        B
        SMIQ
    End Enum

    Public Enum eRFOutput
        A
        B
    End Enum

    ''' <summary>
    ''' Values in Hz. BW_Auto (0) lets GetCorrectRBW derive the bandwidth from the sample clock.
    ''' </summary>
    Public Enum eIQBandwidth As Integer
        BW_Auto = 0
        BW_10MHz = 10000000
    End Enum

    Public Enum eSCPIKeyword
        CURRent
        MAXimum
        MINimum
        [DEFault]
    End Enum

    Public Enum eInstType
        FSx
        SMx
    End Enum
End Namespace
