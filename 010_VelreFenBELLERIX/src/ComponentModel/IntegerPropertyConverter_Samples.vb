' Converts between text and integer sample counts for a property editor. Both directions go
' through StringOp helpers using the Samples_Integer predefined format held in PredefFormat.
Imports System.ComponentModel

Namespace ComponentModel
Public Class IntegerPropertyConverter_Samples
  Inherits DoubleConverter

  Private PredefFormat As StringOp.ePredefFormats = StringOp.ePredefFormats.Samples_Integer

  ''' <summary>
  ''' The type argument is not used, and the DoubleConverter base is built with its parameterless
  ''' constructor.
  ''' </summary>
  Public Sub New(ByVal type As Type)
  End Sub


  Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
    If TypeOf (value) Is String Then
      Return (StringOp.StringToVal.ToInteger(CType(value, String), StringOp.ValToString.PredefFormatString(PredefFormat)))
    ElseIf TypeOf (value) Is Integer Then
      ' An Integer input comes back as formatted text, not as a number.
      Return StringOp.ValToString.Convert(CType(value, Integer), PredefFormat)
    End If
    Return MyBase.ConvertFrom(context, culture, value)
  End Function

  Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
    If TypeOf (value) Is Integer AndAlso destinationType Is GetType(String) Then
      Return StringOp.ValToString.Convert(DirectCast(value, Integer), PredefFormat)
    End If
    If TypeOf (value) Is String AndAlso destinationType Is GetType(String) Then
      ' CType parses the string to Integer, so numeric text is reformatted in the sample layout;
      ' text it cannot convert raises an exception.
      Return StringOp.ValToString.Convert(CType(value, Integer), PredefFormat)
    End If
    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function
End Class
End Namespace
