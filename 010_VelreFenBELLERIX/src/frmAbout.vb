Imports System.Management
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' The report is built once, in Load, so custom properties must be added before the form is shown.
''' Later additions do not appear until the form is loaded again.
''' </summary>
Public Class frmAbout
    ''' <summary>
    ''' A temporary filename where the report is hold back and being displayed
    ''' </summary>
    ''' <remarks></remarks>
    Private TempPath As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName & ".html")
    ''' <summary>
    ''' This dictionary holds custom properties to be displayed
    ''' It maps a category name (first level) to a collection of items (2nd level).
    ''' Each item has a specific value.
    ''' </summary>
    ''' <remarks></remarks>
    Private CustomProps As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' Holds the output report
    ''' </summary>
    ''' <remarks>The report shall comply to a table that we can configure.
    ''' We can simply add lines by calling the AddResults method. The counter,
    ''' totals and everything else will be counted/calculated automatically.
    ''' We need to define threshold settings to tell the report builder about
    ''' the expected results.</remarks>
    Private ReportBuilder As New Reporting.cHTMLMeasReport()

    ''' <summary>
    ''' Removes all custom properties
    ''' </summary>
    ''' <remarks>Call AddCustomProps method to add custom properties</remarks>
    Public Sub ClearCustomProps()
        ' Takes effect only for a report built after this call, i.e. before the form loads.
        CustomProps.Clear()
    End Sub

    ''' <summary>
    ''' Add a custom property
    ''' </summary>
    ''' <param name="Category">Category comprising a list of items e.g. 'Hardware setup'</param>
    ''' <param name="PropName">Name of the item e.g. 'VSWR port 1'</param>
    ''' <param name="PropValue">Value of the item e.g. '1.35'</param>
    ''' <remarks>If a category does not exist, then it will be created automatically, otherwise
    ''' the item will be added to the category.</remarks>
    Public Sub AddCustomProps(ByVal Category As String, ByVal PropName As String, ByVal PropValue As String)
        ' The category is created on first use, so callers never create categories themselves.
        If Not CustomProps.ContainsKey(Category) Then
            CustomProps.Add(Category, New Dictionary(Of String, String))
        End If
        ' Dictionary.Add throws ArgumentException if PropName already exists in this category, so
        ' each item name may be added only once per category until ClearCustomProps is called.
        ' Keys compare case-sensitively.
        CustomProps(Category).Add(PropName, PropValue)
    End Sub

    Private Sub frmAbout_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Deletion errors are swallowed so that closing the form never fails because of a locked
        ' or missing temp file.
        If File.Exists(TempPath) Then
            Try
                File.Delete(TempPath)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "About " & Utility.SpecialValues.GetHeaderText
        DisplayInfo()
    End Sub

    ''' <summary>
    ''' Contains the main creation of the report
    ''' </summary>
    ''' <remarks>All items that shall be listed in the report
    ''' are collected here. It includes custom items that have been
    ''' added previously by the custom application.</remarks>
    Private Sub DisplayInfo()
        Dim Reporting As New Utility.cCoreInformation
        '
        ' Add basic stuff
        '
        AddEntry("Generic information", "Software version", Utility.SpecialValues.GetVersionText)
        AddEntry("Generic information", "Software path", Reporting.MyPath)
        AddEntry("Generic information", "OS version", My.Computer.Info.OSFullName)
        ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit process, giving "32-bit" or
        ' "64-bit".
        Me.AddEntry("Generic information", "Application is", (IntPtr.Size * 8).ToString.Trim & "-bit")

        AddEntry("Memory information", "Physical memory", Utility.cCoreInformation.FormatMemory(My.Computer.Info.TotalPhysicalMemory))
        AddEntry("Memory information", "Physical memory free", Utility.cCoreInformation.FormatMemory(My.Computer.Info.AvailablePhysicalMemory))
        AddEntry("Memory information", "This application consumes", Utility.cCoreInformation.FormatMemory(System.Diagnostics.Process.GetCurrentProcess().WorkingSet64))

        ' IIf evaluates both branches; both are constants here, so this has no side effect.
        AddEntry("Remote control", "VISA installed", IIf(InstControl.cVIF.VISAInstalled, "YES", "NO"))
        AddEntry("Remote control", "VISA version", Utility.cCoreInformation.MeasDrivers.VISADriver)
        AddEntry("Remote control", "Secondary VISA", Utility.cCoreInformation.MeasDrivers.VISADriverSec)
        AddEntry("Remote control", "RSIB installed", Utility.cCoreInformation.MeasDrivers.RSIBDriver)
        AddEntry("Remote control", "IEEE installed", Utility.cCoreInformation.MeasDrivers.IEEEDriver)

        '
        ' Add custom stuff
        '
        If CustomProps.Count > 0 Then
            For Each Category As String In CustomProps.Keys
                For Each Item As String In CustomProps(Category).Keys
                    AddEntry(Category, Item, CustomProps(Category).Item(Item))
                Next Item
            Next Category
        End If

        '
        ' Convert report
        '
        ReportBuilder.CategoryName = "Category"
        ' Column captions must be set before GetReport is called.
        ReportBuilder.ItemName = "Parameter"
        ReportBuilder.ValueName = "Value"
        Dim MainReport As String = ReportBuilder.GetReport
        ' WriteAllText overwrites any previous content of the temp file, which the browser then
        ' loads by path.
        File.WriteAllText(TempPath, MainReport)
        wbMain.Refresh()
        wbMain.Navigate(TempPath)
    End Sub

    ''' <summary>
    ''' Shorthand to add an entry (item) to a custom category
    ''' </summary>
    ''' <param name="Header">Header (category) name</param>
    ''' <param name="Item">Item name</param>
    ''' <param name="Value">Item value</param>
    ''' <remarks>Individual parameters are regimented in a structured variable
    ''' and then added to the report builder class.</remarks>
    Private Sub AddEntry(ByVal Header As String, ByVal Item As String, ByVal Value As String)
        ReportBuilder.AddResult(New Reporting.cHTMLMeasReport.sResults(Header, Item, Value))
    End Sub

    ''' <summary>
    ''' Close form and return to calling code
    ''' </summary>
    ''' <param name="sender">Not in use</param>
    ''' <param name="e">Not in use</param>
    ''' <remarks></remarks>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Try to start NI Spy conducting a log
    ''' </summary>
    ''' <param name="sender">Not in use</param>
    ''' <param name="e">Not in use</param>
    ''' <remarks>The NISpy.exe is being run and the registry entries are set accordingly
    ''' to log the remote commands sent by the software using the National Instrument known
    ''' communication driver (VISA, IVI, ...).</remarks>
    Private Sub btnStartNISpyLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStartNISpyLog.Click
        Dim msg As String = String.Empty
        Dim LogName As String
        Dim InstallDir As String
        Dim RegeditNISpyUser As String = "HKEY_CURRENT_USER\SOFTWARE\National Instruments\NI Spy"
        Try
            ' GetValue returns Nothing when the key is missing and the default when only the value
            ' is missing. IsNullOrEmpty below covers both cases.
            InstallDir = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\National Instruments\NI Spy", "InstDir", String.Empty)

            If String.IsNullOrEmpty(InstallDir) Then
                msg = "No registry entry found for NISpy."
            ElseIf Not File.Exists(InstallDir & "NISpy.exe") Then
                msg = "Registry entry for NISpy found, but NISpy.exe is not installed."
            Else
                LogName = Utility.SpecialValues.AssemblyPath & "\NISpy_" & Utility.TimeCalc.TimeAsISO8601FileName(Now()) & ".spy"
                '
                ' Check for user wishes. He shall know what will happen
                ' and where the log will be stored.
                '
                Dim Question As New List(Of String)
                Question.Add("The National Instruments SPY will be start in order to log problems in the remote communication.")
                Question.Add("PLEASE NOTE:")
                Question.Add("1.) The settings will be adjusted to get the best logging result for debug purpose.")
                Question.Add("2.) The log will be automatically stored to")
                Question.Add("      <" & LogName & ">.")
                Question.Add(String.Empty)
                Question.Add("Continue?")
                ' Nothing is written to the registry and nothing is started unless the user
                ' answers Yes.
                If MsgBox(Join(Question.ToArray, Environment.NewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                    '
                    ' Log everything: Start With Capture is set to True and Split Log Files to False.
                    ' By setting a log name and enabling logging, NI-SPY will start making a log file
                    ' right away as soon as the spy process starts via opening NI-SPY.
                    ' 
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Buffer Is Brief", 0)
                    ' Integer values are stored as REG_DWORD. SetValue creates the Options key
                    ' under HKEY_CURRENT_USER if it does not exist yet.
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Export Is Summary", 0)
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Fail Safe Logging", 1)
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "History Depth", 99999)
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Log Enabled", 1)
                    ' The log file name changes on every run because it carries the current time,
                    ' so these options must be rewritten before each start.
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Log File Name", LogName, RegistryValueKind.String)
                    ' 10485760 = 10 * 1024 * 1024, i.e. 10 MiB.
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Log Max Size", 10485760)
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Split Log Files", 0)
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Start With Capture", 1)
                    Microsoft.Win32.Registry.SetValue(RegeditNISpyUser & "\Options", "Stop Logging On Error", 0)
                    '
                    ' Run NISpy
                    '
                    Process.Start(InstallDir & "NISpy.exe")
                End If
            End If
            '
            ' Display error
            '
            If Not String.IsNullOrEmpty(msg) Then MsgBox(msg, MsgBoxStyle.Critical)
        Catch ex As Exception
            ' This catches registry access failures and Process.Start failures alike. They are
            ' reported to the user and never rethrown.
            MsgBox("Exception " & ex.Message & "> occured during NI Spy startup.", MsgBoxStyle.Critical, "Problems during NI Spy start")
        End Try
    End Sub
End Class
