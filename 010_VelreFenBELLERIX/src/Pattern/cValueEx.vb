' Holds a value of a comparable type and guards writes to it. In range mode, optional minimum and
' maximum bounds apply. In discrete mode, chosen by the array constructors, only listed values are
' allowed. The Val setter asks IsValid and silently keeps the old value when the check fails.
' VerboseValid explains the same check in text, and NextUpper maps a value onto the discrete list.
Namespace Pattern
  Public Class cValueEx(Of DataType As IComparable(Of DataType))

    Public Enum eValidResult
      OK
      MaxFailed
      MinFailed
      NotAllowed
    End Enum

    ''' <summary>
    ''' Each bound is checked only when its Valid flag is True. The parameterless constructor leaves
    ''' both unchecked.
    ''' </summary>
    Private Structure sIntProps
      Dim Min As DataType
      Dim MinValid As Boolean
      Dim Max As DataType
      Dim MaxValid As Boolean
    End Structure

    ' Diese Variablen beinhalten alle möglichen Berechnungsparameter
    ' Summenzählung oder Festwerte
    ' feste Diskretewerte die ANGELEGT SIND und dann nur per Index angefordert werden
    Private IntProp As sIntProps, IntValue As DataType = Nothing, IntDiscrets() As DataType = {}
    ''' <summary>
    ''' Becomes False only through the array constructors, and this switches IsValid and
    ''' VerboseValid to discrete checking.
    ''' </summary>
    Private SimpleMode As Boolean = True

    ' reines Werteübergabe oder Block Zugriffsobjekt ohne feste Diskrete
    Public Sub New()
      IntValue = Nothing
      IntProp.MinValid = False
      IntProp.MaxValid = False
    End Sub


    ' die Werte werden von aussen aufgezählt
    Public Sub New(ByVal Max As DataType, ByVal Min As DataType)
      IntValue = Nothing
      IntProp.MinValid = True
      IntProp.Min = Min
      IntProp.MaxValid = True
      IntProp.Max = Max
    End Sub

    ''' <summary>
    ''' The value is stored directly without a range check. Note the argument order: Max comes
    ''' before Min.
    ''' </summary>
    Public Sub New(ByVal Value As DataType, ByVal Max As DataType, ByVal Min As DataType)
      IntValue = Value
      IntProp.MinValid = True
      IntProp.Min = Min
      IntProp.MaxValid = True
      IntProp.Max = Max
    End Sub


    ' Diskrete Fertigwerte
    Public Sub New(ByVal Discrets() As DataType)
      SimpleMode = False
      IntDiscrets = Discrets
      ' Assigns through the setter, so the start value is kept only if it passes IsValid against
      ' Discrets.
      Val = Nothing
    End Sub

    Public Sub New(ByVal Discrets() As DataType, ByVal Value As DataType)
      SimpleMode = False
      IntDiscrets = Discrets
      ' Value becomes current only if it equals an entry of Discrets; otherwise the field keeps
      ' its default.
      Val = Value
    End Sub

    Public Property Val() As DataType
      Get
        Return IntValue
      End Get
      Set(ByVal Value As DataType)
        If IsValid(Value) = eValidResult.OK Then
          IntValue = Value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Returns the first entry not less than Value in array order, falling back to the last entry.
    ''' With ascending {1, 5, 10}, 3 gives 5 and 12 gives 10. An empty list throws.
    ''' </summary>
    Public Function NextUpper(ByVal Value As DataType) As DataType
      For i As Integer = 0 To UBound(IntDiscrets)
        If IntDiscrets(i).CompareTo(Value) >= 0 Then Return IntDiscrets(i)
      Next
      Return IntDiscrets(UBound(IntDiscrets))
    End Function

    ''' <summary>
    ''' In range mode the minimum is tested after the maximum, so when min exceeds max and both
    ''' fail, MinFailed is the result. In discrete mode an empty list rejects every value with
    ''' NotAllowed.
    ''' </summary>
    Public Function IsValid(ByVal Value As DataType) As eValidResult
      If SimpleMode Then
        ' Beliebige aber im Bereich eingeschränkte WERTE
        IsValid = eValidResult.OK
        If IntProp.MaxValid AndAlso Value.CompareTo(IntProp.Max) > 0 Then IsValid = eValidResult.MaxFailed
        If IntProp.MinValid AndAlso Value.CompareTo(IntProp.Min) < 0 Then IsValid = eValidResult.MinFailed
      Else
        ' ArrArray aufsammeln ist hier Pflicht ... nicht ... aber möglich falls Array Void
        IsValid = eValidResult.NotAllowed
        For n As Integer = IntDiscrets.GetLowerBound(0) To IntDiscrets.GetUpperBound(0)
          If Value.CompareTo(IntDiscrets(n)) = 0 Then
            IsValid = eValidResult.OK
            Return IsValid
          End If
        Next
      End If
    End Function

    ''' <summary>
    ''' Later tests overwrite earlier messages, so out-of-range text replaces the within-range text.
    ''' With only one bound set, an in-range value keeps the no-limits message.
    ''' </summary>
    Public Function VerboseValid(ByVal Value As DataType) As String
      If SimpleMode Then
        ' Beliebige aber im Bereich eingeschränkte WERTE
        VerboseValid = Value.ToString & " is valid, no range limits set"
        If IntProp.MinValid AndAlso IntProp.MaxValid Then VerboseValid = Value.ToString + " is within range (" & IntProp.Min.ToString & " ... " & IntProp.Max.ToString
        If IntProp.MaxValid AndAlso Value.CompareTo(IntProp.Max) > 0 Then VerboseValid = Value.ToString & " exceeds upper limit " & IntProp.Max.ToString
        If IntProp.MinValid AndAlso Value.CompareTo(IntProp.Min) < 0 Then VerboseValid = Value.ToString & " falls below lower limit " & IntProp.Min.ToString
      Else
        ' Arrays aufsammeln. Falls aber Void ... ist beliebige Werte möglich
        VerboseValid = Value.ToString & " is a valid discret value"
        ' Uses IsValid, so an empty discrete list reports every value as not valid.
        If IsValid(Value) = eValidResult.NotAllowed Then VerboseValid = Value.ToString & " is NOT valid discret value"
      End If
    End Function

  End Class
End Namespace
