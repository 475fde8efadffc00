' Builds a Color from alpha, hue in degrees and saturation and brightness in 0 to 1, in the HSL
' manner. The hue picks a sextant, which fixes which channel gets the largest, middle and smallest
' value.
Imports VelreFen.BELLERIX.Converter

Namespace Graphics.ColorConversion

Public Module Colors


  ' ----------------------------------------------------------------------------------------------------
  ' ------ CLASS MEMBER function

  ''' <summary>
  ''' a quick and dirty function, for more accurarcy, use RGB<->HSB(HSL) conversion functions
  ''' </summary>
  ''' <param name="Alpha"></param>
  ''' <param name="Hue"></param>
  ''' <param name="Saturation"></param>
  ''' <param name="Brightness"></param>
  ''' <returns></returns>
  ''' <remarks>http://www.codeproject.com/Articles/51006/Color-manipulation-IV-Color-spaces#contact</remarks>
  Public Function ColorFromAHSB(ByVal Alpha As Integer, ByVal Hue As Single, ByVal Saturation As Single, _
  ByVal Brightness As Single) As Color

    ' Any input out of range returns opaque black instead of throwing.
    If 0 > Alpha Or 255 < Alpha Then
      Return Color.Black
    End If
    If 0.0! > Hue Or 360.0! < Hue Then
      Return Color.Black
    End If
    If 0.0! > Saturation Or 1.0! < Saturation Then
      Return Color.Black
    End If
    If 0.0! > Brightness Or 1.0! < Brightness Then
      Return Color.Black
    End If

    ' Zero saturation is gray: all three channels are Brightness*255.
    If 0.0 = Saturation Then Return Color.FromArgb(Alpha, Convert.ToInt32(Brightness * 255.0!), Convert.ToInt32(Brightness * 255.0!), Convert.ToInt32(Brightness * 255.0!))

    Dim fMax As Single
    Dim fMin As Single
    ' fMax and fMin are the highest and lowest channel; Brightness 0.5 and Saturation 1 give 1 and
    ' 0.
    If 0.5 < Brightness Then
      fMax = Brightness - (Brightness * Saturation) + Saturation
      fMin = Brightness + (Brightness * Saturation) - Saturation
    Else
      fMax = Brightness + (Brightness * Saturation)
      fMin = Brightness - (Brightness * Saturation)
    End If

    ' Hue 360 gives sextant 6, which falls to Case Else like sextant 0.
    Dim iSextant As Integer = CInt(System.Math.Floor(Hue / 60.0!))

    If 300.0! <= Hue Then
      Hue = Hue - 360.0!
    End If
    Hue = Hue / 60.0!
    ' Hue becomes a signed offset inside its sextant. Hue 90 gives sextant 1, offset -0.5 and fMid
    ' 0.5, so the colour is RGB 128,255,0.
    Hue = CSng(Hue - (2.0 * System.Math.Floor(((iSextant + 1.0!) Mod 6.0!) / 2.0!)))

    Dim fMid As Single
    If 0 = iSextant Mod 2 Then
      fMid = Hue * (fMax - fMin) + fMin
    Else
      fMid = fMin - Hue * (fMax - fMin)
    End If

    ' set these values to make uncomplicated switch loop
    Dim iMax As Integer = Convert.ToInt32(fMax * 255)
    Dim iMid As Integer = Convert.ToInt32(fMid * 255)
    Dim iMin As Integer = Convert.ToInt32(fMin * 255)

    ' put them in order
    Dim RetColor As Color
    ' Each sextant puts max, mid and min into the channel order for that part of the hue circle.
    Select Case iSextant
      Case 1 : RetColor = Color.FromArgb(Alpha, iMid, iMax, iMin)
      Case 2 : RetColor = Color.FromArgb(Alpha, iMin, iMax, iMid)
      Case 3 : RetColor = Color.FromArgb(Alpha, iMin, iMid, iMax)
      Case 4 : RetColor = Color.FromArgb(Alpha, iMid, iMin, iMax)
      Case 5 : RetColor = Color.FromArgb(Alpha, iMax, iMin, iMid)
      Case Else : RetColor = Color.FromArgb(Alpha, iMax, iMid, iMin)
    End Select

    Return RetColor
  End Function

End Module

End Namespace
