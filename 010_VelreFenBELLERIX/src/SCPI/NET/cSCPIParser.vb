Namespace SCPI.NET
''' <summary>
''' Has no fields; its one method takes a byte array by reference and leaves it and all state
''' unchanged.
''' </summary>
Public Class cSCPIParser

    Public Sub PushBytes(ByRef Bytes() As Byte)

    End Sub

End Class

End Namespace
