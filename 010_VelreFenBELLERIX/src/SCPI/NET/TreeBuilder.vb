' Scans an object's members by reflection and tests each one for an SCPICommandAttribute with a
' non-empty Command text.
Imports System.Reflection
Imports VelreFen.BELLERIX.ComponentModel


Namespace SCPI.NET
Public Class TreeBuilder

    Private SCPICommandType As Type

    Public Sub New()
       SCPICommandType = GetType(SCPICommandAttribute)
    End Sub

    Public Function BuildTree(ByRef RootObject As Object) As Boolean
        Dim currentType = RootObject.GetType()
        For Each Member As MemberInfo In currentType.GetMembers()
            IsSCPIClass(Member)
        Next
    End Function

    Private Function IsSCPIClass(ByRef SingleProperty As MemberInfo) As Boolean
        ' Passing True also finds attributes inherited from overridden base members.
        Dim Tests = SingleProperty.GetCustomAttributes(SCPICommandType, True)
        If ArrayHasNoElements(Tests) Then Return False
        ' Only the first attribute found is checked, and an empty Command string means the member
        ' does not count.
        If CType(Tests(0), SCPICommandAttribute).Command.Length = 0 Then Return False
        Return True
    End Function

    Private Function ArrayHasNoElements(ByRef ArrayToTest() As Object) As Boolean
        ' Nothing is treated like an empty array, so callers need no separate null check.
        If IsNothing(ArrayToTest) Then Return True
        If ArrayToTest.Length = 0 Then Return True
        Return False
    End Function

End Class
End Namespace
