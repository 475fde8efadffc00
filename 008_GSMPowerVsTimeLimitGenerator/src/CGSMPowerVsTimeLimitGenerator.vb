' Builds power-versus-time limit masks for a frame of burst slots and returns them both as
' per-slot segments and as upper and lower limit lines. The interface Calculate hands its inputs
' to DSPRun, which stores band, device, measured slot and frame start in Config, rebuilds Slots
' from the frame configuration, and sets each slot's measured power and optional start time before
' running the parameterless Calculate. That routine first places each slot's useful part in time
' and picks a template from burst type and modulation. It then builds relative segments and shifts
' them by measured power and frame start. Finally it glues guard regions between neighbouring
' slots and sets their levels from the neighbours' useful parts. Slots is the shared state that
' every step reads and writes, so the steps must run in this order.
Imports System.Math
Imports System.Runtime.InteropServices
Imports VelreFen.GSMPlusPlusTypes

Partial Public Class CGSMPowerVsTimeLimitGenerator
    Implements IGSMPowerVsTimeLimitGenerator

    ''' <summary>
    ''' Supplies link direction, PCL conversion and per-burst-type timing (slot duration, midamble
    ''' offset, useful part length). All slot timing and several limit choices depend on it.
    ''' </summary>
    Private GSMService As New GSMMethods.CGSMMethods()
    ''' <summary>
    ''' Run parameters written by DSPRun and the FrameConfiguration setter and read during
    ''' Calculate. MeasureSlot must index a valid slot whenever an Off template or slot timing is
    ''' computed.
    ''' </summary>
    Private Config As sConfig
    ''' <summary>
    ''' One entry per timeslot, in frame order; neighbours are found with LeftSlot/RightSlot, which
    ''' wrap around the ends. ReDim to -1 keeps it a zero-length array rather than Nothing, so
    ''' Length and GetUpperBound stay usable.
    ''' </summary>
    Private Slots() As sSlot

    ''' <summary>
    ''' Short aliases used by cLineBuilder when deciding how to open, break and close a trace.
    ''' </summary>
    Private Const Upp As GSMEnum.ELimitLineType = GSMEnum.ELimitLineType.Upper
    Private Const Low As GSMEnum.ELimitLineType = GSMEnum.ELimitLineType.Lower

    ''' <summary>
    ''' Starts with an empty, non-Nothing slot array, so SlotCount returns 0 before any slot is
    ''' added.
    ''' </summary>
    Public Sub New()
        ClearAllSlots()
    End Sub

    ''' <summary>
    ''' Recomputed from Config.DeviceType on every read, so it follows whatever device DSPRun last
    ''' stored. Off masks, the 6 dB and 30 dB levels and the B_4 choice all branch on it.
    ''' </summary>
    Private ReadOnly Property LinkDirection() As GSMEnum.ELinkDirection
        Get
            LinkDirection = GSMService.GetLinkDirection(Config.DeviceType)
        End Get
    End Property

    Public ReadOnly Property SlotCount() As Integer
        Get
            SlotCount = Slots.Length
        End Get
    End Property

    ''' <summary>
    ''' Discards all per-slot state, including measured powers, manual start times and computed
    ''' limits; GetUpperBound is -1 afterwards.
    ''' </summary>
    Public Sub ClearAllSlots()
        ReDim Slots(-1)
    End Sub

    ''' <summary>
    ''' Grows the array by exactly one: with 3 slots, ReDim Preserve Slots(3) yields indices 0..3.
    ''' The new entry keeps structure defaults (BurstStateEx Active, MeasuredPower 0,
    ''' ManualSlotStart 0) until SetSlotLevel and SetSlotStartTime are called. A ManualSlotStart of
    ''' 0 is not NaN, so it counts as a manual start.
    ''' </summary>
    Public Sub AddSlot(ByVal Slot As GSMStructure.SBurstParameters)
        ReDim Preserve Slots(Slots.Length)
        Slots(Slots.GetUpperBound(0)).Config = Slot
    End Sub

    ''' <summary>
    ''' Appends in order after the existing slots: with 2 slots and 3 to add, i1 is 2, the array
    ''' becomes indices 0..4 and entries 2..4 are filled. An empty input leaves the size unchanged;
    ''' a Nothing input throws on Length.
    ''' </summary>
    Public Sub AddSlots(ByVal SlotsToAdd() As GSMStructure.SBurstParameters)
        Dim i1 As Integer = Slots.GetUpperBound(0) + 1
        ReDim Preserve Slots(Slots.Length + SlotsToAdd.Length - 1)
        For iIDX As Integer = 0 To SlotsToAdd.GetUpperBound(0)
            Slots(i1 + iIDX).Config = SlotsToAdd(iIDX)
        Next
    End Sub

    ''' <summary>
    ''' Setting the frame configuration also reloads the slots from it, so slots added afterwards
    ''' are appended after the frame's own slots.
    ''' </summary>
    Public Property FrameConfiguration() As GSMStructure.SFrameConfiguration
        Get
            FrameConfiguration = Config.FrameConfig
        End Get
        Set(ByVal Value As GSMStructure.SFrameConfiguration)
            Config.FrameConfig = Value
            LoadAlteredFrameConfig()
        End Set
    End Property

    ''' <summary>
    ''' Resizes Slots to the frame's slot count while preserving existing entries, then overwrites
    ''' only their Config. Measured powers and timing of kept slots survive, and surplus slots are
    ''' cut off. When FrameConfig.Slots is Nothing, Slots is left as it was.
    ''' </summary>
    Private Sub LoadAlteredFrameConfig()
        If Not IsNothing(Config.FrameConfig.Slots) Then
            ReDim Preserve Slots(Config.FrameConfig.Slots.GetUpperBound(0))
            For iIDX As Integer = 0 To Config.FrameConfig.Slots.GetUpperBound(0)
                Slots(iIDX).Config = Config.FrameConfig.Slots(iIDX)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns False without changing anything for an index outside 0..SlotCount-1. MeasuredPower
    ''' is cleared to NaN first so that an out-of-scope slot never keeps a stale power. OutOfScope
    ''' later makes GetLimits return Nothing for that slot.
    ''' </summary>
    Public Function SetSlotLevel(ByVal Slot As Integer, ByVal CarrierPower As Single) As Boolean
        ' Slot [0 ... SlotCount - 1]
        ' if CarrierPower = Single.NaN then mark slot with burst state active as out of scope.

        If Slot < 0 Or Slot > Slots.GetUpperBound(0) Then Return False

        Slots(Slot).MeasuredPower = Single.NaN

        ' Double.IsNaN receives the widened Single. Any slot given NaN becomes OutOfScope
        ' regardless of Config.BurstState, and its MeasuredPower stays NaN; otherwise BurstStateEx
        ' mirrors Config.BurstState.
        If Double.IsNaN(CarrierPower) Then
            Slots(Slot).BurstStateEx = eBurstStateEx.OutOfScope
            Return True
        End If

        Slots(Slot).MeasuredPower = CarrierPower
        If Not Slots(Slot).Config.BurstState Then
            Slots(Slot).BurstStateEx = eBurstStateEx.Off
        Else
            Slots(Slot).BurstStateEx = eBurstStateEx.Active
        End If

        Return True
    End Function

    ''' <summary>
    ''' A finite value is used as the slot start in the same time base as AbsoluteSlotStart, where
    ''' the measured slot starts at 0, before the frame-start shift. NaN means automatic timing,
    ''' which SetTemplateTiming fills in.
    ''' </summary>
    Public Function SetSlotStartTime(ByVal Slot As Integer, ByVal Timing As Single) As Boolean
        ' Slot [0 ... SlotCount - 1]
        ' Timing in secs., if not a Single.NaN, overrides automatic timing.

        If Slot < 0 Or Slot > Slots.GetUpperBound(0) Then Return False
        ' Reset first so that a previous manual start does not survive a call with NaN.
        Slots(Slot).Template.ManualSlotStart = Double.NaN
        If Not Single.IsNaN(Timing) Then
            Slots(Slot).Template.ManualSlotStart = Timing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Concatenates the per-slot segment arrays in slot order. Out-of-scope slots (Limits Nothing)
    ''' contribute nothing, and an empty Slots gives an empty array. Each segment carries its
    ''' SlotIndex from GetLimits, so callers can tell the slots apart.
    ''' </summary>
    Public ReadOnly Property GetAllLimits() As GSMStructure.SLimitSegment()
        Get
            Dim L As New List(Of GSMStructure.SLimitSegment)
            For Each slot As sSlot In Slots
                If Not IsNothing(slot.Limits) Then
                    L.AddRange(slot.Limits)
                End If
            Next
            Return L.ToArray
        End Get
    End Property

#Region "DSP Method (required)"

    ''' <summary>
    ''' Runs one full mask computation. SlotStartTimes is read at every index of SlotPowers and must
    ''' be at least as long. Indices beyond the frame's slot count are ignored because SetSlotLevel
    ''' and SetSlotStartTime return False for them.
    ''' </summary>
    Private Sub DSPRun( _
        ByRef FrameConfiguration As GSMStructure.SFrameConfiguration, _
        ByRef FrequencyBand As GSMEnum.EFrequencyBand, _
        ByRef DeviceType As GSMEnum.EDeviceType, _
        ByRef MeasureSlot As Integer, _
        ByRef TimeAtFrameStart As Single, _
        ByRef SlotPowers() As Single, _
        ByRef SlotStartTimes() As Single, _
        ByRef UpperLimitLine As GSMStructure.SLimitLine, _
        ByRef LowerLimitLine As GSMStructure.SLimitLine, _
        ByRef LimitSegments() As GSMStructure.SLimitSegment)

        '*************************************************************************
        'DSP PART
        'Generates Limit Line and Limit Segments for a measurement of GSMEnum.EfeMeasurementMode.PowerVsTime
        '*************************************************************************

        DSPInvalidateResults(UpperLimitLine, LowerLimitLine, LimitSegments)
        ' Outputs were already emptied, so a Nothing SlotPowers returns empty, non-Nothing arrays.
        If IsNothing(SlotPowers) Then Exit Sub

        ' Config must be filled before Calculate: template choice, 6 dB and 30 dB levels, off
        ' masks and slot timing all read these fields.
        Config.FrequencyBand = FrequencyBand
        Config.DeviceType = DeviceType
        Config.MeasureSlot = MeasureSlot
        Config.TimeAtFrameStart = TimeAtFrameStart

        With Me
            ' Clearing and then setting FrameConfiguration rebuilds Slots from the frame alone, so
            ' no power, timing or limits from an earlier run carry over.
            .ClearAllSlots()
            .FrameConfiguration = FrameConfiguration
            For iIdx As Integer = 0 To SlotPowers.GetUpperBound(0)
                ' Frame slots without an entry in SlotPowers keep the defaults of a fresh slot
                ' (Active, power 0, manual start 0).
                .SetSlotLevel(iIdx, SlotPowers(iIdx))
                .SetSlotStartTime(iIdx, SlotStartTimes(iIdx))
            Next
        End With
        With Me
            ' Calculate must finish before GetAllLimits, since it fills and post-processes every
            ' slot's Limits.
            .Calculate()
            LimitSegments = .GetAllLimits
        End With

        ' Both lines are built from the final Slots after gluing and guard adjustment, so they
        ' come from the same data as LimitSegments.
        GenLimitLines(UpperLimitLine, LowerLimitLine)
    End Sub

    ''' <summary>
    ''' Passes the same Slots to ContTrace once per line type: the upper result goes into
    ''' UpperLimitLine and the lower into LowerLimitLine.
    ''' </summary>
    Private Sub GenLimitLines(ByRef UpperLimitLine As GSMStructure.SLimitLine, ByRef LowerLimitLine As GSMStructure.SLimitLine)
        With Me
            ContTrace(.Slots, GSMEnum.ELimitLineType.Upper, UpperLimitLine)
            ContTrace(.Slots, GSMEnum.ELimitLineType.Lower, LowerLimitLine)
        End With
    End Sub

    ''' <summary>
    ''' Empties every output with zero-length arrays rather than Nothing, so callers can read Length
    ''' even after an early exit.
    ''' </summary>
    Private Sub DSPInvalidateResults(ByRef UpperLimitLine As GSMStructure.SLimitLine, ByRef LowerLimitLine As GSMStructure.SLimitLine, ByRef LimitSegments() As GSMStructure.SLimitSegment)
        ReDim UpperLimitLine.xValues(-1)
        ReDim UpperLimitLine.yValues(-1)
        ReDim LowerLimitLine.xValues(-1)
        ReDim LowerLimitLine.yValues(-1)
        ReDim LimitSegments(-1)
    End Sub

#End Region

    ''' <summary>
    ''' Runs the passes in a fixed order, and each pass needs the previous one complete for all
    ''' slots. Timing comes first (UsefulStart/UsefulEnd feed the Create_ routines), then limits per
    ''' slot with sorting, then slot bounds from those limits. GlueGuards follows, reading the
    ''' bounds of both neighbours, and AdjustGuards comes last, reading the useful-part levels of
    ''' both neighbours. Merging the passes into one slot loop would make a slot read a neighbour
    ''' not yet computed.
    ''' </summary>
    Public Sub Calculate()

        For iSlotIdx As Integer = 0 To SlotCount - 1
            ' T0 is 0 here, so the timeline has the measured slot at 0; TimeAtFrameStart is added
            ' only later by AdjustMaskXDirection.
            SetTemplateTiming(iSlotIdx, 0, Config.FrameConfig.EqualTimeslotLength)
        Next

        For iSlotIdx As Integer = 0 To SlotCount - 1
            Slots(iSlotIdx).Limits = GetLimits(iSlotIdx)
            ' Sorting by XStart, then XStop, puts the Guard1 segment, whose XStart is minus
            ' infinity, first. Out-of-scope slots hold Nothing and are skipped.
            If Not IsNothing(Slots(iSlotIdx).Limits) Then Array.Sort(Slots(iSlotIdx).Limits, AddressOf LimitLineSorter)
        Next

        For iSlotIdx As Integer = 0 To SlotCount - 1
            CalculateSlotBounds(iSlotIdx)
        Next

        ' Must follow CalculateSlotBounds for every slot, since the glue points are midpoints
        ' between one slot's LastTime and the next slot's FirstTime.
        GlueGuards()

        ' Only slots with Limits are adjusted. AdjustGuards overwrites the placeholder CalcLater
        ' level of each guard with a level taken from neighbouring useful parts.
        For iSlotIdx As Integer = 0 To Slots.GetUpperBound(0)
            If Not IsNothing(Slots(iSlotIdx).Limits) Then
                AdjustGuards(Slots, iSlotIdx)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Orders by XStart, then by XStop for equal starts, and returns 0 only when both match.
    ''' Infinities compare like any Single, so minus infinity sorts first.
    ''' </summary>
    Private Function LimitLineSorter(ByVal X As GSMStructure.SLimitSegment, ByVal Y As GSMStructure.SLimitSegment) As Integer
        If X.XStart <> Y.XStart Then
            If X.XStart > Y.XStart Then
                Return 1
            ElseIf X.XStart < Y.XStart Then
                Return -1
            Else
                Return 0
            End If
        Else
            If X.XStop > Y.XStop Then
                Return 1
            ElseIf X.XStop < Y.XStop Then
                Return -1
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Closes the time gaps between adjacent slot masks. Each slot gets a window [fStart, fStop]
    ''' whose edges are midpoints to the neighbouring slots, or the slot's own FirstTime/LastTime at
    ''' the frame ends, with no wrap-around here, unlike LeftSlot/RightSlot. Four passes then fill
    ''' infinite ends with the window edges and drop segments lying wholly outside the window or
    ''' reversed. They then clip the rest to the window and drop zero-length pieces.
    ''' </summary>
    Private Sub GlueGuards()
        ' remove disconnects due adjacent templates

        For iSlotIdx As Integer = 0 To Slots.GetUpperBound(0)
            Dim fStart As Single = Single.NaN, fStop As Single = Single.NaN
            If iSlotIdx < Slots.GetUpperBound(0) Then
                ' Example: a LastTime of 100 µs and a next-slot FirstTime of 110 µs give fStop 105
                ' µs. The next slot computes the same value as its fStart, so both masks meet at
                ' 105 µs without overlap.
                fStop = (Slots(iSlotIdx).Template.LastTime + Slots(iSlotIdx + 1).Template.FirstTime) / 2
            Else
                fStop = Slots(iSlotIdx).Template.LastTime
            End If

            If iSlotIdx > 0 Then
                fStart = (Slots(iSlotIdx - 1).Template.LastTime + Slots(iSlotIdx).Template.FirstTime) / 2
            Else
                fStart = Slots(iSlotIdx).Template.FirstTime
            End If

            If IsNothing(Slots(iSlotIdx).Limits) Then
                'just for clarity
            Else

                Dim NewLimits As New List(Of GSMStructure.SLimitSegment)
                For iLimitIdx As Integer = 0 To Slots(iSlotIdx).Limits.GetUpperBound(0)
                    ' Only guards and the Off mask carry infinite ends. After this pass a Guard1
                    ' spans from the window edge to its finite end, and an Off mask spans the
                    ' whole window.
                    If Single.IsNegativeInfinity(Slots(iSlotIdx).Limits(iLimitIdx).XStart) Then
                        Slots(iSlotIdx).Limits(iLimitIdx).XStart = fStart
                    End If
                    If Single.IsPositiveInfinity(Slots(iSlotIdx).Limits(iLimitIdx).XStop) Then
                        Slots(iSlotIdx).Limits(iLimitIdx).XStop = fStop
                    End If
                    NewLimits.Add(Slots(iSlotIdx).Limits(iLimitIdx))
                Next
                Slots(iSlotIdx).Limits = NewLimits.ToArray

            End If

            If IsNothing(Slots(iSlotIdx).Limits) Then
                'just for clarity
            Else

                Dim NewLimits As New List(Of GSMStructure.SLimitSegment)
                For iLimitIdx As Integer = 0 To Slots(iSlotIdx).Limits.GetUpperBound(0)
                    Dim bJudgement As Boolean = True
                    With Slots(iSlotIdx)
                        ' A segment is dropped when both ends lie left of fStart, both lie right
                        ' of fStop, or it runs backwards. A guard whose finite end lies beyond the
                        ' window edge became reversed in the first pass and is removed here.
                        ' Example with a window of 105..200 µs: a segment at 210..220 µs is
                        ' removed, while one at 190..210 µs is kept for clipping.
                        If .Limits(iLimitIdx).XStart < fStart And .Limits(iLimitIdx).XStop < fStart Then bJudgement = False
                        If .Limits(iLimitIdx).XStart > fStop And .Limits(iLimitIdx).XStop > fStop Then bJudgement = False
                        If .Limits(iLimitIdx).XStart > .Limits(iLimitIdx).XStop Then bJudgement = False
                    End With
                    If bJudgement Then NewLimits.Add(Slots(iSlotIdx).Limits(iLimitIdx))
                Next
                Slots(iSlotIdx).Limits = NewLimits.ToArray

            End If

            If IsNothing(Slots(iSlotIdx).Limits) Then
                'just for clarity
            Else

                Dim NewLimits As New List(Of GSMStructure.SLimitSegment)

                For iLimitIdx As Integer = 0 To Slots(iSlotIdx).Limits.GetUpperBound(0)
                    With Slots(iSlotIdx)
                        ' Clipping changes only X and keeps YStart/YStop, so a sloped segment
                        ' keeps its end levels while its span shrinks.
                        If .Limits(iLimitIdx).XStart < fStart Then .Limits(iLimitIdx).XStart = fStart
                        If .Limits(iLimitIdx).XStop > fStop Then .Limits(iLimitIdx).XStop = fStop
                        NewLimits.Add(Slots(iSlotIdx).Limits(iLimitIdx))
                    End With
                Next

                Slots(iSlotIdx).Limits = NewLimits.ToArray

            End If

            If IsNothing(Slots(iSlotIdx).Limits) Then
                'just for clarity
            Else

                Dim NewLimits As New List(Of GSMStructure.SLimitSegment)

                For iLimitIdx As Integer = 0 To Slots(iSlotIdx).Limits.GetUpperBound(0)
                    With Slots(iSlotIdx)
                        ' Segments clipped down to a single instant, such as a guard whose window
                        ' edge equals its finite end, are removed so that no zero-width pieces
                        ' reach the output.
                        If Not .Limits(iLimitIdx).XStart = .Limits(iLimitIdx).XStop Then
                            NewLimits.Add(Slots(iSlotIdx).Limits(iLimitIdx))
                        End If
                    End With
                Next
                Slots(iSlotIdx).Limits = NewLimits.ToArray

            End If

        Next

    End Sub

    ''' <summary>
    ''' Takes the earliest finite XStart and the latest finite XStop of the slot's segments as
    ''' its FirstTime/LastTime. Infinite ends (guards, the Off mask) are skipped. A slot with
    ''' only such segments, or with Limits Nothing (out of scope), falls back to its useful
    ''' part, shifted by the frame start like the segments.
    ''' </summary>
    Private Sub CalculateSlotBounds(ByVal SlotIdx As Integer)
        ' Starts from the opposite infinities so that any finite end replaces them; an unchanged
        ' value signals that no finite end was found.
        Dim fX1 As Single = Single.PositiveInfinity
        Dim fX2 As Single = Single.NegativeInfinity
        If Not IsNothing(Slots(SlotIdx).Limits) Then
            ' Example for a B_1 slot with both neighbours off: the earliest finite XStart is the
            ' Pre30dB start, UsefulStart − 28 µs, and the latest finite XStop is the Post30dB
            ' stop, UsefulEnd + 28 µs. Both are already shifted by TimeAtFrameStart. The finite
            ' ends of Guard1 and Guard2 coincide with these values and do not widen the span.
            For Each seg As GSMStructure.SLimitSegment In Slots(SlotIdx).Limits
                If Not Single.IsNegativeInfinity(seg.XStart) And _
                    Not Single.IsPositiveInfinity(seg.XStart) Then

                    If seg.XStart < fX1 Then
                        fX1 = seg.XStart
                    End If
                End If

                If Not Single.IsNegativeInfinity(seg.XStop) And _
                    Not Single.IsPositiveInfinity(seg.XStop) Then

                    If seg.XStop > fX2 Then
                        fX2 = seg.XStop
                    End If
                End If
            Next
        End If

        If Not Single.IsPositiveInfinity(fX1) Then
            Slots(SlotIdx).Template.FirstTime = fX1
        Else
            Slots(SlotIdx).Template.FirstTime = Slots(SlotIdx).Template.UsefulStart + Config.TimeAtFrameStart
        End If

        If Not Single.IsNegativeInfinity(fX2) Then
            Slots(SlotIdx).Template.LastTime = fX2
        Else
            Slots(SlotIdx).Template.LastTime = Slots(SlotIdx).Template.UsefulEnd + Config.TimeAtFrameStart
        End If

    End Sub

    ''' <summary>
    ''' Replaces each guard's placeholder with an absolute level taken from upper useful-part
    ''' levels, which are already shifted by measured power. Guard1 looks left and Guard2 looks
    ''' right. Beside an active neighbour the guard takes the larger of the neighbour level and this
    ''' slot's level plus 3; beside an Off neighbour it takes that neighbour's off-mask level.
    ''' Example: a left useful upper of −9 and this slot's −6 give Max(−9, −3) = −3. The guard is
    ''' made flat.
    ''' </summary>
    Private Sub AdjustGuards(ByRef SlotList() As sSlot, ByVal SlotIdx As Integer)
        For iLimitIdx As Integer = 0 To SlotList(SlotIdx).Limits.GetUpperBound(0)
            Select Case SlotList(SlotIdx).Limits(iLimitIdx).PowerVsTimeLimitSegment
                Case GSMEnum.EPowerVsTimeLimitSegment.Guard1
                    Dim fY1St As Single
                    ' UPLimit returns NaN when the looked-up slot has no Limits or no upper
                    ' useful-part segment; Math.Max returns NaN if either argument is NaN, so the
                    ' guard level becomes NaN in that case.
                    Dim dY1 As Double = UPLimit(SlotList, SlotIdx, eSlotRelScope.LeftOne)
                    Dim dY2 As Double = UPLimit(SlotList, SlotIdx, eSlotRelScope.ThisOne)
                    If SlotList(SlotIdx).BurstStateEx = eBurstStateEx.Off Then
                        fY1St = CSng(dY2)
                    Else
                        ' LeftSlot wraps, so slot 0's Guard1 compares against the last slot of the
                        ' frame.
                        If SlotList(LeftSlot(SlotIdx)).BurstStateEx = eBurstStateEx.Off Then
                            fY1St = CSng(dY1)
                        Else
                            fY1St = CSng(Max(dY1, dY2 + 3))
                        End If
                    End If
                    SlotList(SlotIdx).Limits(iLimitIdx).YStart = fY1St
                    SlotList(SlotIdx).Limits(iLimitIdx).YStop = fY1St

                Case GSMEnum.EPowerVsTimeLimitSegment.Guard2
                    Dim fY3Stp As Single
                    Dim dY3 As Double = UPLimit(SlotList, SlotIdx, eSlotRelScope.ThisOne)
                    Dim dY4 As Double = UPLimit(SlotList, SlotIdx, eSlotRelScope.RightOne)
                    If SlotList(SlotIdx).BurstStateEx = eBurstStateEx.Off Then
                        fY3Stp = CSng(dY3)
                    Else
                        ' RightSlot wraps, so the last slot's Guard2 compares against slot 0.
                        If SlotList(RightSlot(SlotIdx)).BurstStateEx = eBurstStateEx.Off Then
                            fY3Stp = CSng(dY4)
                        Else
                            fY3Stp = CSng(Max(dY4, dY3 + 3))
                        End If
                    End If
                    SlotList(SlotIdx).Limits(iLimitIdx).YStart = fY3Stp
                    SlotList(SlotIdx).Limits(iLimitIdx).YStop = fY3Stp
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Produces one slot's segments in absolute units. It returns Nothing for an out-of-scope slot
    ''' and an empty array when no template matches. Otherwise it returns the template segments
    ''' shifted in Y by a reference power, tagged with the slot index and shifted in X by the frame
    ''' start.
    ''' </summary>
    Private Function GetLimits(ByVal SlotIdx As Integer) As GSMStructure.SLimitSegment()
        GetLimits = {}
        If Slots(SlotIdx).BurstStateEx = eBurstStateEx.OutOfScope Then
            GetLimits = Nothing
            Exit Function
        End If

        ' GetTemplateType yields NotDefined for unmatched combinations. No Case handles it, so the
        ' empty array from the first line is kept and the slot contributes no segments.
        Select Case GetTemplateType(Slots(SlotIdx).Config)
            Case eTemplateType.Off
                Create_Off(SlotIdx, GetLimits)
                ' An Off slot's mask is referenced to the measured slot's power, not its own, so
                ' Slots(Config.MeasureSlot) must exist here.
                AdjustMaskYDirection(GetLimits, Slots(Config.MeasureSlot).MeasuredPower)

            Case eTemplateType.B_1
                Create_B_1(SlotIdx, GetLimits)
                ' Template levels are relative; adding MeasuredPower makes them absolute, so GT =
                ' −1 with a measured −10 gives a lower useful line at −11. A NaN power occurs only
                ' for OutOfScope slots, which have already returned above.
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_2
                Create_B_2(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_3
                Create_B_3(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_4
                Create_B_4(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_5
                Create_B_5(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_6
                Create_B_6(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_7
                Create_B_7(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_8
                Create_B_8(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_9
                Create_B_9(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

            Case eTemplateType.B_10
                Create_B_10(SlotIdx, GetLimits)
                AdjustMaskYDirection(GetLimits, Slots(SlotIdx).MeasuredPower)

        End Select

        ' Each segment is tagged with its slot before GetAllLimits merges all slots into one
        ' array. The local holds the same array as the return value, since GetLimits(iIDX)
        ' would be read as a call of this function.
        Dim Tagged() As GSMStructure.SLimitSegment = GetLimits
        For iIDX As Integer = 0 To GetLimits.GetUpperBound(0)
            Tagged(iIDX).SlotIndex = SlotIdx
        Next

        ' The X shift comes after tagging and after the Y shift. Infinite guard ends stay infinite
        ' under the addition, so GlueGuards can still recognise them.
        AdjustMaskXDirection(GetLimits)

    End Function

    ''' <summary>
    ''' Adds the same reference power to both ends of every segment, turning relative levels into
    ''' absolute ones without changing any slope.
    ''' </summary>
    Private Sub AdjustMaskYDirection(ByRef Limits() As GSMStructure.SLimitSegment, ByVal RefPower As Single)
        For iIDX As Integer = 0 To Limits.GetUpperBound(0)
            ShiftY(Limits(iIDX), RefPower)
        Next
    End Sub

    ''' <summary>
    ''' Each segment is first put into rising X order and then moved by TimeAtFrameStart, so slot
    ''' timing (measured slot at 0) is expressed relative to the given frame start.
    ''' </summary>
    Private Sub AdjustMaskXDirection(ByRef Limits() As GSMStructure.SLimitSegment)
        For iIDX As Integer = 0 To Limits.GetUpperBound(0)
            GetCorrectXDirection(Limits(iIDX))
            ShiftX(Limits(iIDX), Config.TimeAtFrameStart)
        Next
    End Sub

    ''' <summary>
    ''' Swaps the ends and their levels together so that the segment still describes the same line:
    ''' X 5..3 with Y 0..−30 becomes X 3..5 with Y −30..0.
    ''' </summary>
    Private Sub GetCorrectXDirection(ByRef Limit As GSMStructure.SLimitSegment)
        ' correct order of X axis. This prevents lines drawn backwards, if XStart > XStop.

        If Limit.XStart > Limit.XStop Then
            Dim F As Single = Limit.XStart
            Limit.XStart = Limit.XStop
            Limit.XStop = F

            F = Limit.YStart
            Limit.YStart = Limit.YStop
            Limit.YStop = F
        End If

    End Sub

    Private Sub ShiftX(ByRef Limit As GSMStructure.SLimitSegment, ByVal ShiftValue As Single)
        Limit.XStart = Limit.XStart + ShiftValue
        Limit.XStop = Limit.XStop + ShiftValue
    End Sub

    Private Sub ShiftY(ByRef Limit As GSMStructure.SLimitSegment, ByVal ShiftValue As Single)
        Limit.YStart = Limit.YStart + ShiftValue
        Limit.YStop = Limit.YStop + ShiftValue
    End Sub

    ''' <summary>
    ''' Returns YStart of the first upper-line UsefulPart segment of the chosen slot, which is this
    ''' slot or a wrapped neighbour. Each template builds exactly one such segment (the inner useful
    ''' span, or the off mask for an Off slot), so the search order matters only after GlueGuards
    ''' has dropped or clipped segments.
    ''' </summary>
    Private Function UPLimit(ByRef SlotList() As sSlot, ByVal SlotIdx As Integer, ByVal WhichOne As eSlotRelScope) As Double

        Dim SearchFrom As Integer
        Select Case WhichOne
            Case eSlotRelScope.LeftOne
                SearchFrom = LeftSlot(SlotIdx)
            Case eSlotRelScope.ThisOne
                SearchFrom = SlotIdx
            Case eSlotRelScope.RightOne
                SearchFrom = RightSlot(SlotIdx)
        End Select

        If Not IsNothing(SlotList(SearchFrom).Limits) Then
            For iLimitAddr As Integer = 0 To SlotList(SearchFrom).Limits.GetUpperBound(0)
                If SlotList(SearchFrom).Limits(iLimitAddr).PowerVsTimeLimitSegment _
                    = GSMEnum.EPowerVsTimeLimitSegment.UsefulPart AndAlso _
                    SlotList(SearchFrom).Limits(iLimitAddr).Type = GSMEnum.ELimitLineType.Upper Then
                    Return SlotList(SearchFrom).Limits(iLimitAddr).YStart
                End If
            Next
        End If
        ' NaN also results for an empty Limits array, as produced by a NotDefined template.
        Return Double.NaN

    End Function

    ''' <summary>
    ''' Wraps cyclically: with 8 slots LeftSlot(0) is 7, and with a single slot the slot is its own
    ''' neighbour.
    ''' </summary>
    Private Function LeftSlot(ByVal SlotIdx As Integer) As Integer
        If SlotIdx = 0 Then
            LeftSlot = Slots.Length - 1
        Else
            LeftSlot = SlotIdx - 1
        End If
    End Function

    ''' <summary>
    ''' Mirror of LeftSlot: with 8 slots RightSlot(7) is 0. Both need Slots to hold at least one
    ''' entry when called.
    ''' </summary>
    Private Function RightSlot(ByVal SlotIdx As Integer) As Integer
        If SlotIdx = Slots.Length - 1 Then
            RightSlot = 0
        Else
            RightSlot = SlotIdx + 1
        End If
    End Function

#Region "Interface Realisation (from IGSMPowerVsTimeLimitGenerator)"

    ''' <summary>
    ''' Interface entry point. The In/Out attributes only describe marshalling direction, and all
    ''' work is delegated to DSPRun with the same arguments.
    ''' </summary>
    Public Sub Calculate(<[In]()> ByVal FrameConfiguration As GSMStructure.SFrameConfiguration, _
                         <[In]()> ByVal FrequencyBand As GSMEnum.EFrequencyBand, _
                         <[In]()> ByVal DeviceType As GSMEnum.EDeviceType, _
                         <[In]()> ByVal MeasureSlot As Integer, _
                         <[In]()> ByVal TimeAtFrameStart As Single, _
                         <[In]()> ByVal SlotPowers() As Single, _
                         <[In]()> ByVal SlotStartTimes() As Single, _
                         <Out()> ByRef UpperLimitLine As GSMStructure.SLimitLine, _
                         <Out()> ByRef LowerLimitLine As GSMStructure.SLimitLine, _
                         <Out()> ByRef LimitSegments() As GSMStructure.SLimitSegment) _
                         Implements IGSMPowerVsTimeLimitGenerator.Calculate
        DSPRun(FrameConfiguration, FrequencyBand, DeviceType, MeasureSlot, TimeAtFrameStart, SlotPowers, SlotStartTimes, UpperLimitLine, LowerLimitLine, LimitSegments)
    End Sub

#End Region

    ''' <summary>
    ''' Run-wide inputs. FrameConfig supplies the per-slot burst parameters and the
    ''' EqualTimeslotLength flag passed to slot-duration lookups.
    ''' </summary>
    Private Structure sConfig
        Public DeviceType As GSMEnum.EDeviceType
        Public FrequencyBand As GSMEnum.EFrequencyBand
        Public FrameConfig As GSMStructure.SFrameConfiguration
        Public MeasureSlot As Integer
        Public TimeAtFrameStart As Single
    End Structure

    ''' <summary>
    ''' Per-slot state. Config and the measured inputs are set before Calculate, and Template and
    ''' Limits are rewritten by each Calculate. The exception is ManualSlotStart: once filled from
    ''' the automatic start, it is kept until SetSlotStartTime resets it.
    ''' </summary>
    Private Structure sSlot
        'non-volatile
        Public Config As GSMStructure.SBurstParameters

        ''' <summary>
        ''' Set by SetSlotLevel and read by AdjustGuards. The Create_ routines check neighbours
        ''' through Config.BurstState instead.
        ''' </summary>
        Public BurstStateEx As eBurstStateEx
        Public MeasuredPower As Single

        ' volatile
        Public Template As sTemplateParams
        Public Limits() As GSMStructure.SLimitSegment
    End Structure

    ''' <summary>
    ''' Active and Off follow Config.BurstState; OutOfScope is set only for a NaN power and
    ''' suppresses all limits for that slot. Active is 0 and is therefore the state of a fresh slot.
    ''' </summary>
    Private Enum eBurstStateEx As Integer
        Active = 0
        Off = 1
        OutOfScope = 2
    End Enum

    ''' <summary>
    ''' Chooses which slot UPLimit reads: the wrapped left neighbour, the slot itself, or the
    ''' wrapped right neighbour.
    ''' </summary>
    Private Enum eSlotRelScope As Integer
        LeftOne = 0
        ThisOne = 1
        RightOne = 2
    End Enum

    ''' <summary>
    ''' Timing and level parameters of one slot's template, with times in seconds before the
    ''' frame-start shift and levels relative to the slot's power. UsefulStart and UsefulEnd are
    ''' centred on the midamble: a centre of 100 µs with a length of 40 µs gives 80 µs and 120 µs.
    ''' </summary>
    Private Structure sTemplateParams
        'Non-volatile
        Public PCL As Integer
        Private MyMidOfMidamble As Double
        Private MyUsefulLength As Double
        Public ManualSlotStart As Double

        'volatile
        Public Lim_6dB As Double
        ''' <summary>
        ''' Relative level for the Pre30dB/Post30dB steps, filled by SetTemplateLevels from the
        ''' measured power.
        ''' </summary>
        Public Lim_30dB As Double
        ''' <summary>
        ''' Placeholder level given to guards; AdjustGuards overwrites it before output.
        ''' </summary>
        Public CalcLater As Double

        ''' <summary>
        ''' Outer finite ends of the slot's segments after the frame-start shift.
        ''' CalculateSlotBounds sets them and GlueGuards reads them for the glue points.
        ''' </summary>
        Public FirstTime As Double
        Public LastTime As Double

        Public ReadOnly Property MidOfMidamble() As Double
            Get
                MidOfMidamble = MyMidOfMidamble
            End Get
        End Property

        Public ReadOnly Property UsefulLength() As Double
            Get
                UsefulLength = MyUsefulLength
            End Get
        End Property

        Public ReadOnly Property UsefulStart() As Double
            Get
                UsefulStart = MidOfMidamble - UsefulLength / 2
            End Get
        End Property

        Public ReadOnly Property UsefulEnd() As Double
            Get
                UsefulEnd = MidOfMidamble + UsefulLength / 2
            End Get
        End Property

        ''' <summary>
        ''' Sets midamble centre and useful length in one call, so UsefulStart and UsefulEnd are
        ''' always derived from a consistent pair.
        ''' </summary>
        Public Sub InitTiming(ByVal Slot_MidOfMidamble As Double, ByVal Slot_UsefulLength As Double)
            MyMidOfMidamble = Slot_MidOfMidamble
            MyUsefulLength = Slot_UsefulLength
        End Sub

    End Structure

#Region "ModUSBF Migration"

    'Due preperation of future implementation of Burst Templates for Access Bursts;
    'Imited implementation of Access Burst Template -> Drop -> BurstTemplateAdd
    ' PvsT Exception Handling -> extends -> GSM_Pvst - adjust burst state -> GSM_APL_BS

    Private Enum eTemplateType As Integer
        ''' <summary>
        ''' Off has value 0 and B_1..B_10 follow as 1..10 by implicit numbering; NotDefined has no
        ''' Create_ routine.
        ''' </summary>
        NotDefined = -1
        [Off]
        B_1
        B_2
        B_3
        B_4
        B_5
        B_6
        B_7
        B_8
        B_9
        B_10
    End Enum

    ''' <summary>
    ''' Time constants in seconds, where us is one microsecond, used as offsets from
    ''' UsefulStart/UsefulEnd. NoLeftLimit and NoRightLimit mark guard ends that GlueGuards later
    ''' replaces by the slot window edges.
    ''' </summary>
    Private Class T

        Private Const us As Double = 0.000001
        Public Const _1us As Double = 1 * us
        Public Const _2us As Double = 2 * us
        Public Const _3us As Double = 3 * us
        Public Const _4us As Double = 4 * us
        Public Const _5us As Double = 5 * us
        Public Const _10us As Double = 10 * us
        Public Const _18us As Double = 18 * us
        Public Const _28us As Double = 28 * us

        Public Const NoLeftLimit As Double = Double.NegativeInfinity
        Public Const NoRightLimit As Double = Double.PositiveInfinity

    End Class

    ''' <summary>
    ''' Tests run in order and the first match wins. An off burst beats everything, then access
    ''' bursts, then Normal bursts with BPSK8PSK or AQPSK, then GMSK. Example: a Normal GMSK burst
    ''' in uplink DCS1800 gives B_1, while the same burst in downlink DCS1800 gives B_4.
    ''' </summary>
    Private Function GetTemplateType(ByRef SlotDef As GSMStructure.SBurstParameters) As eTemplateType

        If Not SlotDef.BurstState Then
            Return eTemplateType.Off

        ElseIf SlotDef.BurstType = GSMEnum.EBurstType.Access Then                                                           ' Access Bursts: All Modulations, All Filters ...
            Return eTemplateType.B_3

        ElseIf (SlotDef.BurstType = GSMEnum.EBurstType.Normal And SlotDef.Modulation = GSMEnum.EModulation.BPSK8PSK) Then
            Return eTemplateType.B_2

        ElseIf (SlotDef.BurstType = GSMEnum.EBurstType.Normal And SlotDef.Modulation = GSMEnum.EModulation.AQPSK) Then
            Return eTemplateType.B_10

        ElseIf SlotDef.Modulation = GSMEnum.EModulation.GMSK Then                                                           ' any Non-High Multi-Slot with GMSK
            ' A GMSK burst type not listed in the next test falls through. All later tests require
            ' another modulation, so it ends as NotDefined.
            If (LinkDirection = GSMEnum.ELinkDirection.Downlink And Config.FrequencyBand = GSMEnum.EFrequencyBand.DCS1800) Then
                Return eTemplateType.B_4
            ElseIf (SlotDef.BurstType = GSMEnum.EBurstType.Normal _
                    Or SlotDef.BurstType = GSMEnum.EBurstType.SCHextended _
                    Or SlotDef.BurstType = GSMEnum.EBurstType.AccessExtGMSK _
                    Or SlotDef.BurstType = GSMEnum.EBurstType.NormalNSB) Then
                Return eTemplateType.B_1

            End If

        End If

        ' The remaining tests split by burst type, modulation and filter. Normal with QPSK or
        ' PSK16 gives B_5. Extended gives B_6 to B_9, depending on QAM32 versus QPSK/PSK16 and
        ' Narrow versus Wide filter.
        If SlotDef.BurstType = GSMEnum.EBurstType.Normal And _
           (SlotDef.Modulation = GSMEnum.EModulation.QPSK Or SlotDef.Modulation = GSMEnum.EModulation.PSK16) Then
            Return eTemplateType.B_5
        End If

        ' 3GPP FDD High Multi-Slot...
        If (SlotDef.BurstType = GSMEnum.EBurstType.Extended _
                And SlotDef.Modulation = GSMEnum.EModulation.QAM32 _
                And SlotDef.Filter = GSMEnum.EFilter.Narrow) Then
            Return eTemplateType.B_6
        End If

        If (SlotDef.BurstType = GSMEnum.EBurstType.Extended _
                And (SlotDef.Modulation = GSMEnum.EModulation.QPSK Or SlotDef.Modulation = GSMEnum.EModulation.PSK16) _
                And SlotDef.Filter = GSMEnum.EFilter.Narrow) Then
            Return eTemplateType.B_7              ' old B_7 deleted, substituded by B_10 according to 3GPP TS 05.05, rev. 8.9.0
        End If

        If (SlotDef.BurstType = GSMEnum.EBurstType.Extended _
                And SlotDef.Modulation = GSMEnum.EModulation.QAM32 _
                And SlotDef.Filter = GSMEnum.EFilter.Wide) Then
            Return eTemplateType.B_8
        End If

        If (SlotDef.BurstType = GSMEnum.EBurstType.Extended _
                And (SlotDef.Modulation = GSMEnum.EModulation.QPSK Or SlotDef.Modulation = GSMEnum.EModulation.PSK16) _
                And SlotDef.Filter = GSMEnum.EFilter.Wide) Then
            Return eTemplateType.B_9
        End If

        Return eTemplateType.NotDefined

    End Function

    ''' <summary>
    ''' Builds a single upper UsefulPart segment spanning minus to plus infinity at the off-mask
    ''' level. GlueGuards later clips it to the slot window, and the neighbours' AdjustGuards reads
    ''' it as this slot's level. Downlink uses a fixed −30, and uplink uses GetGreatestIndBc against
    ''' the measured slot's power.
    ''' </summary>
    Private Sub Create_Off(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)

        Dim OffMask As Double
        Dim RefPower As Double

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        RefPower = Slots(Config.MeasureSlot).MeasuredPower

        ' All Templates Off (i.e. MultiSlot Meas.)
        SetTemplateLevels(SlotIdx)
        If LinkDirection = GSMEnum.ELinkDirection.Downlink Then
            OffMask = -30 ' TS 05.05, rev. 8.9.0, Ch. 4.5
        Else
            Select Case Config.FrequencyBand
                Case GSMEnum.EFrequencyBand.DCS1800, GSMEnum.EFrequencyBand.PCS1900
                    ' Example: RefPower −10 gives −48 + 10 = −38, which beats −48, while RefPower
                    ' 10 gives −58, so −48 is kept. After GetLimits adds RefPower, the mask sits
                    ' at the larger of −48 absolute and RefPower − 48.
                    OffMask = GetGreatestIndBc(RefPower, -48, -48)

                Case Else
                    ' The level depends on whether the next slot, wrapping to slot 0 after the
                    ' last, is configured on according to its Config.BurstState.
                    If Slots(RightSlot(SlotIdx)).Config.BurstState Then
                        OffMask = GetGreatestIndBc(RefPower, -36, -59)         ' Rev 8.9.0
                    Else
                        OffMask = GetGreatestIndBc(RefPower, -54, -59)         ' Rev 8.15.0
                    End If

            End Select
        End If

        LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, Double.NegativeInfinity, Double.PositiveInfinity, OffMask))

        Parts = LimSegments.ToArray

    End Sub

    ''' <summary>
    ''' Builds a flat relative mask: lower GT and upper GG2 across the useful part. On each side
    ''' there are either ramp steps plus a guard (neighbour off) or a guard starting right at the
    ''' useful edge (neighbour on). With UsefulStart s and the left neighbour off, the upper line
    ''' runs Guard1 (minus infinity..s−28 µs), Pre30dB (s−28..s−18 µs), Pre6dB (s−18..s−10 µs) and
    ''' Pre (s−10..s at GG1).
    ''' </summary>
    Private Sub Create_B_1(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)

        Const GG1 As Double = 4
        Const GG2 As Double = 1
        Const GT As Double = -1

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Lower, .UsefulStart, .UsefulEnd, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulEnd, GG2))

            ' Neighbour state comes from Config.BurstState, not BurstStateEx, so an out-of-scope
            ' neighbour that is configured on still suppresses the ramp steps.
            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            ' On the right, the Post step uses GG2 rather than GG1, so the level just after the
            ' useful part equals the useful-part upper level.
            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG2))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If

        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Narrows the flat parts to the inner span UsefulStart+4 µs..UsefulEnd−4 µs, with the lower
    ''' line at −20 and the upper at GG1. The first and last 4 µs get an upper GG2 and a lower line
    ''' split into a GF edge (0..2 µs) and a GT step (2..4 µs). Unlike B_1, both Pre and Post use
    ''' GG1. Segments are listed by kind, not in time order; Calculate sorts them afterwards.
    ''' </summary>
    Private Sub Create_B_2(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)
        Const GG1 As Double = 4
        Const GG2 As Double = 2.4
        Const GT As Double = 0
        Const GF As Double = -2

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._4us, .UsefulEnd - T._4us, -20))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingEdge, GSMEnum.ELimitLineType.Lower, .UsefulStart, .UsefulStart + T._2us, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingEdge, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._2us, .UsefulEnd, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingStep, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._2us, .UsefulStart + T._4us, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingStep, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._4us, .UsefulEnd - T._2us, GT))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._4us, .UsefulEnd - T._4us, GG1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulStart + T._4us, GG2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._4us, .UsefulEnd, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If

            ' 05.05 V.8.9.0 ... PSK8 new BC limits
            ' 05.05 V.8.12.2 No Modification for MultiSlot

        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Uses the same levels and layout as B_1; only the selection differs, since GetTemplateType
    ''' chooses it for access bursts.
    ''' </summary>
    Private Sub Create_B_3(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)

        Const GG1 As Double = 4
        Const GG2 As Double = 1
        Const GT As Double = -1

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)
        SetTemplateLevels(SlotIdx)

        With Slots(SlotIdx).Template
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Lower, .UsefulStart, .UsefulEnd, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulEnd, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG2))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If

        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Keeps the useful-part levels of B_1 but replaces the 6 dB and 30 dB steps with fixed
    ''' relative levels. Between 28 and 18 µs before the useful part the level is a flat −30.
    ''' Between 18 and 10 µs it ramps from −30 up to 0, and the same shape is mirrored after the
    ''' useful part.
    ''' </summary>
    Private Sub Create_B_4(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)

        Const GG1 As Double = 4
        Const GG2 As Double = 1
        Const GT As Double = -1

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Lower, .UsefulStart, .UsefulEnd, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulEnd, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                ' The six-argument BuildSegment gives a sloped segment: −30 at UsefulStart−18 µs
                ' rising to 0 at UsefulStart−10 µs, before the measured-power shift.
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.PreRamp, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, -30, 0))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.PreRamp, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, -30))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG2))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.PostRamp, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, 0, -30))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.PostRamp, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, -30))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If

        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Same layout as B_2 but with no lower UsefulPart segment, so the inner span has only the
    ''' upper line at GG1. The GF edge and GT step cover 0..2 µs and 2..4 µs inside each end.
    ''' </summary>
    Private Sub Create_B_5(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)
        Const GG1 As Double = 6.5
        Const GG2 As Double = 3.5
        Const GT As Double = 0
        Const GF As Double = -3

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingEdge, GSMEnum.ELimitLineType.Lower, .UsefulStart, .UsefulStart + T._2us, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingEdge, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._2us, .UsefulEnd, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingStep, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._2us, .UsefulStart + T._4us, GT))            ' Transition to overshot
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingStep, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._4us, .UsefulEnd - T._2us, GT))            ' Transition to overshot

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._4us, .UsefulEnd - T._4us, GG1))         ' overshot line due output filter
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulStart + T._4us, GG2))         ' upper
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._4us, .UsefulEnd, GG2))         ' upper

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If

        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Uses 5 µs edge zones: the upper line is GG2 for the first and last 5 µs and GG1 between
    ''' them. The lower line starts 1 µs inside the useful part with a GF edge (1..3 µs) and a GT
    ''' step (3..5 µs), then runs at −20 across the inner span.
    ''' </summary>
    Private Sub Create_B_6(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)
        Const GG1 As Double = 4.5
        Const GG2 As Double = 3.9
        Const GT As Double = 0.9
        Const GF As Double = -1.1

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._5us, .UsefulEnd - T._5us, -20))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingEdge, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._1us, .UsefulStart + T._3us, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingEdge, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._3us, .UsefulEnd - T._1us, GF))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingStep, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._3us, .UsefulStart + T._5us, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingStep, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._5us, .UsefulEnd - T._3us, GT))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._5us, .UsefulEnd - T._5us, GG1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulStart + T._5us, GG2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._5us, .UsefulEnd, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If

        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Same timing as B_6 without the inner −20 lower segment, so the lower line covers only the
    ''' edge and step zones.
    ''' </summary>
    Private Sub Create_B_7(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)
        Const GG1 As Double = 7
        Const GG2 As Double = 4.2
        Const GT As Double = 0.8
        Const GF As Double = -1.2

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingEdge, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._1us, .UsefulStart + T._3us, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingEdge, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._3us, .UsefulEnd - T._1us, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingStep, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._3us, .UsefulStart + T._5us, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingStep, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._5us, .UsefulEnd - T._3us, GT))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._5us, .UsefulEnd - T._5us, GG1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulStart + T._5us, GG2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._5us, .UsefulEnd, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If
        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Same layout as B_6 with its own levels: GF2 (−20) for the inner lower line, and GF1 and GT1
    ''' for the edge and step zones.
    ''' </summary>
    Private Sub Create_B_8(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)
        Const GG1 As Double = 4.7
        Const GG2 As Double = 3.2
        Const GT1 As Double = -0.1
        Const GF1 As Double = -2.1
        Const GF2 As Double = -20

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._5us, .UsefulEnd - T._5us, GF2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingEdge, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._1us, .UsefulStart + T._3us, GF1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingEdge, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._3us, .UsefulEnd - T._1us, GF1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingStep, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._3us, .UsefulStart + T._5us, GT1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingStep, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._5us, .UsefulEnd - T._3us, GT1))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._5us, .UsefulEnd - T._5us, GG1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulStart + T._5us, GG2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._5us, .UsefulEnd, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If

        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' Same layout as B_7 with its own levels.
    ''' </summary>
    Private Sub Create_B_9(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)
        Const GG1 As Double = 7
        Const GG2 As Double = 3
        Const GT As Double = -1.2
        Const GF As Double = -3.2

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingEdge, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._1us, .UsefulStart + T._3us, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingEdge, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._3us, .UsefulEnd - T._1us, GF))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingStep, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._3us, .UsefulStart + T._5us, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingStep, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._5us, .UsefulEnd - T._3us, GT))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._5us, .UsefulEnd - T._5us, GG1))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulStart, .UsefulStart + T._5us, GG2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._5us, .UsefulEnd, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd, .UsefulEnd + T._10us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If
        End With

        Parts = LimSegments.ToArray
    End Sub

    ''' <summary>
    ''' The upper rise/fall segments sit 2..4 µs inside the useful part. With a neighbour off, Pre
    ''' and Post reach 2 µs into the useful part so they meet those segments: with UsefulStart s,
    ''' Pre runs s−10..s+2 µs and TailingRiseFall runs s+2..s+4 µs. At each end the lower line has a
    ''' GF2 edge over 0..2 µs and a GT step over 2..4 µs.
    ''' </summary>
    Private Sub Create_B_10(ByVal SlotIdx As Integer, ByRef Parts() As GSMStructure.SLimitSegment)
        Const GG1 As Double = 4.5
        Const GG2 As Double = 1
        Const GT As Double = -1.7
        Const GF2 As Double = -2.2

        Dim LimSegments As New List(Of GSMStructure.SLimitSegment)

        SetTemplateLevels(SlotIdx)
        With Slots(SlotIdx).Template

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingEdge, GSMEnum.ELimitLineType.Lower, .UsefulStart, .UsefulStart + T._2us, GF2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingEdge, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._2us, .UsefulEnd, GF2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingStep, GSMEnum.ELimitLineType.Lower, .UsefulStart + T._2us, .UsefulStart + T._4us, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingStep, GSMEnum.ELimitLineType.Lower, .UsefulEnd - T._4us, .UsefulEnd - T._2us, GT))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.UsefulPart, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._4us, .UsefulEnd - T._4us, GG1))

            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.TailingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulStart + T._2us, .UsefulStart + T._4us, GG2))
            LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.LeadingRiseFall, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._4us, .UsefulEnd - T._2us, GG2))

            If Not Slots(LeftSlot(SlotIdx)).Config.BurstState Then ' if left is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._10us, .UsefulStart + T._2us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre6dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._18us, .UsefulStart - T._10us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Pre30dB, GSMEnum.ELimitLineType.Upper, .UsefulStart - T._28us, .UsefulStart - T._18us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart - T._28us, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard1, GSMEnum.ELimitLineType.Upper, T.NoLeftLimit, .UsefulStart, .CalcLater))
            End If

            If Not Slots(RightSlot(SlotIdx)).Config.BurstState Then ' if right is off
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post, GSMEnum.ELimitLineType.Upper, .UsefulEnd - T._2us, .UsefulEnd + T._10us, GG1))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post6dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._10us, .UsefulEnd + T._18us, .Lim_6dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Post30dB, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._18us, .UsefulEnd + T._28us, .Lim_30dB))
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd + T._28us, T.NoRightLimit, .CalcLater))
            Else
                LimSegments.Add(BuildSegment(GSMEnum.EPowerVsTimeLimitSegment.Guard2, GSMEnum.ELimitLineType.Upper, .UsefulEnd, T.NoRightLimit, .CalcLater))
            End If
        End With

        Parts = LimSegments.ToArray
    End Sub

