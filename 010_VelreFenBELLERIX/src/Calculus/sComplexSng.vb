' Single-precision complex number with public real and imaginary parts and an in-place rotation.
Namespace Calculus
Public Structure sComplexSng
    Public Re As Single
    Public Im As Single

#Region "Constructors"
    Public Sub New(ByVal Re As Single)
        Me.Re = Re
    End Sub
    Public Sub New(ByVal Re As Single, ByVal Im As Single)
        Me.New()
        Me.Re = Re
        Me.Im = Im
    End Sub
#End Region

#Region "Math functions"
    ''' <summary>
    ''' Angle is in radians, and the temporaries keep the old Re for the Im step; for example, (1,
    ''' 0) rotated by π/2 gives about (0, 1).
    ''' </summary>
    Public Sub Rotate(ByVal Angle As Double)
        Dim TempX As Double
        Dim TempY As Double
        Dim CA As Double = System.Math.Cos(Angle)
        Dim SA As Double = System.Math.Sin(Angle)
        TempX = Re * CA - Im * SA
        TempY = Im * CA + Re * SA
        Re = TempX
        Im = TempY
    End Sub
#End Region
End Structure
End Namespace
