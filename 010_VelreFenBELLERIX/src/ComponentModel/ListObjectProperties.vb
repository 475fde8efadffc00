' Reflects over the public properties of an object's runtime type and returns one sProperty record
' for each property that takes no index, tagged with the caller's object name. Each record is
' filled from the property's Category, DisplayName and Description attributes plus a string form
' of its current value. Every record starts from the sProperty constructor, so any field that is
' not found stays an empty string. Each lookup has its own Try block, so one failure blanks only
' that field, or sets the value to "???", and never drops the property. The finished list is
' sorted with sProperty.Sorter.
Imports System.ComponentModel
Imports System.Reflection

Namespace ComponentModel
    ' ----------------------------------------------------
    '
    ' ListObjectProperties : Shows all properties (excluding nested objects)
    ' of an arbitrary object via listing. Buffers results in
    ' a list of custom structures sProperty (see below)
    '
    ' ----------------------------------------------------
    Public Class ListObjectProperties
        ''' <summary>
        ''' One output row; the constructor sets every text field to an empty string so a property
        ''' with no attributes still has values that Sorter can compare.
        ''' </summary>
        Public Structure sProperty
            Public ObjectName As String
            Public Category As String
            Public DisplayedName As String
            Public Description As String
            Public Value As String
            Public Sub New(ByVal ObjectName As String)
                Me.ObjectName = ObjectName
                Me.Category = String.Empty
                Me.DisplayedName = String.Empty
                Me.Description = String.Empty
                Me.Value = String.Empty
            End Sub
            ''' <summary>
            ''' Comparison for List.Sort that orders by Category first and uses DisplayedName only
            ''' to break ties, e.g. ("Layout","Width") sorts before ("Misc","Alpha") because
            ''' "Layout" &lt; "Misc"; properties with no DisplayNameAttribute share an empty name,
            ''' and List.Sort is unstable, so their order within a category is not fixed.
            ''' </summary>
            Public Shared Function Sorter(ByVal X As sProperty, ByVal Y As sProperty) As Integer
                If X.Category.CompareTo(Y.Category) = 0 Then
                    Return X.DisplayedName.CompareTo(Y.DisplayedName)
                Else
                    Return X.Category.CompareTo(Y.Category)
                End If
            End Function
        End Structure

        ''' <summary>
        ''' Instance must not be Nothing, since GetType is called on it before any Try block.
        ''' </summary>
        Public Shared Function ListProperties(ByVal ObjectName As String, ByVal Instance As Object) As List(Of sProperty)
            Dim PropsFound As New List(Of sProperty)
            Dim Properties() As PropertyInfo = Instance.GetType.GetProperties()
            Dim T As sProperty

            For Each IX As PropertyInfo In Properties
                T = New sProperty(ObjectName)
                ' Indexed properties such as Item(index) cannot be read with GetValue and no index
                ' arguments, so they are skipped and never appear in the result.
                If IX.GetIndexParameters.Length = 0 Then
                    ' TRY TO GET CATEGORY
                    Try
                        Dim CB() As CategoryAttribute = IX.GetCustomAttributes(GetType(CategoryAttribute), False)
                        If CB.Length > 0 Then
                            T.Category = CB(0).Category
                        End If
                    Catch ex As Exception
                        T.Category = String.Empty
                    End Try

                    ' TRY TO GET DISPLAY NAME
                    Try
                        Dim CB() As DisplayNameAttribute = IX.GetCustomAttributes(GetType(DisplayNameAttribute), False)
                        If CB.Length > 0 Then
                            T.DisplayedName = CB(0).DisplayName
                        End If
                    Catch ex As Exception
                        T.DisplayedName = String.Empty
                    End Try

                    ' TRY TO GET DESCRIPTION
                    Try
                        Dim CB() As DescriptionAttribute = IX.GetCustomAttributes(GetType(DescriptionAttribute), False)
                        If CB.Length > 0 Then
                            T.Description = CB(0).Description
                        End If
                    Catch ex As Exception
                        T.Description = String.Empty
                    End Try

                    ' TRY TO GET VALUE
                    Try
                        ' TYPE CONVERTER FOR GETTING A STRING VALUE ?
                        Dim Val As Object = IX.GetValue(Instance, Nothing)
                        ' With a TypeConverterAttribute, the converter type is resolved from its
                        ' name and built with the value's runtime type as constructor argument; a
                        ' name that cannot be resolved, a converter without that constructor, or a
                        ' value of Nothing throws here and falls through to the plain cast in the
                        ' Catch.
                        Dim CB() As TypeConverterAttribute = IX.GetCustomAttributes(GetType(TypeConverterAttribute), False)
                        If CB.Length > 0 Then
                            Dim TypeConv As Type = Type.GetType(CB(0).ConverterTypeName)
                            Dim CV As TypeConverter = Activator.CreateInstance(TypeConv, Val.GetType)
                            Dim V1 As Object = CV.ConvertTo(Val, GetType(String))
                            T.Value = CType(V1, String)
                        Else
                            ' Without a converter the value goes through CType to String, which
                            ' succeeds for strings and primitive values; other objects throw and
                            ' land in the Catch.
                            T.Value = CType(IX.GetValue(Instance, Nothing), String)
                        End If
                    Catch ex As Exception
                        ' Retries the plain cast in case only the converter path failed; if that
                        ' also throws, "???" marks an unreadable value so the property still shows
                        ' up.
                        Try
                            T.Value = CType(IX.GetValue(Instance, Nothing), String)
                        Catch ex2 As Exception
                            T.Value = "???"
                        End Try
                    End Try

                    PropsFound.Add(T)
                End If
            Next
            ' Sorted once after every record is added, giving category groups ordered by display
            ' name.
            PropsFound.Sort(AddressOf sProperty.Sorter)
            Return PropsFound
        End Function

    End Class

End Namespace
