Imports System.Drawing
Imports System.Windows.Forms
Imports VelreFen.BELLERIX.Graphics

' TESTED 2010-11-17

' ----------------------------------------------
' BLINKS CONSTANTLY ALL AQUTANTISMS 
' THIS MAY BE SELECTED FROM OUTSIDE
' E.G. BY SELECTING ARRAY ELEMENTS 
'      IN A LISTVEW CONTROL
' ALL PERIPHERAL CONTROLS SHALL BE ADDED TO 
' 'List.Controls' IN ADVANCE.
'   ... List.Controls.Add(MyControl)
'   ... List.Controls.Add(MyControl)
' ... AFTER THE SCAN FINISHES, 'List.SelectedIndices.Add(N)
' ... MUST BE CALLED FOR ALL ENTRIES TO BE MARKED.
' ... N DENOTES ENTRY POS IN 'List.Controls(N)' [NOT 'List.Item(N)']. 
'
' 1) THEN YOU CALL THE MAIN ROUTINE 'BlinkControls()'
' 2) WHEN THE ROUTINE IS ACTIVE, 'StillBlinking' RETURNS TRUE
' ----------------------------------------------
Public Class cControlBlinker
    Private ControlList As List(Of Control)
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so control colours can be set
    ''' directly in the handler.
    ''' </summary>
    Private WithEvents BlinkTimer As New Timer
    Private CycleCount As Integer
    Private Original_ForeColor As New List(Of System.Drawing.Color)
    Private Original_BackColor As New List(Of System.Drawing.Color)
    Private FadingColorList As New List(Of Drawing.Color)
    Private FadingColorListPtr As Integer

    Public Sub New()
        ControlList = New List(Of Control)
        CycleCount = 0

        ' CREATES FADE LIST (DOWN TO DARKEST GRAY) 
        Dim GrayS As Double = 0.0
        ' Ten additions of 0.1 accumulate to just under 1.0 in binary floating point. The list
        ' therefore ends with 11 entries, from 0.0 to about 1.0.
        Do
            FadingColorList.Add(ColorSchema.Gray(GrayS))
            GrayS += 0.1
        Loop Until GrayS > 1.0
        FadingColorListPtr = 0
    End Sub

    Public ReadOnly Property StillBlinking() As Boolean
        Get
            Return BlinkTimer.Enabled
        End Get
    End Property

    Public Sub AddControl(ByRef Control As Control)
        ControlList.Add(Control)
    End Sub

    ''' <summary>
    ''' Call this only while StillBlinking is False. Otherwise the snapshot captures fading
    ''' colours, and those are what gets restored.
    ''' </summary>
    Public Sub BlinkControls()
        ' COLLECTS ORIGINAL COLORS FIRST (ONCE)
        Original_ForeColor = New List(Of Color)
        Original_BackColor = New List(Of Color)
        For Each C As Control In ControlList
            Original_ForeColor.Add(C.ForeColor)
            Original_BackColor.Add(C.BackColor)
        Next

        BlinkTimer.Interval = 50          ' 20 x PER SEC
        BlinkTimer.Enabled = True
        ' FadingColorListPtr is not reset, so a new run continues the fade where the last one
        ' stopped.
        CycleCount = 0
    End Sub

    Private Sub BlinkTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlinkTimer.Tick
        ' SCANS FADING COLOR LIST
        For Each C As Control In ControlList
            C.ForeColor = FadingColorList(FadingColorListPtr)
            ' BackColor walks the same list backwards, so foreground and background fade in
            ' opposite directions.
            C.BackColor = FadingColorList(FadingColorList.Count - 1 - FadingColorListPtr)
        Next
        FadingColorListPtr += 1
        If FadingColorListPtr > FadingColorList.Count - 1 Then FadingColorListPtr = 0

        CycleCount += 1
        ' CycleCount counts ticks, not passes through the list. Ten ticks at 50 ms end the
        ' blink after about half a second, before one pass through the 11 shades completes.
        If CycleCount = 10 Then
            ' AFTER 10 COLOR CYCLES RESTORES ORIGINAL COLORS
            Dim Ptr As Integer = 0
            ' Colours are restored by position, so ControlList must not change between
            ' BlinkControls and the last tick.
            For Each C As Control In ControlList
                C.ForeColor = Original_ForeColor(Ptr)
                C.BackColor = Original_BackColor(Ptr)
                Ptr += 1
            Next

            BlinkTimer.Enabled = False
        End If
    End Sub
End Class
