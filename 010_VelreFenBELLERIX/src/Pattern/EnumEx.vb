' Value structure that pairs enum values with representation values in a dictionary and also holds
' a current value. Because it is a structure, its implicit parameterless constructor leaves the
' dictionary Nothing, so Append and both list functions need one of the explicit constructors
' first. The Dummy integer exists only to request an empty map. Copies of the structure share the
' same dictionary.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq

Namespace Pattern
  Public Structure EnumEx(Of EnumType, RepresentationType)

    Public IntValue As EnumType

    Public Property Val() As EnumType
      Get
        Return IntValue
      End Get
      Set(ByVal Value As EnumType)
        IntValue = Value
      End Set
    End Property

    Private Dir As Dictionary(Of EnumType, RepresentationType)

    Public Sub New(ByVal Dummy As Integer)
      Dir = New Dictionary(Of EnumType, RepresentationType)
    End Sub

    ''' <summary>
    ''' Pairs entries by index, so RepresentationList needs at least as many elements. A duplicate
    ''' enum value makes Dictionary.Add throw.
    ''' </summary>
    Public Sub New(ByVal EnumList() As EnumType, ByVal RepresentationList() As RepresentationType)
      Dir = New Dictionary(Of EnumType, RepresentationType)
      For i As Integer = 0 To EnumList.GetUpperBound(0)
        Dir.Add(EnumList(i), RepresentationList(i))
      Next
    End Sub

    Public Sub Append(ByVal EnumValue As EnumType, ByVal RepresentationValue As RepresentationType)
      Dir.Add(EnumValue, RepresentationValue)
    End Sub

    ''' <summary>
    ''' Keys and values come from the same dictionary, so with no changes in between, entry i of
    ''' EnumList matches entry i of RepresentationList.
    ''' </summary>
    Public Function EnumList() As EnumType()
      Dim mm As ArrayList = New ArrayList
      For Each pp As EnumType In Dir.Keys
        mm.Add(pp)
      Next
      Return CType(mm.ToArray(GetType(EnumType)), EnumType())
    End Function

    Public Function RepresentationList() As RepresentationType()
      Dim mm As ArrayList = New ArrayList
      For Each pp As RepresentationType In Dir.Values
        mm.Add(pp)
      Next
      Return CType(mm.ToArray(GetType(RepresentationType)), RepresentationType())
    End Function

  End Structure
End Namespace
