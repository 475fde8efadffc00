Public Class Generics

	'!--- Vector --------------------------------------------------------------------------

	Public Enum eSourceVectorDCPosition
		AtZero = 0
		Middle = 1
	End Enum ' eSourceVectorDCPosition

	''' <summary>
	''' Both Nothing and an empty array count as invalid.
	''' </summary>
	Public Shared Function IsValidVector(Of T)(ByRef Vector() As T) As Boolean
		'Checks a given vector if it is valid
		'Input:  1. Vector 
		'Result: Returns TRUE if the vector exists and is not empty
		If IsNothing(Vector) = True Then Return False
		If Vector.Length = 0 Then Return False
		Return True
	End Function ' IsValidVector

	'!--- Single/Double -------------------------------------------------------------------

	Public Shared Function IsSingle(ByVal Value As Single) As Boolean
		'Checks if a SINGLE value is a VALID SINGLE. 
		'Input:  1. Value
		'Result: Returns FALSE if the value is NOT A NUMBER or INFINITY, else the value is a VALID SINGLE 
		If Single.IsNaN(Value) Then Return False
		If Single.IsInfinity(Value) Then Return False
		Return True
	End Function ' IsSingle

	Public Shared Function IsDouble(ByVal Value As Double) As Boolean
		'Checks if a DOUBLE value is a VALID DOUBLE. 
		'Input:  1. Value
		'Result: Returns FALSE if the Value is NOT A NUMBER or INFINITY, else the
		'value is a VALID DOUBLE
		If Double.IsNaN(Value) Then Return False
		If Double.IsInfinity(Value) Then Return False
		Return True
	End Function ' IsDouble

	'!--- Initialization ------------------------------------------------------------------

	Public Shared Sub Init(Of T)(ByRef Vector() As T, ByRef InitValue As T)
		'Initializes given vector with given value.
		'Input:  1. Vector 2. Value
		If IsNothing(Vector) Then Exit Sub
		Dim i As Integer = 0
		For i = 0 To Vector.GetUpperBound(0)
			Vector(i) = InitValue
		Next i
	End Sub ' Init 

	''' <summary>
	''' Length 0 gives an empty array. For reference types every slot holds the same InitValue
	''' instance.
	''' </summary>
	Public Shared Function Build(Of T)(ByVal Length As Integer, ByRef InitValue As T) As T()
		'Builds a vector of given length initialized with given value.
		'Input:  1. Length 2. Value
		Dim Vector(Length - 1) As T
		Dim i As Integer = 0
		For i = 0 To Vector.GetUpperBound(0)
			Vector(i) = InitValue
		Next i
		Return Vector
	End Function ' Build

	'!--- Copy ----------------------------------------------------------------------------

	Public Shared Function CreateCopy(Of T)(ByRef Vector() As T) As T()
		'Copies a vector.
		'Input:  1. Vector
		'Result: Returns copied vector.
		Dim CopiedVector() As T
		If IsNothing(Vector) Then Return Nothing
		ReDim CopiedVector(Vector.GetUpperBound(0))
		Array.Copy(Vector, 0, CopiedVector, 0, Vector.Length)
		Return CopiedVector
	End Function ' CreateCopy

	''' <summary>
	''' FirstIdx and LastIdx are both inclusive; 2 to 4 gives three elements.
	''' </summary>
	Public Shared Function CreateCopy(Of T)(ByRef Vector() As T, ByVal FirstIdx As Integer, ByVal LastIdx As Integer) As T()
		'Returns a part of a vector as copy.
		'Input:  1. Vector 2. FirstIdx 3. LastIdx
		'Result: Returns a part of a vector as copy. 
		Dim CopiedVector() As T
		If IsNothing(Vector) Then Return Nothing
		ReDim CopiedVector(LastIdx - FirstIdx)
		Array.Copy(Vector, FirstIdx, CopiedVector, 0, CopiedVector.Length)
		Return CopiedVector
	End Function ' CreateCopy

	'!--- Manipulation --------------------------------------------------------------------

	Public Shared Sub Swap(Of T)(ByRef A As T, ByRef B As T)
		'Exchanges A with B.
		'Input:  1. A 2. B
		Dim C As T
		C = A
		A = B
		B = C
	End Sub ' Swap

	''' <summary>
	''' Returns a new list and leaves the input unchanged. Each index is drawn exactly once, so the
	''' result is a permutation, and the same seed with the same count gives the same order.
	''' </summary>
	Public Shared Function Randomize(Of T)(ByRef Vector As List(Of T), ByVal Seed As Integer) As List(Of T)
		'Randomizes items in list.
		'Input:  1. List 2. Seed
		'Result: Returns randomized list.
		Dim Result As New List(Of T)
		Dim RandomItem As Integer
		Dim Random As New Random(Seed)
		Dim Index As New List(Of Integer)

		For i As Integer = 0 To Vector.Count - 1
			Index.Add(i)
		Next i

		Do While Index.Count > 0
			RandomItem = Random.Next(0, Index.Count)
			Result.Add(Vector(Index.Item(RandomItem)))
			Index.RemoveAt(RandomItem)
		Loop

		Return Result
	End Function ' Randomize

	''' <summary>
	''' For an even length n, element i is swapped with i + n/2; with 6 elements, 0..2 swap with
	''' 3..5.
	''' </summary>
	Public Shared Sub SwapHalfs(Of T)(ByRef A() As T)
		'Swaps the first and second half of this array
		'Input:  1.Array
		Dim MidLength As Integer = A.Length \ 2
		For i As Integer = 0 To MidLength - 1
			Swap(A(i), A(i + MidLength))
		Next i
	End Sub ' SwapHalfs

	''' <summary>
	''' Left rotation: [a,b,c,d] with NewFirstIndex 1 gives [b,c,d,a]. An index outside the array
	''' gives a copy, never Nothing.
	''' </summary>
	Public Shared Function Rotate(Of T)(ByRef A() As T, ByVal NewFirstIndex As Integer) As T()
		'rotates this array so it starts at NewFirstIndex
		'Input:  1.Array 2.New first index
		If NewFirstIndex >= 0 And NewFirstIndex <= A.GetUpperBound(0) Then 'new first index must be inside of the array
			Dim B() As T = GetArrayPart(A, NewFirstIndex, A.GetUpperBound(0) - NewFirstIndex + 1)
			AppendAfter(B, GetArrayPart(A, 0, NewFirstIndex))
			Return B
		Else 'invalid index, return an unchanged copy
			Return CreateCopy(A)
		End If
	End Function ' Rotate

	''' <summary>
	''' Even length n puts element n/2 first. For odd n the split decides where the sample at index
	''' 0 lands: with 7 samples, AtZero gives Mid = 4 and [4,5,6,0,1,2,3], so index 0 moves to the
	''' middle; Middle gives Mid = 3 and [3,4,5,6,0,1,2], so the middle sample moves to index 0.
	''' </summary>
	Public Shared Function FFTFlip(Of T)(ByRef Vector() As T, ByVal SourceVectorCenterFrequencyPosition As eSourceVectorDCPosition) As T()
		'Swaps vector from 0 ... Length into Length/2 + 1 ... Length + (Length/2 ...0)
		'Input:  1.Vector 2.flag if source vector's center is the first sample or the one in the middle
		Dim Mid As Integer
		If IsNothing(Vector) Then Return Nothing
		If Vector.Length Mod 2 = 0 Then
			Mid = Vector.Length \ 2
		Else
			Mid = (Vector.Length + 1) \ 2
			If SourceVectorCenterFrequencyPosition = eSourceVectorDCPosition.Middle Then Mid -= 1
		End If
		Return SwapVectorParts(Vector, Mid)
	End Function ' FFTFlip

	''' <summary>
	''' Elements SecondPartStart..end move to the front and 0..SecondPartStart-1 follow them; with 5
	''' elements and start 2 the result is [2,3,4,0,1]. The result is always a new array and the
	''' input is not changed.
	''' </summary>
	Public Shared Function SwapVectorParts(Of T)(ByRef Vector() As T, ByVal SecondPartStart As Integer) As T()
		'Swaps the vector at SecondPartStart, the first part of the vector will the one before at the end
		'Input:  1.Vector 2.Index of new start
		Dim SwappedVector() As T
		Dim Mid As Integer
		ReDim SwappedVector(Vector.GetUpperBound(0))
		Mid = Vector.GetUpperBound(0)
		' A vector of 0 or 1 elements is copied as it is, whatever SecondPartStart is.
		If Vector.Length <= 1 Then
			Array.Copy(Vector, SwappedVector, Vector.Length)
		Else
			Array.Copy(Vector, 0, SwappedVector, Mid - SecondPartStart + 1, SecondPartStart)
			Array.Copy(Vector, SecondPartStart, SwappedVector, 0, Mid - SecondPartStart + 1)
		End If
		Return SwappedVector
	End Function ' SwapVectorParts

	Public Shared Sub Swap(Of T)(ByRef Vector() As T)
		'Reverses the order of the elements
		Dim Temp As T
		For i As Integer = 0 To Vector.GetUpperBound(0) \ 2
			Temp = Vector(i)
			Vector(i) = Vector(Vector.GetUpperBound(0) - i)
			Vector(Vector.GetUpperBound(0) - i) = Temp
		Next i
	End Sub ' Swap

	Public Shared Sub InterleaveIQ(Of T)(ByRef Alternate() As T, ByRef I() As T, ByRef Q() As T)
		'Splits a vector with interleaved I/Q data into two vectors
		'containing I and Q data separately. The input vector can be
		'odd (without QDC) or even (with QDC in the first place).
		'Input:  1.Interleaved data 2.I data 3.Q data
		Dim Length As Integer, Index As Integer

		If Alternate.Length Mod 2 = 0 Then
			Length = (Alternate.Length \ 2) - 1
		Else
			Length = ((Alternate.Length - 1) \ 2) - 1
		End If

		ReDim I(Length)
		ReDim Q(Length)

		Index = 0
		For k As Integer = 0 To I.GetUpperBound(0)
			I(k) = Alternate(Index)
			Q(k) = Alternate(Index + 1)
			Index += 2
		Next k
	End Sub ' InterleaveIQ

	''' <summary>
	''' [a,b,c,d,e] with 2 gives [c,d,e]. Removing every element leaves an empty array, not Nothing.
	''' </summary>
	Public Shared Sub RemoveStart(Of T)(ByRef Vector() As T, ByVal ElementCount As Integer)
		'Removes the first ElementCount elements from a vector
		'Input: 1.Vector 2.Number of elements to delete
		For i As Integer = 0 To Vector.GetUpperBound(0) - ElementCount
			Vector(i) = Vector(i + ElementCount)
		Next
		ReDim Preserve Vector(Vector.GetUpperBound(0) - ElementCount)
	End Sub ' RemoveStart

	Public Shared Sub RemoveEnd(Of T)(ByRef Vector() As T, ByVal ElementCount As Integer)
		'Removes ElementCount elements from the end of a vector
		'Input:  1.Vector 2.number of elements to delete
		ReDim Preserve Vector(Vector.GetUpperBound(0) - ElementCount)
	End Sub ' RemoveEnd

	''' <summary>
	''' When a value of List2 is found in List1, every occurrence is removed from List1 and then
	''' from List2 as well. Equality is the default comparer used by List.Remove.
	''' </summary>
	Public Shared Sub DeleteIdenticalElements(Of T)(ByRef List1 As List(Of T), ByRef List2 As List(Of T))
		'Deletes entries from the lists that are identical. This is
		'repeated until no deletions happened for the last element 
		'List1 gets the changes and List2 stays intact.
		'Input:  1.List1 2.List2
		Dim Changed As Boolean

		Do
			Changed = False

			'Look for identical elements in List1 and List2
			For i As Integer = 0 To List2.Count - 1
				Dim Temp As T = List2.Item(i)
				Dim Found As Boolean = False
				Changed = False

				'So if the two have something in common, remove them both
				Do
					Found = List1.Remove(List2.Item(i))
					If Found Then Changed = True 'Even if an item was deleted once (from List1), it doesn't exit this loop
				Loop Until Found = False

				'If an element was found, list2 must be cleaned too in order to give a start for a new pass with the next element
				If Changed Then
					Do
						Found = List2.Remove(Temp)
					Loop Until Found = False
				End If

				'If the code changed anything in List1, it probably also will change things downwards List1, so exit loop and start again
				If Changed Then Exit For
			Next i
		Loop Until Changed = False
	End Sub ' DeleteIdenticalElements

	''' <summary>
	''' Returns a new matrix; with 4 rows and Row 1 it holds the old rows 0, 2 and 3.
	''' </summary>
	Public Shared Function RemoveRow(Of T)(ByRef Matrix As T(,), ByVal Row As Integer) As T(,)
		'Removes a row.
		'Input:  1. Matrix 2. Row
		'Result: Returns matrix without the row.
		Dim MatrixOptimized(Matrix.GetUpperBound(0) - 1, Matrix.GetUpperBound(1)) As T
		For l As Integer = 0 To Row - 1
			For c As Integer = 0 To Matrix.GetUpperBound(1)
				MatrixOptimized(l, c) = Matrix(l, c)
			Next c
		Next l
		For l As Integer = Row To Matrix.GetUpperBound(0) - 1
			For c As Integer = 0 To Matrix.GetUpperBound(1)
				MatrixOptimized(l, c) = Matrix(l + 1, c)
			Next c
		Next l
		Return MatrixOptimized
	End Function ' RemoveRow

	Public Shared Function RemoveColumn(Of T)(ByRef Matrix As T(,), ByVal Column As Integer) As T(,)
		'Removes a column.
		'Input:  1. Matrix 2. Column
		'Result: Returns matrix without the column. 
		Dim MatrixOptimized(Matrix.GetUpperBound(0), Matrix.GetUpperBound(1) - 1) As T
		For c As Integer = 0 To Column - 1
			For l As Integer = 0 To Matrix.GetUpperBound(0)
				MatrixOptimized(l, c) = Matrix(l, c)
			Next l
		Next c
		For c As Integer = Column To Matrix.GetUpperBound(1) - 1
			For l As Integer = 0 To Matrix.GetUpperBound(0)
				MatrixOptimized(l, c) = Matrix(l, c + 1)
			Next l
		Next c
		Return MatrixOptimized
	End Function ' RemoveColumn

	Public Shared Sub RemoveElement(Of T)(ByRef Vector() As T, ByVal Position As Integer)
		'Removes an element.
		'Input:  1. Vector 2. Position
		'Result: The vector without the element.
		For i As Integer = Position To Vector.GetUpperBound(0) - 1
			Vector(i) = Vector(i + 1)
		Next i
		ReDim Preserve Vector(Vector.GetUpperBound(0) - 1)
	End Sub ' RemoveElement

	''' <summary>
	''' For [0..9] and 3 samples the result is [7,8,9,0,1,2]. The count is clamped to the length, so
	''' the result holds at most twice the vector.
	''' </summary>
	Public Shared Function GetWrapArea(Of T)(ByRef Vector() As T, ByVal LeftAndRightSamples As Integer) As T()
		'returns the part of the given array that is at the same time at begin and end of inf. repeated array
		'Input:  1.Vector 2.Number of samples to concatenate
		Dim Result(-1) As T
		If LeftAndRightSamples > Vector.Length Then LeftAndRightSamples = Vector.Length
		AppendAfter(Result, GetArrayPart(Vector, Vector.GetUpperBound(0) - (LeftAndRightSamples - 1), LeftAndRightSamples))
		AppendAfter(Result, GetArrayPart(Vector, 0, LeftAndRightSamples))
		Return Result
	End Function ' GetWrapArea

	''' <summary>
	''' Base must be an array, possibly empty; Nothing fails on GetUpperBound.
	''' </summary>
	Public Shared Sub AppendAfter(Of T)(ByRef Base As T(), ByRef ListToAppend() As T)
		'Appends a list to a list.
		'Input:  1. End list 2. List to append
		Dim StartIndex As Integer
		Dim ElementCount As Integer

		StartIndex = Base.GetUpperBound(0) + 1
		ElementCount = ListToAppend.Length
		ReDim Preserve Base(Base.GetUpperBound(0) + ListToAppend.Length)

		For i As Integer = 0 To ElementCount - 1
			Base(StartIndex) = ListToAppend(i)
			StartIndex += 1
		Next i
	End Sub ' AppendAfter

	''' <summary>
	''' RepeatCount is the total: [a,b] with 3 gives [a,b,a,b,a,b]. ReDim Preserve keeps the first
	''' copy, and each further block is copied from index 0.
	''' </summary>
	Public Shared Sub Repeat(Of T)(ByRef Base() As T, ByVal RepeatCount As Integer)
		'Repeats the Base array RepeatCount times
		'Input:  1.List 2.Number of repetitions (total, not additonal)
		Dim Start As Integer
		Dim BaseLength As Integer
		Start = Base.Length
		BaseLength = Base.Length
		ReDim Preserve Base(Base.Length * RepeatCount - 1)
		For i As Integer = 1 To RepeatCount - 1
			System.Array.Copy(Base, 0, Base, Start, BaseLength)
			Start += BaseLength
		Next i
	End Sub ' Repeat

	Public Shared Sub AppendBefore(Of T)(ByRef Base() As T, ByRef ListToAppend() As T)
		'Inserts a list in front of a list.
		'Input:  1. End list 2. List to insert
		ReDim Preserve Base(Base.GetUpperBound(0) + ListToAppend.Length)
		' Runs from the top down so each old element is moved before the slot it occupied is
		' overwritten; Base [c,d] with [a,b] gives [a,b,c,d].
		For i As Integer = Base.GetUpperBound(0) To ListToAppend.Length Step -1
			Base(i) = Base(i - ListToAppend.Length)
		Next
		For i As Integer = 0 To ListToAppend.GetUpperBound(0)
			Base(i) = ListToAppend(i)
		Next
	End Sub 'AppendBefore

	''' <summary>
	''' Reverse applies only to the copied part; Length 0 gives an empty array.
	''' </summary>
	Public Shared Function GetArrayPart(Of T)(ByRef Vector As T(), ByVal StartIdx As Integer, ByVal Length As Integer, ByVal Reverse As Boolean) As T()
		'Returns a part of a vector as new vector.
		'Input:  1. Vector 2. Start index 3. Length 4. Reverse
		'Result: Returns a part of a vector as new vector. 
		Dim PartOfVector(Length - 1) As T
		Array.Copy(Vector, StartIdx, PartOfVector, 0, Length)
		If Reverse = True Then Array.Reverse(PartOfVector)
		Return PartOfVector
	End Function ' GetArrayPart

	Public Shared Function GetArrayPart(Of T)(ByRef Vector As T(), ByVal StartIdx As Integer, ByVal Length As Integer) As T()
		'Returns a part of the given vector as new vector.
		'Input:  1. Vector 2. Start index 3. Length
		'Result: Returns a part of a vector as new vector.
		Dim PartOfVector(Length - 1) As T
		Array.Copy(Vector, StartIdx, PartOfVector, 0, Length)
		Return PartOfVector
	End Function ' GetArrayPart

	'!--------------------------------------------------------------------------------------

	Public Shared Function AreEqual(Of T As IComparable)(ByRef Vector1() As T, ByRef Vector2() As T) As Boolean
		'Checks if two vectors are equal.
		'Input: 1. Vector 1. 2. Vector 2
		'Result: Returns TRUE if the two vectors are equal or both missing. 
		If IsNothing(Vector1) And IsNothing(Vector2) Then Return True
		If IsNothing(Vector1) Or IsNothing(Vector2) Then Return False
		If Vector1.Length <> Vector2.Length Then Return False
		For i As Integer = 0 To Vector1.GetUpperBound(0)
			If Vector1(i).CompareTo(Vector2(i)) <> 0 Then Return False
		Next i
		Return True
	End Function ' AreEqual

End Class ' Generics
