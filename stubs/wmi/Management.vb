' Stand-in for WMI (Windows Management Instrumentation, the framework's System.Management), which
' Mono does not implement (ManagementClass.GetInstances throws NotImplementedException there).
' Only what Security/cOptionKey.vb calls: ManagementClass.New(String), GetInstances(), enumerating
' ManagementObject, and ManagementObject's default Item(String). It reads this machine's real
' identities from /proc, /sys and /etc for the WMI classes cOptionKey queries. A property that
' can't be read is Nothing, as in WMI. It throws, as an unavailable WMI does, when it can read
' neither a serial number / machine-id nor the address of a network adapter with an IP address.
Option Strict On

Namespace System.Management

    Public Class ManagementObject
        Private ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal ParamArray NameValue() As Object)
            For i As Integer = 0 To NameValue.Length - 2 Step 2
                If NameValue(i + 1) IsNot Nothing Then Props(CStr(NameValue(i))) = NameValue(i + 1)
            Next
        End Sub

        ''' <summary> The value of a property, Nothing where this machine has none. </summary>
        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Dim v As Object = Nothing
                Props.TryGetValue(propertyName, v)
                Return v
            End Get
        End Property
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly Items As List(Of ManagementObject)

        Friend Sub New(ByVal Items As List(Of ManagementObject))
            Me.Items = Items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementClass
        Private ReadOnly ClassName As String

        Public Sub New(ByVal path As String)
            ClassName = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            If MachineSerial() Is Nothing AndAlso Not Adapters().Any(Function(a) CBool(a("IPEnabled")) AndAlso a("MACAddress") IsNot Nothing) Then
                Throw New NotSupportedException("WMI stand-in: this machine has neither a readable serial number / machine-id nor a network adapter with an address.")
            End If
            Dim list As New List(Of ManagementObject)
            Select Case ClassName
                Case "Win32_Processor"
                    Dim mhz As String = ReadText("/sys/devices/system/cpu/cpu0/cpufreq/cpuinfo_max_freq")
                    list.Add(New ManagementObject("Name", CpuInfo("model name"), "Manufacturer", CpuInfo("vendor_id"),
                                                  "MaxClockSpeed", If(mhz Is Nothing, Nothing, CObj(CUInt(CLng(mhz) \ 1000)))))
                Case "Win32_BIOS"
                    list.Add(New ManagementObject("Manufacturer", Dmi("bios_vendor"), "SMBIOSBIOSVersion", Dmi("bios_version"),
                                                  "SerialNumber", MachineSerial()))
                Case "Win32_DiskDrive"
                    For Each disk As String In Disks()
                        list.Add(New ManagementObject("Model", ReadText(Path.Combine(disk, "device/model")),
                                                      "Signature", MbrSignature("/dev/" & Path.GetFileName(disk))))
                    Next
                Case "Win32_BaseBoard"
                    list.Add(New ManagementObject("Manufacturer", Dmi("board_vendor"), "SerialNumber", Dmi("board_serial")))
                Case "Win32_VideoController"
                    For Each card As String In SortedDirs("/sys/class/drm").Where(Function(d) IO.Path.GetFileName(d) Like "card#*" AndAlso Not IO.Path.GetFileName(d).Contains("-"))
                        list.Add(New ManagementObject("Name", DeviceName(Path.Combine(card, "device/uevent"))))
                    Next
                Case "Win32_NetworkAdapterConfiguration"
                    list.AddRange(Adapters())
                Case Else
                    Throw New NotSupportedException("WMI stand-in: class " & ClassName & " is not provided.")
            End Select
            Return New ManagementObjectCollection(list)
        End Function

        ' ---- readers of this machine ----

        Private Shared Function ReadText(ByVal file As String) As String
            Try
                Dim s As String = IO.File.ReadAllText(file).Trim()
                Return If(s.Length = 0, Nothing, s)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary> A DMI field; firmware placeholders such as "Not Specified" count as unreadable. </summary>
        Private Shared Function Dmi(ByVal field As String) As String
            Dim s As String = ReadText("/sys/class/dmi/id/" & field)
            If s Is Nothing Then Return Nothing
            For Each placeholder As String In {"Not Specified", "O.E.M.", "Default string", "None", "Not Applicable"}
                If s.IndexOf(placeholder, StringComparison.OrdinalIgnoreCase) >= 0 Then Return Nothing
            Next
            Return s
        End Function

        Private Shared Function MachineSerial() As String
            Dim s As String = Dmi("product_serial")
            If s Is Nothing Then s = ReadText("/etc/machine-id")
            Return s
        End Function

        Private Shared Function CpuInfo(ByVal key As String) As String
            Try
                For Each line As String In IO.File.ReadLines("/proc/cpuinfo")
                    Dim colon As Integer = line.IndexOf(":"c)
                    If colon > 0 AndAlso line.Substring(0, colon).Trim() = key Then
                        Dim v As String = line.Substring(colon + 1).Trim()
                        Return If(v.Length = 0, Nothing, v)
                    End If
                Next
            Catch
            End Try
            Return Nothing
        End Function

        Private Shared Function SortedDirs(ByVal folder As String) As IEnumerable(Of String)
            If Not Directory.Exists(folder) Then Return New String() {}
            Return Directory.GetFileSystemEntries(folder).OrderBy(Function(d) d, StringComparer.Ordinal)
        End Function

        ''' <summary> Block devices backed by a device (no loop, ram or zram devices), sorted by name. </summary>
        Private Shared Function Disks() As IEnumerable(Of String)
            Return SortedDirs("/sys/block").Where(Function(d) Directory.Exists(Path.Combine(d, "device")) AndAlso
                                                        Not IO.Path.GetFileName(d).StartsWith("zram") AndAlso
                                                        Not IO.Path.GetFileName(d).StartsWith("loop"))
        End Function

        ''' <summary> The 32-bit disk signature at offset 440 of the MBR, when the disk can be read. </summary>
        Private Shared Function MbrSignature(ByVal device As String) As Object
            Try
                Using fs As New FileStream(device, FileMode.Open, FileAccess.Read)
                    Dim b(443) As Byte
                    If fs.Read(b, 0, 444) < 444 Then Return Nothing
                    Return BitConverter.ToUInt32(b, 440)
                End Using
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary> Driver and PCI id of a DRM card, e.g. "i915 8086:3E92". </summary>
        Private Shared Function DeviceName(ByVal uevent As String) As String
            Dim text As String = ReadText(uevent)
            If text Is Nothing Then Return Nothing
            Dim fields As New Dictionary(Of String, String)
            For Each line As String In text.Split(ControlChars.Lf)
                Dim eq As Integer = line.IndexOf("="c)
                If eq > 0 Then fields(line.Substring(0, eq)) = line.Substring(eq + 1).Trim()
            Next
            Dim parts As String() = {"DRIVER", "PCI_ID"}.Where(Function(k) fields.ContainsKey(k)).Select(Function(k) fields(k)).ToArray()
            Return If(parts.Length = 0, Nothing, String.Join(" ", parts))
        End Function

        ''' <summary>
        ''' One instance per non-loopback interface: MACAddress upper-case "AA:BB:..." (Nothing when
        ''' all zero), IPEnabled True when the interface has an IP address.
        ''' </summary>
        Private Shared Function Adapters() As List(Of ManagementObject)
            Dim withIP As New HashSet(Of String)
            Try
                For Each ni As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    If ni.GetIPProperties().UnicastAddresses.Count > 0 Then withIP.Add(ni.Name)
                Next
            Catch
            End Try
            Dim list As New List(Of ManagementObject)
            For Each dev As String In SortedDirs("/sys/class/net")
                If ReadText(Path.Combine(dev, "type")) = "772" Then Continue For ' ARPHRD_LOOPBACK
                Dim mac As String = ReadText(Path.Combine(dev, "address"))
                If mac IsNot Nothing AndAlso mac.Replace(":", "").Trim("0"c).Length = 0 Then mac = Nothing
                list.Add(New ManagementObject("MACAddress", If(mac Is Nothing, Nothing, mac.ToUpperInvariant()),
                                              "IPEnabled", withIP.Contains(Path.GetFileName(dev))))
            Next
            Return list
        End Function
    End Class

End Namespace
