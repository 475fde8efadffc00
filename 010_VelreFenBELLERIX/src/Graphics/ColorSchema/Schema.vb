Namespace Graphics.ColorSchema

Public Module Schema


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  ''' <summary>
  ''' returns bone color schema for given X in the range of O to 1.  
  ''' X is mapped to the range of color schema array and a interpolated color is returned
  ''' </summary>
  ''' <param name="X">point of interest</param>
  ''' <returns>color at location X in the schema</returns>
  ''' <remarks></remarks>
  Public Function Bone(ByVal X As Double) As Color

    Dim RColor As Byte = 0
    Dim GColor As Byte = 0
    Dim BColor As Byte = 0
    Dim Slope As Double = 29 / 24

    ' X is expected in 0 to 1. A channel fraction outside 0 to 1 makes CByte throw an
    ' OverflowException. X = 0 gives black and X = 1 gives white.
    RColor = CByte(255 * CDbl(IIf((X < 3 / 4), X * 7 / 8, 11 / 8 * X - 3 / 8)))
    GColor = CByte(255 * CDbl(IIf((X < 3 / 8), 7 / 8 * X, IIf((X >= 3 / 4), 7 / 8 * X + 1 / 8, Slope * X - 1 / 8))))
    BColor = CByte(255 * CDbl(IIf((X < 3 / 8), Slope * X, 7 / 8 * X + 1 / 8)))

    Dim Color As Color = Color.FromArgb(RColor, GColor, BColor)

    Return Color
  End Function


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  ''' <summary>
  ''' returns copper color schema for given X in the range of O to 1.  
  ''' X is mapped to the range of color schema array and a interpolated color is returned
  ''' </summary>
  ''' <param name="X">point of interest</param>
  ''' <returns>color at location X in the schema</returns>
  ''' <remarks></remarks>
  Public Function Copper(ByVal X As Double) As Color

    Dim RColor As Byte = 0
    Dim GColor As Byte = 0
    Dim BColor As Byte = 0

    ' X exactly 1 returns black, not the colour the formulas would give (255, 204, 128).
    If 1 = X Then Return System.Drawing.Color.FromArgb(0, 0, 0)


    ' Red saturates from X = 0.8 on, e.g. X = 0.4 gives (128, 82, 51).
    RColor = CByte(255 * CDbl(IIf((X < 0.8), X * 1.25, 1)))
    GColor = CByte(255 * (0.8 * X))
    BColor = CByte(255 * (0.5 * X))

    Dim Color As Color = Color.FromArgb(RColor, GColor, BColor)

    Return Color
  End Function


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  ''' <summary>
  ''' returns hot color schema for given X in the range of O to 1.  
  ''' X is mapped to the range of color schema array and a interpolated color is returned
  ''' </summary>
  ''' <param name="X">point of interest</param>
  ''' <returns>color at location X in the schema</returns>
  ''' <remarks></remarks>
  Public Function Hot(ByVal X As Double) As Color

    Dim RColor As Byte = 0
    Dim GColor As Byte = 0
    Dim BColor As Byte = 0

    ' X exactly 1 returns black, not the white the formulas would give.
    If 1 = X Then Return System.Drawing.Color.FromArgb(0, 0, 0)

    ' Red ramps up below 0.4, green between 0.4 and 0.8, and blue above 0.8. For example, X = 0.6
    ' gives (255, 128, 0).
    RColor = CByte(255 * CDbl(IIf((X < 0.4), X * 2.5, 1)))
    GColor = CByte(255 * CDbl(IIf((X >= 0.8), 1, IIf((X < 0.4), 0, 2.5 * X - 1))))
    BColor = CByte(255 * CDbl(IIf((X >= 0.8), 5 * X - 4, 0)))

    Dim Color As Color = Color.FromArgb(RColor, GColor, BColor)

    Return Color
  End Function


  ' ----------------------------------------------------------------------------------------------------
  ' ------ MODULE MEMBER function

  ''' <summary>
  ''' returns jet color schema for given X in the range of O to 1.  
  ''' X is mapped to the range of color schema array and a interpolated color is returned
  ''' </summary>
  ''' <param name="X">point of interest</param>
  ''' <returns>color at location X in the schema</returns>
  ''' <remarks></remarks>
  Public Function Jet(ByVal X As Double) As Color

    Dim RColor As Byte = 0
    Dim GColor As Byte = 0
    Dim BColor As Byte = 0

    ' The first matching Case wins, so a boundary such as 0.125 belongs to the lower segment. X
    ' outside 0 to 1 matches no Case and stays black. X = 0.5 gives (128, 255, 128).
    Select Case X
      Case 0 To 0.125
        RColor = 0
        GColor = 0
        BColor = CByte(255 * (0.5 + 4 * X))
      Case 0.125 To 0.375
        RColor = 0
        GColor = CByte(255 * (4 * X - 0.5))
        BColor = CByte(255)
      Case 0.375 To 0.625
        RColor = CByte(255 * (4 * X - 1.5))
        GColor = CByte(255)
        BColor = CByte(255 * (2.5 - 4 * X))
      Case 0.625 To 0.875
        RColor = CByte(255)
        GColor = CByte(255 * (3.5 - 4 * X))
        BColor = CByte(0)
      Case 0.875 To 1
        RColor = CByte(255 * (4.5 - 4 * X))
        GColor = CByte(0)
        BColor = CByte(0)
    End Select

    Dim Color As Color = Color.FromArgb(RColor, GColor, BColor)

    Return Color
  End Function

End Module

End Namespace
