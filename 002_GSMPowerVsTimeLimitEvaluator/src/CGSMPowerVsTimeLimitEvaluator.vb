' Checks a power-versus-time measurement against limit lines: the maximum trace is compared with
' upper limit segments and the minimum trace with lower (floor) segments, and the results are
' rolled up into per-slot, upper and lower pass flags. Calculate hands everything to DSPRun, which
' first fills the outputs with passed defaults, then splits the segments by type, has
' EvaluateLimits store each segment's minimum distance and its position from the DistanceToLimit
' routine, and finally judges each segment with LimitPassed. A MinDeltaPos of -1, held in the
' LimitSkipped field, marks a segment as not checked, and LimitPassed and SlotSummary both ignore
' such segments. SlotSummary reads an already evaluated segment array and condenses one slot into
' a pass flag and its closest approach to a limit.
Option Explicit On

Imports VelreFen
Imports VelreFen.GSMPlusPlusTypes.GSMStructure
Imports VelreFen.GSMPlusPlusTypes.GSMEnum
Imports System.Runtime.InteropServices

''' <summary>
''' Contract for the evaluation: the traces are sampled at xStart plus index times xStep, and the
''' outputs return the evaluated segments together with per-slot and per-direction pass flags.
''' </summary>
Public Interface IGSMPowerVsTimeLimitEvaluator
    Sub Calculate(<[In]()> ByVal MaximumTrace() As Single, _
                  <[In]()> ByVal MinimumTrace() As Single, _
                  <[In]()> ByVal xStart As Single, _
                  <[In]()> ByVal xStep As Single, _
                  <[In]()> ByVal LimitSegments() As SLimitSegment, _
                  <Out()> ByRef SlotPowersLimitCheckPasseds() As Boolean, _
                  <Out()> ByRef LimitSegmentsOut() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                  <Out()> ByRef UpperLimitCheckPassed As Boolean, _
                  <Out()> ByRef LowerLimitCheckPassed As Boolean)
End Interface

Public Class CGSMPowerVsTimeLimitEvaluator
    Implements IGSMPowerVsTimeLimitEvaluator

    ''' <summary>
    ''' Value stored in MinDeltaPos to mark a segment that was not checked; LimitPassed treats such
    ''' a segment as passed whatever its MinDelta is.
    ''' </summary>
    Private LimitSkipped As Integer = -1

    '#############################################################################
    'PvTResult Object
    '#############################################################################

    Public Structure sPvTSlotSummary
        ''' <summary>
        ''' True unless some checked segment of the slot failed LimitPassed.
        ''' </summary>
        Dim Passed As Boolean
        ''' <summary>
        ''' Smallest MinDelta among the slot's checked segments, or NaN when none of them was
        ''' checked.
        ''' </summary>
        Dim MinimumLimitDistance As Double
        ''' <summary>
        ''' MinDeltaPos of the segment that gave MinimumLimitDistance, or NaN when none was checked.
        ''' </summary>
        Dim MinimumLimitPos As Double
    End Structure

    '#############################################################################
    'IGSMPowerVsTimeLimitEvaluator Calculation
    '#############################################################################

    Public Sub Calculate(<[In]()> ByVal MaximumTrace() As Single, _
                         <[In]()> ByVal MinimumTrace() As Single, _
                         <[In]()> ByVal xStart As Single, _
                         <[In]()> ByVal xStep As Single, _
                         <[In]()> ByVal LimitSegments() As SLimitSegment, _
                         <Out()> ByRef SlotPowersLimitCheckPasseds() As Boolean, _
                         <Out()> ByRef LimitSegmentsOut() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                         <Out()> ByRef UpperLimitCheckPassed As Boolean, _
                         <Out()> ByRef LowerLimitCheckPassed As Boolean) Implements IGSMPowerVsTimeLimitEvaluator.Calculate

        ' All the work is done in DSPRun; this method only exposes it through the interface.
        DSPRun(MaximumTrace, MinimumTrace, xStart, xStep, LimitSegments, SlotPowersLimitCheckPasseds, LimitSegmentsOut, UpperLimitCheckPassed, LowerLimitCheckPassed)

    End Sub

    '#############################################################################
    'PvTResult Properties and Methods
    '#############################################################################

    Function SlotSummary(ByRef LimitSegments() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                         ByVal SlotIdx As Integer) As sPvTSlotSummary

        ' Example: slot 1 with checked segments MinDelta 2.0 at position 40 and -0.3 at position
        ' 55 gives Passed False, distance -0.3 and position 55; segments of other slots and
        ' segments with MinDeltaPos -1 are not looked at.
        With SlotSummary

            .Passed = True
            ' Starts at the largest Double so that the first checked segment with a smaller
            ' MinDelta replaces it.
            .MinimumLimitDistance = Double.MaxValue
            .MinimumLimitPos = Double.NaN

            For Each LimitSegment As SLimitSegment In LimitSegments
                If LimitSegment.SlotIndex = SlotIdx Then
                    If Not LimitSegment.MinDeltaPos = LimitSkipped Then
                        If Not LimitPassed(LimitSegment.MinDelta, LimitSegment.MinDeltaPos) Then
                            .Passed = False
                        End If
                        If LimitSegment.MinDelta < .MinimumLimitDistance Then
                            .MinimumLimitDistance = LimitSegment.MinDelta
                            .MinimumLimitPos = LimitSegment.MinDeltaPos
                        End If
                    End If
                End If
            Next

            ' Still being MaxValue means no segment of this slot was checked, which is reported as
            ' NaN rather than as a huge distance.
            If .MinimumLimitDistance = Double.MaxValue Then
                .MinimumLimitDistance = Double.NaN
            End If

        End With

    End Function

