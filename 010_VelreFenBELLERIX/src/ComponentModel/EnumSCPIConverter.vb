Imports VelreFen.BELLERIX.Attributes
Imports System.ComponentModel
Imports System.Reflection

Namespace ComponentModel

    ''' <summary>
    ''' Property editor converter for enums. The shared helpers map enum members to and from their
    ''' command strings, which are set with the EnumSCPI attribute.
    ''' </summary>
    Public Class EnumSCPIConverter : Inherits EnumConverter
        Protected myVal As Type


        Public Sub New(ByVal type As Type)
            MyBase.New(type)
            myVal = type
        End Sub

        ''' <summary>
        ''' No expandable sub-properties are shown for the enum value.
        ''' </summary>
        Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return False
        End Function


        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim al As New ArrayList
            ' Members without EnumSCPI are left out, so they never appear in the drop-down list.
            Dim info() As FieldInfo = myVal.GetFields
            For Each fi As FieldInfo In info
                Dim attrs() As Attribute = fi.GetCustomAttributes(GetType(Attributes.EnumSCPI), False)
                If attrs.Length > 0 Then
                    ' Enum members are static fields, so the argument to GetValue is ignored.
                    al.Add(fi.GetValue(fi.Name))
                End If
            Next
            Return New StandardValuesCollection(al)
        End Function


        ''' <summary>
        ''' This funtion returns the VISA-description
        ''' in the form of ":SENSE:..." of an individual enumeration value
        ''' </summary>
        ''' <param name="value">An enumeration value</param>
        ''' <returns>The VISA-description of the enumeration value</returns>
        Public Shared Function GetSCPIFromEnum(ByVal value As [Enum]) As String
            ' --- check to see if a custom description is provided
            Dim fi As FieldInfo = value.GetType.GetField(value.ToString)
            ' A combined or undefined value has no matching field, so its ToString text is
            ' returned.
            If Not IsNothing(fi) Then
                Dim attrs() As EnumSCPI = fi.GetCustomAttributes(GetType(Attributes.EnumSCPI), False)
                If attrs.Length > 0 Then
                    Return attrs(0).SCPI
                End If
            End If

            ' --- return the name if no description is provided
            Return value.ToString
        End Function


    ''' <summary>
    ''' This funtion returns the VISA-description
    ''' in the form of ":SENSE:..." of an individual enumeration value
    ''' </summary>
    ''' <param name="value">The Type of the enumeration</param>
    ''' <param name="name">The name of the enumeration value</param>
    ''' <returns>The VISA-description of the enumeration value</returns>
    Public Shared Function GetEnumDescription(ByVal value As Type, ByVal name As String) As String
      ' --- check to see if a custom description is provided
      Dim fi As FieldInfo = value.GetField(name)
      If Not IsNothing(fi) Then
        Dim attrs() As EnumSCPI = fi.GetCustomAttributes(GetType(Attributes.EnumSCPI), False)
        If attrs.Length > 0 Then
          Return attrs(0).SCPI
        End If
      End If

      ' --- return the name if no description is provided
      Return name
    End Function

    ''' <summary>
    ''' Nothing yields an empty array. Members without EnumSCPI contribute their names.
    ''' </summary>
    Public Shared Function AllSCPIValues(ByVal EnumType As Type) As String()
      Dim list As New List(Of String)
      Dim item As Object
      If Not IsNothing(EnumType) Then
        For Each item In [Enum].GetValues(EnumType)
          list.Add(EnumSCPIConverter.GetSCPIFromEnum(item))
        Next
      End If
      Return list.ToArray
    End Function


    ''' <summary>
    ''' Fields are checked in declaration order, the command string before the name for each field.
    ''' The first field that matches either way wins. Without a match the input string itself is
    ''' returned, not an enum value, so callers must check the type.
    ''' </summary>
    Public Shared Function GetEnumFromSCPI(ByVal value As Type, ByVal SCPI As String) As Object
      ' --- check to see if a custom description is provided
      For Each fi As FieldInfo In value.GetFields
        Dim attrs() As EnumSCPI = fi.GetCustomAttributes(GetType(Attributes.EnumSCPI), False)
        If attrs.Length > 0 Then
          If attrs(0).SCPI = SCPI Then
            Return fi.GetValue(fi.Name)
          End If
        End If
        ' --- alternative compare: if SCPI ~= EnumVal.Name
        If fi.Name = SCPI Then
          Return fi.GetValue(fi.Name)
        End If
      Next
      Return SCPI
    End Function

    End Class

End Namespace
