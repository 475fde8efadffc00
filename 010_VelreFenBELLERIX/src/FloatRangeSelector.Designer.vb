<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FloatRangeSelector
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.tbStart = New System.Windows.Forms.TextBox()
    Me.tbStep = New System.Windows.Forms.TextBox()
    Me.tbStop = New System.Windows.Forms.TextBox()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(5, 1)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(60, 18)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Start"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(71, 1)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(60, 18)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "Stepping"
    Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(137, 1)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(60, 18)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "Stop"
    Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'tbStart
    '
    Me.tbStart.Location = New System.Drawing.Point(5, 22)
    Me.tbStart.Name = "tbStart"
    Me.tbStart.Size = New System.Drawing.Size(60, 20)
    Me.tbStart.TabIndex = 3
    Me.tbStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'tbStep
    '
    Me.tbStep.Location = New System.Drawing.Point(71, 22)
    Me.tbStep.Name = "tbStep"
    Me.tbStep.Size = New System.Drawing.Size(60, 20)
    Me.tbStep.TabIndex = 4
    Me.tbStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'tbStop
    '
    Me.tbStop.Location = New System.Drawing.Point(137, 22)
    Me.tbStop.Name = "tbStop"
    Me.tbStop.Size = New System.Drawing.Size(60, 20)
    Me.tbStop.TabIndex = 5
    Me.tbStop.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'FloatRangeSelector
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.tbStop)
    Me.Controls.Add(Me.tbStep)
    Me.Controls.Add(Me.tbStart)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Name = "FloatRangeSelector"
    Me.Size = New System.Drawing.Size(203, 48)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents tbStart As System.Windows.Forms.TextBox
  Friend WithEvents tbStep As System.Windows.Forms.TextBox
  Friend WithEvents tbStop As System.Windows.Forms.TextBox

End Class
