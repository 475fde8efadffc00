Namespace ComponentModel

    ''' <summary>
    ''' Property editor converter for enums. An enum member is shown with the text of its
    ''' Description attribute, or with its name where it has none.
    ''' </summary>
    Public Class EnumDesciptionConverter : Inherits System.ComponentModel.EnumConverter
        Protected myVal As Type

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
            myVal = type
        End Sub

        ''' <summary>
        ''' Returns the Description text of an individual enumeration value, else its name
        ''' </summary>
        ''' <param name="value">An enumeration value</param>
        Public Shared Function GetEnumDescription(ByVal value As [Enum]) As String
            ' --- check to see if a custom description is provided
            Dim fi As System.Reflection.FieldInfo = value.GetType.GetField(value.ToString)
            ' A combined or undefined value has no matching field, so its ToString text is
            ' returned.
            If Not IsNothing(fi) Then
                Dim attrs() As Object = fi.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)
                If attrs.Length > 0 Then
                    Return CType(attrs(0), System.ComponentModel.DescriptionAttribute).Description
                End If
            End If

            ' --- return the name if no description is provided
            Return value.ToString
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf value Is [Enum] Then
                Return GetEnumDescription(CType(value, [Enum]))
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        ''' <summary>
        ''' A string is matched against the descriptions first, then against the member names.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If TypeOf value Is String Then
                For Each fi As System.Reflection.FieldInfo In myVal.GetFields
                    Dim attrs() As Object = fi.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)
                    If attrs.Length > 0 AndAlso CType(attrs(0), System.ComponentModel.DescriptionAttribute).Description = CStr(value) Then
                        Return fi.GetValue(Nothing)
                    End If
                Next
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

    End Class

End Namespace
