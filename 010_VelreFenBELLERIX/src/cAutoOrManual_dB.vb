''' <summary>
''' Two cAutoOrManual subclasses that differ only in the Unit they report: dB here, and None in
''' cAutoOrManual_double below.
''' </summary>
Public Class cAutoOrManual_dB
    Inherits cAutoOrManual
    Public Sub New()
        MyBase.New
    End Sub
    Public Overrides ReadOnly Property Unit As VelreFen.BELLERIX.StringOp.ePredefFormats
        Get
            ' ValToString maps dB to the unit text "dB" and, without AutoFormat, to one decimal
            ' ("0.0"), never adding kMG prefixes.
            Return VelreFen.BELLERIX.StringOp.ePredefFormats.dB
        End Get
    End Property
End Class

Public Class cAutoOrManual_double
    Inherits cAutoOrManual
    Public Sub New()
        MyBase.New
    End Sub
    Public Overrides ReadOnly Property Unit As VelreFen.BELLERIX.StringOp.ePredefFormats
        Get
            ' With None, ValToString.Convert uses an empty format string, no unit text and no kMG
            ' prefixes.
            Return VelreFen.BELLERIX.StringOp.ePredefFormats.None
        End Get
    End Property
End Class
