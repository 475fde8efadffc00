' Turns a 2-D grid of Single values into colour pixels or a bitmap using one of five palettes,
' whose formulas are written for values from 0 to 1. CreateSchemaFromMatrix calls GetPixelMatrix,
' which picks the palette once and runs each cell through the pixel-form Sub of that palette. That
' Sub wraps the Color-returning Function of the same name, and Create.CreateBMP then builds the
' bitmap.
Namespace Graphics
Public Partial Class ColorSchema

	Public Enum eColorSchema As Byte
		Bone
		Copper
		Hot
		Jet

		Gray
	End Enum

	Public Shared Function GetPixelMatrix(ByRef Matrix(,) As Single, ByVal Schema As eColorSchema) As NativePixel(,)
		' ReMatrix gets the same bounds as Matrix, so input cell (X, Y) fills pixel (X, Y); the
		' Select sits outside the loops so the palette is chosen once, not per cell.
		Dim ReMatrix(Matrix.GetUpperBound(0), Matrix.GetUpperBound(1)) As NativePixel
		Select Case Schema
			Case eColorSchema.Gray
				For X As Integer = 0 To Matrix.GetUpperBound(0)
					For Y As Integer = 0 To Matrix.GetUpperBound(1)
						Gray(Matrix(X, Y), ReMatrix(X, Y))
					Next
				Next
			Case eColorSchema.Bone
				For X As Integer = 0 To Matrix.GetUpperBound(0)
					For Y As Integer = 0 To Matrix.GetUpperBound(1)
						Bone(Matrix(X, Y), ReMatrix(X, Y))
					Next
				Next
			Case eColorSchema.Copper
				For X As Integer = 0 To Matrix.GetUpperBound(0)
					For Y As Integer = 0 To Matrix.GetUpperBound(1)
						Copper(Matrix(X, Y), ReMatrix(X, Y))
					Next
				Next
			Case eColorSchema.Hot
				For X As Integer = 0 To Matrix.GetUpperBound(0)
					For Y As Integer = 0 To Matrix.GetUpperBound(1)
						Hot(Matrix(X, Y), ReMatrix(X, Y))
					Next
				Next
			Case eColorSchema.Jet
				For X As Integer = 0 To Matrix.GetUpperBound(0)
					For Y As Integer = 0 To Matrix.GetUpperBound(1)
						Jet(Matrix(X, Y), ReMatrix(X, Y))
					Next
				Next
		End Select
		Return ReMatrix
	End Function


	''' <summary>
	''' Matrix is only read; its first dimension becomes the bitmap width and its second the height.
	''' </summary>
	Public Shared Function CreateSchemaFromMatrix(ByRef Matrix(,) As Single, ByVal Schema As eColorSchema) As Bitmap
		Dim ReMatrix(,) As NativePixel
		Dim ABitmap As Bitmap

		ReMatrix = GetPixelMatrix(Matrix, Schema)
		ABitmap = Graphics.Create.CreateBMP(ReMatrix)
		Return ABitmap
	End Function


	Public Shared Function Gray(ByVal X As Double) As System.Drawing.Color
		' CByte rounds half to even, so X = 0.5 gives 127.5 and thus 128.
		Dim V As Byte = CByte(X * 255)
		Return System.Drawing.Color.FromArgb(V, V, V)
	End Function

	Public Shared Function Bone(ByVal X As Double) As System.Drawing.Color
		Dim B As Byte
		Dim K As Double = 1.2083333333333333
		Dim G As Byte

		' IIf evaluates both branches and returns Object, hence the CDbl. Example X = 0.5: R = 255
		' * 0.4375 gives 112, G = 255 * (K * 0.5 - 0.125) gives 122, B = 255 * 0.5625 gives 143.
		Dim R As Byte = CByte(255 * CDbl(IIf(X < 0.75, X * 0.875, 1.375 * X - 0.375)))
		G = CByte(255 * CDbl(IIf(X < 0.375, 0.875 * X, IIf(X >= 0.75, 0.875 * X + 0.125, K * X - 0.125))))
		B = CByte(255 * CDbl(IIf(X < 0.375, K * X, 0.875 * X + 0.125)))

		Return System.Drawing.Color.FromArgb(R, G, B)
	End Function

	Public Shared Function Copper(ByVal X As Double) As System.Drawing.Color
		If X = 1 Then
			Return Drawing.Color.FromArgb(0, 0, 0)
		End If

		Dim B As Byte
		Dim G As Byte

		' Red rises as 1.25 * X until it saturates at 0.8; green and blue stay linear. Example X =
		' 0.5: R 159, G 102, B 64.
		Dim R As Byte = CByte(255 * CDbl(IIf(X < 0.8, X * 1.25, 1)))
		G = CByte(255 * (0.8 * X))
		B = CByte(255 * (0.5 * X))

		Return System.Drawing.Color.FromArgb(R, G, B)
	End Function

	Public Shared Function Hot(ByVal X As Double) As System.Drawing.Color
		Dim B As Byte
		Dim G As Byte

		If X = 1 Then
			Return Drawing.Color.FromArgb(0, 0, 0)
		End If

		' Red ramps over 0 to 0.4, green over 0.4 to 0.8, blue over 0.8 to 1. Example X = 0.6: R
		' 255, G = 255 * 0.5 gives 128, B 0.
		Dim R As Byte = CByte(255 * CDbl(IIf(X < 0.4, X * 2.5, 1)))
		G = CByte(255 * CDbl(IIf(X >= 0.8, 1, IIf(X < 0.4, 0, 2.5 * X - 1.0#))))
		B = CByte(255 * CDbl(IIf(X >= 0.8, 5.0# * X - 4.0#, 0)))

		Return System.Drawing.Color.FromArgb(R, G, B)
	End Function

	Public Shared Function Jet(ByVal X As Double) As System.Drawing.Color
		Dim B As Byte
		Dim G As Byte
		Dim R As Byte

		' A boundary value such as 0.125 takes the first Case containing it. Values outside 0 to 1
		' match no Case, so R, G and B stay 0 (black). Example X = 0.5: R 128, G 255, B 128.
		Select Case X
			Case 0 To 0.125
				R = 0
				G = 0
				B = CByte(255 * (0.5 + 4.0# * X))
			Case 0.125 To 0.375
				R = 0
				G = CByte(255 * (4.0# * X - 0.5))
				B = 255
			Case 0.375 To 0.625
				R = CByte(255 * (4.0# * X - 1.5))
				G = 255
				B = CByte(255 * (2.5 - 4.0# * X))
			Case 0.625 To 0.875
				R = 255
				G = CByte(255 * (3.5 - 4.0# * X))
				B = 0
			Case 0.875 To 1.0
				R = CByte(255 * (4.5 - 4.0# * X))
				G = 0
				B = 0
		End Select

		Return System.Drawing.Color.FromArgb(R, G, B)
	End Function

	''' <summary>
	''' Pixel forms of the palette functions: P gets the colour of the same-named function.
	''' </summary>
	Public Shared Sub Gray(ByVal X As Double, ByRef P As NativePixel)
		P = New NativePixel(Gray(X))
	End Sub

	Public Shared Sub Bone(ByVal X As Double, ByRef P As NativePixel)
		P = New NativePixel(Bone(X))
	End Sub

	Public Shared Sub Copper(ByVal X As Double, ByRef P As NativePixel)
		P = New NativePixel(Copper(X))
	End Sub

	Public Shared Sub Hot(ByVal X As Double, ByRef P As NativePixel)
		P = New NativePixel(Hot(X))
	End Sub

	Public Shared Sub Jet(ByVal X As Double, ByRef P As NativePixel)
		P = New NativePixel(Jet(X))
	End Sub

End Class
End Namespace
