' Element-wise arithmetic on one-dimensional Single and Double arrays, plus Integer arrays for
' division, as shared overloads. Methods without the _I suffix allocate a result array sized from
' the first argument and leave their inputs untouched. The _I methods overwrite the elements of
' the passed array. Most methods guard against a null argument, but they respond differently:
' Sub(Double), MulC, DivC, Log, Power and Sqrt return Nothing, Mul and Div return an empty array,
' and the _I methods simply return. Two-array operations walk the first array's bounds, so the
' second array must be at least as long.
Namespace Math
Public Class Vector

  ''' <summary>
  ''' The result length follows X. A shorter Y raises IndexOutOfRangeException and extra Y elements
  ''' are ignored. Unlike the Double overload, a Nothing argument is not checked here.
  ''' </summary>
  Public Shared Function [Sub](ByRef X As Single(), ByRef Y As Single()) As Single()

    Dim RetArray(X.GetUpperBound(0)) As Single
    For Cnt As Integer = 0 To RetArray.GetUpperBound(0)
      RetArray(Cnt) = X(Cnt) - Y(Cnt)
    Next Cnt

    Return RetArray

  End Function

  ''' <summary>
  ''' Returns Nothing if either input is Nothing. For example, {5, 3} minus {1, 1, 9} gives {4, 2}.
  ''' </summary>
  Public Shared Function [Sub](ByRef X As Double(), ByRef Y As Double()) As Double()

    If IsNothing(X) Then Return Nothing
    If IsNothing(Y) Then Return Nothing

    Dim RetArray(X.GetUpperBound(0)) As Double
    For Cnt As Integer = 0 To RetArray.GetUpperBound(0)
      RetArray(Cnt) = X(Cnt) - Y(Cnt)
    Next Cnt

    Return RetArray

  End Function

  ''' <summary>
  ''' Adds Constant to every element of the caller's array directly, so any other holder of the same
  ''' array sees the change.
  ''' </summary>
  Public Shared Sub AddC_I(ByRef Vector As Single(), ByVal Constant As Single)

    If IsNothing(Vector) Then Exit Sub

    For Cnt As Integer = 0 To Vector.GetUpperBound(0)
      Vector(Cnt) += Constant
    Next Cnt

  End Sub

  Public Shared Sub AddC_I(ByRef Vector As Double(), ByVal Constant As Double)

    If IsNothing(Vector) Then Exit Sub

    For Cnt As Integer = 0 To Vector.GetUpperBound(0)
      Vector(Cnt) += Constant
    Next Cnt

  End Sub

  ''' <summary>
  ''' Returns a new scaled copy and leaves the input unchanged. For example, {1, 2} with Scaling 3
  ''' gives {3, 6}.
  ''' </summary>
  Public Shared Function MulC(ByRef Vector As Single(), ByVal Scaling As Single) As Single()

    If Not IsNothing(Vector) Then
      Dim RetArray(Vector.GetUpperBound(0)) As Single
      For Cnt As Integer = 0 To Vector.GetUpperBound(0)
        RetArray(Cnt) = Vector(Cnt) * Scaling
      Next Cnt
      Return RetArray
    End If

    Return Nothing

  End Function

  Public Shared Function MulC(ByRef Vector As Double(), ByVal Scaling As Double) As Double()

    If Not IsNothing(Vector) Then
      Dim RetArray(Vector.GetUpperBound(0)) As Double
      For Cnt As Integer = 0 To Vector.GetUpperBound(0)
        RetArray(Cnt) = Vector(Cnt) * Scaling
      Next Cnt
      Return RetArray
    End If

    Return Nothing

  End Function

  Public Shared Sub MulC_I(ByRef Vector As Single(), ByVal Constant As Single)

    If IsNothing(Vector) Then Exit Sub

    For Cnt As Integer = 0 To Vector.GetUpperBound(0)
      Vector(Cnt) *= Constant
    Next Cnt

  End Sub

  ''' <summary>
  ''' The product is computed in Double and narrowed back to Single when stored, so the vector keeps
  ''' only Single precision.
  ''' </summary>
  Public Shared Sub MulC_I(ByRef Vector As Single(), ByVal Constant As Double)

    If IsNothing(Vector) Then Exit Sub

    For Cnt As Integer = 0 To Vector.GetUpperBound(0)
      Vector(Cnt) *= Constant
    Next Cnt

  End Sub

  Public Shared Sub MulC_I(ByRef Vector As Double(), ByVal Constant As Double)

    If IsNothing(Vector) Then Exit Sub

    For Cnt As Integer = 0 To Vector.GetUpperBound(0)
      Vector(Cnt) *= Constant
    Next Cnt

  End Sub

  ''' <summary>
  ''' Element-wise product sized from Vector1. A missing input yields an empty array, not Nothing,
  ''' and Vector2 needs at least as many elements as Vector1.
  ''' </summary>
  Public Shared Function Mul(ByRef Vector1 As Double(), ByVal Vector2 As Double()) As Double()

    If IsNothing(Vector1) Then Return New Double() {}
    If IsNothing(Vector2) Then Return New Double() {}

    Dim RetVector(Vector1.GetUpperBound(0)) As Double
    For Cnt As Integer = 0 To RetVector.GetUpperBound(0)
      RetVector(Cnt) = Vector1(Cnt) * Vector2(Cnt)
    Next

    Return RetVector

  End Function

  Public Shared Sub Mul_I(ByRef InPlaceVector As Double(), ByVal VectorToMultiply As Double())

    If IsNothing(InPlaceVector) Then Exit Sub
    If IsNothing(VectorToMultiply) Then Exit Sub

    For Cnt As Integer = 0 To InPlaceVector.GetUpperBound(0)
      InPlaceVector(Cnt) *= VectorToMultiply(Cnt)
    Next

  End Sub

  ''' <summary>
  ''' VB's / on an Integer and a Single yields a Single, so each quotient is computed at Single
  ''' precision and only then widened into the Double result. For example, {5, 1} divided by 2 gives
  ''' {2.5, 0.5}.
  ''' </summary>
  Public Shared Function DivC(ByRef Vector As Integer(), ByVal Scaling As Single) As Double()

    If Not IsNothing(Vector) Then
      Dim RetArray(Vector.GetUpperBound(0)) As Double
      For Cnt As Integer = 0 To Vector.GetUpperBound(0)
        RetArray(Cnt) = Vector(Cnt) / Scaling
      Next Cnt
      Return RetArray
    End If

    Return Nothing

  End Function

  Public Shared Function DivC(ByRef Vector As Single(), ByVal Scaling As Single) As Single()

    If Not IsNothing(Vector) Then
      Dim RetArray(Vector.GetUpperBound(0)) As Single
      For Cnt As Integer = 0 To Vector.GetUpperBound(0)
        RetArray(Cnt) = Vector(Cnt) / Scaling
      Next Cnt
      Return RetArray
    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' This is floating-point division, so a zero Scaling yields Infinity or NaN elements instead of
  ''' throwing.
  ''' </summary>
  Public Shared Function DivC(ByRef Vector As Double(), ByVal Scaling As Double) As Double()

    If Not IsNothing(Vector) Then
      Dim RetArray(Vector.GetUpperBound(0)) As Double
      For Cnt As Integer = 0 To Vector.GetUpperBound(0)
        RetArray(Cnt) = Vector(Cnt) / Scaling
      Next Cnt
      Return RetArray
    End If

    Return Nothing

  End Function

  Public Shared Sub DivC_I(ByRef Vector As Single(), ByVal Constant As Single)

    If IsNothing(Vector) Then Exit Sub

    For Cnt As Integer = 0 To Vector.GetUpperBound(0)
      Vector(Cnt) /= Constant
    Next Cnt

  End Sub

  Public Shared Sub DivC_I(ByRef Vector As Double(), ByVal Constant As Double)

    If IsNothing(Vector) Then Exit Sub

    For Cnt As Integer = 0 To Vector.GetUpperBound(0)
      Vector(Cnt) /= Constant
    Next Cnt

  End Sub

  ''' <summary>
  ''' Works like Mul but divides; a zero in Vector2 yields Infinity or NaN at that position.
  ''' </summary>
  Public Shared Function Div(ByRef Vector1 As Double(), ByVal Vector2 As Double()) As Double()

    If IsNothing(Vector1) Then Return New Double() {}
    If IsNothing(Vector2) Then Return New Double() {}

    Dim RetVector(Vector1.GetUpperBound(0)) As Double
    For Cnt As Integer = 0 To RetVector.GetUpperBound(0)
      RetVector(Cnt) = Vector1(Cnt) / Vector2(Cnt)
    Next

    Return RetVector

  End Function

  ''' <summary>
  ''' Divides each element of InPlaceVector by the matching VectorToMultiply element and writes the
  ''' quotient back.
  ''' </summary>
  Public Shared Sub Div_I(ByRef InPlaceVector As Double(), ByVal VectorToMultiply As Double())

    If IsNothing(InPlaceVector) Then Exit Sub
    If IsNothing(VectorToMultiply) Then Exit Sub

    For Cnt As Integer = 0 To InPlaceVector.GetUpperBound(0)
      InPlaceVector(Cnt) /= VectorToMultiply(Cnt)
    Next

  End Sub

  ''' <summary>
  ''' Flips the sign of each element in place; a Nothing array is ignored.
  ''' </summary>
  Public Shared Sub Negate_I(ByRef Vector As Single())

    If IsNothing(Vector) Then Exit Sub

    For i As Integer = 0 To Vector.GetUpperBound(0)
      Vector(i) = -Vector(i)
    Next

  End Sub

  Public Shared Sub Negate_I(ByRef Vector As Double())

    If IsNothing(Vector) Then Exit Sub

    For i As Integer = 0 To Vector.GetUpperBound(0)
      Vector(i) = -Vector(i)
    Next

  End Sub

  ''' <summary>
  ''' Uses the two-argument System.Math.Log, so NewBase 2 turns 8 into 3. Zero gives -Infinity,
  ''' negatives give NaN, and the Double results are narrowed to Single.
  ''' </summary>
  Public Shared Function Log(ByRef Vector As Single(), Optional ByVal NewBase As Double = System.Math.E) As Single()

    If IsNothing(Vector) Then Return Nothing

    Dim RetArray(Vector.GetUpperBound(0)) As Single
    For i As Integer = 0 To Vector.GetUpperBound(0)
      RetArray(i) = System.Math.Log(Vector(i), NewBase)
    Next

    Return RetArray

  End Function

  Public Shared Function Log(ByRef Vector As Double(), Optional ByVal NewBase As Double = System.Math.E) As Double()

    If IsNothing(Vector) Then Return Nothing

    Dim RetArray(Vector.GetUpperBound(0)) As Double
    For i As Integer = 0 To Vector.GetUpperBound(0)
      RetArray(i) = System.Math.Log(Vector(i), NewBase)
    Next

    Return RetArray

  End Function

  ''' <summary>
  ''' Raises each element to PowerToApply through System.Math.Pow, so 0.5 acts as a square root.
  ''' Results are narrowed to Single.
  ''' </summary>
  Public Shared Function Power(ByRef Vector As Single(), ByVal PowerToApply As Double) As Single()

    If IsNothing(Vector) Then Return Nothing

    Dim RetArray(Vector.GetUpperBound(0)) As Single
    For i As Integer = 0 To Vector.GetUpperBound(0)
      RetArray(i) = System.Math.Pow(Vector(i), PowerToApply)
    Next

    Return RetArray

  End Function

  Public Shared Function Power(ByRef Vector As Double(), ByVal PowerToApply As Double) As Double()

    If IsNothing(Vector) Then Return Nothing

    Dim RetArray(Vector.GetUpperBound(0)) As Double
    For i As Integer = 0 To Vector.GetUpperBound(0)
      RetArray(i) = System.Math.Pow(Vector(i), PowerToApply)
    Next

    Return RetArray

  End Function

  ''' <summary>
  ''' Negative elements give NaN rather than an exception, because System.Math.Sqrt does not throw.
  ''' </summary>
  Public Shared Function Sqrt(ByRef Vector As Single()) As Single()

    If IsNothing(Vector) Then Return Nothing

    Dim RetArray(Vector.GetUpperBound(0)) As Single
    For i As Integer = 0 To Vector.GetUpperBound(0)
      RetArray(i) = System.Math.Sqrt(Vector(i))
    Next

    Return RetArray

  End Function

  Public Shared Function Sqrt(ByRef Vector As Double()) As Double()

    If IsNothing(Vector) Then Return Nothing

    Dim RetArray(Vector.GetUpperBound(0)) As Double
    For i As Integer = 0 To Vector.GetUpperBound(0)
      RetArray(i) = System.Math.Sqrt(Vector(i))
    Next

    Return RetArray

  End Function

End Class
End Namespace