#Region "Calculation"

    Private Sub DSPRun(ByVal MaximumTrace() As Single, _
                       ByVal MinimumTrace() As Single, _
                       ByVal xStart As Single, _
                       ByVal xStep As Single, _
                       ByRef LimitSegmentsIn() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                       ByRef SlotPowersLimitCheckPasseds() As Boolean, _
                       ByRef LimitSegmentsOut() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                       ByRef UpperLimitCheckPassed As Boolean, _
                       ByRef LowerLimitCheckPassed As Boolean)

        Dim LimitSegments As New List(Of GSMPlusPlusTypes.GSMStructure.SLimitSegment)
        Dim UpperLimitSegments() As GSMPlusPlusTypes.GSMStructure.SLimitSegment = Nothing
        Dim LowerLimitSegments() As GSMPlusPlusTypes.GSMStructure.SLimitSegment = Nothing

        ' Outputs get passed defaults first, so the early exits below return the input segments
        ' unchanged and every flag True.
        DSPInvalidateResults(LimitSegmentsIn, SlotPowersLimitCheckPasseds, LimitSegmentsOut, UpperLimitCheckPassed, LowerLimitCheckPassed)

        'Check Parameters
        If IsNothing(MaximumTrace) And IsNothing(MinimumTrace) Then
            Exit Sub
        End If
        'We have either a MinimumTrace or a MaximumTrace
        If xStep = 0F Then
            ' A zero step would put every sample at xStart, so nothing is evaluated.
            Exit Sub
        End If
        '2 Traces with a xStep of 0 make no sense

        'Filter the whole Limits Array into 2 arrays: One containing the UpperLimit elements and one containing the LowerLimit elements
        FilterLimits(LimitSegmentsIn, eLimitLineType.eLimitLine, UpperLimitSegments)
        ' Segments of any other type are dropped here and do not appear in LimitSegmentsOut.
        FilterLimits(LimitSegmentsIn, eLimitLineType.eLimitFloor, LowerLimitSegments)

        'Each SLimitSegment will be populated with the minimum distance from a limit-segment
        'to the oscilloscopic trace.

        EvaluateLimits(MaximumTrace, xStart, xStep, True, False, UpperLimitSegments)
        ' The maximum trace is tested only against upper lines and the minimum trace only against
        ' floors; a trace that is Nothing leaves its segments as they were filtered.
        EvaluateLimits(MinimumTrace, xStart, xStep, False, True, LowerLimitSegments)

        'Concatenate the UpperLimit and LowerLimit results
        LimitSegments.AddRange(UpperLimitSegments)
        ' The output order is all upper segments followed by all lower ones, not the input order.
        LimitSegments.AddRange(LowerLimitSegments)
        'Copy the result
        LimitSegmentsOut = LimitSegments.ToArray()

        'Convert the minimum distances of each limit-segment into pass/exceeding amount of power limit check
        'Populate a summary flag for pass/fail of upper or lower limit
        'Populate array containing slot by slot summary flag
        ReDim SlotPowersLimitCheckPasseds(LastSlotIdx(LimitSegmentsOut))
        ' The slot array is rebuilt from the concatenated list, so its length is the highest
        ' remaining SlotIndex plus one; for example indices 0, 2 and 5 give six entries, with
        ' slots 1, 3 and 4 staying True.
        For iCnt As Integer = 0 To SlotPowersLimitCheckPasseds.GetUpperBound(0)
            SlotPowersLimitCheckPasseds(iCnt) = True
        Next
        LowerLimitCheckPassed = True
        UpperLimitCheckPassed = True
        For Each LimitSegment As SLimitSegment In LimitSegmentsOut
            'Calculate summary result
            If Not LimitPassed(LimitSegment.MinDelta, LimitSegment.MinDeltaPos) Then
                'A limit was exceeded
                SlotPowersLimitCheckPasseds(LimitSegment.SlotIndex) = False
                ' Only floors count toward the lower flag; every other kept segment is an upper
                ' line.
                If LimitSegment.Type = eLimitLineType.eLimitFloor Then
                    LowerLimitCheckPassed = False
                Else
                    UpperLimitCheckPassed = False
                End If
            End If
        Next
    End Sub

    Private Sub DSPInvalidateResults(ByRef LimitSegmentsIn() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                                     ByRef SlotPowersLimitCheckPasseds() As Boolean, _
                                     ByRef LimitSegmentsOut() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                                     ByRef UpperLimitCheckPassed As Boolean, _
                                     ByRef LowerLimitCheckPassed As Boolean)

        Dim iCnt As Integer
        ' Local Boolean that shadows the Integer field of the same name; here it only supplies the
        ' default True.
        Dim LimitSkipped As Boolean = True

        'Since limit check calculation only invalidates states based on violated limits and checked limit ranges (limit checking off are skipped),
        'default states (passed) will be assigned here to the parameters reserved for result output

        'Limit Lines
        LimitSegmentsOut = LimitSegmentsIn
        ' Sized from the input segments; when there are none, LastSlotIdx gives -1 and the array
        ' has zero length.
        ReDim SlotPowersLimitCheckPasseds(LastSlotIdx(LimitSegmentsOut))
        For iCnt = 0 To SlotPowersLimitCheckPasseds.GetUpperBound(0)
            SlotPowersLimitCheckPasseds(iCnt) = LimitSkipped
        Next
        UpperLimitCheckPassed = LimitSkipped
        LowerLimitCheckPassed = LimitSkipped

    End Sub

    ''' <summary>
    ''' Returns the highest SlotIndex in the array, or -1 when it is Nothing or empty, so that ReDim
    ''' with the result yields one entry per slot up to that index, or an empty array.
    ''' </summary>
    Private Function LastSlotIdx(ByRef SegmentList() As GSMPlusPlusTypes.GSMStructure.SLimitSegment) As Integer
        Dim iCnt As Integer

        If IsNothing(SegmentList) Then
            Return -1

        ElseIf SegmentList.Length = 0 Then
            Return -1
        Else
            LastSlotIdx = SegmentList(0).SlotIndex
            For iCnt = 1 To SegmentList.GetUpperBound(0)
                If SegmentList(iCnt).SlotIndex > LastSlotIdx Then
                    LastSlotIdx = SegmentList(iCnt).SlotIndex
                End If
            Next iCnt
            Return LastSlotIdx
        End If

    End Function

    '#############################################################################
    'FilterLimits
    '#############################################################################

    Private Sub FilterLimits(ByRef CompleteList() As GSMPlusPlusTypes.GSMStructure.SLimitSegment, _
                             ByVal LimitsToUse As eLimitLineType, _
                             ByRef FilteredList() As SLimitSegment)

        Dim IntContainer As New List(Of SLimitSegment)
        Dim Idx As Integer

        'Copy all limits of the type LimitsToUse in IntContainer
        For Idx = 0 To CompleteList.GetUpperBound(0)
            ' Only an exact type match is kept, and the input order is preserved.
            If CompleteList(Idx).Type = LimitsToUse Then
                IntContainer.Add(CompleteList(Idx))
            End If
        Next Idx

        'Convert the list into an array
        FilteredList = IntContainer.ToArray

    End Sub

    ''' <summary>
    ''' Resets a screen result to all passed and sizes its SlotPower array to eight entries, indices
    ''' 0 through 7.
    ''' </summary>
    Private Sub InitScrnPowerVsTimeList(ByRef ScrnPowerVsTimeList As SScrnPowerVsTimeList)

        ScrnPowerVsTimeList.LimitCheckPassed = True
        ScrnPowerVsTimeList.LimitCheckPassedLower = True
        ScrnPowerVsTimeList.LimitCheckPassedUpper = True
        ReDim ScrnPowerVsTimeList.SlotPower(7)
        For iCnt As Integer = 0 To 7
            ScrnPowerVsTimeList.SlotPower(iCnt).LimitCheckPassed = True
        Next iCnt

    End Sub

    Private Sub EvaluateLimits(ByRef Trace() As Single, _
                               ByVal xStart As Single, _
                               ByVal xStep As Single, _
                               ByVal CheckUpperLimit As Boolean, _
                               ByVal CheckLowerLimit As Boolean, _
                               ByRef LimitSegments() As SLimitSegment)

        ' Without a trace the segments keep the MinDelta and MinDeltaPos they arrived with.
        If IsNothing(Trace) Then
            Exit Sub
        End If

        Dim tmpLimitDelta As BELLERIX.Math.LimitChecking.sLimitSegment
        Dim Idx As Integer
        Dim DeltaPos As Integer

        For Idx = 0 To LimitSegments.GetUpperBound(0)
            ' DeltaPos is reset to the skipped marker for each segment, so a value from the
            ' previous segment cannot carry over if DistanceToLimit leaves it untouched.
            DeltaPos = LimitSkipped
            ' The segment is converted to the math library's own segment type; CheckUpperLimit,
            ' True for the maximum trace and False for the minimum trace, is passed on to
            ' DistanceToLimit, whose result is stored as MinDelta and whose position is stored as
            ' MinDeltaPos.
            tmpLimitDelta = New BELLERIX.Math.LimitChecking.sLimitSegment(LimitSegments(Idx).XStart, LimitSegments(Idx).XStop, LimitSegments(Idx).YStart, LimitSegments(Idx).YStop)
            'XStart and XStop are time values referring to this trace
            'Each of the limit segments will be filled with the exceeding values of this trace with respect to the current limit line
            LimitSegments(Idx).MinDelta = BELLERIX.Math.LimitChecking.DistanceToLimit(Trace, xStart, xStep, tmpLimitDelta, CheckUpperLimit, DeltaPos)
            LimitSegments(Idx).MinDeltaPos = DeltaPos
        Next Idx

    End Sub

    Private Function LimitPassed(ByVal Delta As Double, ByVal DeltaPos As Integer) As Boolean

        ' A distance of zero or less counts as exceeded unless the position is the skipped marker;
        ' for example Delta -0.5 at position 12 fails, Delta 0 at 12 fails, Delta -3 at -1 passes,
        ' and any positive Delta passes.
        If Delta <= 0F And Not (DeltaPos = LimitSkipped) Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

End Class
