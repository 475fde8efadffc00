Namespace FileIO

    ''' <summary>
    ''' Modal editor of FormatDescriptionEditor: a PropertyGrid on a copy of the description and
    ''' OK/Cancel. The copy is kept in a plain field, so FormatDescription can still be read after
    ''' Dispose; on OK it holds the edited values, on Cancel the caller keeps its own value.
    ''' </summary>
    Public Class frmFormatDescriptionStructure
        Inherits System.Windows.Forms.Form

        Private MyFormatDescription As cFormatDescription
        Private WithEvents Grid As PropertyGrid
        Private WithEvents btnOK As Button
        Private WithEvents btnCancel As Button

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.Grid = New PropertyGrid
            Me.btnOK = New Button
            Me.btnCancel = New Button
            Me.SuspendLayout()

            Me.Grid.Location = New Point(8, 8)
            Me.Grid.Size = New Size(416, 400)
            Me.Grid.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Me.Grid.PropertySort = PropertySort.Categorized

            Me.btnOK.Text = "OK"
            Me.btnOK.Location = New Point(268, 416)
            Me.btnOK.Size = New Size(75, 23)
            Me.btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btnOK.DialogResult = DialogResult.OK

            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.Location = New Point(349, 416)
            Me.btnCancel.Size = New Size(75, 23)
            Me.btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btnCancel.DialogResult = DialogResult.Cancel

            Me.ClientSize = New Size(432, 447)
            Me.Controls.Add(Me.Grid)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.btnCancel)
            Me.AcceptButton = Me.btnOK
            Me.CancelButton = Me.btnCancel
            Me.FormBorderStyle = FormBorderStyle.SizableToolWindow
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            Me.Text = "File format description"
            Me.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Setting takes a copy of the value (Nothing gives a new default description) and shows
        ''' it in the grid; reading returns that copy with the edits made so far.
        ''' </summary>
        Public Property FormatDescription() As cFormatDescription
            Get
                Return MyFormatDescription
            End Get
            Set(ByVal Value As cFormatDescription)
                If Value Is Nothing Then
                    MyFormatDescription = New cFormatDescription
                Else
                    MyFormatDescription = Value.CreateCopy
                End If
                Me.Grid.SelectedObject = MyFormatDescription
            End Set
        End Property

    End Class

End Namespace
