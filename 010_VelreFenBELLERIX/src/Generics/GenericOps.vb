Namespace Generics

Public Module GenericOps

  Public Enum eSourceVectorDCPosition
    AtZero
    Middle
  End Enum


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  Public Function IsValidVector(Of T)(ByRef Vector() As T) As Boolean
    ' Both Nothing and an empty array count as invalid.
    If IsNothing(Vector) Then Return False
    If 0 = Vector.Length Then Return False
    Return True
  End Function




  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER subs

  Public Sub Init(Of T)(ByRef Vector() As T, ByRef InitValue As T)
    ' Nothing is ignored without error. For reference types, every element receives the same
    ' reference.
    If IsNothing(Vector) Then Exit Sub
    For i As Integer = 0 To Vector.GetUpperBound(0)
      Vector(i) = InitValue
    Next
  End Sub

    Public Function CreateCopy(Of T)(ByRef Vector() As T) As T()
       Dim Result(Vector.GetUpperBound(0)) As T
       ' Array.Copy is shallow, so reference-type elements are shared with the source.
       Array.Copy(Vector, 0, Result, 0, Vector.Length)
       Return Result
    End Function


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER subs

  Public Sub Swap(Of T)(ByRef A As T, ByRef B As T)
    Dim TempSwap As T
    TempSwap = A
    A = B
    B = TempSwap
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER subs

  Public Sub SwapHalfs(Of T)(ByRef A() As T)
    ' For length 4, Middle is 2, and elements 0 and 1 trade places with 2 and 3.
    Dim Middle As Integer = A.Length \ 2
    For i As Integer = 0 To Middle - 1
      Swap(A(i), A(i + Middle))
    Next
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function
  ''' <summary>
  ''' call that to swap the vector the way FFT does it
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="Vector">vector to be swapped</param>
  ''' <param name="SourceVectorCenterFrequencyPosition">Enumerator Value for SourceVectorDC Position</param>
  ''' <returns></returns>
  Public Function FFTFlip(Of T)(ByRef Vector() As T, ByVal SourceVectorCenterFrequencyPosition As eSourceVectorDCPosition) _
  As T()

    Dim SecondPartStart As Integer
    ' With AtZero the result is the fftshift order, e.g. length 5 gives [3,4,0,1,2]. With Middle
    ' the start moves back one, giving [2,3,4,0,1], which undoes that shift.
    If 0 = Vector.Length Mod 2 Then
      ' Swap is easy to because the DC point is not included in the array
      SecondPartStart = Vector.Length \ 2
    Else
      ' This causes the whole array is mirrorred and the DC value is overlaping
      SecondPartStart = (Vector.Length + 1) \ 2
      If eSourceVectorDCPosition.Middle = SourceVectorCenterFrequencyPosition Then
        SecondPartStart -= 1
      End If
    End If

    Return SwapVectorParts(Vector, SecondPartStart)
  End Function


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function
  ''' <summary>
  ''' use this function to swap parts of an array e.g. for fftshift.
  ''' For a even array the swap is just a simple exchange of two half arrays
  ''' For odd arrays the second array starts at [(Length+1)/2-1]
  ''' and the first part at [(Length+1)/2] and is one element longer
  ''' </summary>
  ''' <typeparam name="T">any data type</typeparam>
  ''' <param name="Vector">vector to sort</param>
  ''' <param name="SecondPartStart">first element of second data part of vector</param>
  ''' <returns>array with swapped data or nothing in case of any error</returns>
  Public Function SwapVectorParts(Of T)(ByRef Vector() As T, ByVal SecondPartStart As Integer) _
  As T()

    Dim UpperBound As Integer

    ' prepare storage for result
    Dim Result(Vector.GetUpperBound(0)) As T
    UpperBound = Vector.GetUpperBound(0)
    ' Length 0 or 1 is returned as a plain copy because there is nothing to rotate.
    If Vector.Length <= 1 Then
      Array.Copy(Vector, Result, Vector.Length)
    Else
      ' The result is a rotation that starts at SecondPartStart. For length 5 and start 3,
      ' elements 0..2 go to 2..4 and elements 3..4 go to 0..1. SecondPartStart must lie between 0
      ' and Length.
      Array.Copy(Vector, 0, Result, UpperBound - SecondPartStart + 1, SecondPartStart)
      Array.Copy(Vector, SecondPartStart, Result, 0, UpperBound - SecondPartStart + 1)
    End If
    Return Result

  End Function


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs

  Public Sub Swap(Of T)(ByRef Vector() As T)
    Dim Temp As T
    ' Reverses in place. The loop stops at the middle so each pair is exchanged once, and for odd
    ' lengths the centre swaps with itself.
    For i As Integer = 0 To Vector.GetUpperBound(0) \ 2
      Temp = Vector(i)
      Vector(i) = Vector(Vector.GetUpperBound(0) - i)
      Vector(Vector.GetUpperBound(0) - i) = Temp
    Next
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs

  Public Sub InterleaveIQ(Of T)(ByRef Alternate() As T, ByRef I() As T, ByRef Q() As T)
    Dim AltIdx, ArrayLength As Integer
    If 0 = Alternate.Length Mod 2 Then
      ArrayLength = Alternate.Length \ 2 - 1
    Else
      ArrayLength = (Alternate.Length - 1) \ 2 - 1
    End If
    ReDim I(0 To ArrayLength)
    ReDim Q(0 To ArrayLength)
    AltIdx = 0
    For Idx As Integer = 0 To I.GetUpperBound(0)
      I(Idx) = Alternate(AltIdx)
      Q(Idx) = Alternate(AltIdx + 1)
      AltIdx += 2
    Next
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs

  Public Sub RemoveStart(Of T)(ByRef Vector() As T, ByVal ElementCount As Integer)

    ' Shifts left by ElementCount before trimming, e.g. length 5 and count 2 keep the original
    ' elements 2..4.
    For i As Integer = 0 To Vector.GetUpperBound(0) - ElementCount
      Vector(i) = Vector(i + ElementCount)
    Next
    ' resize array to desired length
    ReDim Preserve Vector(0 To Vector.GetUpperBound(0) - ElementCount)
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs

  Public Sub RemoveEnd(Of T)(ByRef Vector() As T, ByVal ElementCount As Integer)
    ' Drops the last ElementCount elements. A count of 0 leaves the length unchanged.
    ReDim Preserve Vector(0 To Vector.GetUpperBound(0) - ElementCount)
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs

  ''' <summary>
  ''' appends a list at the end of the base list
  ''' </summary>
  ''' <typeparam name="T">any data type</typeparam>
  ''' <param name="Base">base list to append to</param>
  ''' <param name="ListToAppend">list to append after the base list</param>
  ''' <remarks></remarks>
  Public Sub AppendAfter(Of T)(ByRef Base() As T, ByRef ListToAppend() As T)
    ' The insert position must be read before ReDim Preserve changes the upper bound.
    Dim APos As Integer = Base.GetUpperBound(0) + 1
    Dim AppendCount As Integer = ListToAppend.Length

    ReDim Preserve Base(0 To Base.GetUpperBound(0) + ListToAppend.Length)

    ' fill with given list
    For i As Integer = 0 To AppendCount - 1
      Base(APos) = ListToAppend(i)
      APos += 1
    Next
  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER Subs

  ''' <summary>
  ''' appends a list before the base list; the base array elements are shifted to the end
  ''' </summary>
  ''' <typeparam name="T">any data type</typeparam>
  ''' <param name="Base">list to append to</param>
  ''' <param name="ListToAppend">list to append befor the base list</param>
  ''' <remarks></remarks>
  Public Sub AppendBefore(Of T)(ByRef Base() As T, ByRef ListToAppend() As T)
    ReDim Preserve Base(0 To Base.GetUpperBound(0) + ListToAppend.Length)

    ' move array content
    For i As Integer = Base.GetUpperBound(0) To ListToAppend.Length Step -1
      Base(i) = Base(i - ListToAppend.Length)
    Next

    ' fill with given list
    For i As Integer = 0 To ListToAppend.GetUpperBound(0)
      Base(i) = ListToAppend(i)
    Next

  End Sub


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  ''' <summary>
  ''' returns a copy of a part of the buffer with offset, length and reverse or not.
  ''' Note the start offset is based to 0.
  ''' </summary>
  ''' <typeparam name="T">any valid data type</typeparam>
  ''' <param name="Vector">input vector for the segment</param>
  ''' <param name="StartIdx">start position of segment based to 0</param>
  ''' <param name="Length">length of segment</param>
  ''' <param name="Reverse">Flag: true for reversing of get segment</param>
  ''' <returns>copy of segment of buffer</returns>
  Public Function GetArrayPart(Of T)(ByRef Vector() As T, ByVal StartIdx As Integer _
  , ByVal Length As Integer, ByVal Reverse As Boolean) As T()
    ' Length 0 gives an empty array. Array.Copy throws if StartIdx plus Length runs past the end
    ' of Vector. Reverse affects only the copy.
    Dim Result(Length - 1) As T
    Array.Copy(Vector, StartIdx, Result, 0, Length)
    If Reverse = True Then Array.Reverse(Result)
    Return Result
  End Function


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  ''' <summary>
  ''' returns a copy of a part of the buffer with offset and length
  ''' Note the start offset is based to 0.
  ''' </summary>
  ''' <typeparam name="T">any valid data type</typeparam>
  ''' <param name="Vector">input vector for the segment</param>
  ''' <param name="StartIdx">start position of segment based to 0</param>
  ''' <param name="Length">length of segment</param>
  ''' <returns>copy of segment of buffer</returns>
  Public Function GetArrayPart(Of T)(ByRef Vector() As T, ByVal StartIdx As Integer _
  , ByVal Length As Integer) As T()
    Dim Result(Length - 1) As T
    Array.Copy(Vector, StartIdx, Result, 0, Length)
    Return Result
  End Function

End Module

End Namespace
