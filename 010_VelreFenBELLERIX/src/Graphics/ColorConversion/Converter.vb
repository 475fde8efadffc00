' Wraps a colour in a new SolidBrush, which the caller owns and must dispose.
Namespace Graphics.ColorConversion

Public Module Converter


  ' ----------------------------------------------------------------------------------------------------
  ' ------ CLASS MEMBER sub

  Public Function ToBrush(ByVal Color As Color) As Brush

    Dim Brush As Brush

    Brush = New SolidBrush(Color)

    Return Brush
  End Function

End Module

End Namespace
