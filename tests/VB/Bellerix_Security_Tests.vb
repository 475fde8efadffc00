Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Xunit
Imports VelreFen.BELLERIX.Security

' The security checks of 010 run here and stay in force. No test makes an option key,
' a signature or an instrument answer that a check accepts.
Public Class Bellerix_Security_Tests

    ' ---- cOptionKey: machine ID through the WMI stand-in, option key layout, DSA check ----

    <Fact> Public Sub MachineID_OfThisMachine_PassesItsChecks_AnAlteredOneIsRefused()
        ' id and customer are out-parameters: MachineIDFromText fills them, and the assertions
        ' below read them only after that call.
        Dim ok As New cOptionKey, id() As Byte = Nothing, customer As Boolean
        Dim text As String = ok.GetMachineID()
        ' Twenty Base64 characters decode to at most 15 bytes, more than the 12-byte ID checked
        ' below, so the text carries bytes beyond the ID itself.
        Assert.Equal(20, text.Length)
        Assert.Equal(text, ok.GetMachineID())
        Assert.True(ok.MachineIDFromText(text, id, customer))
        Assert.Equal(12, id.Length)
        Assert.True(customer) ' Mono gives the host name as domain: a customer machine
        Dim raw() As Byte = Convert.FromBase64String(text)
        ' Flipping the lowest bit of one byte keeps the text the same length and still valid
        ' Base64, so the refusal comes from the content check, not from decoding.
        raw(9) = raw(9) Xor CByte(1)
        Assert.False(ok.MachineIDFromText(Convert.ToBase64String(raw), id, customer))
    End Sub

    ' A key whose signature is random bytes.
    <Fact>
    Public Sub MadeUpOptionKey_IsRefused()
        Dim ok As New cOptionKey, id() As Byte = Nothing, customer As Boolean
        Assert.True(ok.MachineIDFromText(ok.GetMachineID(), id, customer))
        Dim options() As Byte = {3, 7}
        Dim sig(39) As Byte
        Call New Random(13).NextBytes(sig)
        Dim key() As Byte = Nothing, sigRead() As Byte = Nothing, optRead() As Byte = Nothing
        ' InsertOptionKey writes the joined key into its last argument: 40 signature bytes plus 2
        ' option bytes give 42.
        Assert.True(ok.InsertOptionKey(sig, options, key))
        Assert.Equal(42, key.Length)
        ' The 2 tells UnpackJoinedKey how many option bytes to split off; the remaining bytes come
        ' back as the signature.
        Assert.True(ok.UnpackJoinedKey(key, sigRead, optRead, CByte(2)))
        Assert.Equal(options, optRead)
        ' Starting at True means the final Assert.False proves that VerifyData itself wrote False.
        Dim valid As Boolean = True
        ' A freshly generated DSA key that signed nothing; only its public parameters, from
        ' ExportParameters(False), go to the check.
        Using issuer As New DSACryptoServiceProvider(1024)
            ' The call is expected to return True while setting valid to False, so the return
            ' value and the verdict are separate results.
            Assert.True(ok.VerifyData(ok.JoinMachineIDWithOptionKey(id, optRead), sigRead, issuer.ExportParameters(False), valid))
        End Using
        Assert.False(valid)
    End Sub

    <Fact> Public Sub OptionKey_OfAWrongLength_IsRefused()
        Dim ok As New cOptionKey, sig() As Byte = Nothing, opt() As Byte = Nothing
        ' New Byte(40) is 41 bytes, one short of the 42 that a key with two option bytes needs.
        Assert.False(ok.UnpackJoinedKey(New Byte(40) {}, sig, opt, CByte(2)))
        ' Forty signature bytes with nine option bytes are refused too, so InsertOptionKey does
        ' not take options of any length.
        Assert.False(ok.InsertOptionKey(New Byte(39) {}, New Byte(8) {}, sig))
    End Sub

    ' ---- FSxAuthentify: the instrument's signed answer to the challenge ----

    <Fact> Public Sub InstrumentAnswer_NotSignedByTheEmbeddedKey_IsRefused()
        Dim auth As New FSxAuthentify
        Assert.Matches("^[A-Z]{8}$", auth.GetChallenge())
        Dim sig() As Byte
        Using other As New RSACryptoServiceProvider(1024)
            sig = other.SignData(auth.GetChallengeByteVector(), "SHA1")
        End Using
        ' The answer is the prefix followed by the signature as hex pairs; BitConverter joins them
        ' with dashes, which become spaces here, e.g. "C2-5D" turns into "C2 5D".
        Assert.False(auth.VerifyResponse("VALIDATION RESULT: " & BitConverter.ToString(sig).Replace("-", " ")))
    End Sub

    <Fact> Public Sub InstrumentAnswer_Malformed_Throws()
        ' "ZZ" is not a hex pair; the parser throws InvalidCastException instead of returning
        ' False, and the test pins that.
        Assert.Throws(Of InvalidCastException)(Function() New FSxAuthentify().VerifyResponse("VALIDATION RESULT: C2 5D ZZ"))
    End Sub

    ' ---- ContClock.GetSecureDate: reference time of the system folder, stored in HKLM ----

    <Fact> Public Sub SecureDate_FirstCallStoresTheFolderTime_ALaterCallIsRefused()
        ' A fresh value name per run keeps tests from meeting each other's or a real stored date;
        ' d goes in with a known date so an untouched return can be checked.
        Dim keyID As String = NewKeyID(), d As Date = #1/2/2003#
        Try
            Assert.True(ContClock.GetSecureDate(d, keyID))
            Assert.Equal(#1/2/2003#, d)
            ' Reflection writes the ByRef result of GetSeconds back into args(1); the 0L makes
            ' that slot a Long.
            Dim args() As Object = {StoredValue(keyID), 0L}
            Assert.True(CBool(Hidden("GetSeconds").Invoke(Nothing, args)))
            ' The stored text decodes to the seconds from the fixed base date to the last write
            ' time of /usr/lib, the folder whose time is taken as reference.
            Assert.Equal(DateDiff(DateInterval.Second, #1/1/1980#, File.GetLastWriteTime("/usr/lib")), CLng(args(1)))
            Assert.False(ContClock.GetSecureDate(d, keyID)) ' the stored date lies after the end date 2012-12-30
            Assert.Equal(#1/2/2003#, d)
        Finally
            RemoveValue(keyID)
        End Try
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub SecureDate_StoredLaterThanNowOrMalformed_IsRefused(laterThanNow As Boolean)
        Dim keyID As String = NewKeyID(), d As Date
        Try
            Assert.True(ContClock.GetSecureDate(d, keyID))
            If laterThanNow Then
                ' Stores, through the private writer, a date one day ahead of the current time.
                Hidden("StoreDateSecure").Invoke(Nothing, New Object() {Now.AddDays(1), keyID})
            Else
                Using k As RegistryKey = KeyHolding(keyID) : k.SetValue(keyID, "12:240:7") : End Using
            End If
            Assert.False(ContClock.GetSecureDate(d, keyID))
        Finally
            RemoveValue(keyID)
        End Try
    End Sub

    Private Shared Function NewKeyID() As String
        ' Format "N" gives 32 hex digits without dashes, so each name is new and valid as a
        ' registry value name.
        Return "BellerixTest" & Guid.NewGuid().ToString("N")
    End Function

    Private Shared Function Hidden(name As String) As MethodInfo
        Return GetType(ContClock).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static)
    End Function

    ''' <summary> The HKLM\SOFTWARE subkey that holds the value keyID (found, not named here). </summary>
    Private Shared Function KeyHolding(keyID As String) As RegistryKey
        ' Searches every subkey of HKLM\SOFTWARE for a value of that name, because the test does
        ' not name the key ContClock uses.
        Using software As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE")
            For Each name As String In software.GetSubKeyNames()
                Dim k As RegistryKey = software.OpenSubKey(name, True)
                If k IsNot Nothing AndAlso Array.IndexOf(k.GetValueNames(), keyID) >= 0 Then Return k
                If k IsNot Nothing Then k.Close()
            Next
        End Using
        Return Nothing
    End Function

    Private Shared Function StoredValue(keyID As String) As String
        Using k As RegistryKey = KeyHolding(keyID)
            Return CStr(k.GetValue(keyID))
        End Using
    End Function

    ''' <summary> Removes the value, and the vendor key with it when nothing else is left in it. </summary>
    Private Shared Sub RemoveValue(keyID As String)
        Dim k As RegistryKey = KeyHolding(keyID)
        If k Is Nothing Then Return
        ' k.Name is the full path with backslashes; turning them into slashes lets
        ' Path.GetFileName take the last segment on Unix.
        Dim name As String = Path.GetFileName(k.Name.Replace("\", "/"))
        k.DeleteValue(keyID)
        Dim empty As Boolean = k.ValueCount = 0 AndAlso k.SubKeyCount = 0
        k.Close()
        If empty Then Registry.LocalMachine.OpenSubKey("SOFTWARE", True).DeleteSubKey(name)
    End Sub

End Class

''' <summary> A private slapd on 127.0.0.1 (tests/ldap/start-slapd.sh), stopped after the tests. </summary>
Public Class SlapdServer
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "bellerix-slapd-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As String
    Public Const User As String = "cn=alice,ou=people,dc=bellerix,dc=test"

    Public Sub New()
        ' The folder is quoted so a path with spaces stays one bash argument; the script prints
        ' the port on stdout, and Trim drops the trailing newline.
        Port = Script("""" & Folder & """").Trim()
    End Sub

    Public ReadOnly Property Password As String
        Get
            Return File.ReadAllText(Path.Combine(Folder, "password")).Trim()
        End Get
    End Property

    Private Shared Function Script(args As String) As String
        Dim dir As String = Path.GetDirectoryName(GetType(SlapdServer).Assembly.Location)
        ' Climbs parent folders until the script is found, so the build output may sit at any
        ' depth below the repository root.
        Do Until File.Exists(Path.Combine(dir, "tests/ldap/start-slapd.sh"))
            ' TrimEnd makes GetDirectoryName go up one level instead of only stripping a trailing
            ' slash.
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(dir, "tests/ldap/start-slapd.sh") & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' Reading stdout asynchronously before waiting keeps a full pipe from blocking the
            ' script, and with it the wait.
            Dim output As Task(Of String) = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(60000) Then p.Kill() : Throw New TimeoutException("start-slapd.sh " & args & " did not finish within 60 s")
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("start-slapd.sh " & args & " failed")
            Return output.Result
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Script("--stop """ & Folder & """")
    End Sub
End Class

' ---- cAuthentification: LDAP bind and group list against the local slapd ----
Public Class Bellerix_Security_LdapTests
    Implements IClassFixture(Of SlapdServer)

    Private ReadOnly Server As SlapdServer
    Private ReadOnly Auth As New cAuthentification

    Public Sub New(server As SlapdServer)
        Me.Server = server
        ' Domain is host:port followed by the base DN, pointing cAuthentification at the local
        ' server's directory.
        Auth.Domain = "127.0.0.1:" & server.Port & "/dc=bellerix,dc=test"
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub SignIn_AcceptsOnlyTheRightPassword(rightPassword As Boolean)
        Assert.Equal(rightPassword, Auth.Authenticate(SlapdServer.User, Auth.PasswordAsSecureString(If(rightPassword, Server.Password, "alice-Pw-8"))))
    End Sub

    <Fact> Public Sub GroupList_OfTheUser()
        Dim err As Exception = Nothing
        Assert.Equal({"Operators", "Service"}, Auth.GetUserMemberOf(SlapdServer.User, Auth.PasswordAsSecureString(Server.Password), err))
        Assert.Null(err)
    End Sub

    <Fact> Public Sub GroupList_WithAWrongPassword_IsEmpty_WithTheError()
        Dim err As Exception = Nothing
        ' A failed bind gives an empty list and reports its cause through err instead of throwing.
        Assert.Empty(Auth.GetUserMemberOf(SlapdServer.User, Auth.PasswordAsSecureString("alice-Pw-8"), err))
        Assert.NotNull(err)
    End Sub

End Class
