' Three-state on/off setting whose default value, 0, is NA; each member has a Description text.
Imports System.ComponentModel
Namespace Types
    Public Enum eOnOffNA
        <Description("Not available")> NA = 0
        <Description("Off")> OFF = 1
        <Description("On")> [ON] = 2
    End Enum
End Namespace
