' Static statistics over arrays of a generic numeric type T: maximum, minimum, sum, mean and
' standard deviation. Every comparison and arithmetic step goes through one shared Calc instance,
' which the shared constructor prepares before first use. Mean reuses Sum, and Sigma reuses Mean.
Imports System.Collections.Generic


Namespace Calculus
  ''' <exclude/>
  Public Class cVector(Of T, Calc As {INumOpBasic(Of T), INumOpFloatOp(Of T), INumOpFromNumeric(Of T), INumOpToNumeric(Of T), IComparer(Of T), New})
    Private Shared MyCalc As Calc
    ''' <summary>
    ''' A reference-type Calc gets one new instance that all methods share. For a value-type Calc
    ''' the Nothing test fails, so its default value is used.
    ''' </summary>
    Shared Sub New()
      Dim d As Calc
      If d Is Nothing Then
        MyCalc = New Calc
      Else
        d = Nothing
        MyCalc = d
      End If

    End Sub

    ''' <summary>
    ''' Linear scan that keeps the first index on ties, because the comparison is strict. For
    ''' example, {3, 7, 7} gives 7 with MaxPos 1. An empty array throws at Vector(0).
    ''' </summary>
    Public Shared Function Max(ByRef Vector() As T, ByRef MaxPos As Integer) As T
      Max = Vector(0)

      MaxPos = 0

      For i As Integer = 1 To Vector.GetUpperBound(0) Step 1
        If MyCalc.Compare(Max, Vector(i)) < 0 Then
          Max = Vector(i)
          MaxPos = i
        End If
      Next

    End Function

    Public Shared Function Max(ByRef Vector() As T) As T
      Dim MaxPos As Integer
      Max = cVector(Of T, Calc).Max(Vector, MaxPos)
    End Function


    Public Shared Function Min(ByRef Vector() As T, ByRef MinPos As Integer) As T
      Min = Vector(0)
      MinPos = 0

      For i As Integer = 1 To Vector.GetUpperBound(0) Step 1
        If MyCalc.Compare(Min, Vector(i)) > 0 Then
          Min = Vector(i)
          MinPos = i
        End If
      Next


    End Function

    Public Shared Function Min(ByRef Vector() As T) As T
      Dim MinPos As Integer
      Min = cVector(Of T, Calc).Min(Vector, MinPos)
    End Function

    Public Shared Function Sum(ByRef Vector() As T) As T
      Sum = MyCalc.Zero
      For i As Integer = 0 To Vector.GetUpperBound(0) Step 1
        Sum = MyCalc.Add(Sum, Vector(i))
      Next
    End Function

    Public Shared Function Mean(ByRef Vector() As T) As Double
      Mean = MyCalc.Divide(Sum(Vector), MyCalc.ConvertFrom(CSng(Vector.Length)))
    End Function

    Public Shared Function Sigma(ByRef Vector() As T) As Double
      Dim d As Double
      Return Sigma(Vector, d)
    End Function

    ''' <summary>
    ''' Population deviation: it divides by the count, not by count minus one. For example, {2, 4}
    ''' has mean 3 and squared deviations 1 + 1, so it returns Sqrt(2 / 2) = 1. Mean hands the
    ''' computed mean back to the caller.
    ''' </summary>
    Public Shared Function Sigma(ByRef Vector() As T, ByRef Mean As Double) As Double
      Dim Tmp As Double = 0
      Dim IsOuT As T
      Dim m As Integer
      IsOuT = MyCalc.ConvertFrom(Vector.Length)
      Mean = cVector(Of T, Calc).Mean(Vector)
      For m = 0 To Vector.GetUpperBound(0) Step 1
        Tmp += (MyCalc.ToDouble(Vector(m)) - Mean) ^ 2
      Next
      Return System.Math.Sqrt(Tmp / MyCalc.ToDouble(IsOuT))
    End Function

  End Class

End Namespace
