Imports System.ComponentModel

Namespace ComponentModel

Public Class BooleanPropertyConverter_YesNo
    Inherits System.ComponentModel.BooleanConverter

    ''' <summary>
    ''' The Type argument is not used, and the converter keeps no per-type state.
    ''' </summary>
    Public Sub New(ByVal type As Type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        If TypeOf value Is String Then
            ' Matching is case-insensitive and only "YES" counts, so "yes" gives True, while "No",
            ' "True" and the empty string all give False.
            If CStr(value).ToUpper = "YES" Then
                Return True
            Else
                Return False
            End If
        ElseIf TypeOf value Is Boolean Then
            ' A Boolean passed to ConvertFrom comes back as its Yes/No text rather than as a
            ' Boolean.
            If CBool(value) Then
                Return "Yes"
            Else
                Return "No"
            End If
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        ' Only a String destination is handled here; any other target type goes to the base
        ' converter.
        If TypeOf value Is Boolean AndAlso destinationType Is GetType(System.String) Then
            If CBool(value) Then
                Return "Yes"
            Else
                Return "No"
            End If
        ElseIf TypeOf value Is String AndAlso destinationType Is GetType(System.String) Then
            ' The string goes through CBool, so it must be text CBool accepts, such as "True",
            ' "False" or a number; "0" gives "No" and "5" gives "Yes".
            If CBool(value) Then
                Return "Yes"
            Else
                Return "No"
            End If
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function

End Class

''' <summary>
''' Reads and formats Double properties in the Hz format; the five converters below repeat this code
''' with another format.
''' </summary>
Public Class DoublePropertyConverter_Hz
    Inherits System.ComponentModel.DoubleConverter
    ''' <summary>
    ''' Selects the format used both for reading text and for display.
    ''' </summary>
    Dim PredefFormat As VelreFen.BELLERIX.StringOp.ePredefFormats = StringOp.ePredefFormats.Hz
    Public Sub New(ByVal type As Type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        If TypeOf value Is String Then
            ' The text is read against the format string of this converter's own PredefFormat.
            Return StringOp.StringToVal.ToDouble(value, StringOp.ValToString.PredefFormatString(PredefFormat))
        ElseIf TypeOf value Is Double Then
            ' A Double given to ConvertFrom comes back as formatted text, not as a number.
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        ' Only String destinations are formatted here; other targets go to DoubleConverter.
        If TypeOf value Is Double AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        ElseIf TypeOf value Is String AndAlso destinationType Is GetType(System.String) Then
            ' A String value is passed to ValToString.Convert as it is, without first being parsed
            ' to a Double.
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
End Class

Public Class DoublePropertyConverter_dB
    Inherits System.ComponentModel.DoubleConverter
    ''' <summary>
    ''' Same handling as the Hz converter, using the dB format.
    ''' </summary>
    Dim PredefFormat As VelreFen.BELLERIX.StringOp.ePredefFormats = StringOp.ePredefFormats.dB
    Public Sub New(ByVal type As Type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            Return StringOp.StringToVal.ToDouble(value, StringOp.ValToString.PredefFormatString(PredefFormat))
        ElseIf TypeOf value Is Double Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If TypeOf value Is Double AndAlso destinationType Is GetType(System.String) Then
            ' CDbl unboxes the value, so a Double rather than an Object reaches
            ' ValToString.Convert.
            Return StringOp.ValToString.Convert(CDbl(value), PredefFormat, True)
        ElseIf TypeOf value Is String AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
End Class

Public Class DoublePropertyConverter_dBm
    Inherits System.ComponentModel.DoubleConverter
    ''' <summary>
    ''' Same handling as the dB converter, using the dBm format.
    ''' </summary>
    Dim PredefFormat As VelreFen.BELLERIX.StringOp.ePredefFormats = StringOp.ePredefFormats.dBm
    Public Sub New(ByVal type As Type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        If TypeOf value Is String Then
            Return StringOp.StringToVal.ToDouble(value, StringOp.ValToString.PredefFormatString(PredefFormat))
        ElseIf TypeOf value Is Double Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        If TypeOf value Is Double AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(CDbl(value), PredefFormat, True)
        ElseIf TypeOf value Is String AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
End Class

Public Class DoublePropertyConverter_s
    Inherits System.ComponentModel.DoubleConverter
    ''' <summary>
    ''' Same handling as the dB converter, using the s format.
    ''' </summary>
    Dim PredefFormat As VelreFen.BELLERIX.StringOp.ePredefFormats = StringOp.ePredefFormats.s
    Public Sub New(ByVal type As Type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        If TypeOf value Is String Then
            Return StringOp.StringToVal.ToDouble(value, StringOp.ValToString.PredefFormatString(PredefFormat))
        ElseIf TypeOf value Is Double Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        If TypeOf value Is Double AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(CDbl(value), PredefFormat, True)
        ElseIf TypeOf value Is String AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
End Class

Public Class DoublePropertyConverter_Percent
    Inherits System.ComponentModel.DoubleConverter
    ''' <summary>
    ''' Same handling as the dB converter, using the Percentage format.
    ''' </summary>
    Dim PredefFormat As VelreFen.BELLERIX.StringOp.ePredefFormats = StringOp.ePredefFormats.Percentage
    Public Sub New(ByVal type As Type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        If TypeOf value Is String Then
            Return StringOp.StringToVal.ToDouble(value, StringOp.ValToString.PredefFormatString(PredefFormat))
        ElseIf TypeOf value Is Double Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        If TypeOf value Is Double AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(CDbl(value), PredefFormat, True)
        ElseIf TypeOf value Is String AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
End Class

Public Class DoublePropertyConverter_Degree
    Inherits System.ComponentModel.DoubleConverter
    ''' <summary>
    ''' Same handling as the dB converter, using the Degree format.
    ''' </summary>
    Dim PredefFormat As VelreFen.BELLERIX.StringOp.ePredefFormats = StringOp.ePredefFormats.Degree
    Public Sub New(ByVal type As Type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        If TypeOf value Is String Then
            Return StringOp.StringToVal.ToDouble(value, StringOp.ValToString.PredefFormatString(PredefFormat))
        ElseIf TypeOf value Is Double Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        If TypeOf value Is Double AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(CDbl(value), PredefFormat, True)
        ElseIf TypeOf value Is String AndAlso destinationType Is GetType(System.String) Then
            Return StringOp.ValToString.Convert(value, PredefFormat, True)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
End Class

''' <summary>
''' Passes the value straight to DefaultValueAttribute's Object constructor and adds no behavior of
''' its own.
''' </summary>
Public Class EnumDefaultValueAttribute
    Inherits System.ComponentModel.DefaultValueAttribute
    Public Sub New(ByVal value As Object)
        MyBase.New(value)
    End Sub
End Class
End Namespace
