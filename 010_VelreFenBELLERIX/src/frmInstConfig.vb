' Maintains a pool of instrument resource strings in the current user's registry and, optionally,
' lets the user assign named roles to pool entries. Setting InstrumentsToConfig fills
' ConnectionMap with role keys. InitInstrumentAssignment, run on Load, then builds the context
' menu from those keys and loads the grid from the registry, so the property has to be set before
' the form loads. Selecting a row parses its resource into the editor fields, and edits there
' rebuild the resource string that Add, Remove and the connection tests use. Callers read
' assignments back through the default VISARsc property after OK hides the form.
Imports Microsoft.Win32

Public Class frmInstConfig

    Private Const Col_InstID As String = "InstrumentID"
    Private Const Col_Available As String = "Available"
    Private Const Col_Assign As String = "AssignedAs"

    Private IntVISARSC As String = String.Empty
    Private CoreInfo As New VelreFen.BELLERIX.Utility.cCoreInformation
    ''' <summary>
    ''' Slots are numbered values DEVICE1, DEVICE2 and so on, each with a matching USAGEn role. A
    ''' missing value ends the list, while an empty value marks a freed slot that is skipped.
    ''' </summary>
    Private RegPoolRoot As String = "HKEY_CURRENT_USER\Software\Bellefen&Prisator\InstrumentPool"

    'Assigned instruments for assembly
    Private ConnectionMap As New Dictionary(Of String, String)
    ''' <summary>
    ''' Nothing or an empty array hides the role column and removes the assignment menu. Otherwise
    ''' the map is rebuilt from the given roles, and duplicates are dropped silently because Add
    ''' throws on an existing key.
    ''' </summary>
    WriteOnly Property InstrumentsToConfig() As String()
        Set(ByVal value As String())
            Dim isValid As Boolean = True

            If IsNothing(value) Then
                isValid = False
            ElseIf value.Length = 0 Then
                isValid = False
            End If

            If isValid Then
                Dim InstrumentLoop As String
                With ConnectionMap
                    .Clear()
                    For Each InstrumentLoop In value
                        Try
                            .Add(InstrumentLoop, String.Empty)
                        Catch ex As Exception

                        End Try
                    Next
                End With

                dgvInstMap.Columns(2).Visible = True
                dgvInstMap.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
                dgvInstMap.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

                dgvInstMap.ContextMenuStrip = cmsInstAssignment
            Else
                dgvInstMap.Columns(2).Visible = False
                dgvInstMap.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                dgvInstMap.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet

                dgvInstMap.ContextMenuStrip = Nothing
            End If

        End Set
    End Property
    ''' <summary>
    ''' Returns column 0 of every grid row in display order, including empty cells.
    ''' </summary>
    ReadOnly Property VISARscList() As String()
        Get
            Dim RscListLocal As New List(Of String)
            For lP As Integer = 0 To dgvInstMap.RowCount - 1 Step 1
                RscListLocal.Add(CStr(dgvInstMap.Rows(lP).Cells(0).Value))
            Next
            Return RscListLocal.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing for a role that is not in the map, and an empty string for a requested role
    ''' that was never assigned.
    ''' </summary>
    Default ReadOnly Property VISARsc(ByVal ID As String) As String
        Get
            If ConnectionMap.ContainsKey(ID) Then
                Return ConnectionMap(ID)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private Sub cVISARscConfig_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape cancels, whereas OK only hides the form, so a caller can tell the two
            ' outcomes apart.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub cVISARscConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitInstrumentAssignment()
    End Sub

    Public Sub InitInstrumentAssignment()
        Me.ConfigDGV(dgvInstMap)

        cbInterfaceType.Items.Clear()
        ' The RSIB entry is offered only when its driver is installed. Either way "Free Entry"
        ' stays the last item, which ParseVISARsc relies on.
        If Utility.cCoreInformation.MeasDrivers.RSIBDriver = Utility.cCoreInformation.NotInstalled Then
            cbInterfaceType.Items.AddRange(New String() {"GPIB", "LAN (VXI-11)", "Free Entry"})
        Else
            cbInterfaceType.Items.AddRange(New String() {"GPIB", "LAN (VXI-11)", "LAN (RSIB)", "Free Entry"})
        End If

        cbInterfaceNumber.Items.Clear()
        cbInterfaceNumber.Items.AddRange(StringOp.ValToString.Convert((New Long() {0, 1, 2, 3, 4})))


        ' One menu item per role key. Clicking an item assigns that role to the selected row.
        Dim EnumPorts As New Dictionary(Of String, String).KeyCollection(Me.ConnectionMap)
        For Each NxtName As String In EnumPorts
            Me.cmsInstAssignment.Items.Add(NxtName)
        Next
        ' Loading also copies stored USAGE roles into the map, so a previous assignment is
        ' restored without any user action.
        Me.LoadFromRegistry()

    End Sub

    ''' <summary>
    ''' Reads slots from DEVICE1 upward until a value is missing. For example, with DEVICE1 set to a
    ''' resource, DEVICE2 empty and DEVICE3 missing, one row is added and the loop stops at 3. The
    ''' grid is cleared first, but ConnectionMap is not.
    ''' </summary>
    Private Sub LoadFromRegistry()
        Dim CounterValue As Integer = 1
        Dim AliasName As String
        Dim Instrument As String
        dgvInstMap.Rows.Clear()
        Do
            Instrument = CType(Registry.GetValue(RegPoolRoot, ("DEVICE" & CounterValue.ToString.Trim), Nothing), String)
            If Not IsNothing(Instrument) Then
                If Not String.IsNullOrEmpty(Instrument) Then
                    AliasName = CType(Registry.GetValue(RegPoolRoot, ("USAGE" & CounterValue.ToString.Trim), String.Empty), String)
                    dgvInstMap.Rows.Add(Instrument, String.Empty, AliasName)
                    If AliasName.Length > 0 Then
                        ' Sets or adds the entry whether or not the role was passed to
                        ' InstrumentsToConfig.
                        ConnectionMap.Item(AliasName) = Instrument
                    End If
                End If
                CounterValue += 1
            End If
        Loop Until IsNothing(Instrument)
        dgvInstMap.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
    End Sub

    ''' <summary>
    ''' Stops if the resource is already in a slot it reaches. Otherwise it reuses the first emptied
    ''' slot or writes to the first missing number. For example, with DEVICE1=A and DEVICE2 empty,
    ''' storing B writes DEVICE2=B.
    ''' </summary>
    Private Sub StoreInstrumentInRegistry(ByVal InstrumentVISA As String)
        Dim CounterValue As Integer = 1
        Dim Instrument As String

        Do
            Instrument = CType(Registry.GetValue(RegPoolRoot, ("DEVICE" & CounterValue.ToString.Trim), Nothing), String)
            If Not IsNothing(Instrument) Then
                If Instrument = InstrumentVISA Then Exit Sub
                If String.IsNullOrEmpty(Instrument) Then
                    Registry.SetValue(RegPoolRoot, ("DEVICE" & CounterValue.ToString.Trim), InstrumentVISA)
                    Exit Sub
                End If
            Else
                Registry.SetValue(RegPoolRoot, ("DEVICE" & CounterValue.ToString.Trim), InstrumentVISA)
                Exit Sub
            End If
            CounterValue += 1
        Loop
    End Sub

    ''' <summary>
    ''' Every slot holding the resource is blanked rather than deleted. This keeps the numbering
    ''' unbroken, so the load loop continues past it.
    ''' </summary>
    Private Sub RemoveInstrumentInRegistry(ByVal InstrumentVISA As String)
        Dim CounterValue As Integer = 1
        Dim Instrument As String

        Do
            Instrument = CType(Registry.GetValue(RegPoolRoot, ("DEVICE" & CounterValue.ToString.Trim), Nothing), String)
            If IsNothing(Instrument) Then Exit Do
            If Instrument = InstrumentVISA Then
                Registry.SetValue(RegPoolRoot, ("DEVICE" & CounterValue.ToString.Trim), String.Empty)
            End If
            CounterValue += 1
        Loop
    End Sub

    ''' <summary>
    ''' The flag starts True and means "not yet matched". Each recognised prefix sets it to False,
    ''' so the branches after it are skipped. A multi-part string with no known prefix leaves the
    ''' interface type unchanged and the fields cleared.
    ''' </summary>
    Private Sub ParseVISARsc(ByVal StringToAnalyze As String)
        Dim InterpretationDone As Boolean = True
        Dim StringArr As String()

        ' An empty string (or an empty grid cell, Nothing) leaves all fields as they were.
        If String.IsNullOrEmpty(StringToAnalyze) Then Exit Sub

        tbSubSystem.Text = String.Empty
        tbRSCParameter.Text = String.Empty
        ' Changing these controls fires their change handlers, so the composed string is rebuilt
        ' several times during parsing. The call at the end leaves it consistent.
        cbInterfaceNumber.SelectedIndex = 0
        StringArr = Split(StringToAnalyze, "::")

        'Check I/F
        If StringArr.Length = 1 Then
            ' A string without "::" is treated as a free entry and shown whole.
            cbInterfaceType.SelectedIndex = cbInterfaceType.Items.Count - 1
            tbRSCParameter.Text = StringArr(0)
            InterpretationDone = True
        Else
            'GPIB
            If InterpretationDone Then
                If StringArr(0).ToUpper.StartsWith("GPIB") Then
                    cbInterfaceType.SelectedIndex = 0
                    If StringArr(0).Length > 4 Then
                        Try
                            ' The digits after "GPIB" select the list index. Anything that does
                            ' not convert falls back to index 0.
                            cbInterfaceNumber.SelectedIndex = CInt(StringArr(0).Substring(4))
                        Catch ex As Exception
                            cbInterfaceNumber.SelectedIndex = 0
                        End Try
                    End If
                    ' For "GPIB1::20::INSTR" the parameter is "20" and the subsystem is "INSTR".
                    ' The subsystem always comes from the last part, so for four parts such as
                    ' "TCPIP0::host::inst0::INSTR" the third part is not shown.
                    If StringArr.GetUpperBound(0) >= 1 Then
                        tbRSCParameter.Text = StringArr(1)
                    End If
                    If StringArr.GetUpperBound(0) >= 2 Then
                        tbSubSystem.Text = StringArr(StringArr.GetUpperBound(0))
                    End If
                    InterpretationDone = False
                End If
            End If

            'TCPIP
            If InterpretationDone Then
                If StringArr(0).ToUpper.StartsWith("TCPIP") Then
                    cbInterfaceType.SelectedIndex = 1
                    If StringArr(0).Length > 5 Then
                        Try
                            ' Numbers outside the five list entries make SelectedIndex throw,
                            ' which lands in the fallback to 0.
                            cbInterfaceNumber.SelectedIndex = CInt(StringArr(0).Substring(5))
                        Catch ex As Exception
                            cbInterfaceNumber.SelectedIndex = 0
                        End Try
                    End If
                    If StringArr.GetUpperBound(0) >= 1 Then
                        tbRSCParameter.Text = StringArr(1)
                    End If
                    If StringArr.GetUpperBound(0) >= 2 Then
                        tbSubSystem.Text = StringArr(StringArr.GetUpperBound(0))
                    End If
                    InterpretationDone = False
                End If
            End If

            'RSIB
            If InterpretationDone Then
                If StringArr(0).ToUpper.StartsWith("RSIB") Then
                    ' When the RSIB driver is not installed, index 2 selects "Free Entry" instead.
                    cbInterfaceType.SelectedIndex = 2
                    If StringArr.GetUpperBound(0) >= 1 Then
                        tbRSCParameter.Text = StringArr(1)
                    End If
                    If StringArr.GetUpperBound(0) >= 2 Then
                        tbSubSystem.Text = StringArr(StringArr.GetUpperBound(0))
                    End If
                    InterpretationDone = False
                End If
            End If
        End If
        Me.RefreshVISARsc()
    End Sub
    ''' <summary>
    ''' Composes prefix, optional interface number, "::", parameter and optional "::subsystem".
    ''' Index 0 of the number list adds no digit, so GPIB with address 20 gives "GPIB::20". Free
    ''' Entry is detected by its text and passes the parameter through unchanged.
    ''' </summary>
    Private Sub RefreshVISARsc()
        Dim RefVISARsc As String = String.Empty
        If cbInterfaceType.Text <> "Free Entry" Then
            cbInterfaceNumber.Enabled = True
            tbSubSystem.Enabled = True
            Select Case cbInterfaceType.SelectedIndex
                Case 0
                    lblRSCParameter.Text = "GPIB Address"
                    RefVISARsc = "GPIB"
                Case 1
                    lblRSCParameter.Text = "IP Address or Computer Name"
                    RefVISARsc = "TCPIP"
                Case 2
                    lblRSCParameter.Text = "IP Address or Computer Name"
                    RefVISARsc = "RSIB"
            End Select
            If cbInterfaceNumber.SelectedIndex > 0 Then
                RefVISARsc &= cbInterfaceNumber.Text
            End If
            RefVISARsc &= "::"
            RefVISARsc &= tbRSCParameter.Text
            If tbSubSystem.Text.Length > 0 Then
                RefVISARsc &= "::" & tbSubSystem.Text
            End If
        Else
            lblRSCParameter.Text = "Complete VISA Resource String"
            cbInterfaceNumber.Enabled = False
            tbSubSystem.Enabled = False
            RefVISARsc = tbRSCParameter.Text
        End If
        tbCompleteVISARsc.Text = RefVISARsc
    End Sub
    ''' <summary>
    ''' Single, full-row selection means SelectedCells(0).RowIndex always names the row that the
    ''' parse and assignment handlers act on. The grid is read-only, so cells change only through
    ''' code.
    ''' </summary>
    Private Sub ConfigDGV(ByRef DGV As DataGridView)
        With DGV
            .ShowEditingIcon = False
            .MultiSelect = False
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .RowHeadersVisible = False

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
        End With
    End Sub

    ''' <summary>
    ''' A role belongs to one row at a time, so it is first cleared from every row. The selected row
    ''' then receives it, and the map points the role at that row's resource. Without a selected row
    ''' (an empty pool, for example) nothing changes.
    ''' </summary>
    Private Sub cmsInstAssignment_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmsInstAssignment.ItemClicked
        Dim i As Integer

        If dgvInstMap.SelectedCells.Count = 0 Then Exit Sub
        For i = 0 To dgvInstMap.Rows.Count - 1
            If CType(dgvInstMap.Rows(i).Cells(Col_Assign).Value, String) = e.ClickedItem.Text Then
                dgvInstMap.Rows(i).Cells(Col_Assign).Value = String.Empty
            End If
        Next
        dgvInstMap.Rows(dgvInstMap.SelectedCells(0).RowIndex).Cells(Col_Assign).Value = e.ClickedItem.Text
        ' The role points at the row's resource text. This is a copy, so a later change of that
        ' row does not update the map.
        ConnectionMap(e.ClickedItem.Text) = CType(dgvInstMap.Rows(dgvInstMap.SelectedCells(0).RowIndex).Cells(Col_Available).Value, String)
    End Sub

    ''' <summary>
    ''' Only rows with a resource are opened and queried for identification. Empty rows are skipped
    ''' and do not affect the status, so an empty pool shows green.
    ''' </summary>
    Private Sub btnCheckAvailableInstruments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckAvailableInstruments.Click
        Dim Instrument As String
        Dim IndexInst As Integer
        Dim AllInstReady As Boolean = True

        'VISA & IDN Q
        lbAllInstStatus.BackColor = Color.FromKnownColor(KnownColor.Control)
        ' The loop runs on the UI thread, so the button is disabled and repainted immediately to
        ' show that the check is in progress.
        btnCheckAvailableInstruments.Enabled = False
        btnCheckAvailableInstruments.Invalidate()
        btnCheckAvailableInstruments.Refresh()
        For IndexInst = 0 To dgvInstMap.RowCount - 1
            Instrument = CType(dgvInstMap.Rows(IndexInst).Cells(Col_Available).Value, String)
            If Instrument.Length > 0 Then
                If VISATest.OpenDevice(Instrument, False, False) Then
                    dgvInstMap.Rows(IndexInst).Cells(Col_InstID).Value = VISATest.ReadString("*IDN?")
                Else
                    dgvInstMap.Rows(IndexInst).Cells(Col_InstID).Value = "--NOT CONNECTED--"
                    AllInstReady = False
                End If
            End If
        Next
        dgvInstMap.Columns(Col_InstID).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        If AllInstReady Then
            lbAllInstStatus.BackColor = Color.LimeGreen
        Else
            lbAllInstStatus.BackColor = Color.Red
        End If
        btnCheckAvailableInstruments.Enabled = True
        btnCheckAvailableInstruments.Invalidate()
        btnCheckAvailableInstruments.Refresh()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Fires for every selection change, including the ones caused by reloading the grid.
    ''' </summary>
    Private Sub dgvInstMap_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvInstMap.SelectionChanged
        If dgvInstMap.SelectedCells.Count > 0 Then
            Me.ParseVISARsc(CType(dgvInstMap.Rows(dgvInstMap.SelectedCells(0).RowIndex).Cells(Col_Available).Value, String))
        End If
    End Sub

    Private Sub DIAGPRODOPTLISTToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DIAGPRODOPTLISTToolStripMenuItem.Click
        If Me.TestConnection Then
            ' Diagnostic replies can be long, so the read buffer is enlarged before the query.
            ' "<br>" markers are turned into line breaks for the message box.
            VISATest.StringBufferSize = 10000
            MsgBox(VISATest.ReadString("DIAG:PROD:OPT:LIST?").Replace("<br>", Environment.NewLine))
        End If
    End Sub

    Private Sub DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DIAGnosticSERViceHWINfo1ESInstrumentsOnlyToolStripMenuItem.Click
        If Me.TestConnection Then
            VISATest.StringBufferSize = 10000
            MsgBox(VISATest.ReadString("DIAG:SERV:HWIN?", 10000))
        End If
    End Sub

    ''' <summary>
    ''' Opens the currently composed resource rather than the selected row, so it tests unsaved
    ''' edits too.
    ''' </summary>
    Private Function TestConnection() As Boolean
        If VISATest.OpenDevice(tbCompleteVISARsc.Text, False, False) Then
            Me.tbTestResult.Text = VISATest.ReadString("*IDN?")
            Me.tbTestResult.BackColor = Color.LimeGreen
            Return True
        Else
            Me.tbTestResult.Text = "---FAILED---"
            Me.tbTestResult.BackColor = Color.Red
            Return False
        End If
    End Function
    ''' <summary>
    ''' One connection object is shared by the pool check, the test and the diagnostic queries.
    ''' </summary>
    Private VISATest As New InstControl.cVIF

    Private Sub btnAddInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddInstrument.Click
        ' Stores the composed resource, then reloads so the grid mirrors the registry.
        StoreInstrumentInRegistry(Me.tbCompleteVISARsc.Text)
        LoadFromRegistry()
    End Sub

    ''' <summary>
    ''' Any edit to the text fields or lists rebuilds the composed resource at once.
    ''' </summary>
    Private Sub ManualEntry_Text(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRSCParameter.TextChanged, tbSubSystem.TextChanged
        Me.RefreshVISARsc()
    End Sub

    Private Sub ManualEntry_List(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbInterfaceType.SelectedIndexChanged, cbInterfaceNumber.SelectedIndexChanged
        Me.RefreshVISARsc()
    End Sub

    Private Sub btnRemoveInstrument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveInstrument.Click
        ' Removes by the composed string, so the text must match the stored resource exactly.
        Me.RemoveInstrumentInRegistry(Me.tbCompleteVISARsc.Text)
        LoadFromRegistry()
    End Sub

    Private Sub gbConnected_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gbConnected.Enter

    End Sub
End Class
