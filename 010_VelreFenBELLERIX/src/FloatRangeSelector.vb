''' <summary>
''' Control that edits a linear range of doubles as start, step and stop in three text boxes.
''' Reading Vector builds the sequence from the three fields. Setting Vector, or loading the
''' control, derives the fields back from a vector and shows them. Each box's Validated event writes
''' its parsed value into the matching field only.
''' </summary>
Public Class FloatRangeSelector

  Private ValStart As Double
  Private ValStep As Double
  Private ValStop As Double

  Public Property Vector() As Double()
    Get
      ' A step leading away from stop (negative with start < stop) gives start only, as a zero step does.
      If ValStep < 0 AndAlso ValStart < ValStop Then Return New Double() {ValStart}
      Return SignalGen.SimpleSignal.Linear_StartSteppingStop(ValStart, ValStep, ValStop)
    End Get
    Set(ByVal value As Double())
      GetParameters(value, ValStart, ValStep, ValStop)
      ShowParameters()
    End Set
  End Property

  Private Sub FloatRangeSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' Reads Vector from the current fields and derives the fields back from it, so the boxes show
    ' the values the sequence actually implies.
    GetParameters(Vector, ValStart, ValStep, ValStop)
    ShowParameters()
  End Sub

  Private Sub ShowParameters()
    tbStart.Text = StringOp.ValToString.Convert(ValStart, String.Empty, "", True, False, True)
    tbStep.Text = StringOp.ValToString.Convert(ValStep, String.Empty, "", True, False, True)
    tbStop.Text = StringOp.ValToString.Convert(ValStop, String.Empty, "", True, False, True)
  End Sub

  ''' <summary>
  ''' The ByRef parameters are never assigned; the results go straight into the fields.
  ''' </summary>
  Private Sub GetParameters(ByRef Vector() As Double, ByRef StartVal As Double, ByRef StepVal As Double, ByRef StopVal As Double)
    If Not (Generics.IsValidVector(Of Double)(Vector)) Then
      ValStart = 0.0
      ValStep = 0.0
      ValStop = 0.0
    Else
      Select Case (Vector.Length)
        Case 0
          ValStart = 0.0
          ValStep = 0.0
          ValStop = 0.0
        ' A single value gives start = stop with a zero step.
        Case 1
          ValStart = Vector(0)
          ValStep = 0.0
          ValStop = Vector(0)
        Case Else
          ValStart = Vector(0)
          ValStop = Vector(Vector.GetUpperBound(0))
          ' Only the endpoints and the count are used. For example, {1, 2, 3, 5} gives start 1,
          ' stop 5 and step (5 - 1) / 3 ≈ 1.333.
          ValStep = (ValStop - ValStart) / (Vector.Length - 1)
      End Select
    End If
  End Sub
  Private Sub tbStart_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbStart.Validated
    ' The boxes are not refreshed here; the new value only shows up the next time Vector is read.
    ValStart = StringOp.StringToVal.ToDouble(tbStart.Text)
  End Sub

  Private Sub tbStep_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbStep.Validated
    ValStep = StringOp.StringToVal.ToDouble(tbStep.Text)
  End Sub

  Private Sub tbStop_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbStop.Validated
    ValStop = StringOp.StringToVal.ToDouble(tbStop.Text)
  End Sub
End Class
