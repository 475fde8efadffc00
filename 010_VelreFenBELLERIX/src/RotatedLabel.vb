' A Label that paints its Text rotated by rotationAngle degrees. By default the rotated text is
' centred in the client area; in quadrant mode it is anchored near the corner that matches the
' angle's quadrant. Both property setters store the new value and call Refresh so the label
' repaints immediately. OnPaint measures the text, moves the Graphics origin, rotates, draws at
' (0,0) and resets the transform. It does not call the base Label painting, so the text appears
' only in its rotated form.
Imports System.Drawing

Public Class RotatedLabel
    Inherits System.Windows.Forms.Label

    Private _rotationAngle As Integer
    Private _quadrantMode As Boolean

    Public Property rotationAngle() As Integer
        Get
            Return _rotationAngle
        End Get
        Set(ByVal Value As Integer)
            _rotationAngle = Value
            ' cause the control to redraw here!
            Refresh()
        End Set
    End Property

    Public Property quadrantMode() As Boolean
        Get
            Return _quadrantMode
        End Get
        Set(ByVal Value As Boolean)
            _quadrantMode = Value
            ' cause the control to redraw here!
            Refresh()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' W and H are the measured text box, used to shift the origin so the rotated box lands
        ' inside the control.
        Dim W As Double = e.Graphics.MeasureString(Me.Text, Me.Font).Width
        Dim H As Double = e.Graphics.MeasureString(Me.Text, Me.Font).Height
        ' Get the string rotation angle normalized to -360 to 360.
        Dim string_angle As Double = _rotationAngle Mod 360
        ' Convert to radians.
        string_angle = string_angle / 180.0 * System.Math.PI
        Dim string_brush As New SolidBrush(Me.ForeColor)

        If _quadrantMode Then
            ' Map the angle into the correct quadrant.
            Select Case _rotationAngle
                ' Matches the raw angle, not the normalized one, so values outside -360 to 359
                ' fall to Case Else; for 90, X moves to the full width and Y to H - sin(90°)*H =
                ' 0, so the text hangs down from the top-right corner.
                Case 0 To 89, -360 To -271
                    e.Graphics.TranslateTransform(CInt(System.Math.Sin(string_angle) * H), 0)
                Case 90 To 179, -270 To -181
                    e.Graphics.TranslateTransform(Me.ClientRectangle.Width, CInt(H - System.Math.Sin(string_angle) * H))
                Case 180 To 269, -180 To -91
                    e.Graphics.TranslateTransform(Me.ClientRectangle.Width + CInt(System.Math.Sin(string_angle) * H), Me.ClientRectangle.Height)
                Case Else
                    e.Graphics.TranslateTransform(0, Me.ClientRectangle.Height - CInt(System.Math.Cos(string_angle) * H))
            End Select
        Else
            ' For angle 0 this reduces to ((Width - W) / 2, (Height - H) / 2), the usual centring;
            ' the sine and cosine terms move the origin so the rotated box keeps that centre.
            e.Graphics.TranslateTransform( _
                CInt((Me.ClientRectangle.Width + (H * System.Math.Sin(string_angle)) - W * System.Math.Cos(string_angle)) / 2), _
                CInt((Me.ClientRectangle.Height - (H * System.Math.Cos(string_angle)) - W * System.Math.Sin(string_angle)) / 2) _
            )
        End If

        ' Rotate.
        e.Graphics.RotateTransform(_rotationAngle)

        ' draw the rotated text string.
        e.Graphics.DrawString(Me.Text, Me.Font, string_brush, 0, 0)
        ' Disposed here because a new brush is created on every paint.
        string_brush.Dispose()

        ' reset the transformation.
        e.Graphics.ResetTransform()
    End Sub

End Class
