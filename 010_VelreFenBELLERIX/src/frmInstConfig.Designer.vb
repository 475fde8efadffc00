<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInstConfig))
        Me.gbConnected = New System.Windows.Forms.GroupBox
        Me.lbAllInstStatus = New System.Windows.Forms.Label
        Me.dgvInstMap = New System.Windows.Forms.DataGridView
        Me.Available = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.InstrumentID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.AssignedAs = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cmsInstAssignment = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnCheckAvailableInstruments = New System.Windows.Forms.Button
        Me.gbInstConfig = New System.Windows.Forms.GroupBox
        Me.btnRemoveInstrument = New System.Windows.Forms.Button
        Me.lbSpecialCommands = New System.Windows.Forms.Label
        Me.cmsInstCommands = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.IDNToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OPTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DIAGPRODOPTLISTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnAddInstrument = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblRSCParameter = New System.Windows.Forms.Label
        Me.tbRSCParameter = New System.Windows.Forms.TextBox
        Me.tbSubSystem = New System.Windows.Forms.TextBox
        Me.tbCompleteVISARsc = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.tbTestResult = New System.Windows.Forms.TextBox
        Me.cbInterfaceNumber = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cbInterfaceType = New System.Windows.Forms.ComboBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.gbConnected.SuspendLayout()
        CType(Me.dgvInstMap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbInstConfig.SuspendLayout()
        Me.cmsInstCommands.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbConnected
        '
        Me.gbConnected.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbConnected.Controls.Add(Me.lbAllInstStatus)
        Me.gbConnected.Controls.Add(Me.dgvInstMap)
        Me.gbConnected.Controls.Add(Me.btnCheckAvailableInstruments)
        Me.gbConnected.Location = New System.Drawing.Point(12, 12)
        Me.gbConnected.Name = "gbConnected"
        Me.gbConnected.Size = New System.Drawing.Size(468, 206)
        Me.gbConnected.TabIndex = 0
        Me.gbConnected.TabStop = False
        Me.gbConnected.Text = "Instrument Assignment"
        '
        'lbAllInstStatus
        '
        Me.lbAllInstStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbAllInstStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lbAllInstStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbAllInstStatus.Location = New System.Drawing.Point(435, 173)
        Me.lbAllInstStatus.Name = "lbAllInstStatus"
        Me.lbAllInstStatus.Size = New System.Drawing.Size(19, 27)
        Me.lbAllInstStatus.TabIndex = 6
        '
        'dgvInstMap
        '
        Me.dgvInstMap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvInstMap.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInstMap.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Available, Me.InstrumentID, Me.AssignedAs})
        Me.dgvInstMap.ContextMenuStrip = Me.cmsInstAssignment
        Me.dgvInstMap.Location = New System.Drawing.Point(13, 19)
        Me.dgvInstMap.Name = "dgvInstMap"
        Me.dgvInstMap.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInstMap.Size = New System.Drawing.Size(441, 148)
        Me.dgvInstMap.TabIndex = 3
        '
        'Available
        '
        Me.Available.HeaderText = "Available Instruments"
        Me.Available.Name = "Available"
        '
        'InstrumentID
        '
        Me.InstrumentID.HeaderText = "Instrument ID"
        Me.InstrumentID.Name = "InstrumentID"
        Me.InstrumentID.ReadOnly = True
        '
        'AssignedAs
        '
        Me.AssignedAs.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.AssignedAs.HeaderText = "Assigned As"
        Me.AssignedAs.Name = "AssignedAs"
        Me.AssignedAs.ReadOnly = True
        '
        'cmsInstAssignment
        '
        Me.cmsInstAssignment.Name = "cmsInstAssignment"
        Me.cmsInstAssignment.Size = New System.Drawing.Size(61, 4)
        '
        'btnCheckAvailableInstruments
        '
        Me.btnCheckAvailableInstruments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCheckAvailableInstruments.Location = New System.Drawing.Point(13, 173)
        Me.btnCheckAvailableInstruments.Name = "btnCheckAvailableInstruments"
        Me.btnCheckAvailableInstruments.Size = New System.Drawing.Size(416, 27)
        Me.btnCheckAvailableInstruments.TabIndex = 4
        Me.btnCheckAvailableInstruments.Text = "Check all instrument connections"
        Me.btnCheckAvailableInstruments.UseVisualStyleBackColor = True
        '
        'gbInstConfig
        '
        Me.gbInstConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstConfig.Controls.Add(Me.btnRemoveInstrument)
        Me.gbInstConfig.Controls.Add(Me.lbSpecialCommands)
        Me.gbInstConfig.Controls.Add(Me.Label1)
        Me.gbInstConfig.Controls.Add(Me.btnAddInstrument)
        Me.gbInstConfig.Controls.Add(Me.Label6)
        Me.gbInstConfig.Controls.Add(Me.Label5)
        Me.gbInstConfig.Controls.Add(Me.lblRSCParameter)
        Me.gbInstConfig.Controls.Add(Me.tbRSCParameter)
        Me.gbInstConfig.Controls.Add(Me.tbSubSystem)
        Me.gbInstConfig.Controls.Add(Me.tbCompleteVISARsc)
        Me.gbInstConfig.Controls.Add(Me.Label4)
        Me.gbInstConfig.Controls.Add(Me.tbTestResult)
        Me.gbInstConfig.Controls.Add(Me.cbInterfaceNumber)
        Me.gbInstConfig.Controls.Add(Me.Label3)
        Me.gbInstConfig.Controls.Add(Me.cbInterfaceType)
        Me.gbInstConfig.Location = New System.Drawing.Point(12, 224)
        Me.gbInstConfig.Name = "gbInstConfig"
        Me.gbInstConfig.Size = New System.Drawing.Size(468, 160)
        Me.gbInstConfig.TabIndex = 1
        Me.gbInstConfig.TabStop = False
        Me.gbInstConfig.Text = "Selected instrument"
        '
        'btnRemoveInstrument
        '
        Me.btnRemoveInstrument.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveInstrument.Location = New System.Drawing.Point(159, 120)
        Me.btnRemoveInstrument.Name = "btnRemoveInstrument"
        Me.btnRemoveInstrument.Size = New System.Drawing.Size(66, 27)
        Me.btnRemoveInstrument.TabIndex = 13
        Me.btnRemoveInstrument.Text = "Remove"
        Me.btnRemoveInstrument.UseVisualStyleBackColor = True
        '
        'lbSpecialCommands
        '
        Me.lbSpecialCommands.BackColor = System.Drawing.Color.Silver
        Me.lbSpecialCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbSpecialCommands.ContextMenuStrip = Me.cmsInstCommands
        Me.lbSpecialCommands.Location = New System.Drawing.Point(9, 120)
        Me.lbSpecialCommands.Name = "lbSpecialCommands"
        Me.lbSpecialCommands.Size = New System.Drawing.Size(71, 27)
        Me.lbSpecialCommands.TabIndex = 12
        Me.lbSpecialCommands.Text = "Commands"
        Me.lbSpecialCommands.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmsInstCommands
        '
        Me.cmsInstCommands.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IDNToolStripMenuItem, Me.OPTToolStripMenuItem, Me.DIAGPRODOPTLISTToolStripMenuItem, Me.DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem, Me.DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem})
        Me.cmsInstCommands.Name = "cmsInstCommands"
        Me.cmsInstCommands.Size = New System.Drawing.Size(366, 114)
        '
        'IDNToolStripMenuItem
        '
        Me.IDNToolStripMenuItem.Name = "IDNToolStripMenuItem"
        Me.IDNToolStripMenuItem.Size = New System.Drawing.Size(365, 22)
        Me.IDNToolStripMenuItem.Text = "*IDN? (All instruments)"
        '
        'OPTToolStripMenuItem
        '
        Me.OPTToolStripMenuItem.Name = "OPTToolStripMenuItem"
        Me.OPTToolStripMenuItem.Size = New System.Drawing.Size(365, 22)
        Me.OPTToolStripMenuItem.Text = "*OPT? (All instruments)"
        '
        'DIAGPRODOPTLISTToolStripMenuItem
        '
        Me.DIAGPRODOPTLISTToolStripMenuItem.Name = "DIAGPRODOPTLISTToolStripMenuItem"
        Me.DIAGPRODOPTLISTToolStripMenuItem.Size = New System.Drawing.Size(365, 22)
        Me.DIAGPRODOPTLISTToolStripMenuItem.Text = "DIAG:PROD:OPT:LIST? (Software Platform instruments only)"
        '
        'DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem
        '
        Me.DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem.Name = "DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem"
        Me.DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem.Size = New System.Drawing.Size(365, 22)
        Me.DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem.Text = "DIAG:SERV:HWIN? (1ES instruments only)"
        '
        'DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem
        '
        Me.DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem.Name = "DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem"
        Me.DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem.Size = New System.Drawing.Size(365, 22)
        Me.DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem.Text = "DIAG:SERV:STES:RES? (1ES instruments only)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 71)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "VISA String:"
        '
        'btnAddInstrument
        '
        Me.btnAddInstrument.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddInstrument.Location = New System.Drawing.Point(86, 120)
        Me.btnAddInstrument.Name = "btnAddInstrument"
        Me.btnAddInstrument.Size = New System.Drawing.Size(67, 27)
        Me.btnAddInstrument.TabIndex = 4
        Me.btnAddInstrument.Text = "Add"
        Me.btnAddInstrument.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(166, 19)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 17)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Number"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(64, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(96, 15)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Interface"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRSCParameter
        '
        Me.lblRSCParameter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRSCParameter.Location = New System.Drawing.Point(238, 21)
        Me.lblRSCParameter.Name = "lblRSCParameter"
        Me.lblRSCParameter.Size = New System.Drawing.Size(159, 15)
        Me.lblRSCParameter.TabIndex = 8
        Me.lblRSCParameter.Text = "---"
        Me.lblRSCParameter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbRSCParameter
        '
        Me.tbRSCParameter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbRSCParameter.Location = New System.Drawing.Point(238, 41)
        Me.tbRSCParameter.Name = "tbRSCParameter"
        Me.tbRSCParameter.Size = New System.Drawing.Size(159, 20)
        Me.tbRSCParameter.TabIndex = 7
        '
        'tbSubSystem
        '
        Me.tbSubSystem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSubSystem.Location = New System.Drawing.Point(403, 41)
        Me.tbSubSystem.Name = "tbSubSystem"
        Me.tbSubSystem.Size = New System.Drawing.Size(52, 20)
        Me.tbSubSystem.TabIndex = 6
        '
        'tbCompleteVISARsc
        '
        Me.tbCompleteVISARsc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbCompleteVISARsc.Location = New System.Drawing.Point(104, 68)
        Me.tbCompleteVISARsc.Name = "tbCompleteVISARsc"
        Me.tbCompleteVISARsc.ReadOnly = True
        Me.tbCompleteVISARsc.Size = New System.Drawing.Size(351, 20)
        Me.tbCompleteVISARsc.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(92, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Instrument Status:"
        '
        'tbTestResult
        '
        Me.tbTestResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTestResult.Location = New System.Drawing.Point(104, 94)
        Me.tbTestResult.Name = "tbTestResult"
        Me.tbTestResult.ReadOnly = True
        Me.tbTestResult.Size = New System.Drawing.Size(351, 20)
        Me.tbTestResult.TabIndex = 3
        '
        'cbInterfaceNumber
        '
        Me.cbInterfaceNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbInterfaceNumber.FormattingEnabled = True
        Me.cbInterfaceNumber.Location = New System.Drawing.Point(166, 41)
        Me.cbInterfaceNumber.Name = "cbInterfaceNumber"
        Me.cbInterfaceNumber.Size = New System.Drawing.Size(66, 21)
        Me.cbInterfaceNumber.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Address"
        '
        'cbInterfaceType
        '
        Me.cbInterfaceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbInterfaceType.FormattingEnabled = True
        Me.cbInterfaceType.Location = New System.Drawing.Point(64, 41)
        Me.cbInterfaceType.Name = "cbInterfaceType"
        Me.cbInterfaceType.Size = New System.Drawing.Size(96, 21)
        Me.cbInterfaceType.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(415, 390)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(65, 27)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmInstConfig
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 423)
        Me.Controls.Add(Me.gbConnected)
        Me.Controls.Add(Me.gbInstConfig)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(500, 450)
        Me.Name = "frmInstConfig"
        Me.Text = "Instrument Connection Configuration"
        Me.gbConnected.ResumeLayout(False)
        CType(Me.dgvInstMap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbInstConfig.ResumeLayout(False)
        Me.gbInstConfig.PerformLayout()
        Me.cmsInstCommands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbConnected As System.Windows.Forms.GroupBox
    Friend WithEvents gbInstConfig As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbInterfaceType As System.Windows.Forms.ComboBox
    Friend WithEvents cbInterfaceNumber As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tbCompleteVISARsc As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbTestResult As System.Windows.Forms.TextBox
    Friend WithEvents tbRSCParameter As System.Windows.Forms.TextBox
    Friend WithEvents tbSubSystem As System.Windows.Forms.TextBox
    Friend WithEvents lblRSCParameter As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents dgvInstMap As System.Windows.Forms.DataGridView
    Friend WithEvents cmsInstAssignment As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCheckAvailableInstruments As System.Windows.Forms.Button
    Friend WithEvents cmsInstCommands As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents IDNToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OPTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DIAGPRODOPTLISTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DIAGnostic12SERViceSTEStRESult1ESInstrumentsOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lbSpecialCommands As System.Windows.Forms.Label
    Friend WithEvents btnAddInstrument As System.Windows.Forms.Button
    Friend WithEvents btnRemoveInstrument As System.Windows.Forms.Button
    Friend WithEvents Available As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents InstrumentID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AssignedAs As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lbAllInstStatus As System.Windows.Forms.Label
End Class
