Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.Management
Imports System.IO
Imports System.DirectoryServices

Namespace Utility
''' <summary>
''' This class holds core system information.
''' </summary>
Public Class cCoreInformation
  ''' <summary>
  ''' Holds the path where the application resides
  ''' </summary>
  Public MyPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)

  ''' <summary>
  ''' Text returned for a component that is not installed
  ''' </summary>
  Public Const NotInstalled As String = "---"

  ''' <summary>
  ''' Holds the defined VXI-Plug and Play path
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared VXIPath As String

  ''' <summary>
  ''' Holds the registered IVI-driver-base path
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared IVIPath As String

  '''<summary>
  ''' Holds user Domain
  ''' </summary>
  ''' <remarks></remarks>
  Public Domain As String = Environment.UserDomainName

  ''' <summary>
  ''' Holds the date the system was installed from an admin/user standpoint, not Windows
  ''' </summary>
  Public SystemInstalled As Date

  ''' <summary>
  ''' Stores the runtimes of the system
  ''' </summary>
  Public Runtime As sRuntimeStruct

  ''' <summary>
  ''' Gives access to the measurement drivers
  ''' </summary>
  Public MeasDriver As MeasDrivers

  ''' <summary>
  ''' Stores the used MATLAB runtime
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum eMatLabVersions
    V6_0
    V6_1
    V6_5
    V6_5_1
    V7
    V7_0_1
    V7_0_4
    V7_1
    V7_2
    V7_3
  End Enum

  ''' <summary>
  ''' Retrieves all the runtime stuff
  ''' </summary>
  Public Structure sRuntimeStruct
    ''' <summary>
    ''' Get Intel IPP Version
    ''' </summary>
    Public IntelIPP As String
    ''' <summary>
    ''' Get C++ Version
    ''' </summary>
    Public CppV2005SP1 As String
    ''' <summary>
    ''' Get MATLAB runtimes
    ''' </summary>
    ''' <remarks></remarks>
    Public MatLab As SortedList(Of eMatLabVersions, String)
    ''' <summary>
    ''' Get VB Runtime version
    ''' </summary>
    ReadOnly Property VB6() As String
      Get
        ' Each read checks the file again, because nothing is cached; a missing file gives
        ' NotInstalled.
        Dim Runtime As String = Environment.SystemDirectory + "\msvbvm60.dll"

        If File.Exists(Runtime) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Runtime)
          Return FileVersion.ProductVersion + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property
    ''' <summary>
    ''' Get CVI Runtimes
    ''' </summary>
    ReadOnly Property CVI() As String
      Get
        Dim Runtime As String = Environment.SystemDirectory + "\cvirte.dll"

        If File.Exists(Runtime) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Runtime)
          Return FileVersion.ProductVersion + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property
    ''' <summary>
    ''' Gets MSI
    ''' </summary>
    ReadOnly Property MSI() As String
      Get
        Dim Runtime As String = Environment.SystemDirectory + "\msi.dll"

        If File.Exists(Runtime) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Runtime)
          Return FileVersion.ProductVersion + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property
    ''' <summary>
    ''' Gets NI GUI
    ''' </summary>
    ReadOnly Property NIGUI() As String
      Get
        Dim Runtime As String = Environment.SystemDirectory + "\cwui.ocx"

        If File.Exists(Runtime) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Runtime)
          Return FileVersion.ProductVersion + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property
    ''' <summary>
    ''' Gets NI 3DGraph
    ''' </summary>
    ReadOnly Property NI3DGraph() As String
      Get
        Dim Runtime As String = Environment.SystemDirectory + "\cw3dgrph.ocx"

        If File.Exists(Runtime) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Runtime)
          Return FileVersion.ProductVersion + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property
    ''' <summary>
    ''' Gets NI Analysis
    ''' </summary>
    ReadOnly Property NIAnalysis() As String
      Get
        Dim Runtime As String = Environment.SystemDirectory + "\cwanalysis.ocx"

        If File.Exists(Runtime) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Runtime)
          Return FileVersion.ProductVersion + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property
  End Structure

  ''' <summary>
  ''' Holds various drivers names
  ''' </summary>
  Public Class MeasDrivers

    ''' <summary>
    ''' Get IEEE-Driver
    ''' </summary>
    Public Shared ReadOnly Property IEEEDriver() As String
      Get
        Dim Driver As String
        ' GPIB-32.dll is checked first and sicl32.dll only when it is absent, so at most one IEEE
        ' driver is reported.
        Driver = Environment.SystemDirectory + "\GPIB-32.dll"

        If File.Exists(Driver) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
          Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
        Else
          Driver = Environment.SystemDirectory + "\sicl32.dll"
          If File.Exists(Driver) = True Then
            Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
            Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
          Else
            Return NotInstalled
          End If
        End If
      End Get
    End Property

    ''' <summary>
    ''' Get RSIB-Driver
    ''' </summary>
    Public Shared ReadOnly Property RSIBDriver() As String
      Get
        ' VXIPath is Shared but is only filled by the cCoreInformation constructor. Before any
        ' instance exists it is Nothing, and the check looks for "\RsViRsib.dll".
        Dim Driver = VXIPath & "\RsViRsib.dll"

        If File.Exists(Driver) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
          Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property

    ''' <summary>
    ''' Get NI-Visa
    ''' </summary>
    Public Shared ReadOnly Property VISADriver() As String
      Get
        Dim Driver = Environment.SystemDirectory + "\visa32.dll"
        If File.Exists(Driver) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
          Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property

    ''' <summary>
    ''' Get Agilent-Visa
    ''' </summary>
    Public Shared ReadOnly Property VISADriverSec() As String
      Get
        Dim Driver = Environment.SystemDirectory + "\agvisa32.dll"
        If File.Exists(Driver) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
          Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property

    ''' <summary>
    ''' Get SI-Control-Driver 
    ''' </summary>
    Public Shared ReadOnly Property SIControlDriver() As String
      Get
        Dim Driver = Environment.SystemDirectory + "\sicontrol.dll"

        If File.Exists(Driver) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
          Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property

    ''' <summary>
    ''' Gets the NRP Control DLL (outdated)
    ''' </summary>
    Public Shared ReadOnly Property NRPControlDriver() As String
      Get
        Dim Driver = Environment.SystemDirectory + "\nrpcontrol.dll"

        If File.Exists(Driver) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
          Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property

    ''' <summary>
    ''' Gets the NRP Control 2
    ''' </summary>
    Public Shared ReadOnly Property NRPControl2Driver() As String
      Get
        Dim Driver = Environment.SystemDirectory + "\nrpcontrol2.dll"

        If File.Exists(Driver) = True Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Driver)
          Return GetVersionString(FileVersion) + " (" + FileVersion.CompanyName + ")"
        Else
          Return NotInstalled
        End If
      End Get
    End Property

    ''' <summary>
    ''' Get the version information from the file
    ''' </summary>
    Private Shared Function GetVersionString(ByRef FileVerInfo As FileVersionInfo) As String
      With FileVerInfo
        ' Built from the four numeric file version parts, not the free-text ProductVersion used
        ' for the runtimes.
        Return .FileMajorPart.ToString.Trim & "." & .FileMinorPart.ToString.Trim & "." & .FileBuildPart.ToString.Trim & "." & .FilePrivatePart.ToString.Trim
      End With

    End Function
  End Class

  '''<summary>
  ''' Create a sanitized path variable
  ''' </summary>
  Public Shared Function GetPaths() As String()
    Dim Paths() As String

    ' Entries stay in PATH order, which decides which copy of a DLL the constructor finds first.
    Paths = Environment.GetEnvironmentVariable("PATH").Split(IO.Path.PathSeparator)
    For ilauf As Integer = LBound(Paths) To UBound(Paths)
      'Trim whitespace at the end and start
      Paths(ilauf) = Trim(Paths(ilauf))
      ' Removes a single quote at each end, as entries containing spaces may be written quoted.
      If Left(Paths(ilauf), 1) = """" Then Paths(ilauf) = Mid(Paths(ilauf), 2)
      If Right(Paths(ilauf), 1) = """" Then Paths(ilauf) = Left(Paths(ilauf), Paths(ilauf).Length - 1)
      If Paths(ilauf).Length > 0 AndAlso Right(Paths(ilauf), 1) <> "\" Then
        Paths(ilauf) &= "\"
      End If
    Next ilauf

    Return Paths
  End Function

  ''' <summary>
  ''' Instanciates the object and gathers the required information
  ''' </summary>
  Sub New()
    Dim RegString As String
    Dim RegSecs As String

    ' Both spellings of the value name are tried; if neither exists, VXIPath ends up as "\bin\".
    ' These Shared paths are rewritten by every new instance.
    VXIPath = RegAccessor.QueryKey(RegAccessor.eScope.HKEY_LOCAL_MACHINE, "SOFTWARE\VXIPNP_Alliance\VXIPNP\CurrentVersion", "FRAMEWORK_PATH")
    If String.IsNullOrEmpty(VXIPath) Then
      'Test for another path
      VXIPath = RegAccessor.QueryKey(RegAccessor.eScope.HKEY_LOCAL_MACHINE, "SOFTWARE\VXIPNP_Alliance\VXIPNP\CurrentVersion", "FrameworkPath")
    End If
    If Not Right(VXIPath, 1) = "\" Then VXIPath &= "\"
    VXIPath &= "bin\"
    ' If ProgramFilesDir cannot be read, IVIPath becomes "\IVI\Bin\".
    IVIPath = RegAccessor.QueryKey(RegAccessor.eScope.HKEY_LOCAL_MACHINE, "SOFTWARE\Microsoft\Windows\CurrentVersion", "ProgramFilesDir") + "\IVI\Bin\"


    RegString = RegAccessor.QueryKey(RegAccessor.eScope.HKEY_LOCAL_MACHINE, "SOFTWARE\Microsoft\Windows NT\CurrentVersion", "InstallDate")
    ' The value is read as whole seconds added to the base date. Val of a missing or non-numeric
    ' value gives 0, so SystemInstalled then equals the base date itself.
    SystemInstalled = DateAdd("s", Val(RegString), New Date(621355968000000000))

    Dim Paths() As String = GetPaths()

    ' Runtime is a structure field, so these assignments write into this instance; through a
    ' property they would change only a copy.
    Runtime.IntelIPP = NotInstalled
    If Paths.Length > 0 Then
      ' The first PATH entry that contains ippcore.dll wins.
      For Each Path As String In Paths
        RegString = Path
        If File.Exists(RegString + "\ippcore.dll") Then
          Dim FileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(RegString + "\ippcore.dll")
          Me.Runtime.IntelIPP = FileVersion.ProductVersion + " (" + FileVersion.CompanyName + ")"
          Exit For
        End If
      Next
    End If

    Me.Runtime.CppV2005SP1 = NotInstalled
    RegSecs = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
    ' Drops the last folder of the system directory to reach its parent, where WinSxS is looked
    ' for. An empty system folder (Mono/Linux) is left as it is.
    If RegSecs.LastIndexOf("\") >= 0 Then RegSecs = RegSecs.Substring(0, RegSecs.LastIndexOf("\"))
    RegSecs &= "\WinSxS\Manifests\"
    ' Only this one exact manifest name counts; any other build leaves NotInstalled.
    If File.Exists(RegSecs & "x86_Microsoft.VC80.CRT_1fc8b3b9a1e18e3b_8.0.50727.762_x-ww_6b128700.manifest") Then
      ' If hash is not checked, every DLL called xxx.manifest could be present
      ' and the above check would be true...
      Me.Runtime.CppV2005SP1 = "OK"
    End If

    Paths = GetPaths()
    Runtime.MatLab = New SortedList(Of eMatLabVersions, String)
    If Paths.Length > 0 Then
      For Each Path As String In Paths
        RegString = Path
        ' ContainsKey keeps the first PATH entry for each version; without it, a second match
        ' would make Add throw ArgumentException. The list is ordered by enum value, not by PATH
        ' order.
        If File.Exists(RegString + "\mclmcrrt70.dll") And Me.Runtime.MatLab.ContainsKey(eMatLabVersions.V7) = False Then
          Me.Runtime.MatLab.Add(eMatLabVersions.V7, RegString)
        End If
        If File.Exists(RegString + "\mclmcrrt71.dll") And Me.Runtime.MatLab.ContainsKey(eMatLabVersions.V7_0_1) = False Then
          Me.Runtime.MatLab.Add(eMatLabVersions.V7_0_1, RegString)
        End If
        If File.Exists(RegString + "\mclmcrrt72.dll") And Me.Runtime.MatLab.ContainsKey(eMatLabVersions.V7_0_4) = False Then
          Me.Runtime.MatLab.Add(eMatLabVersions.V7_0_4, RegString)
        End If
        If File.Exists(RegString + "\mclmcrrt73.dll") And Me.Runtime.MatLab.ContainsKey(eMatLabVersions.V7_1) = False Then
          Me.Runtime.MatLab.Add(eMatLabVersions.V7_1, RegString)
        End If
        If File.Exists(RegString + "\mclmcrrt74.dll") And Me.Runtime.MatLab.ContainsKey(eMatLabVersions.V7_2) = False Then
          Me.Runtime.MatLab.Add(eMatLabVersions.V7_2, RegString)
        End If
        If File.Exists(RegString + "\mclmcrrt75.dll") And Me.Runtime.MatLab.ContainsKey(eMatLabVersions.V7_3) = False Then
          Me.Runtime.MatLab.Add(eMatLabVersions.V7_3, RegString)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Formats a value to practical representation
  ''' </summary>
  ''' <param name="MemoryValue">Value to display</param>
  ''' <returns>String representing the value in kb, MB or GB</returns>
  ''' <remarks></remarks>
  Public Shared Function FormatMemory(ByVal MemoryValue As Long) As String
    ' With default overflow checking, a negative value throws OverflowException on this
    ' conversion.
    Return FormatMemory(CType(MemoryValue, ULong))
  End Function

  ''' <summary>
  ''' Formats a value to practical representation
  ''' </summary>
  ''' <param name="MemoryValue">Value to display</param>
  ''' <returns>String representing the value in kb, MB or GB</returns>
  ''' <remarks></remarks>
  Public Shared Function FormatMemory(ByVal MemoryValue As ULong) As String
    Const KB As ULong = 1024
    Const MB As ULong = KB * 1024UL
    Const GB As ULong = MB * 1024UL

    ' The division gives a Double. For example, 1536 gives "1.50 kB" and 1572864 gives "1.50 MB".
    ' Values under 1024 still show in kB, so 512 gives "0.50 kB". The decimal separator follows
    ' the current culture.
    If MemoryValue >= GB Then
      Return Format(MemoryValue / GB, "0.00") + " GB"
    ElseIf MemoryValue >= MB Then
      Return Format(MemoryValue / MB, "0.00") + " MB"
    Else
      Return Format(MemoryValue / KB, "0.00") + " kB"
    End If
  End Function

End Class
End Namespace
