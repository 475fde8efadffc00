' Builds a hardware-bound machine ID and packs option bytes into a DSA signature, then unpacks and
' checks them again. GetMachineID hashes WMI hardware properties with SHA1, keeps 12 hash bytes
' and adds three XOR check bytes, giving 15 bytes as Base64 text; MachineIDFromText checks those
' bytes and reduces the ID back to 12. JoinMachineIDWithOptionKey concatenates an ID and options
' as data for SignData and VerifyData. InsertOptionKey weaves options into a signature, and
' UnpackJoinedKey reverses it; both must keep the same four-signature-bytes-then-one-option layout
' and XOR masking.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Management


Namespace Security


Public Class cOptionKey

    Const OptInsertWidth As Integer = 4


    '''<summary>
    ''' compute the crypt sum from the given Data
    '''</summary>
    '''
    Public Function SignData(ByVal DataToSign As Byte(), _
                             ByVal DSAKeyInfo As DSAParameters, _
                             ByRef Signature As Byte()) As Boolean

        ' On CryptographicException this returns False and leaves Signature as the caller passed
        ' it; UnpackJoinedKey expects the 40-byte signature this provider produces.
        Try
            Dim DSAalg As New DSACryptoServiceProvider() ' Create a new DSA signing object.
            DSAalg.ImportParameters(DSAKeyInfo)          ' Import the key.
            Signature = DSAalg.SignData(DataToSign)      ' Include computation of signature.
            Return True

        Catch e As CryptographicException
            Return False
        End Try

    End Function


    '''<summary>
    ''' verify the Data using the given signature
    '''</summary>
    '''
    Public Function VerifyData(ByVal DataToVerify As Byte(), _
                               ByVal Signature As Byte(), _
                               ByVal DSAKeyInfo As DSAParameters, _
                               ByRef Valid As Boolean) As Boolean

        Try
            Dim DSAalg As New DSACryptoServiceProvider() ' Create a new DSACryptoServiceProvider object.
            DSAalg.ImportParameters(DSAKeyInfo)          ' Import the public key information.
            ' The return value only says that verification ran; the outcome is in Valid, so
            ' callers must check both.
            Valid = DSAalg.VerifyData(DataToVerify, Signature)
            Return True                                  ' Verify the data and signature.

        Catch e As CryptographicException
            Return False
        End Try

    End Function


    '''<summary>
    ''' append two binary arrays of byte to each other 
    '''</summary>
    '''
    Public Function JoinMachineIDWithOptionKey(ByRef MachineID As Byte(), _
                                               ByRef Options As Byte()) As Byte()
        Dim JoinedKey() As Byte
        Dim i, n As Integer

        n = 0
        ' The upper bound is the total length plus 2, so the array has three elements beyond the
        ' copied bytes, left at zero; they are part of any data signed or verified from this
        ' result.
        ReDim JoinedKey(MachineID.Length + Options.Length + 2)

        ' copy the customer id
        For i = 0 To MachineID.GetUpperBound(0) Step 1
            ' n is shared by both loops, so the options start right after the last ID byte.
            JoinedKey(n) = MachineID(i)
            n = n + 1
        Next i

        ' copy the options which are prepared to be send to the customer
        For i = 0 To Options.GetUpperBound(0) Step 1
            JoinedKey(n) = Options(i)
            n = n + 1
        Next i

        Return JoinedKey

    End Function


    '''<summary>
    ''' insert the option key into the crypt sum in coded manner
    '''</summary>
    '''
    Public Function InsertOptionKey(ByRef Signature As Byte(), _
                                    ByVal Options As Byte(), _
                                    ByRef Joined As Byte()) As Boolean
        Dim n, k, s As Integer

        ' Padding yields 2, 5 or 8 bytes, the only option sizes UnpackJoinedKey accepts.
        If Options.Length > 8 Then
            Return False
        End If

        ' pad the array to a length of 2, 5 or 8 bytes
        Select Case Options.Length
            Case 1, 4, 7
                ReDim Preserve Options(Options.GetUpperBound(0) + 1)
                Options(Options.GetUpperBound(0)) = CByte(Rnd() * 255)
            Case 3, 6
                ReDim Preserve Options(Options.GetUpperBound(0) + 2)
                Options(Options.GetUpperBound(0) - 1) = CByte(Rnd() * 255)
                Options(Options.GetUpperBound(0)) = CByte(Rnd() * 255)
            Case Else
        End Select

        ' Joined length is signature plus padded options, e.g. 40 + 5 = 45.
        ReDim Joined(Signature.Length + Options.Length - 1)

        n = 0
        s = 0
        k = 0
        Dim j As Integer = 0
        Dim cs As Byte = 0

        ' j counts 1 to 4 while signature bytes are copied and XORed into cs. At j = 5 an option
        ' byte is written masked with cs, and j and cs restart. With 2 options and a 40-byte
        ' signature: Joined(0..3) are signature bytes, Joined(4) is option 0 XOR those four,
        ' Joined(5..8) are signature bytes, Joined(9) is option 1 masked likewise, and
        ' Joined(10..41) hold signature bytes 8 to 39.
        Do 
            j += 1

            If j = 5 Then
                If n <= Options.GetUpperBound(0) Then
                    Joined(k) = (CInt(Options(n)) Xor cs)
                    n += 1
                    If n > Options.GetUpperBound(0) Then
                        ' Setting j to 6 means it never reaches 5 again, so the rest of the
                        ' signature is copied unmasked.
                        j = 6
                    Else
                        cs = 0
                        j = 0
                    End If
                End If
            Else
                cs = (CInt(cs) Xor CInt(Signature(s)))

                Joined(k) = CByte(Signature(s))
                s += 1
            End If

            k += 1
        Loop While (k <= Joined.GetUpperBound(0))

        Return True

    End Function


    '''<summary>
    ''' takes a joined key and splits the signature and the options
    ''' from each other
    '''</summary>
    '''
    Public Function UnpackJoinedKey(ByRef JoinedKey As Byte(), _
                                    ByRef Signature As Byte(), _
                                    ByRef Options As Byte(), _
                                    ByRef OptionLength As Byte) As Boolean
        Dim i, k As Integer
        Dim n, j As Integer

        ' The lengths are a 40-byte signature plus 2, 5 or 8 padded option bytes.
        Select Case JoinedKey.Length
            Case 42
                ReDim Options(1)
            Case 45
                ReDim Options(4)
            Case 48
                ReDim Options(7)
            Case Else
                Return False
        End Select

        ReDim Signature(39)

        i = 0
        k = 0
        n = 0

        j = 0
        Dim cs As Byte = 0

        ' Mirrors InsertOptionKey: cs is the XOR of the four preceding signature bytes, and XORing
        ' the stored byte with it again restores the option byte.
        Do 
            j += 1

            If j = 5 Then
                If i <= Options.GetUpperBound(0) Then
                    Options(i) = (CInt(JoinedKey(n)) Xor cs)
                    i += 1
                    If i > Options.GetUpperBound(0) Then
                        j = 6
                    Else
                        cs = 0
                        j = 0
                    End If
                End If
            Else
                Signature(k) = JoinedKey(n)
                cs = (CInt(cs) Xor CInt(JoinedKey(n)))

                k += 1
            End If

            n += 1
        Loop While (n <= JoinedKey.GetUpperBound(0))

        ' OptionLength is only read and must be the unpadded count; e.g. a 45-byte key with length
        ' 4 keeps four option bytes and drops the random pad.
        ReDim Preserve Options(OptionLength - 1)

        Return True

    End Function


    '''<summary>
    ''' convert the given base64 string to a machine id
    '''</summary>
    '''
    Public Function MachineIDFromText(ByVal Base64Coded As String, _
                                      ByRef MachineID As Byte(), _
                                      ByRef IsCustomer As Boolean) As Boolean
        Dim i As Integer
        Dim RemoveBytes() As Byte
        Dim Checksum As Byte

        Try
            ' If decoding fails the method returns False before MachineID is assigned.
            MachineID = Convert.FromBase64String(Base64Coded)

        Catch ex As Exception
            Return False
        End Try

        If MachineID.Length = 15 Then

            IsCustomer = True

            ' check the first checksum and decide if this is a d/e machine or a customer machine
            Checksum = CByte(MachineID(1) Xor MachineID(5) Xor MachineID(8) Xor MachineID(11))
            If Not MachineID(0) = Checksum Then
                If Not MachineID(0) = (Checksum Xor 255) Then
                    Return False
                End If
                IsCustomer = True
            Else
                IsCustomer = False
            End If

            ' Bytes 4 and 12 are two more check bytes; any mismatch rejects the ID.
            If Not MachineID(4) = CByte(MachineID(2) Xor MachineID(6) Xor MachineID(9) Xor MachineID(13)) Then
                Return False
            End If

            If Not MachineID(12) = CByte(MachineID(3) Xor MachineID(7) Xor MachineID(10) Xor MachineID(14)) Then
                Return False
            End If

            ' Each source index is at least its destination index, so every byte is read before
            ' its slot is overwritten. The result is the 12 hash-derived bytes in their original
            ' order.
            RemoveBytes = New Byte() {1, 2, 3, 5, 6, 7, 8, 9, 10, 11, 13, 14}
            '                           0  1  2  3  4  5  6  7   8  9  10  11

            For i = 0 To RemoveBytes.GetUpperBound(0) Step 1
                MachineID(i) = MachineID(RemoveBytes(i))
            Next i

            ReDim Preserve MachineID(RemoveBytes.GetUpperBound(0))

        Else
            Return False

        End If

        Return True

    End Function


    ''' <summary>
    ''' Returns 15 bytes as a 20-character Base64 string in the layout MachineIDFromText checks.
    ''' </summary>
    Public Function GetMachineID() As String
        Dim localSigner As New SHA1CryptoServiceProvider

        Dim encoder As New System.Text.ASCIIEncoding()

        ' ASCIIEncoding turns non-ASCII characters into '?', so such characters do not distinguish
        ' machines.
        Dim bytesPreShash() As Byte = encoder.GetBytes(RawID)

        Dim MachineID(14) As Byte
        Dim hash() As Byte

        ' build the security hash
        hash = localSigner.ComputeHash(bytesPreShash)
        ' Takes 12 of the 20 SHA1 bytes. Positions 0, 4 and 12 of MachineID are left free for
        ' check bytes.
        Dim CpyBytes() As Byte = New Byte() {0, 1, 2, 5, 6, 7, 8, 10, 12, 14, 15, 18}
        '                                    0  1  2  3  4  5  6   7   8   9  10  11
        ' 0 - 11     (12 Bytes)
        MachineID(1) = hash(CpyBytes(0))
        MachineID(2) = hash(CpyBytes(1))
        MachineID(3) = hash(CpyBytes(2))

        MachineID(5) = hash(CpyBytes(3))
        MachineID(6) = hash(CpyBytes(4))
        MachineID(7) = hash(CpyBytes(5))
        MachineID(8) = hash(CpyBytes(6))
        MachineID(9) = hash(CpyBytes(7))
        MachineID(10) = hash(CpyBytes(8))
        MachineID(11) = hash(CpyBytes(9))

        MachineID(13) = hash(CpyBytes(10))
        MachineID(14) = hash(CpyBytes(11))

        ' Same formulas MachineIDFromText verifies.
        MachineID(0) = CByte(MachineID(1) Xor MachineID(5) Xor MachineID(08) Xor MachineID(11))
        MachineID(4) = CByte(MachineID(2) Xor MachineID(6) Xor MachineID(09) Xor MachineID(13))
        MachineID(12) = CByte(MachineID(3) Xor MachineID(7) Xor MachineID(10) Xor MachineID(14))

        '' Mark this machine id as domestic or foreign -> note: clearing bits may enforce
        '' a invalid signature!
        If Not Environment.UserDomainName = "EXAMPLECORP" Then
            ' Inverting byte 0 keeps the check valid in its inverted form, so MachineIDFromText
            ' reports IsCustomer True for machines whose domain name differs from the fixed value.
            MachineID(0) = CByte(MachineID(0) Xor 255)
        End If

        Return Convert.ToBase64String(MachineID)

    End Function


    Private ReadOnly Property RawID() As String
        Get
            ' The content and order of this string feed the hash; changing any part changes every
            ' machine ID.
            Return String.Concat(CpuID(), BiosID(), DiskID(), BaseID(), VideoID(), MacID())
        End Get
    End Property

    ''' <summary>
    ''' Returns wmiProperty of the first instance whose wmiMustBeTrue property reads "True". A
    ''' failed property read is swallowed and the next instance is tried. The result is empty if
    ''' none succeeds.
    ''' </summary>
    Private Function Identifier(ByVal wmiClass As String, ByVal wmiProperty As String, ByVal wmiMustBeTrue As String) As String

        Dim result As String = String.Empty
        Dim mc As New ManagementClass(wmiClass)
        Dim moc As ManagementObjectCollection = mc.GetInstances()

        For Each mo As ManagementObject In moc

            If mo(wmiMustBeTrue).ToString() = "True" Then
                'Only get the first one
                If String.IsNullOrEmpty(result) Then
                    Try
                        result = mo(wmiProperty).ToString()
                        Exit For
                    Catch
                    End Try
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same as the overload above but without a filter: the first instance whose property can be
    ''' read wins.
    ''' </summary>
    Private Function Identifier(ByVal wmiClass As String, ByVal wmiProperty As String) As String
        Dim result As String = String.Empty
        Dim mc As New ManagementClass(wmiClass)
        Dim moc As ManagementObjectCollection = mc.GetInstances()

        For Each mo As ManagementObject In moc
            If String.IsNullOrEmpty(result) Then
                Try
                    result = mo(wmiProperty).ToString()
                    Exit For
                Catch
                End Try
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Falls back from UniqueId to ProcessorId, then to Name or, if that is empty, Manufacturer.
    ''' </summary>
    Private Function CpuID() As String
        Dim strIdentifyer As String = Identifier("Win32_Processor", "UniqueId")
        If String.IsNullOrEmpty(strIdentifyer) Then
            strIdentifyer = Identifier("Win32_Processor", "ProcessorId")
            If String.IsNullOrEmpty(strIdentifyer) Then
                strIdentifyer = Identifier("Win32_Processor", "Name")
                If String.IsNullOrEmpty(strIdentifyer) Then
                    strIdentifyer = Identifier("Win32_Processor", "Manufacturer")
                End If
                ' MaxClockSpeed is appended only on the Name/Manufacturer fallback path.
                strIdentifyer += Identifier("Win32_Processor", "MaxClockSpeed")
            End If
        End If
        Return strIdentifyer
    End Function

    Private Function BiosID() As String
        Dim strIdentifyer As String = String.Empty
        strIdentifyer += Identifier("Win32_BIOS", "Manufacturer")
        strIdentifyer += Identifier("Win32_BIOS", "SMBIOSBIOSVersion")
        strIdentifyer += Identifier("Win32_BIOS", "IdentificationCode")
        strIdentifyer += Identifier("Win32_BIOS", "SerialNumber")
        Return strIdentifyer
    End Function

    Private Function DiskID() As String
        Dim strIdentifyer As String = String.Empty
        strIdentifyer += Identifier("Win32_DiskDrive", "Model")
        strIdentifyer += Identifier("Win32_DiskDrive", "Signature")
        strIdentifyer += Identifier("Win32_DiskDrive", "TotalHeads")
        Return strIdentifyer
    End Function

    Private Function BaseID() As String
        Dim strIdentifyer As String = String.Empty
        strIdentifyer += Identifier("Win32_BaseBoard", "Model")
        strIdentifyer += Identifier("Win32_BaseBoard", "Manufacturer")
        strIdentifyer += Identifier("Win32_BaseBoard", "SerialNumber")
        Return strIdentifyer
    End Function

    Private Function VideoID() As String
        Dim strIdentifyer As String = String.Empty
        strIdentifyer += Identifier("Win32_VideoController", "Name")
        Return strIdentifyer
    End Function

    Private Function MacID() As String
        Dim strIdentifyer As String = String.Empty
        ' Only IP-enabled adapters count, and the first in WMI enumeration supplies the MAC.
        ' Enabling or disabling adapters can change the machine ID.
        strIdentifyer += Identifier("Win32_NetworkAdapterConfiguration", "MACAddress", "IPEnabled")
        Return strIdentifyer
    End Function

End Class

End Namespace
