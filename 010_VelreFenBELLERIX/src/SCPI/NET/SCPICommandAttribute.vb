Namespace SCPI.NET
''' <summary>
''' Allows one instance per target, so the first match in GetCommand is the only one.
''' </summary>
<AttributeUsage(AttributeTargets.All, Inherited:=True, AllowMultiple:=False)>
Public Class SCPICommandAttribute
    Inherits Attribute
    Private MyCommand As String = String.Empty
    Public Sub New()
        MyClass.New(String.Empty)
    End Sub

    Public Sub New(ByVal Command As String)
        MyCommand = Command
    End Sub

    Public ReadOnly Property Command() As String
        Get
            Return MyCommand
        End Get
    End Property

    ''' <summary>
    ''' Looks up the public field named by Element.ToString on the type of Element, which fits an
    ''' enum value: that member's SCPICommandAttribute supplies the command, or an empty string
    ''' comes back if the member has none.
    ''' </summary>
    Public Shared Function GetCommand(ByRef Element As Object) As String
        Dim Attributes() As SCPICommandAttribute
        Attributes = CType(Element.GetType.GetField(Element.ToString).GetCustomAttributes(GetType(SCPICommandAttribute), False), SCPICommandAttribute())
        If Attributes.Length > 0 Then
            Return Attributes(0).Command
        Else
            Return String.Empty
        End If
    End Function

End Class
End Namespace
