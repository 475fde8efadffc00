' Tests of 010 VelreFen.BELLERIX: dialogs, controls, graphics, utility, threading and system information.
' The forms and controls need an X display: run under xvfb-run -a. One class, so WinForms runs on one
' thread at a time; forms are shown, read back through their members and controls, then closed.
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.Win32

Namespace Global.VelreFen.BELLERIX.Tests

    ''' <summary>
    ''' Tests that show a form close it in a Finally block, so no window stays open into the next
    ''' test.
    ''' </summary>
    Public Class Bellerix_UI_Tests

        ' Pumps the message loop (timers tick) until Done is True or Ms elapse.
        Private Shared Function PumpUntil(ByVal Done As Func(Of Boolean), ByVal Ms As Integer) As Boolean
            Dim sw As Stopwatch = Stopwatch.StartNew
            ' Done is called on every pass, so a caller can use it to sample state while waiting,
            ' as the blinker test does.
            While Not Done() AndAlso sw.ElapsedMilliseconds < Ms
                ' WinForms timers tick only while this thread pumps messages, so without DoEvents
                ' no timer-driven change would ever happen.
                Application.DoEvents()
                System.Threading.Thread.Sleep(5)
            End While
            ' Done is asked once more, so a condition met right at the timeout still counts; False
            ' means the time ran out.
            Return Done()
        End Function

        Private Shared Function Ctl(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
            ' Find with True also searches nested containers; the first match is taken, and a
            ' missing name throws IndexOutOfRangeException.
            Return CType(Parent.Controls.Find(Name, True)(0), T)
        End Function

        Private Shared Function Paint(ByVal C As Control) As Bitmap
            Dim bmp As New Bitmap(C.Width, C.Height)
            ' DrawToBitmap renders the control even when it sits on no form, which the ring and
            ' label tests rely on.
            C.DrawToBitmap(bmp, New Rectangle(0, 0, C.Width, C.Height))
            Return bmp
        End Function

        Private Shared Function HasPixel(ByVal Bmp As Bitmap, ByVal Col As Color) As Boolean
            For x As Integer = 0 To Bmp.Width - 1
                For y As Integer = 0 To Bmp.Height - 1
                    ' Comparing ToArgb values matches by colour alone; Color equality would also
                    ' compare names, and GetPixel returns unnamed colours.
                    If Bmp.GetPixel(x, y).ToArgb = Col.ToArgb Then Return True
                Next
            Next
            Return False
        End Function

        ' Closes the message box the next action opens and returns its texts (strings held by the box).
        Private Shared Function CaptureMessageBox(ByVal Action As Action) As String
            ' Forms open before the action are remembered, so only the box the action opens is
            ' read and closed.
            Dim Seen As New List(Of Form)
            For Each F As Form In Application.OpenForms
                Seen.Add(F)
            Next
            Dim Texts As New System.Text.StringBuilder
            ' The message box runs its own modal loop, which keeps this timer ticking while Action
            ' is still blocked inside the box.
            Dim Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick, Sub()
                                        ' A copy of OpenForms is walked, because closing a form
                                        ' changes the collection during enumeration.
                                        For Each F As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                                            If Seen.Contains(F) Then Continue For
                                            ' Every string field of the box, public or not, is
                                            ' collected, since the message text may not sit in any
                                            ' control.
                                            For Each Fi As Reflection.FieldInfo In F.GetType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
                                                If Fi.FieldType Is GetType(String) Then Texts.AppendLine(CStr(Fi.GetValue(F)))
                                            Next
                                            For Each C As Control In F.Controls
                                                Texts.AppendLine(C.Text)
                                            Next
                                            Closer.Stop()
                                            ' Closing the box ends its modal loop, so Action
                                            ' returns.
                                            F.Close()
                                        Next
                                    End Sub
            Closer.Start()
            Action()
            ' Stopped again in case the action opened no box, so the timer cannot close a form
            ' opened later.
            Closer.Stop()
            Return Texts.ToString
        End Function

        ' the About dialog writes its HTML report (built-in rows and the caller's row) to its temp
        ' file, deletes it on closing; a second equal item name throws; NI Spy without its registry entry says so.
        <Xunit.Fact>
        Public Sub UI_AboutDialog_ReportAndNISpy()
            Dim f As New frmAbout
            ' One custom row: category, parameter and value.
            f.AddCustomProps("Hardware setup", "VSWR port 1", "1.35")
            ' The same category and parameter a second time throws, and the later DoesNotContain
            ' shows the second value was not stored.
            Xunit.Assert.Throws(Of ArgumentException)(Sub() f.AddCustomProps("Hardware setup", "VSWR port 1", "1.40"))
            ' TempPath is a private instance field read before Show, because the path is needed
            ' after closing to check the deletion.
            Dim TempPath As String = CStr(GetType(frmAbout).GetField("TempPath", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f))
            f.Show()
            Application.DoEvents()
            Try
                Xunit.Assert.StartsWith("About ", f.Text)
                Dim Html As String = IO.File.ReadAllText(TempPath)
                ' Column headers, built-in rows and the custom row; the bitness text comes from
                ' IntPtr.Size, e.g. 8 bytes gives "64-bit".
                For Each Expected As String In New String() {"Category", "Parameter", "Value", "Generic information", "Software version",
                        "OS version", (IntPtr.Size * 8).ToString & "-bit", "Memory information", "Remote control", "VISA installed",
                        "YES", "RSIB installed", "Hardware setup", "VSWR port 1", "1.35"}
                    Xunit.Assert.Contains(Expected, Html)
                Next
                Xunit.Assert.DoesNotContain("1.40", Html)
                ' the process's own working set, not My's (0 under Mono)
                Dim Consumes As String = System.Text.RegularExpressions.Regex.Match(Html, "This application consumes</td><td class=""\w+"">([^<]*)<").Groups(1).Value
                Xunit.Assert.NotEqual(Utility.cCoreInformation.FormatMemory(0L), Consumes)
                Xunit.Assert.NotEqual("", Consumes)
                ' Registry.GetValue returns Nothing when the key or value is missing; only then is
                ' the button expected to report the missing entry.
                If Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\National Instruments\NI Spy", "InstDir", Nothing) Is Nothing Then
                    Dim Msg As String = CaptureMessageBox(Sub() Ctl(Of Button)(f, "btnStartNISpyLog").PerformClick())
                    Xunit.Assert.Contains("No registry entry found for NISpy.", Msg)
                End If
            Finally
                f.Close()
            End Try
            ' Closing the dialog deletes its report file.
            Xunit.Assert.False(IO.File.Exists(TempPath))
        End Sub

        ' pool and roles from the registry, composing, parsing, Add/Remove in the registry, and the
        ' connection check (the VISA stand-in beside the tests answers at every row, and the status turns green).
        ' The user's own pool values are put back afterwards.
        <Xunit.Fact>
        Public Sub UI_InstConfig_PoolRolesComposeAndCheck()
            ' Root is the full path that Registry.GetValue and SetValue need; SubKey is the same
            ' key relative to HKCU for CreateSubKey.
            Const Root As String = "HKEY_CURRENT_USER\Software\Bellefen&Prisator\InstrumentPool"
            Const SubKey As String = "Software\Bellefen&Prisator\InstrumentPool"
            ' Remembered so the vendor key is removed afterwards only if this test created it.
            Dim HadParent As Boolean = Registry.CurrentUser.OpenSubKey("Software\Bellefen&Prisator") IsNot Nothing
            Dim Saved As New Dictionary(Of String, Object)
            Using K As RegistryKey = Registry.CurrentUser.CreateSubKey(SubKey)
                ' Each existing value is saved and deleted, so the dialog starts from a pool
                ' holding only the three values set below.
                For Each N As String In K.GetValueNames() : Saved(N) = K.GetValue(N) : K.DeleteValue(N) : Next
            End Using
            ' DEVICEn holds a resource name and USAGEn its role; DEVICE1 is SA, DEVICE2 has no
            ' role.
            Registry.SetValue(Root, "DEVICE1", "GPIB::20")
            Registry.SetValue(Root, "USAGE1", "SA")
            Registry.SetValue(Root, "DEVICE2", "TCPIP::other")
            Dim f As New frmInstConfig
            Try
                ' The roles the dialog offers, set before Show so they exist when the grid is
                ' filled.
                f.InstrumentsToConfig = New String() {"SA", "SG"}
                f.Show()
                Application.DoEvents()
                Dim Grid As DataGridView = Ctl(Of DataGridView)(f, "dgvInstMap")
                Dim Composed As TextBox = Ctl(Of TextBox)(f, "tbCompleteVISARsc")
                Xunit.Assert.Equal(New String() {"GPIB::20", "TCPIP::other"}, f.VISARscList)
                Xunit.Assert.Equal("SA", CStr(Grid.Rows(0).Cells("AssignedAs").Value))
                ' The indexer maps a role to its resource: an offered but unassigned role gives
                ' "", a role not offered gives Nothing.
                Xunit.Assert.Equal("GPIB::20", f("SA"))
                Xunit.Assert.Equal("", f("SG"))
                Xunit.Assert.Null(f("XX"))

                Ctl(Of ComboBox)(f, "cbInterfaceType").SelectedIndex = 1
                Ctl(Of ComboBox)(f, "cbInterfaceNumber").SelectedIndex = 1
                Ctl(Of TextBox)(f, "tbRSCParameter").Text = "myhost"
                Ctl(Of TextBox)(f, "tbSubSystem").Text = "inst0"
                ' Type "LAN (VXI-11)" gives the TCPIP prefix, board 1 follows it, then host and
                ' subsystem joined by "::".
                Xunit.Assert.Equal("TCPIP1::myhost::inst0", Composed.Text)
                Ctl(Of Button)(f, "btnAddInstrument").PerformClick()
                Ctl(Of Button)(f, "btnAddInstrument").PerformClick()  ' already listed: nothing written
                ' The first Add wrote the next free number after the two existing devices.
                Xunit.Assert.Equal("TCPIP1::myhost::inst0", Registry.GetValue(Root, "DEVICE3", Nothing))
                ' No DEVICE4 shows the second Add wrote nothing.
                Xunit.Assert.Null(Registry.GetValue(Root, "DEVICE4", Nothing))
                Xunit.Assert.Equal(New String() {"GPIB::20", "TCPIP::other", "TCPIP1::myhost::inst0"}, f.VISARscList)

                ' Selecting a row parses it; a TCPIP row without digits resets the interface number.
                Grid.CurrentCell = Grid.Rows(2).Cells(0)
                Xunit.Assert.Equal("TCPIP1::myhost::inst0", Composed.Text)
                Grid.CurrentCell = Grid.Rows(1).Cells(0)
                ' This row has no board digits, and it composes back unchanged.
                Xunit.Assert.Equal("TCPIP::other", Composed.Text)
                Ctl(Of Button)(f, "btnRemoveInstrument").PerformClick()
                ' Remove blanks the DEVICE2 value rather than deleting it, and the list below
                ' skips the blank entry.
                Xunit.Assert.Equal("", Registry.GetValue(Root, "DEVICE2", Nothing))
                Xunit.Assert.Equal(New String() {"GPIB::20", "TCPIP1::myhost::inst0"}, f.VISARscList)

                ' A GPIB row with a board number reads back as it was composed, so Remove finds it.
                Ctl(Of ComboBox)(f, "cbInterfaceType").SelectedIndex = 0
                Ctl(Of ComboBox)(f, "cbInterfaceNumber").SelectedIndex = 2
                Ctl(Of TextBox)(f, "tbRSCParameter").Text = "12"
                Ctl(Of TextBox)(f, "tbSubSystem").Text = "INSTR"
                Ctl(Of Button)(f, "btnAddInstrument").PerformClick()
                ' Moving to row 0 first makes the next assignment a real change of the current
                ' cell.
                Grid.CurrentCell = Grid.Rows(0).Cells(0)
                ' The row is found through VISARscList, relying on the grid rows following its
                ' order, as the earlier selections do.
                Grid.CurrentCell = Grid.Rows(Array.IndexOf(f.VISARscList, "GPIB2::12::INSTR")).Cells(0)
                Xunit.Assert.Equal("GPIB2::12::INSTR", Composed.Text)
                Ctl(Of Button)(f, "btnRemoveInstrument").PerformClick()
                Xunit.Assert.Equal(New String() {"GPIB::20", "TCPIP1::myhost::inst0"}, f.VISARscList)

                ' No RSIB driver here: RSIB is not offered, and Free Entry (the last item) takes the text as it is.
                Dim Types As ComboBox = Ctl(Of ComboBox)(f, "cbInterfaceType")
                ' Only three interface types are listed here, so index 2 is Free Entry.
                Xunit.Assert.Equal(New Object() {"GPIB", "LAN (VXI-11)", "Free Entry"}, Types.Items.Cast(Of Object).ToArray())
                Types.SelectedIndex = 2
                Ctl(Of TextBox)(f, "tbRSCParameter").Text = "MyAlias"
                Xunit.Assert.Equal("MyAlias", Composed.Text)

                ' a role clicked while no row is selected assigns nothing
                Grid.ClearSelection()
                ' Items(1) is the menu's second entry; the assertion checks that SG stays
                ' unassigned.
                Dim Menu As ContextMenuStrip = Grid.ContextMenuStrip      ' the click as the menu reports it
                ' OnItemClicked is protected, so reflection raises ItemClicked exactly as a real
                ' menu click would, without a mouse.
                GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Menu, {New ToolStripItemClickedEventArgs(Menu.Items(1))})
                Xunit.Assert.Equal("", f("SG"))

                Ctl(Of Button)(f, "btnCheckAvailableInstruments").PerformClick()
                Dim Ids As String() = {CStr(Grid.Rows(0).Cells("InstrumentID").Value), CStr(Grid.Rows(1).Cells("InstrumentID").Value)}
                ' the VISA stand-in (stubs/visa) answers *IDN? at every address
                Xunit.Assert.All(Ids, Sub(Id) Xunit.Assert.Contains(",", Id))
                Xunit.Assert.Equal(Color.LimeGreen, Ctl(Of Label)(f, "lbAllInstStatus").BackColor)
            Finally
                f.Close()
                Using K As RegistryKey = Registry.CurrentUser.CreateSubKey(SubKey)
                    ' The test's values are cleared, then the saved ones are written back with
                    ' their original .NET types.
                    For Each N As String In K.GetValueNames() : K.DeleteValue(N) : Next
                    For Each V As KeyValuePair(Of String, Object) In Saved : K.SetValue(V.Key, V.Value) : Next
                End Using
                ' With False, DeleteSubKeyTree does not throw when the key is already gone.
                If Not HadParent Then Registry.CurrentUser.DeleteSubKeyTree("Software\Bellefen&Prisator", False)
            End Try
        End Sub

        ' start/step/stop shown in the boxes, the vector read back, an edited stop, and an empty vector.
        <Xunit.Fact>
        Public Sub UI_FloatRangeSelector_Vector()
            Dim f As New Form
            Dim r As New FloatRangeSelector
            f.Controls.Add(r)
            ' Set before Show; the boxes below show start, step and stop derived from it.
            r.Vector = New Double() {1, 2, 3, 4, 5}
            f.Show()
            Application.DoEvents()
            Try
                Xunit.Assert.Equal(New String() {"1", "1", "5"}, New String() {Ctl(Of TextBox)(r, "tbStart").Text, Ctl(Of TextBox)(r, "tbStep").Text, Ctl(Of TextBox)(r, "tbStop").Text})
                Xunit.Assert.Equal(New Double() {1, 2, 3, 4, 5}, r.Vector)
                Dim tbStop As TextBox = Ctl(Of TextBox)(r, "tbStop")
                tbStop.Text = "7"
                ' Validated normally follows a focus change, which no test input makes, so
                ' OnValidated is invoked directly.
                GetType(Control).GetMethod("OnValidated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(tbStop, New Object() {EventArgs.Empty})
                ' A stop of 7 with start 1 and step 1 gives the seven values 1 to 7.
                Xunit.Assert.Equal(New Double() {1, 2, 3, 4, 5, 6, 7}, r.Vector)
                r.Vector = New Double() {}
                ' An empty vector reads back as the single value 0, not as an empty array.
                Xunit.Assert.Equal(New Double() {0}, r.Vector)
            Finally
                f.Close()
            End Try
        End Sub

        ' the activity ring paints StartColor and StopColor dots; the rotated label's ink turns with its angle.
        <Xunit.Fact>
        Public Sub UI_ActivityRingAndRotatedLabel_Paint()
            ' A still ring without a line, on white, so the red and blue pixels can only come from
            ' the dots.
            Dim ring As New ctrlShowActivity With {.Size = New Size(100, 100), .Active = False, .DrawLine = False,
                                                   .StartColor = Color.Red, .StopColor = Color.Blue, .BackColor = Color.White}
            Dim bmp As Bitmap = Paint(ring)
            Xunit.Assert.True(HasPixel(bmp, Color.Red))
            Xunit.Assert.True(HasPixel(bmp, Color.Blue))
            ring.Dispose()

            ' Returns width over height of the bounding box of dark pixels, which shows whether
            ' the text runs across or down.
            Dim InkAspect = Function(Angle As Integer) As Double
                                ' A fixed square keeps the control's shape out of the ratio; six
                                ' wide letters make the text clearly longer than it is high.
                                Dim l As New RotatedLabel With {.AutoSize = False, .Size = New Size(120, 120), .Text = "WWWWWW",
                                                                .ForeColor = Color.Black, .BackColor = Color.White, .rotationAngle = Angle}
                                Dim b As Bitmap = Paint(l)
                                Dim x0 As Integer = 999, x1 As Integer = -1, y0 As Integer = 999, y1 As Integer = -1
                                For x As Integer = 0 To b.Width - 1
                                    For y As Integer = 0 To b.Height - 1
                                        ' Black ink has R = 0 and the white background R = 255;
                                        ' 128 splits antialiased grey edges between them.
                                        If b.GetPixel(x, y).R < 128 Then
                                            x0 = System.Math.Min(x0, x) : x1 = System.Math.Max(x1, x)
                                            y0 = System.Math.Min(y0, y) : y1 = System.Math.Max(y1, y)
                                        End If
                                    Next
                                Next
                                l.Dispose()
                                ' The bounds are inclusive, hence + 1: ink from x = 10 to 19 is 10
                                ' pixels wide.
                                Return (x1 - x0 + 1) / (y1 - y0 + 1)
                            End Function
            Xunit.Assert.True(InkAspect(0) > 2)
            ' At 90 degrees the ratio flips, so it drops below 0.5.
            Xunit.Assert.True(InkAspect(90) < 0.5)
        End Sub

        ' the blinker walks grey shades and restores the colours; the fader grows and shrinks a panel.
        <Xunit.Fact>
        Public Sub UI_BlinkerAndFader()
            Dim f As New Form With {.Size = New Size(300, 300)}
            Dim lbl As New Label With {.ForeColor = Color.Red, .BackColor = Color.Yellow}
            Dim pnl As New Panel With {.Height = 15, .Top = 120}
            f.Controls.Add(lbl)
            f.Controls.Add(pnl)
            f.Show()
            Try
                Dim Blinker As New cControlBlinker
                Blinker.AddControl(lbl)
                Blinker.BlinkControls()
                Xunit.Assert.True(Blinker.StillBlinking)
                Dim Greys As New HashSet(Of Integer)
                Xunit.Assert.True(PumpUntil(Function()
                                                ' Collects each grey shade (R = G = B) seen while
                                                ' pumping; the label's red and yellow are not grey.
                                                If lbl.ForeColor.R = lbl.ForeColor.G AndAlso lbl.ForeColor.G = lbl.ForeColor.B Then Greys.Add(lbl.ForeColor.R)
                                                Return Not Blinker.StillBlinking
                                            End Function, 5000))
                ' At least three distinct greys shows a walk through shades, not a single flip.
                Xunit.Assert.True(Greys.Count >= 3)
                Xunit.Assert.Equal(Color.Red, lbl.ForeColor)
                Xunit.Assert.Equal(Color.Yellow, lbl.BackColor)

                Dim Fader As New Utility.cControlFader(pnl)
                Fader.ShowLog()
                ' ShowLog grows the panel from 15 to 100 pixels while timers tick.
                Xunit.Assert.True(PumpUntil(Function() pnl.Height = 100, 5000))
                Fader.HideLogDelayed(300)
                ' Right after the call the height is unchanged, since the 300 ms delay cannot pass
                ' without pumping.
                Xunit.Assert.Equal(100, pnl.Height)
                Xunit.Assert.True(PumpUntil(Function() pnl.Height = 15, 5000))
            Finally
                f.Close()
            End Try
        End Sub

        ' auto-or-manual values with and without unit; the file-dialog filter.
        <Xunit.Fact>
        Public Sub UI_AutoOrManualAndDialogFilter()
            Dim v As New cAutoOrManual_dB
            Xunit.Assert.Equal("(auto)", v.Value)
            v.Value = "3.5"
            Xunit.Assert.False(v.Auto)
            Xunit.Assert.Equal(3.5, v.ValueDbl)
            ' The text is formatted through the dB format, not an echo of the entered "3.5".
            Xunit.Assert.Equal(StringOp.ValToString.Convert(3.5, StringOp.ePredefFormats.dB), v.Value)
            v.Value = ""
            Xunit.Assert.True(v.Auto)
            Dim d As New cAutoOrManual_double
            d.Value = "2"
            Xunit.Assert.Equal(2.0, d.ValueDbl)
            Xunit.Assert.DoesNotContain("dB", d.Value)
            ' A description with a pattern in parentheses uses it, e.g. "Text (*.txt)" becomes
            ' "Text (*.txt)|*.txt"; "All" without one gets "*.*".
            Xunit.Assert.Equal("Text (*.txt)|*.txt|All|*.*", DialogService.GetDialogFilterFormated(New String() {"Text (*.txt)", "All"}))
        End Sub

        ' colour maps, pixel matrix and bitmaps (first index = X), and an opaque bitmap from pixels.
        <Xunit.Fact>
        Public Sub UI_ColorSchemaAndCreateBMP()
            ' Reduces a colour to R, G, B, so neither alpha nor colour names affect the
            ' comparisons.
            Dim CS = Function(C As Color) New Integer() {C.R, C.G, C.B}
            Xunit.Assert.Equal(New Integer() {128, 128, 128}, CS(Graphics.ColorSchema.Gray(0.5)))
            Xunit.Assert.Equal(New Integer() {128, 255, 128}, CS(Graphics.ColorSchema.Jet(0.5)))
            Xunit.Assert.Equal(New Integer() {255, 64, 0}, CS(Graphics.ColorSchema.Hot(0.5)))
            Xunit.Assert.Equal(New Integer() {128, 82, 51}, CS(Graphics.ColorSchema.Copper(0.4)))
            ' Gray throws above 1, while Jet returns black for the same input.
            Xunit.Assert.Throws(Of OverflowException)(Function() Graphics.ColorSchema.Gray(1.5))
            Xunit.Assert.Equal(New Integer() {0, 0, 0}, CS(Graphics.ColorSchema.Jet(1.5)))

            ' The first index is X: M(1,0) = 1 and M(1,1) = 0.5, M(0, y) = 0.
            Dim M(,) As Single = {{0.0F, 0.0F}, {1.0F, 0.5F}}
            Dim P(,) As Graphics.NativePixel = Graphics.ColorSchema.GetPixelMatrix(M, Graphics.ColorSchema.eColorSchema.Gray)
            ' P(1,0) comes from M(1,0) = 1, the top of the gray map, so R is 255.
            Xunit.Assert.Equal(CByte(255), P(1, 0).R)
            Dim bmp As Bitmap = Graphics.ColorSchema.CreateSchemaFromMatrix(M, Graphics.ColorSchema.eColorSchema.Jet)
            Xunit.Assert.Equal(New Size(2, 2), bmp.Size)
            ' GetPixel takes (x, y), so pixel (1,1) comes from M(1,1) = 0.5 and pixel (0,1) from
            ' M(0,1) = 0.
            Xunit.Assert.Equal(Graphics.ColorSchema.Jet(0.5).ToArgb, bmp.GetPixel(1, 1).ToArgb)
            Xunit.Assert.Equal(Graphics.ColorSchema.Jet(0).ToArgb, bmp.GetPixel(0, 1).ToArgb)

            Dim One(0, 0) As Graphics.NativePixel
            One(0, 0) = New Graphics.NativePixel(128, 255, 128)
            ' The alpha of the result is 255, so the bitmap is opaque.
            Xunit.Assert.Equal(Color.FromArgb(255, 128, 255, 128).ToArgb, Graphics.Create.CreateBMP(One).GetPixel(0, 0).ToArgb)
        End Sub

        ' aspect-ratio boxes, screen capture, colour helpers.
        <Xunit.Fact>
        Public Sub UI_MetricsScreenCopyAndColourHelpers()
            ' The largest square in 400 × 200 is 200 × 200, centred across: x = (400 − 200) / 2 =
            ' 100.
            Xunit.Assert.Equal(New RectangleF(100, 0, 200, 200), Graphics.MetricServices.GetBoundingBox(New RectangleF(0, 0, 400, 200), 1))
            Dim xy As New Graphics.cXYHelper(0, 0, 200, 400) With {.BoundingBoxRatio = 1}
            ' Now taller than wide: the square is 200, centred vertically at y = (400 − 200) / 2 =
            ' 100.
            Xunit.Assert.Equal(New Rectangle(0, 100, 200, 200), xy.BoundingBox)
            ' The origin (10, 20) is added: x = 10, y = 20 + 100 = 120.
            Xunit.Assert.Equal(New Rectangle(10, 120, 200, 200), New Graphics.cXYHelper(10, 20, 200, 400) With {.BoundingBoxRatio = 1}.BoundingBox)
            Dim Shot As Bitmap = Graphics.cScreenCopy.PerformCapture()
            Xunit.Assert.Equal(Screen.PrimaryScreen.Bounds.Size, Shot.Size)
            ' Hue 400, outside 0 to 360, is expected to give black even at full brightness.
            Xunit.Assert.Equal(Color.Black.ToArgb, Graphics.ColorConversion.ColorFromAHSB(255, 400, 1, 1).ToArgb)
            Xunit.Assert.Equal(Color.FromArgb(255, 128, 128, 128).ToArgb, Graphics.ColorConversion.ColorFromAHSB(255, 0, 0, 0.5).ToArgb)
        End Sub

        ' registry reads (string, DWORD, missing value) and the system/driver inventory.
        <Xunit.Fact>
        Public Sub UI_RegistryAndCoreInformation()
            Const Key As String = "Software\BellerixUITest"
            Registry.SetValue("HKEY_CURRENT_USER\" & Key, "s", "abc")
            ' An Integer is written as a DWORD, which QueryKey returns as the text "42".
            Registry.SetValue("HKEY_CURRENT_USER\" & Key, "d", 42)
            Try
                Xunit.Assert.Equal("abc", RegAccessor.QueryKey(RegAccessor.eScope.HKEY_CURRENT_USER, Key, "s"))
                Xunit.Assert.Equal("42", RegAccessor.QueryKey(RegAccessor.eScope.HKEY_CURRENT_USER, Key, "d"))
                Xunit.Assert.True(String.IsNullOrEmpty(RegAccessor.QueryKey(RegAccessor.eScope.HKEY_CURRENT_USER, Key, "missing")))
            Finally
                Registry.CurrentUser.DeleteSubKeyTree(Key, False)
            End Try
            Dim ci As New Utility.cCoreInformation
            Xunit.Assert.Equal("---", ci.Runtime.CppV2005SP1)
            Xunit.Assert.Equal("---", Utility.cCoreInformation.MeasDrivers.VISADriver)
            ' 1572864 bytes are 1.5 × 1048576 and so shown in MB; 512 bytes are 0.5 × 1024 and
            ' shown in kB. Format uses the current culture, like the code under test.
            Xunit.Assert.Equal(Format(1.5, "0.00") & " MB", Utility.cCoreInformation.FormatMemory(1572864L))
            Xunit.Assert.Equal(Format(0.5, "0.00") & " kB", Utility.cCoreInformation.FormatMemory(512L))
        End Sub

        ' axis scaling of 0..7 and of a 0.03 range; Min = Max keeps the previous scaling.
        <Xunit.Fact>
        Public Sub UI_AutoScaler()
            Dim s As New Utility.cAutoScaler
            ' The values arrive unordered; only their extremes, 0 and 7, matter for the scaling.
            s.StoreExtrema(New Double() {0, 3, 7, 1, 5, 2, 6, 4})
            s.CalcScaling()
            Xunit.Assert.Equal(1.0, s.CalculatedScaling.Intervall)
            Xunit.Assert.Equal(7.0, s.CalculatedScaling.Max)
            Xunit.Assert.Equal(New Double() {0, 1, 2, 3, 4, 5, 6, 7}, s.CalculatedScaling.Scales)
            Xunit.Assert.Equal("0", s.CalculatedScaling.FormatString)
            s.CalcScaling(5.0, 5.0)
            Xunit.Assert.Equal(1.0, s.CalculatedScaling.Intervall)
            s.CalcScaling(0, 0.03)
            ' Compared to nine decimals, because 0.005 is not exact in binary.
            Xunit.Assert.Equal(0.005, s.CalculatedScaling.Intervall, 9)
            Xunit.Assert.Equal("0.000", s.CalculatedScaling.FormatString)
        End Sub

        ' CPU usage of a busy process (100 per busy processor); worker status texts.
        <Xunit.Fact>
        Public Sub UI_ProcessInfoAndThreadInfo()
            Dim pi As New Threading.cProcessInfo(Process.GetCurrentProcess)
            Dim x As Double, Usage As Double
            For n As Integer = 1 To 10      ' a loaded machine may give the busy loop less: a bounded number of tries
                Dim sw As Stopwatch = Stopwatch.StartNew
                ' A 400 ms busy loop; adding to x keeps the loop from being empty.
                While sw.ElapsedMilliseconds < 400
                    x += System.Math.Sqrt(sw.ElapsedTicks)
                End While
                Usage = pi.GetCPUUsage()
                If Usage >= 30 Then Exit For
            Next
            ' The upper bound allows 100 per processor, as the usage is summed over all of them.
            Xunit.Assert.InRange(Usage, 30.0, 100.0 * Environment.ProcessorCount)

            Xunit.Assert.Equal("Sweep: Running", Threading.sThreadInfo.Progress("Sweep", "Running").ToString)
            ' TimingInfo appends ", Time: " and the milliseconds to the "name: text" form of
            ' Progress.
            Xunit.Assert.Equal("Sweep: Read, Time: 12 ms", Threading.sThreadInfo.TimingInfo("Sweep", "Read", 12).ToString)
            Xunit.Assert.Equal("Det: RMS", Threading.sThreadInfo.Report("Det", CrossProjectDef.eDetector.RMS).ToString)
            Xunit.Assert.True(Threading.sThreadInfo.Error("Sweep", "bad").HasErrors)
            Xunit.Assert.False(Threading.sThreadInfo.Succeeded("Sweep").HasErrors)
        End Sub

        ' the compile command and assembly info text (built only; nothing runs a compiler).
        <Xunit.Fact>
        Public Sub UI_VBCompilerCall()
            ' OutputPath prefixes the doc and output files, joined with a backslash.
            Dim c As New Compiler.cVBCompilerCall With {.OutputPath = "out"}
            Dim Cmd As String = c.CreateCompileCommand("C:\Windows", New List(Of String) From {"a.vb", "b.vb"}, "Lib1")
            ' The default target is Library: the output is a .dll, the XML doc named after the
            ' assembly, and the System.dll reference lies under the given Windows folder.
            Xunit.Assert.Equal(c.CompilerLocation & " /noconfig /nologo /imports:Microsoft.VisualBasic,System,System.Collections,System.Collections.Generic,System.Diagnostics" &
                               " /reference:C:\Windows\Microsoft.NET\Framework\v2.0.50727\System.dll /define:""CONFIG=\""Release\"",MyType=\""Windows\"",PLATFORM=\""AnyCPU\""""" &
                               " /debug- /optimize+ /removeintchecks+ /optionexplicit+ /optionstrict+ /target:Library /doc+ /doc:out\Lib1.xml /out:out\Lib1.dll a.vb b.vb", Cmd)
            c.TargetType = Compiler.cVBCompilerCall.eTargetType.WinEXE
            ' WinEXE switches the target switch and turns the output extension into .exe.
            Xunit.Assert.Contains(" /target:WinEXE /doc+ /doc:out\App.xml /out:out\App.exe ", c.CreateCompileCommand("C:\Windows", New List(Of String) From {"a.vb"}, "App"))
            Dim g As Guid = Guid.NewGuid
            Dim Info As String = Compiler.cVBCompilerCall.CreateAssemblyInfo("Lib1", g, False, New Version(1, 2, 3, 4))
            Xunit.Assert.Contains("<Assembly: AssemblyTitle(""Lib1"")>", Info)
            ' The GUID appears in its default dashed form, as Guid.ToString gives it.
            Xunit.Assert.Contains("<Assembly: Guid(""" & g.ToString & """)>", Info)
            Xunit.Assert.Contains("<Assembly: AssemblyVersion(""1.2.3.4"")>", Info)
            Xunit.Assert.Contains("<Assembly: ComVisible(False)>", Info)
        End Sub

    End Class

End Namespace
