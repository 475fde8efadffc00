' Declares eTriState, whose default 0 is True rather than NotSet, and eLevel, numbered 0 to 7 as
' listed.
Namespace Threading

    Public Enum eTriState
        [True]
        [False]
        NotSet
    End Enum

    Public Enum eLevel
        Exception = &H0S
        [Error] = &H1S
        Warning = &H2S
        Message = &H3S
        Information = &H4S
        Debug = &H5S
        Progress = &H6S
        Report = &H7S
    End Enum
End Namespace
