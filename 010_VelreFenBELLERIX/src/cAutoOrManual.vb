''' <summary>
''' Supports a string value that can be set to auto of contain a user value.
''' </summary>
''' <remarks></remarks>
Public Class cAutoOrManual
  ''' <summary>
  ''' Snapshot of UnitRole during Value load
  ''' </summary>
  ''' <remarks></remarks>

  Private MyUnit As StringOp.ePredefFormats = StringOp.ePredefFormats.None
  ''' <summary>
  ''' Snapshot of UnitRole during Value load
  ''' </summary>
  ''' <remarks></remarks>

  Public Overridable ReadOnly Property Unit() As StringOp.ePredefFormats
    Get
      ' There is no setter here, so Unit stays None unless a derived class overrides it.
      Return MyUnit
    End Get
  End Property

  ''' <summary>
  ''' Value Origin
  ''' </summary>
  ''' <remarks></remarks>
  Private MyAutoText As String = "(auto)"
  ''' <summary>
  ''' Value Origin
  ''' </summary>
  ''' <remarks></remarks>
  Public Property AutoText() As String
    Get
      Return MyAutoText
    End Get
    Set(ByVal Value As String)
      MyAutoText = Value
    End Set
  End Property

  ''' <summary>
  ''' stored value
  ''' </summary>
  ''' <remarks></remarks>
  Private MyValue As String = String.Empty

  ''' <summary>
  ''' stored value
  ''' </summary>
  ''' <remarks></remarks>
  Public Property Value() As String
    Get
      ' In auto mode this returns AutoText. Otherwise the number is reformatted with Unit, so the
      ' text read back may differ from the text that was set.
      If IsAuto = True Then
        Return AutoText
      Else
        Return StringOp.ValToString.Convert(ValueDbl, Unit)
      End If
    End Get
    Set(ByVal Value As String)
      ' Nothing or empty switches to auto but leaves ValueDbl at its last number.
      If String.IsNullOrEmpty(Value) = True Then
        IsAuto = True
      Else
        IsAuto = False
        ValueDbl = StringOp.StringToVal.ToDouble(Value, Unit)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Status of the Value
  ''' </summary>
  ''' <remarks></remarks>
  Private IsAuto As Boolean = True
  ''' <summary>
  ''' If does not contain a numberic value
  ''' </summary>
  ''' <remarks></remarks>
  Public ReadOnly Property Auto() As Boolean
    Get
      Return IsAuto
    End Get
  End Property

  ''' <summary>
  ''' Stores the numberic value 
  ''' </summary>
  ''' <remarks></remarks>
  Private MyValueDbl As Double = Double.NaN
  ''' <summary>
  ''' Stores the numberic value 
  ''' </summary>
  ''' <remarks></remarks>
  Public Property ValueDbl() As Double
    Get
      Return MyValueDbl
    End Get
    Set(ByVal Value As Double)
      ' Writing ValueDbl directly does not clear Auto; only a non-empty Value does that.
      MyValueDbl = Value
    End Set
  End Property

  ''' <summary>
  ''' Returns the content of Value.
  ''' </summary>
  ''' <returns>The for this change relevant Value</returns>
  ''' <remarks></remarks>
  Public Overrides Function ToString() As String
    Return Value
  End Function

End Class
