Imports VelreFen.BELLERIX.Graphics.Create
Imports VelreFen.BELLERIX.Graphics.ColorSchema


Namespace Graphics.ColorSchema

Public Module SchemaCreation

  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  ''' <summary>
  ''' create bitmap treating the given matrix as color values by applying a RGB ColorTable by Schema name
  ''' </summary>
  ''' <param name="Matrix">color values</param>
  ''' <param name="Schema">Schema name</param>
  ''' <returns>bitmap</returns>
  ''' <remarks>translation form MATLAB colormap demo.htmlF'S colormap function</remarks>
  Public Function CreateSchemaFromMatrix(ByRef Matrix(,) As Single, ByVal Schema As eColorSchema) As Bitmap

    ' Pixel has the same bounds as Matrix, so each value lands in the pixel with the same indices.
    Dim Pixel(0 To Matrix.GetUpperBound(0), 0 To Matrix.GetUpperBound(1)) As NativePixel

    ' A schema value not listed here leaves Pixel unfilled before the bitmap is created.
    Select Case Schema
      Case eColorSchema.Bone
        For i As Integer = 0 To Matrix.GetUpperBound(0)
          For m As Integer = 0 To Matrix.GetUpperBound(1)
            Bone(Matrix(i, m), Pixel(i, m))
          Next
        Next
      Case eColorSchema.Copper
        For i As Integer = 0 To Matrix.GetUpperBound(0)
          For m As Integer = 0 To Matrix.GetUpperBound(1)
            Copper(Matrix(i, m), Pixel(i, m))
          Next
        Next
      Case eColorSchema.Hot
        For i As Integer = 0 To Matrix.GetUpperBound(0)
          For m As Integer = 0 To Matrix.GetUpperBound(1)
            Hot(Matrix(i, m), Pixel(i, m))
          Next
        Next
      Case eColorSchema.Jet
        For i As Integer = 0 To Matrix.GetUpperBound(0)
          For m As Integer = 0 To Matrix.GetUpperBound(1)
            Jet(Matrix(i, m), Pixel(i, m))
          Next
        Next
    End Select
    Return Create.CreateBMP(Pixel)
  End Function

End Module

End Namespace
