Namespace Utility
''' <summary>
''' Determines a suitable minimum, maximum and intervall for a given plot range
''' </summary>
Public Class cAutoScaler
  ''' <summary>
  ''' minimum extrema
  ''' </summary>
  ''' <remarks></remarks>
  Private MyMin As Double = Double.NaN

  ''' <summary>
  ''' minimum extrema
  ''' </summary>
  ''' <remarks></remarks>
  Public Property Min() As Double
    Get
      Return MyMin
    End Get
    Set(ByVal value As Double)
      MyMin = value
    End Set
  End Property

  ''' <summary>
  ''' maximum extrema
  ''' </summary>
  ''' <remarks></remarks>
  Private MyMax As Double = Double.NaN
  ''' <summary>
  ''' maximum extrema
  ''' </summary>
  ''' <remarks></remarks>
  Public Property Max() As Double
    Get
      Return MyMax
    End Get
    Set(ByVal value As Double)
      MyMax = value
    End Set
  End Property

  ''' <summary>
  ''' log-scaling
  ''' </summary>
  ''' <remarks></remarks>
  Private MyLogScaling As Boolean = False
  ''' <summary>
  ''' log-scaling
  ''' </summary>
  ''' <remarks></remarks>
  Public Property LogScaling() As Boolean
    Get
      Return MyLogScaling
    End Get
    Set(ByVal value As Boolean)
      MyLogScaling = value
    End Set
  End Property

  ''' <summary>
  ''' view creator shall determine minimum
  ''' </summary>
  ''' <remarks></remarks>
  Private MyMinAuto As Boolean = False
  ''' <summary>
  ''' view creator shall determine minimum
  ''' </summary>
  ''' <remarks></remarks>
  Public Property MinAuto() As Boolean
    Get
      Return MyMinAuto
    End Get
    Set(ByVal value As Boolean)
      MyMinAuto = value
    End Set
  End Property

  ''' <summary>
  ''' view creator shall determine maximum
  ''' </summary>
  ''' <remarks></remarks>
  Private MyMaxAuto As Boolean = False
  ''' <summary>
  ''' view creator shall determine maximum
  ''' </summary>
  ''' <remarks></remarks>
  Public Property MaxAuto() As Boolean
    Get
      Return MyMaxAuto
    End Get
    Set(ByVal value As Boolean)
      MyMaxAuto = value
    End Set
  End Property

  ''' <summary>
  ''' holds calculated values
  ''' </summary>
  ''' <remarks></remarks>
  Private MyCalculatedScaling As sCalculatedScaling
  ''' <summary>
  ''' holds calculated values
  ''' </summary>
  ''' <remarks></remarks>
  Public ReadOnly Property CalculatedScaling() As sCalculatedScaling
    Get
      ' Returns a copy of the structure, so setting its properties does not change this scaler;
      ' the Scales array inside it is still the same instance.
      Return MyCalculatedScaling
    End Get
  End Property

  ''' <summary>
  ''' load values not determined through CalcScaling
  ''' </summary>
  ''' <param name="NewScaling">calculated values</param>
  ''' <remarks></remarks>
  Public Sub LoadScaling(ByVal NewScaling As sCalculatedScaling)
    ' Replaces the whole result without recalculating; a later CalcScaling overwrites interval,
    ' minimum, maximum, format and ticks.
    MyCalculatedScaling = NewScaling
  End Sub

  ''' <summary>
  ''' Updates min and max
  ''' </summary>
  ''' <param name="Vector">vector to extract min and max</param>
  ''' <remarks></remarks>
  Public Sub StoreExtrema(ByRef Vector() As Double)
    Dim i As Integer

    ' A Nothing or empty vector leaves the stored extrema unchanged.
    If IsNothing(Vector) = True Then
      Exit Sub
    ElseIf Vector.Length = 0 Then
      Exit Sub
    End If

    ' NaN marks that no data has been seen, so the first element seeds both extrema; later calls
    ' only widen the range, which lets several vectors be folded in one after another.
    If Double.IsNaN(MyMin) = True Then
      MyMin = Vector(0)
    End If
    If Double.IsNaN(MyMax) = True Then
      MyMax = Vector(0)
    End If

    For i = 0 To Vector.GetUpperBound(0)
      If Vector(i) < MyMin Then
        MyMin = Vector(i)
      End If
      If Vector(i) > MyMax Then
        MyMax = Vector(i)
      End If
    Next i
  End Sub

  ''' <summary>
  ''' calculate values based on Min and Max
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CalcScaling()
    ' Uses the stored extrema and does nothing while either is still NaN.
    CalcScaling(Min, Max)
  End Sub

  ''' <summary>
  ''' calculate values based on Min and Max
  ''' </summary>
  ''' <param name="Min"></param>
  ''' <param name="Max"></param>
  ''' <remarks></remarks>
  Public Sub CalcScaling(ByVal Min As Double, ByVal Max As Double)
    Const c_MinimumAbsAccuracy As Double = 0.0001

    Dim Exponent As Integer, Faktor As Double, Result As Double, CalculatedMin As Double
    Dim log10PW As Double, core As Double, baseinteger As Integer, LogScalingFix As Double

    ' With either bound NaN, or both equal (no range to divide), the previous result is kept unchanged.
    If Double.IsNaN(Min) = True Then
      Exit Sub
    End If
    If Double.IsNaN(Max) = True Or Max = Min Then
      Exit Sub
    End If

    ' The bounds may be passed in either order.
    If Max < Min Then
      Dim Swapped As Double = Max
      Max = Min
      Min = Swapped
    End If
    Result = Max - Min

    'The interval and the exponent of the interval size will be determined
    log10PW = System.Math.Log10(Result) - c_MinimumAbsAccuracy
    ' Subtracting c_MinimumAbsAccuracy keeps exact powers of ten in the lower decade: a range of
    ' 10 gives a log of 0.9999, exponent 0 and core about 9.998, so the interval is 1 (11 ticks)
    ' instead of 2.
    Exponent = System.Math.Floor(log10PW)
    Faktor = 10 ^ Exponent
    core = 10 ^ (log10PW - Exponent)
    ' Core always lies in [1, 10). A range of 7 gives exponent 0, core about 7.0 and interval 1; a
    ' range of 0.03 gives exponent -2, core about 3.0 and interval 0.005.
    If core > 0 And core <= 2.0 Then
      MyCalculatedScaling.Intervall = 0.2 * Faktor
    ElseIf core > 2 And core <= 5 Then
      MyCalculatedScaling.Intervall = 0.5 * Faktor
    Else
      MyCalculatedScaling.Intervall = 1 * Faktor
    End If

    'Now the smallest MinimumNEW, that comes 100% under minimum
    CalculatedMin = System.Math.Floor(Min / MyCalculatedScaling.Intervall) * MyCalculatedScaling.Intervall
    ' The floored value is never above Min. When it matches Min within 1e-9, Min itself is kept,
    ' so the first tick carries no rounding residue.
    If System.Math.Abs(CalculatedMin - Min) < 0.000000001 Then
      MyCalculatedScaling.Min = Min
    Else
      MyCalculatedScaling.Min = CalculatedMin
    End If


    'Calculate format string
    LogScalingFix = (IIf(core >= 5, 0, 1))
    ' The number of decimals follows the interval, with one extra digit when the step is 0.2 or
    ' 0.5 of the decade. A range of 0.03 (interval 0.005) gives "0.000"; a range of 0.07 (interval
    ' 0.01) gives "0.00".
    If Exponent < 0 Then
      MyCalculatedScaling.FormatString = "0." & New String("0", -Exponent + LogScalingFix)
    ElseIf Exponent = 0 Then
      ' An interval of 1 needs no decimals, while 0.2 or 0.5 need one.
      If core >= 5 Then
        MyCalculatedScaling.FormatString = "0"
      Else
        MyCalculatedScaling.FormatString = "0.0"
      End If
    Else
      ' With a positive exponent every interval is 2 or more, so whole numbers suffice.
      MyCalculatedScaling.FormatString = "0"
    End If

    Dim ilauf As Integer
    CalculatedMin = MyCalculatedScaling.Min
    'Calculate number of ScaleTicks
    baseinteger = System.Math.Ceiling((Max - MyCalculatedScaling.Min) / MyCalculatedScaling.Intervall) + 1
    ReDim MyCalculatedScaling.IntScales(baseinteger - 1)
    For ilauf = 0 To baseinteger - 1
      MyCalculatedScaling.IntScales(ilauf) = CalculatedMin
      ' Ticks are built by repeated addition, so rounding error can accumulate along the axis.
      CalculatedMin += MyCalculatedScaling.Intervall
    Next ilauf
    ' The calculated maximum is the last tick, read back through Scales from the same array.
    MyCalculatedScaling.Max = MyCalculatedScaling.Scales(MyCalculatedScaling.IntScales.GetUpperBound(0))
  End Sub

  ''' <summary>
  ''' holds calculated values
  ''' </summary>
  ''' <remarks></remarks>
  Public Structure sCalculatedScaling
    ''' <summary>
    ''' holds calculated intervall
    ''' </summary>
    ''' <remarks></remarks>
    Private IntIntervall As Double
    ''' <summary>
    ''' holds calculated intervall
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Intervall() As Double
      Get
        Return IntIntervall
      End Get
      Set(ByVal value As Double)
        IntIntervall = value
      End Set
    End Property

    ''' <summary>
    ''' Holds calculated minimum
    ''' </summary>
    ''' <remarks></remarks>
    Private MyMin As Double
    ''' <summary>
    ''' Holds calculated minimum
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Min() As Double
      Get
        Return MyMin
      End Get
      Set(ByVal value As Double)
        MyMin = value
      End Set
    End Property

    ''' <summary>
    ''' Holds calculated maximum
    ''' </summary>
    ''' <remarks></remarks>
    Private MyMax As Double
    ''' <summary>
    ''' Holds calculated maximum
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Max() As Double
      Get
        Return MyMax
      End Get
      Set(ByVal value As Double)
        MyMax = value
      End Set
    End Property

    ''' <summary>
    ''' Holds array containing the calculated visible scale
    ''' </summary>
    ''' <remarks></remarks>
    Public IntScales() As Double
    ''' <summary>
    ''' Holds calculated visible scale
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Scales() As Double()
      Get
        Return IntScales
      End Get
      Set(ByVal value() As Double)
        IntScales = value
      End Set
    End Property

    ''' <summary>
    ''' Holds format string for use with FormatNumberString
    ''' </summary>
    ''' <remarks></remarks>
    Private IntFormatString As String
    '''<summary>
    ''' Holds format string for use with FormatNumberString
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FormatString() As String
      Get
        Return IntFormatString
      End Get
      Set(ByVal Value As String)
        IntFormatString = Value
      End Set
    End Property
  End Structure

End Class
End Namespace
