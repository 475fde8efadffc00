' A spinner control that draws Segments circles evenly spaced on a ring, each filled with a colour
' interpolated from StartColor to StopColor. The colour assigned to each slot advances by one slot
' per draw. A 250 ms timer started in the constructor creates a Graphics on each tick and calls
' UpdateActivity, and OnPaint calls it too. Rotation therefore advances on every paint as well as
' on every tick while Active is True. Setters that change geometry set MustClear, so the next draw
' erases the old circles before drawing at the new positions.
Imports System.ComponentModel

Public Class ctrlShowActivity
    ''' <summary>
    ''' Slot offset added to each segment index, kept between 0 and Segments - 1.
    ''' </summary>
    Private Rotation As Integer = 0
    Private WithEvents UpdateTimer As New Timer()
    Private ColorPalette() As SolidBrush
    Private MustClear As Boolean = False
    Private MyActive As Boolean = True
    Private MyDrawLine As Boolean = True
    Private MySegments As Integer = 8
    Private MyCircleDistance As Integer = 5
    Private MyStartColor As Color = Color.FromArgb(&H0, &H9D, &HEC)
    Private MyStopColor As Color = Color.FromArgb(&HAE, &HB5, &HBB)
    Private MyLineColor As Color = Color.DarkGray

    ''' <summary>
    ''' Only stops Rotation from advancing; the timer keeps ticking and redrawing the same frame.
    ''' </summary>
    Public Property Active() As Boolean
        Get
            Return MyActive
        End Get
        Set(ByVal value As Boolean)
            MyActive = value
        End Set
    End Property

    Public Property DrawLine() As Boolean
        Get
            Return MyDrawLine
        End Get
        Set(ByVal value As Boolean)
            If MyDrawLine <> value Then
                MustClear = True
            End If
            MyDrawLine = value
        End Set
    End Property

    ''' <summary>
    ''' Passed straight through to the timer, in milliseconds.
    ''' </summary>
    Public Property UpdateInterval() As Integer
        Get
            Return UpdateTimer.Interval
        End Get
        Set(ByVal value As Integer)
            UpdateTimer.Interval = value
        End Set
    End Property

    Public Property Segments() As Integer
        Get
            Return MySegments
        End Get
        Set(ByVal value As Integer)
            If MySegments <> value Then
                MustClear = True
            End If
            MySegments = value
        End Set
    End Property

    Public Property CircleDistance() As Integer
        Get
            Return MyCircleDistance
        End Get
        Set(ByVal value As Integer)
            If MyCircleDistance <> value Then
                MustClear = True
            End If
            MyCircleDistance = value
        End Set
    End Property

    ''' <summary>
    ''' Colour changes need no MustClear: the palette is rebuilt on every draw and the circles are
    ''' filled at the same positions, overwriting the old colours.
    ''' </summary>
    Public Property StartColor() As Color
        Get
            Return MyStartColor
        End Get
        Set(ByVal value As Color)
            MyStartColor = value
        End Set
    End Property

    Public Property StopColor() As Color
        Get
            Return MyStopColor
        End Get
        Set(ByVal value As Color)
            MyStopColor = value
        End Set
    End Property

    Public Property LineColor() As Color
        Get
            Return MyLineColor
        End Get
        Set(ByVal value As Color)
            MyLineColor = value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        UpdateActivity(e.Graphics)
    End Sub

    Private Sub UpdateActivity(ByRef Graphics As System.Drawing.Graphics)
        Try
            Dim Radius As Double
            Dim NewRadius As Double

            If MustClear Then
                Graphics.Clear(BackColor)
                MustClear = False
            End If
            ' Rebuilds Segments brushes on every draw, with StartColor at index 0 and StopColor at
            ' the last index.
            ReDim ColorPalette(Segments - 1)

            For nCtr As Integer = 0 To ColorPalette.GetUpperBound(0)
                ColorPalette(nCtr) = FadeColor(StartColor, StopColor, ColorPalette.GetUpperBound(0), nCtr)
            Next

            ' Holds the smaller of Width and Height, so the ring fits a square at the top-left of
            ' the control.
            Radius = IIf(Width < Height, Width, Height)
            Dim StartAngle As Double

            ' Half the angular spacing is π/n; a circle radius r with r = sin(π/n)·(R - r), where
            ' R = Radius/2, lets neighbours touch, and CircleDistance is subtracted to leave a
            ' gap, e.g. n = 8, Radius = 100: 0.3827·50/1.3827 ≈ 13.84, minus 5 gives 8.84.
            StartAngle = System.Math.Sin(2 * System.Math.PI / (2 * ColorPalette.Length))
            NewRadius = StartAngle * (Radius / 2) / (1 + StartAngle) - CircleDistance

            ' The outline pen is CircleDistance wide and is drawn before the fill, so only its
            ' outer half stays visible as a ring around each circle.
            Dim DerLinePen As New Pen(LineColor, CircleDistance)
            Dim Phi As Double
            Dim Y As Double
            Dim X As Double

            For nCtr As Integer = 0 To ColorPalette.GetUpperBound(0)
                ' X uses Sin and Y uses Cos with screen Y pointing down, so Phi = 0 is the bottom
                ' centre and rising Phi moves bottom, right, top, left; adding Rotation shifts
                ' every colour one slot per draw.
                Phi = 2 * System.Math.PI * ((nCtr + Rotation) / ColorPalette.Length)
                X = Radius / 2 + (Radius / 2 - NewRadius) * System.Math.Sin(Phi)
                Y = Radius / 2 + (Radius / 2 - NewRadius) * System.Math.Cos(Phi)
                If DrawLine Then
                    Graphics.DrawEllipse(DerLinePen, CSng(X - NewRadius), CSng(Y - NewRadius), CSng(2 * NewRadius), CSng(2 * NewRadius))
                End If
                Graphics.FillEllipse(ColorPalette(nCtr), CSng(X - NewRadius), CSng(Y - NewRadius), CSng(2 * NewRadius), CSng(2 * NewRadius))
            Next
            ' Wraps after the last slot so Phi repeats every Segments draws.
            If Active Then
                Rotation += 1
                If Rotation > ColorPalette.GetUpperBound(0) Then
                    Rotation = 0
                End If
            End If
        Catch ex As Exception
            ' Nothing
        End Try
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        With UpdateTimer
            .Interval = 250
            .Enabled = True
        End With
    End Sub

    ''' <summary>
    ''' Linear interpolation per channel with Temp = Idx / Steps, so Idx 0 gives StartColor and Idx
    ''' = Steps gives StopColor, e.g. 8 segments have Steps 7 and Idx 3 lies 3/7 of the way; alpha
    ''' is always opaque.
    ''' </summary>
    Private Function FadeColor(ByVal StartColor As Color, ByVal StopColor As Color, ByVal Steps As Integer, ByVal Idx As Integer) As SolidBrush
        Dim Temp As Double = CDbl(Idx) / CDbl(Steps)

        Dim R1 As Double = StartColor.R + ((CDbl(StopColor.R) - CDbl(StartColor.R)) * Temp)
        Dim G1 As Double = StartColor.G + ((CDbl(StopColor.G) - CDbl(StartColor.G)) * Temp)
        Dim B1 As Double = StartColor.B + ((CDbl(StopColor.B) - CDbl(StartColor.B)) * Temp)

        Return New SolidBrush(Color.FromArgb(R1, G1, B1))
    End Function

    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateTimer.Tick
        Try
            If Not IsNothing(Me) Then
                ' Draws outside the paint cycle on a Graphics that is disposed after each tick, so
                ' the spinner animates without invalidating the control.
                Using Canvas As System.Drawing.Graphics = CreateGraphics()
                    UpdateActivity(Canvas)
                End Using
            End If
        Catch ex As Exception
            ' Nothing
        End Try
    End Sub
End Class
