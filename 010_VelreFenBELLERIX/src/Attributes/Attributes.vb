' Attaches help text, a help topic, an extra info string, an SCPI string or a color to declared
' members, and reads it back from a value. Each class stores one value from its constructor and
' exposes it read-only. Its shared Get function looks up the public field whose name equals the
' value's ToString on the value's runtime type, and returns the attribute stored on that field.
' For an enum member, ToString yields the member name, so the lookup lands on the member's own
' declaration. A field without the attribute gives an empty string, or Color.Transparent for the
' color lookup.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Namespace Attributes
<AttributeUsage(AttributeTargets.All, _
                 Inherited:=True, AllowMultiple:=False)> _
Public Class HelpAttribute
    Inherits Attribute

    Private MyHelpText As String = String.Empty
    ''' <summary>
    ''' Chains to the string constructor, so a bare attribute reads back as an empty string rather
    ''' than Nothing.
    ''' </summary>
    Sub New()
        Me.New(String.Empty)
    End Sub
    Sub New(ByVal HelpText As String)
        MyHelpText = HelpText
    End Sub
    ReadOnly Property HelpText() As String
        Get
            Return MyHelpText
        End Get
    End Property

    Public Shared Function GetHelpText(ByRef Element As Object) As String
        Dim Attrs() As HelpAttribute
        ' GetField returns Nothing when ToString does not name a public field of the type, so
        ' callers must pass a value whose text is one field name, such as a single enum member.
        ' Inherit is False, so only attributes declared on that field are read.
        Attrs = Element.GetType.GetField(Element.ToString).GetCustomAttributes(GetType(HelpAttribute), False)
        ' AllowMultiple is False, so a field carries at most one HelpAttribute and index zero is
        ' the only candidate.
        If Attrs.Length > 0 Then
            Return Attrs(0).HelpText
        Else
            Return String.Empty
        End If
    End Function
End Class

<AttributeUsage(AttributeTargets.All, _
                 Inherited:=True, AllowMultiple:=False)> _
Public Class HelpTopic
    Inherits Attribute
    Private MyHelpTopic As String = String.Empty
    Sub New()
        Me.New(String.Empty)
    End Sub

    Sub New(ByVal HelpTopic As String)
        MyHelpTopic = HelpTopic
    End Sub
    ReadOnly Property HelpTopic() As String
        Get
            Return MyHelpTopic
        End Get
    End Property
    Public Shared Function GetHelpTopic(ByRef Element As Object) As String
        Dim Attrs() As HelpTopic
        Attrs = Element.GetType.GetField(Element.ToString).GetCustomAttributes(GetType(HelpTopic), False)
        If Attrs.Length > 0 Then
            Return Attrs(0).HelpTopic
        Else
            Return String.Empty
        End If
    End Function
End Class

<AttributeUsage(AttributeTargets.All, _
                 Inherited:=True, AllowMultiple:=False)> _
Public Class InfoEx
    Inherits Attribute
    Private MyInfo1 As String = String.Empty

    Sub New()
        Me.New(String.Empty)
    End Sub
    Sub New(ByVal Info1 As String)
        MyInfo1 = Info1
    End Sub
    ReadOnly Property Info1() As String
        Get
            Return MyInfo1
        End Get
    End Property
    Public Shared Function GetInfoEx(ByRef Element As Object) As String
        Dim Attrs() As InfoEx
        Attrs = Element.GetType.GetField(Element.ToString).GetCustomAttributes(GetType(InfoEx), False)
        If Attrs.Length > 0 Then
            Return Attrs(0).Info1
        Else
            Return String.Empty
        End If
    End Function
End Class

<AttributeUsage(AttributeTargets.All, _
                 Inherited:=True, AllowMultiple:=False)> _
Public Class EnumSCPI
    Inherits Attribute
    Private MySCPI As String = String.Empty

    Sub New()
        Me.New(String.Empty)
    End Sub

    Sub New(ByVal SCPI As String)
        MySCPI = SCPI
    End Sub
    ReadOnly Property SCPI() As String
        Get
            Return MySCPI
        End Get
    End Property
    Public Shared Function GetSCPI(ByRef Element As Object) As String
        Dim Attrs() As EnumSCPI
        Attrs = Element.GetType.GetField(Element.ToString).GetCustomAttributes(GetType(EnumSCPI), False)
        If Attrs.Length > 0 Then
            Return Attrs(0).SCPI
        Else
            Return String.Empty
        End If
    End Function
End Class
<AttributeUsage(AttributeTargets.All, Inherited:=True, AllowMultiple:=False)> _
Public Class EnumColor
    Inherits Attribute
    Private MyColor As Color = Color.Transparent
    Sub New()
        MyColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Color.FromArgb with three components makes the color fully opaque, so (255, 128, 0) gets
    ''' alpha 255.
    ''' </summary>
    Sub New(ByVal ThisRed As Byte, ByVal ThisGreen As Byte, ByVal ThisBlue As Byte)
        MyColor = Color.FromArgb(ThisRed, ThisGreen, ThisBlue)
    End Sub

    ReadOnly Property Color() As Color
        Get
            Return MyColor
        End Get
    End Property
    Shared Function GetColor(ByRef Element As Object) As Color
        Dim Attrs() As EnumColor
        Attrs = Element.GetType.GetField(Element.ToString).GetCustomAttributes(GetType(EnumColor), False)
        If Attrs.Length > 0 Then
            Return Attrs(0).Color
        Else
            ' Absence is reported as Transparent, which is also what the parameterless constructor
            ' stores, so callers cannot tell a missing attribute from a bare one.
            Return Color.Transparent
        End If
    End Function
End Class
End Namespace
