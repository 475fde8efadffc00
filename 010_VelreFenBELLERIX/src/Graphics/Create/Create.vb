Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Graphics.Create
Public Module Create

	Public Function CreateBMP(ByRef NativArray(,) As NativePixel) As Bitmap
		' The first index is width and the second is height. An empty array gives a zero-sized
		' bitmap, which Bitmap rejects.
		Dim Image As New Bitmap(NativArray.GetUpperBound(0) + 1, NativArray.GetUpperBound(1) + 1 + 0)
		' At 32 bits per pixel each row is Width*4 bytes, which is the stride, so rows are packed
		' with no padding.
		Dim ByteArrayLen As Integer = Image.Width * Image.Height * 4
		Dim R As New Rectangle(0, 0, Image.Width, Image.Height)
		Dim BMD As BitmapData = Image.LockBits(R, ImageLockMode.WriteOnly, PixelFormat.Format32bppRgb)
		Dim Ptr1 As IntPtr = BMD.Scan0
		Dim RGBValues(0 To ByteArrayLen - 1) As Byte
		Dim RGBPtr As Integer = 0
		For Y As Integer = 0 To Image.Height - 1 - 0
			For X As Integer = 0 To Image.Width - 1
				' Bytes are written B, G, R per pixel. The fourth byte is set to 255 (opaque), as
				' libgdiplus keeps it as alpha of the Format32bppArgb bitmap.
				RGBValues(RGBPtr) = NativArray(X, Y).B
				RGBValues(RGBPtr + 1) = NativArray(X, Y).G
				RGBValues(RGBPtr + 2) = NativArray(X, Y).R
				RGBValues(RGBPtr + 3) = 255
				RGBPtr += 4
			Next
		Next
		Marshal.Copy(RGBValues, 0, Ptr1, ByteArrayLen)
		Image.UnlockBits(BMD)
		Return (Image)
	End Function

End Module
End Namespace
