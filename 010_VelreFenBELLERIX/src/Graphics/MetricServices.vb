' Geometry helpers for drawing: a three-byte RGB pixel, fitting a box of given width-to-height
' ratio centred in an area, mapping fractional coordinates into that box, and capturing the
' primary screen. In cXYHelper, setting BoundingBoxRatio computes the inner box BBox once, and
' RectangleF, Rectangle, CircleAround and PointF all scale through it. Changing Left, Top, Width
' or Height does not recompute BBox, so the ratio must be set after them.
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Graphics
''' <summary>
''' Holds only red, green and blue; the Color constructor drops alpha, and CreateBMP writes 255 as
''' the fourth byte.
''' </summary>
Public Structure NativePixel
	Dim R, G, B As Byte
	Public Sub New(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte)
		Me.R = R
		Me.G = G
		Me.B = B
	End Sub
	Public Sub New(ByVal Value As Drawing.Color)
		Me.R = Value.R
		Me.G = Value.G
		Me.B = Value.B
	End Sub
End Structure

Public Class MetricServices
	''' <summary>
	''' Shrinks one side so Width / Height equals BBRatio, then centres the box. X and Y come from
	''' the area's width and height alone, not its Left and Top. Example: 200 x 100 area, ratio 1
	''' gives width 100, X = 50, Y = 0.
	''' </summary>
	Public Shared Function GetBoundingBox(ByRef GraphArea As RectangleF, ByVal BBRatio As Double) As RectangleF
		Dim ABoundingBox As RectangleF
		ABoundingBox.X = GraphArea.Left
		ABoundingBox.Y = GraphArea.Top
		ABoundingBox.Width = GraphArea.Width
		ABoundingBox.Height = GraphArea.Height
		If ABoundingBox.Height * BBRatio > ABoundingBox.Width Then
			ABoundingBox.Height = ABoundingBox.Width / BBRatio
		End If
		If ABoundingBox.Width * (1 / BBRatio) > ABoundingBox.Height Then
			ABoundingBox.Width = ABoundingBox.Height / (1 / BBRatio)
		End If
		ABoundingBox.X = (GraphArea.Width - ABoundingBox.Width) / 2
		ABoundingBox.Y = (GraphArea.Height - ABoundingBox.Height) / 2
		Return ABoundingBox
	End Function


	Public Shared Function GetRectangle(ByRef RectF As RectangleF) As Rectangle
		' Rectangle takes Integer arguments, so each Single is rounded by VB's implicit
		' conversion.
		Dim Area As New Rectangle(RectF.X, RectF.Y, RectF.Width, RectF.Height)
		Return Area
	End Function

End Class

Public Class cXYHelper

	Private MyLeft, MyTop, MyWidth, MyHeight As Single

	Public Property Left() As Single
		Get
			Return MyLeft
		End Get
		Set(ByVal Value As Single)
			MyLeft = Value
		End Set
	End Property

	Public Property Top() As Single
		Get
			Return MyTop
		End Get
		Set(ByVal Value As Single)
			MyTop = Value
		End Set
	End Property
	Public Property Width() As Single
		Get
			Return MyWidth
		End Get
		Set(ByVal Value As Single)
			MyWidth = Value
		End Set
	End Property

	Public Property Height() As Single
		Get
			Return MyHeight
		End Get
		Set(ByVal Value As Single)
			MyHeight = Value
		End Set
	End Property

	''' <summary>
	''' BBox stays all zero until BoundingBoxRatio is assigned.
	''' </summary>
	Dim BBox As RectangleF
	Public ReadOnly Property BoundingBox() As Rectangle
		Get
			Dim Area As New Rectangle(BBox.X, BBox.Y, BBox.Width, BBox.Height)
			Return Area
		End Get
	End Property


	Dim MyBoundingBoxRatio As Double = Double.NaN
	Public Property BoundingBoxRatio() As Double
		Get
			Return MyBoundingBoxRatio
		End Get
		Set(ByVal Value As Double)
			' NaN means no ratio, and BBox is then a copy of the full area.
			MyBoundingBoxRatio = Value
			If Double.IsNaN(value) = False Then
				AdjustBBox()
			Else
				BBox.X = Left
				BBox.Y = Top
				BBox.Width = Width
				BBox.Height = Height
			End If
		End Set
	End Property


	Public Sub New(ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single)
		Me.Left = Left
		Me.Top = Top
		Me.Width = Width
		Me.Height = Height
	End Sub


	Public Sub New(ByVal Box As RectangleF)
		Left = Box.Left
		Top = Box.Top
		Width = Box.Width
		Height = Box.Height
	End Sub

	Public Function RectangleF(ByVal X As Double, ByVal Y As Double, _
			ByVal Width As Double, ByVal Height As Double) As Drawing.RectangleF

		' Inputs are fractions of BBox; X and Width are divided by the ratio so that, once a ratio
		' is set, a horizontal unit spans as many pixels as a vertical one. Example: BBox (60, 20,
		' 100, 100), ratio 1, call (0.5, 0.5, 0.1, 0.1) gives (110, 70, 10, 10).
		Dim Ratio As Double = If(Double.IsNaN(BoundingBoxRatio), 1, BoundingBoxRatio)
		X = BBox.X + BBox.Width * X / Ratio
		Y = BBox.Y + BBox.Height * Y
		Width = BBox.Width * Width / Ratio
		Height = BBox.Height * Height

		Dim Area As New Drawing.RectangleF(X, Y, Width, Height)
		Return Area

	End Function

	Public Function Rectangle(ByVal X As Double, ByVal Y As Double, _
			ByVal Width As Double, ByVal Height As Double) As Drawing.Rectangle
		Return Drawing.Rectangle.Round(RectangleF(X, Y, Width, Height))
	End Function

	Public Function CircleAround(ByVal X As Double, ByVal Y As Double, ByVal Radius As Double) As Drawing.RectangleF
		' Gives the square enclosing a circle of that radius centred at (X, Y), in the same
		' fractional units.
		Return RectangleF(CSng(X - Radius), CSng(Y - Radius), CSng(Radius * 2), CSng(Radius * 2))
	End Function

	Public Function PointF(ByVal X As Single, ByVal Y As Single) As Drawing.PointF
		' The location of a zero-size mapped rectangle is the mapped point.
		Return RectangleF(X, Y, 0, 0).Location
	End Function

	''' <summary>
	''' Same fitting as MetricServices.GetBoundingBox, but the centred box is offset by Left and
	''' Top. Example: Left 10, Top 20, 200 x 100, ratio 1 gives BBox (60, 20, 100, 100).
	''' </summary>
	Private Sub AdjustBBox()
		BBox.X = Left
		BBox.Y = Top
		BBox.Width = Width
		BBox.Height = Height

		If BBox.Height * BoundingBoxRatio > BBox.Width Then
			BBox.Height = BBox.Width / BoundingBoxRatio
		End If
		If BBox.Width * (1 / BoundingBoxRatio) > BBox.Height Then
			BBox.Width = BBox.Height / (1 / BoundingBoxRatio)
		End If
		BBox.X = Left + (Width - BBox.Width) / 2
		BBox.Y = Top + (Height - BBox.Height) / 2
	End Sub


End Class

Public Class cScreenCopy
	''' <summary>
	''' The Graphics is disposed by Using; the returned bitmap belongs to the caller.
	''' </summary>
	Public Shared Function PerformCapture() As Bitmap
		Dim ScreenRectangle As Rectangle = Windows.Forms.Screen.PrimaryScreen.Bounds
		Dim Image As New Bitmap(ScreenRectangle.Width, ScreenRectangle.Height, PixelFormat.Format32bppArgb)
		Using Graph As Drawing.Graphics = Drawing.Graphics.FromImage(Image)
			Graph.CopyFromScreen(ScreenRectangle.X, ScreenRectangle.Y, 0, 0, ScreenRectangle.Size, CopyPixelOperation.SourceCopy)
		End Using
		Return Image
	End Function
End Class
End Namespace
