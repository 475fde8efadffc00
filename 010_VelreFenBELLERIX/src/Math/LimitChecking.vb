Imports System.Math
Imports KnowledgePack
Namespace Math
''' <summary>
''' Margin of a trace to one limit segment: a negative result means the limit is violated. NaN means
''' no sample lies within the segment or no margin could be found.
''' </summary>
Public Module LimitChecking
    '<summary> Defines one segment of a limit line </summary>
    '<remarks> 04.01.2011, Created</remarks>
    Public Structure sLimitSegment
        Public XStart As Single
        Public XStop As Single
        Public YStart As Single
        Public YStop As Single

        Public Sub New(ByVal XStart As Single, ByVal XStop As Single, ByVal YStart As Single, ByVal YStop As Single)
            Me.XStart = XStart
            Me.XStop = XStop
            Me.YStart = YStart
            Me.YStop = YStop
        End Sub
    End Structure

    '<summary> Calculates the maximum margin from a trace to a upper or lower limit.  </summary>
    '<param name="Vector">Contains the trace that shall be compared to a limit.</param>
    '<param name="XStart">Position (x) of the first value in Vector.</param>
    '<param name="XStep">Change in position (x) between two values.</param>
    '<param name="Limit">Segment description of a limit. The segment will be search to its inside for upper limit and to its outside for the lower limit.</param>
    '<param name="IsUpperLimit">A value of true, indicates that the point of highest margin for an upper limit has to be found. A value of false, indicates that the point of highest margin for a lower limit has to be found.</param>
    '<param name="MinimumDistanceIdx">Returns the index of the value with the minimum margin to the limit.</param>
    '<remarks> 04.01.2011, Created</remarks>
    Public Function DistanceToLimit(ByRef Vector() As Single, ByVal XStart As Single, ByVal XStep As Single, ByVal Limit As sLimitSegment, ByVal IsUpperLimit As Boolean, ByRef MinimumDistanceIdx As Integer) As Single
        ' Single.MaxValue marks that nothing has been compared yet. ValidPeakValue turns a value
        ' left at this marker into NaN.
        Dim distance As Single = Single.MaxValue 'Keep track of the minimum distance
        Dim currentDistance As Single
        Dim LimitVertical As Boolean
        Dim LimitY As Double
        Dim LimitYChangePerIndex As Double
        Dim IndexStart As Double
        Dim IndexStop As Double
        Dim Start As Integer
        Dim Stop_Renamed As Integer

        ' Stays -1 whenever NaN is returned before the search.
        MinimumDistanceIdx = -1
        currentDistance = Single.MaxValue

        'Do some sanity-checking, 
        If Not Generics.IsValidVector(Vector) Then Return Single.NaN
        ' For a Single, Nothing is 0, so this guards the divisions by XStep below.
        If XStep = Nothing Then Return Single.NaN
        If IsNothing(Limit) Then Return Single.NaN

        'Calculate the indizees of the start and stop values of the limit segment
        IndexStart = (Limit.XStart - XStart) / XStep
        IndexStop = (Limit.XStop - XStart) / XStep
        ' Rounding inwards keeps only samples inside the segment, so 2.5..5.8 becomes 3..5. A
        ' segment between two samples, e.g. 2.3..2.8, gives 3..2 and is rejected below.
        Start = Ceiling(IndexStart)
        Stop_Renamed = Floor(IndexStop)

        'Do some sanity-checking
        If Start < 0 And Stop_Renamed < 0 Then Return Single.NaN
        If Start > Vector.GetUpperBound(0) And Stop_Renamed > Vector.GetUpperBound(0) Then Return Single.NaN
        If Start > Stop_Renamed Then Return Single.NaN 'Start and stop might have changed ! (due to rounding up or down)

        'correct the start and stop values so that they are inside of the vector's valid indexes
        If Start > Vector.GetUpperBound(0) Then Start = Vector.GetUpperBound(0)
        If Start < 0 Then Start = 0
        If Stop_Renamed > Vector.GetUpperBound(0) Then Stop_Renamed = Vector.GetUpperBound(0)
        If Stop_Renamed < 0 Then Stop_Renamed = 0

        ' True when both ends have the same height, so one limit value serves every sample and no
        ' interpolation is needed.
        If Limit.YStart = Limit.YStop Then
            LimitVertical = True
        Else
            LimitVertical = False
        End If

        'Determine the y-axis value of the start index for the upper limit
        If Not LimitVertical Then
            'Calculate pitch of the limit segment for each index
            LimitYChangePerIndex = (Limit.YStop - Limit.YStart) / (IndexStop - IndexStart)

            'Calculate the y-axis value of the limit segment for the start index
            LimitY = Limit.YStart
            ' Start can lie past IndexStart because of rounding or clamping, so the limit is moved
            ' along its slope. With IndexStart 2.5, Start 3 and 4 per index, this gives YStart +
            ' 2.
            LimitY = LimitY + (Start - IndexStart) * LimitYChangePerIndex
        End If

        'Search for the peak of the values compared to the limit (Attention signs are different for upper/lower limit)
        If IsUpperLimit Then
            If LimitVertical Then
                'All values compare to the same limit. Simply search for the maximum value
                Dim MaximumTrace As Single = Single.MinValue
                For n As Integer = Start To Stop_Renamed
                    If Vector(n) > MaximumTrace Then
                        MinimumDistanceIdx = n
                        MaximumTrace = Vector(n)
                    End If
                Next
                'The Distance is negative if the value is above the limit. The sign shows a violation
                distance = Limit.YStart - MaximumTrace
            Else
                'The height of the limit has to be calculated for each x position
                For n As Integer = Start To Stop_Renamed
                    'Calculate the current, distance to the limit for one point
                    currentDistance = CSng(LimitY - Vector(n))
                    'keep track of the minimum distance
                    If currentDistance < distance Then
                        MinimumDistanceIdx = n
                        distance = currentDistance
                    End If
                    ' Advanced on every sample, not only on a new minimum, so LimitY stays aligned
                    ' with n.
                    LimitY = LimitY + LimitYChangePerIndex
                Next
            End If


        End If
        If Not IsUpperLimit Then
            If LimitVertical Then
                'All values compare to the same limit. Simply search for the minimum value
                Dim MinimumTrace As Single = Single.MaxValue
                For n As Integer = Start To Stop_Renamed
                    If Vector(n) < MinimumTrace Then
                        MinimumDistanceIdx = n
                        MinimumTrace = Vector(n)
                    End If
                Next
                'The Distance is negative if the value is below the limit. The sign shows a violation
                distance = MinimumTrace - Limit.YStart
            Else
                'The height of the limit has to be calculated for each x position
                For n As Integer = Start To Stop_Renamed
                    'Calculate the current, distance to the limit for one point
                    currentDistance = CSng(Vector(n) - LimitY)
                    'keep track of the minimum distance
                    If currentDistance < distance Then
                        MinimumDistanceIdx = n
                        distance = currentDistance
                    End If
                    LimitY = LimitY + LimitYChangePerIndex
                Next
            End If

        End If

        'sanity-checking
        If ValidPeakValue(distance) Then
            Return distance
        Else
            Return Single.NaN
        End If
    End Function

    ''' <summary>
    ''' Rejects infinities, NaN and the MaxValue/MinValue markers used as start values of the
    ''' search.
    ''' </summary>
    Private Function ValidPeakValue(ByVal Value As Single) As Boolean
        If Single.IsInfinity(Value) Then Return False
        If Single.IsNaN(Value) Then Return False
        If Value = Single.MaxValue Then Return False
        If Value = Single.MinValue Then Return False
        Return True
    End Function

End Module
End Namespace