#Region "Helper Functions"

    ''' <summary>
    ''' Flat segment with the same level at both ends. Doubles are narrowed to Single, and CSng
    ''' keeps infinities, so NoLeftLimit/NoRightLimit arrive as the Single infinities that
    ''' GlueGuards tests for.
    ''' </summary>
    Private Function BuildSegment(ByVal LimitSegment As GSMEnum.EPowerVsTimeLimitSegment, ByVal Type As GSMEnum.ELimitLineType, _
                                  ByVal XStart As Double, ByVal XStop As Double, ByVal Value As Double) As GSMStructure.SLimitSegment

        Return New GSMStructure.SLimitSegment(0) With {.PowerVsTimeLimitSegment = LimitSegment, .Type = Type, _
                                                            .XStart = CSng(XStart), .XStop = CSng(XStop), _
                                                            .YStart = CSng(Value), .YStop = CSng(Value)}

    End Function

    ''' <summary>
    ''' Sloped variant: YStart belongs to XStart and YStop to XStop; the B_4 ramps use it.
    ''' </summary>
    Private Function BuildSegment(ByVal LimitSegment As GSMEnum.EPowerVsTimeLimitSegment, ByVal Type As GSMEnum.ELimitLineType, _
                                  ByVal XStart As Double, ByVal XStop As Double, ByVal YStart As Double, ByVal YStop As Double) As GSMStructure.SLimitSegment

        Return New GSMStructure.SLimitSegment(0) With {.PowerVsTimeLimitSegment = LimitSegment, .Type = Type, _
                                                            .XStart = CSng(XStart), .XStop = CSng(XStop), _
                                                            .YStart = CSng(YStart), .YStop = CSng(YStop)}

    End Function

    ''' <summary>
    ''' Turns a set of segments into one polyline of X/Y points. Traces are computed on the first
    ''' XTrace or YTrace call that finds empty data and are then cached. The Type of that first call
    ''' decides the shape, so one builder serves one line type. Upper traces are split with NaN
    ''' points at gaps, and lower traces also drop to VerticalLow at the start, at each gap and at
    ''' the end.
    ''' </summary>
    Private Class cLineBuilder
        ''' <summary>
        ''' Floor used to close lower traces; it defaults to −400 and only has an effect if changed
        ''' before the first trace is read.
        ''' </summary>
        Private MyVerticalLow As Double = -400
        Private LimitList As New List(Of GSMStructure.SLimitSegment)
        Private XData As New List(Of Double)
        Private YData As New List(Of Double)

        Public Sub Add(ByVal Limit As GSMStructure.SLimitSegment)
            LimitList.Add(Limit)
        End Sub

        Public Property VerticalLow() As Double
            Get
                VerticalLow = MyVerticalLow
            End Get
            Set(ByVal Value As Double)
                MyVerticalLow = Value
            End Set
        End Property

        ''' <summary>
        ''' CalcTraces fills both lists at once, so whichever of XTrace or YTrace runs second reuses
        ''' the data of the first; the result is converted to Single.
        ''' </summary>
        Public Function XTrace(ByVal Type As GSMEnum.ELimitLineType) As Single()
            If XData.Count = 0 Then CalcTraces(Type)
            Return VelreFen.BELLERIX.Converter.DataTypeConversion.ToSingle(XData.ToArray)
        End Function

        Public Function YTrace(ByVal Type As GSMEnum.ELimitLineType) As Single()
            If YData.Count = 0 Then CalcTraces(Type)
            Return VelreFen.BELLERIX.Converter.DataTypeConversion.ToSingle(YData.ToArray)
        End Function

        ''' <summary>
        ''' Example with segments [a,b] at y1 and [c,d] at y2, where b ≠ c. Upper gives (NaN),
        ''' (a,y1), (b,y1), (NaN), (c,y2), (d,y2). Lower gives (a,−400), (a,y1), (b,y1), (b,−400),
        ''' (NaN), (c,−400), (c,y2), (d,y2), (d,−400). Touching segments (b = c) are joined without
        ''' a break.
        ''' </summary>
        Private Sub CalcTraces(ByVal Type As GSMEnum.ELimitLineType)
            LimitList.Sort(AddressOf CompareSLimitSegment)
            If LimitList.Count > 0 Then
                If Type = Upp Then
                    BreakTrace()
                Else
                    XData.Add(LimitList(0).XStart)
                    YData.Add(VerticalLow)
                End If

                For iIDX As Integer = 0 To LimitList.Count - 1
                    XData.Add(LimitList(iIDX).XStart)
                    YData.Add(LimitList(iIDX).YStart)
                    XData.Add(LimitList(iIDX).XStop)
                    YData.Add(LimitList(iIDX).YStop)
                    If iIDX < LimitList.Count - 1 Then
                        ' Exact equality decides continuity. Segments built from the same edge
                        ' expression share exact end values; any other difference inserts a break.
                        If LimitList(iIDX).XStop <> LimitList(iIDX + 1).XStart Then
                            If Type = Upp Then
                                BreakTrace()
                            Else
                                XData.Add(LimitList(iIDX).XStop)
                                YData.Add(VerticalLow)
                                BreakTrace()
                                XData.Add(LimitList(iIDX + 1).XStart)
                                YData.Add(VerticalLow)
                            End If
                        End If
                    End If
                Next

                If Type = Low Then
                    XData.Add(LimitList(LimitList.Count - 1).XStop)
                    YData.Add(VerticalLow)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Compares XStart only. List.Sort is not stable, so segments with equal XStart may come
        ''' out in either order.
        ''' </summary>
        Private Function CompareSLimitSegment(ByVal X As GSMStructure.SLimitSegment, ByVal Y As GSMStructure.SLimitSegment) As Integer
            Return X.XStart.CompareTo(Y.XStart)
        End Function

        ''' <summary>
        ''' A NaN point pair separates one polyline piece from the next.
        ''' </summary>
        Private Sub BreakTrace()
            XData.Add(Double.NaN)
            YData.Add(Double.NaN)
        End Sub
    End Class

#End Region

#End Region

#Region "initialize Template Parameters"

    ''' <summary>
    ''' Fills PCL and the two ramp levels for one slot. A configured PCL of −1 means the PCL is
    ''' derived from the measured power through NominalToPCL; any other value is used as given.
    ''' Lim_6dB depends on the PCL and Lim_30dB on the measured power.
    ''' </summary>
    Private Sub SetTemplateLevels(ByVal SlotIdx As Integer)
        With Slots(SlotIdx)
            If .Config.PCL = -1 Then
                'Calculate PCL from nominal Slot.Meas.Power
                .Template.PCL = GSMService.NominalToPCL(Slots(SlotIdx).MeasuredPower, Config.FrequencyBand)
            Else ' Power Control Level forced
                .Template.PCL = Slots(SlotIdx).Config.PCL
            End If
            .Template.Lim_6dB = GetLimit_6dB(.Template.PCL)
            .Template.Lim_30dB = GetLimit_30dB(Slots(SlotIdx).MeasuredPower)
        End With
    End Sub

    ''' <summary>
    ''' Places the useful part of one slot. The start is the manual start if given, else
    ''' AbsoluteSlotStart, which is then stored in ManualSlotStart. The midamble centre is start +
    ''' MidOfMidambleOffset(burst type) + T0, and the length comes from UsefulPartDuration. Because
    ''' the computed start is stored, a later Calculate without SetSlotStartTime reuses it.
    ''' </summary>
    Private Sub SetTemplateTiming(ByVal SlotIdx As Integer, ByVal T0 As Double, ByVal EqualSlotLength As Boolean)
        Dim AbsStartTime As Double
        AbsStartTime = AbsoluteSlotStart(SlotIdx, EqualSlotLength)

        With Slots(SlotIdx)
            If Double.IsNaN(.Template.ManualSlotStart) Then .Template.ManualSlotStart = AbsStartTime
            .Template.InitTiming(.Template.ManualSlotStart + _
            GSMService.MidOfMidambleOffset(Slots(SlotIdx).Config.BurstType) + T0, _
            GSMService.UsefulPartDuration(Slots(SlotIdx).Config.BurstType))
        End With
    End Sub

    ''' <summary>
    ''' Puts the measured slot at time 0. Slot 0 starts at minus the summed durations of the slots
    ''' before the measured one, and each later slot adds its left neighbour's duration. With equal
    ''' durations d and MeasureSlot 2: slot 0 starts at −2d, slot 2 at 0 and slot 3 at d.
    ''' </summary>
    Private Function AbsoluteSlotStart(ByVal SlotIdx As Integer, ByVal EqualSlotLength As Boolean) As Double
        Dim LeftSlotIDX As Integer
        AbsoluteSlotStart = 0
        For SearchSlot As Integer = 0 To SlotIdx
            ' LeftSlot wraps only for SearchSlot 0, whose result is not used; for later slots it
            ' is simply the previous slot.
            LeftSlotIDX = LeftSlot(SearchSlot)
            If SearchSlot = 0 Then
                AbsoluteSlotStart = -MeasSlotOffset(Config.MeasureSlot, FrameConfiguration)
            Else
                AbsoluteSlotStart = AbsoluteSlotStart + _
                GSMService.SlotDuration(Slots(LeftSlotIDX).Config.BurstType, EqualSlotLength, LeftSlotIDX)
            End If
        Next
    End Function

    ''' <summary>
    ''' Sums the durations of slots 0..MeasSlotIdx−1 of the given frame configuration, giving 0 for
    ''' MeasSlotIdx 0. It reads FrameConfig.Slots rather than Slots; both hold the same burst
    ''' parameters after the FrameConfiguration setter.
    ''' </summary>
    Public Function MeasSlotOffset(ByVal MeasSlotIdx As Integer, ByVal FrameConfig As GSMStructure.SFrameConfiguration) As Double
        MeasSlotOffset = 0
        For i As Integer = MeasSlotIdx - 1 To 0 Step -1
            MeasSlotOffset = MeasSlotOffset + _
            GSMService.SlotDuration(FrameConfig.Slots(i).BurstType, FrameConfig.EqualTimeslotLength, i)
        Next
    End Function

    ''' <summary>
    ''' Downlink always gives −6. Uplink depends on band and PCL. For a band other than PCS1900 and
    ''' DCS1800, PCL 16 gives −4, PCL 20 gives −1 and PCL 5 gives −6. In DCS1800, PCL 14 gives −1
    ''' while PCL 20 gives −6.
    ''' </summary>
    Private Function GetLimit_6dB(ByVal PCL As Integer) As Double
        Select Case LinkDirection
            Case GSMEnum.ELinkDirection.Downlink
                Return -6
        End Select

        Select Case Config.FrequencyBand
            Case GSMEnum.EFrequencyBand.PCS1900
                Select Case PCL
                    Case 11 'D 1,0 ...
                        Return -4
                    Case 12 'D -1,0 ...
                        Return -2
                    Case 13 To 28 'D - 2,0 ...
                        Return -1
                    Case Else
                        Return -6
                End Select
            Case GSMEnum.EFrequencyBand.DCS1800
                Select Case PCL
                    Case 11 'D 1,0 ...
                        Return -4
                    Case 12 'D -1,0 ...
                        Return -2
                    Case 13 To 15 'D -1,0 ...
                        Return -1
                    Case Else
                        Return -6
                End Select
            Case Else
                Select Case PCL ' UpLink and GSM900
                    Case 16 'D 1,0 ...
                        Return -4
                    Case 17 'D -1,0 ...
                        Return -2
                    Case 18 To 31 'D - 2,0 ...
                        Return -1
                    Case Else
                        Return -6
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Downlink always gives −30. Uplink returns the larger of a fixed level expressed relative to
    ''' the carrier and a relative −30. Example for DCS1800: a carrier of 0 gives Max(−20, −30) =
    ''' −20, and a carrier of 30 gives Max(−50, −30) = −30. After the Y shift this equals Max(−20,
    ''' carrier − 30).
    ''' </summary>
    Private Function GetLimit_30dB(ByVal CarrierPower As Double) As Double
        Select Case LinkDirection
            Case GSMEnum.ELinkDirection.Downlink
                Return -30
            Case Else
                Select Case Config.FrequencyBand
                    Case GSMEnum.EFrequencyBand.PCS1900, GSMEnum.EFrequencyBand.DCS1800 ' 3GPP TS 05.05, rev. 8.4.1
                        Return GetGreatestIndBc(CarrierPower, -20, -30)
                    Case Else                         ' 3GPP TS 05.05, ... 8.15.0

                        Return GetGreatestIndBc(CarrierPower, -17, -30)
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Converts PowerdBm into a level relative to RefPowerdBm and returns the larger of that and
    ''' PowerdBc, with ties returning PowerdBc. A NaN reference makes the comparison false, so
    ''' PowerdBc is returned.
    ''' </summary>
    Private Function GetGreatestIndBc(ByVal RefPowerdBm As Double, ByVal PowerdBm As Double, ByVal PowerdBc As Double) As Double
        'returns package of PowerdBm, and PowerdBc with greatest power
        Dim PowerdBdBc As Double

        PowerdBdBc = PowerdBm - RefPowerdBm
        If PowerdBdBc > PowerdBc Then
            GetGreatestIndBc = PowerdBdBc
        Else
            GetGreatestIndBc = PowerdBc
        End If
    End Function

#End Region

End Class
